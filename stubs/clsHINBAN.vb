' スタブ：メーカーの clsHINBAN ライブラリ（品番マスター HINBAN）の代わり
Namespace clsHINBAN

    Public Class mclsHINBAN
        Public mcnnMate As System.Data.OracleClient.OracleConnection
        Public mintKAISYA As Integer
        Public mintMAKER As Integer
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mstrHINBAN As String = ""
        Public mstrHINBAN_NM As String = ""
        Public Function Fnc品番_Check() As Boolean
            ' 会社・メーカー・品番があれば名称を mstrHINBAN_NM へ
            Dim dtb As DataTable = StubDB.Fill(mcnnMate, "select NM from HINBAN where KAISYA = :KAISYA and MAKER = :MAKER and HINBAN = :HINBAN", _
                New Dictionary(Of String, Object) From {{"KAISYA", mintKAISYA}, {"MAKER", mintMAKER}, {"HINBAN", mstrHINBAN}})
            mstrHINBAN_NM = If(dtb.Rows.Count = 0, "", dtb.Rows(0)("NM").ToString())
            Return dtb.Rows.Count > 0
        End Function
    End Class
End Namespace
