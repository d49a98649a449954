' スタブ：メーカーの clsKMF ライブラリの代わり（列は PostgreSQL の表）
Namespace clsKMF

    Public Class mclsKMF
        Public mcnnMate As System.Data.OracleClient.OracleConnection
        Public mintKaisya As Integer
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mudtKMF As Data() = New Data(0) {}
        Public Structure Data
            Public mintKAISYA As Integer
            Public mintMARR As Integer
            Public mintNYUKAI As Integer
            Public mintPOINT As Integer
            Public mintTENPO As Integer
            Public mintTNMTNO As Integer
            Public mlngCCD As Long
            Public mlngCD As Long
            Public mstrKANA As String
            Public mstrNM As String
            Public mstrPGMID As String
        End Structure
        Public Function Fnc送信顧客ファイル処理(ByVal intMode As Integer) As Boolean
            Throw New NotImplementedException()
        End Function

        Public Function fncGetByCCD(ByVal lngCCD As Long) As Boolean
            Throw New NotImplementedException()
        End Function

        Public Function fnc顧客_get2() As Boolean
            Throw New NotImplementedException()
        End Function

        Public Function fnc顧客_新規() As Boolean
            Throw New NotImplementedException()
        End Function

        Public Sub sub顧客_Clear_All()
            Throw New NotImplementedException()
        End Sub
    End Class
End Namespace
