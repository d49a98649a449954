' スタブ：メーカーの clsTAXMF ライブラリ（税率マスター TAXMF）の代わり
Namespace clsTAXMF

    Public Class mclsTAXMF
        Public mcnnMate As System.Data.OracleClient.OracleConnection
        Public mdecRITU1 As Decimal
        Public mdecRITU2 As Decimal
        Public mintCD As Integer
        Public mintKAISYA As Integer
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mudtTAXMF As Data() = New Data(0) {}
        Public Structure Data
            Public mintZDATE As Integer
        End Structure
        Public Function fncTAXMF_Check() As Boolean
            ' 会社・税コードの税率を mdecRITU1/2 と mudtTAXMF(0) へ
            mudtTAXMF(0) = New Data
            Dim dtb As DataTable = StubDB.Fill(mcnnMate, "select * from TAXMF where KAISYA = :KAISYA and CD = :CD", _
                New Dictionary(Of String, Object) From {{"KAISYA", mintKAISYA}, {"CD", mintCD}})
            If dtb.Rows.Count = 0 Then Return False
            StubDB.CopyRow(dtb.Rows(0), mudtTAXMF(0))
            mdecRITU1 = CDec(dtb.Rows(0)("RITU1"))
            mdecRITU2 = CDec(dtb.Rows(0)("RITU2"))
            Return True
        End Function
    End Class
End Namespace
