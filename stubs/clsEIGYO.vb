' スタブ：メーカーの clsEIGYO ライブラリの代わり（列は PostgreSQL の表）
Namespace clsEIGYO

    Public Class mclsEIGYO
        Public mcnnMate As System.Data.OracleClient.OracleConnection
        Public mintKAISYA As Integer
        Public mintTENPO As Integer
        Public mintTNMTNO As Integer
        Public mintYMD As Integer
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mstrPGMID As String = ""
        Public mstrYOUBI As String = ""
        Public Function Fnc新規作成() As Boolean
            Throw New NotImplementedException()
        End Function

        Public Sub sub_Clear_All()
            Throw New NotImplementedException()
        End Sub
    End Class
End Namespace
