' スタブ：メーカーの clsTAXMF ライブラリの代わり（列は PostgreSQL の表）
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
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
