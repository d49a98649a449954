' スタブ：メーカーの clsHINBAN ライブラリの代わり（列は PostgreSQL の表）
Namespace clsHINBAN

    Public Class mclsHINBAN
        Public mcnnMate As System.Data.OracleClient.OracleConnection
        Public mintKAISYA As Integer
        Public mintMAKER As Integer
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mstrHINBAN As String = ""
        Public mstrHINBAN_NM As String = ""
        Public Structure Data
        End Structure
        Public Function Fnc品番_Check() As Boolean
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
