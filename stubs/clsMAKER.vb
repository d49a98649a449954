' スタブ：メーカーの clsMAKER ライブラリ（メーカーマスター MAKER）の代わり
Namespace clsMAKER

    Public Class mclsMAKER
        Public mcnnMate As System.Data.OracleClient.OracleConnection
        Public mintCd As Integer
        Public mintKaisya As Integer
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mstrMaker_Name As String = ""
        Public Function fncMaker_Check() As Boolean
            ' mintKaisya・mintCd のメーカーがあれば名称を mstrMaker_Name へ
            Dim dtb As DataTable = StubDB.Fill(mcnnMate, "select NM from MAKER where KAISYA = :KAISYA and CD = :CD", _
                New Dictionary(Of String, Object) From {{"KAISYA", mintKaisya}, {"CD", mintCd}})
            mstrMaker_Name = If(dtb.Rows.Count = 0, "", dtb.Rows(0)("NM").ToString())
            Return dtb.Rows.Count > 0
        End Function
    End Class
End Namespace
