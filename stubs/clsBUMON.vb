' スタブ：メーカーの clsBUMON ライブラリの代わり（列は PostgreSQL の表）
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
            Throw New NotImplementedException()
        End Function

        Public Function fnc部門_get() As Boolean
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
