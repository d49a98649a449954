' スタブ：メーカーの clsBUMON ライブラリ（部門マスター BUMON）の代わり
Namespace clsBUMON

    Public Class mclsBUMON
        Public mcnnMate As System.Data.OracleClient.OracleConnection
        Public mintCd As Integer
        Public mintKaisya As Integer
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mstrBumon_Name As String = ""
        Public mudtBUMON As Data() = New Data(0) {}
        Public Structure Data
            Public mdecGENKARITU As Decimal
            Public mintCD As Integer
            Public mintGRUP As Integer
            Public mintIKUBN As Integer
            Public mintKAISYA As Integer
            Public mintPBAISU As Integer
            Public mintSIRTAX As Integer
            Public mintSIZEKUBN As Integer
            Public mintTAXNO As Integer
            Public mintURITAX As Integer
            Public mstrKANA As String
            Public mstrNM As String
        End Structure
        Public Function fncBumon_Check() As Boolean
            ' mintKaisya・mintCd の部門があれば名称を mstrBumon_Name へ
            Dim dtb As DataTable = StubDB.Fill(mcnnMate, "select NM from BUMON where KAISYA = :KAISYA and CD = :CD", _
                New Dictionary(Of String, Object) From {{"KAISYA", mintKaisya}, {"CD", mintCd}})
            mstrBumon_Name = If(dtb.Rows.Count = 0, "", dtb.Rows(0)("NM").ToString())
            Return dtb.Rows.Count > 0
        End Function

        Public Function fnc部門_get() As Boolean
            Return StubDB.GetRow(mcnnMate, "select * from BUMON where KAISYA = :KAISYA and CD = :CD", mudtBUMON(0))
        End Function
    End Class
End Namespace
