' スタブ：メーカーの clsSYSTM ライブラリ（システムマスター SYSTM）の代わり
Namespace clsSYSTM

    Public Class mclsSYSTM
        Public mcnnMate As System.Data.OracleClient.OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mudtSYSTM As Data() = New Data(0) {}

        Public Structure Data
            Public mintKAISYA As Integer
            Public mintHASU As Integer
            Public mintSIDENGYO As Integer
            Public mintIDDENGYO As Integer
            Public mintTADENGYO As Integer
            Public mintS_TIME As Integer
            Public mstrJANALDIR As String
        End Structure

        ' 要素 0 の会社で読む
        Public Function fncシステム_get() As Boolean
            Return StubDB.GetRow(mcnnMate, "select * from SYSTM where KAISYA = :KAISYA", mudtSYSTM(0))
        End Function

        Public Sub subシステム_Clear_All()
            mudtSYSTM = New Data(0) {}
        End Sub
    End Class
End Namespace
