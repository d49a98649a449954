' スタブ：メーカーの clsSETMF ライブラリの代わり（列は PostgreSQL の表）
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
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
