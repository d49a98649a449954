' スタブ：メーカーの clsSETMF ライブラリ（セットマスター SETMF：セット商品の構成）の代わり
Namespace clsSETMF

    Public Class mclsSETMF
        Public mcnnMate As System.Data.OracleClient.OracleConnection
        Public mintKaisya As Integer
        Public mintTenpo As Integer
        Public mlngCd As Long
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mudtSETMF As Data() = New Data(0) {}
        Public Structure Data
            Public mdecDKIN As Decimal
            Public mdecDKINS As Decimal
            Public mdecKOSU As Decimal
            Public mdecUKIN As Decimal
            Public mdecUKINS As Decimal
            Public mintGYO As Integer
            Public mlngJAN As Long
        End Structure
        Public Function fncGetAll() As Integer
            ' 会社・店舗・セットの JAN（mlngCd）の構成を行順に mudtSETMF(1～) へ。件数を返す
            Dim dtb As DataTable = StubDB.Fill(mcnnMate, "select * from SETMF where KAISYA = :KAISYA and TENPO = :TENPO and CD = :CD order by GYO", _
                New Dictionary(Of String, Object) From {{"KAISYA", mintKaisya}, {"TENPO", mintTenpo}, {"CD", mlngCd}})
            mudtSETMF = New Data(dtb.Rows.Count) {}
            For i As Integer = 1 To dtb.Rows.Count
                StubDB.CopyRow(dtb.Rows(i - 1), mudtSETMF(i))
            Next
            Return dtb.Rows.Count
        End Function
    End Class
End Namespace
