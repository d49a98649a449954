' スタブ：メーカーの clsMAKER ライブラリの代わり（列は PostgreSQL の表）
Namespace clsMAKER

    Public Class mclsMAKER
        Public mcnnMate As System.Data.OracleClient.OracleConnection
        Public mintCd As Integer
        Public mintKaisya As Integer
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mstrMaker_Name As String = ""
        Public Structure Data
        End Structure
        Public Function fncMaker_Check() As Boolean
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
