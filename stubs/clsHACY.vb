' スタブ：メーカーの clsHACY ライブラリの代わり（列は PostgreSQL の表）
Namespace clsHACY

    Public Class ClsHACY
        Public mcnnMate As System.Data.OracleClient.OracleConnection
        Public mintKaisya As Integer
        Public mintM_Raed_Max As Integer
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mudtKey As Data_Key
        Public mudtM As Data_M() = New Data_M(0) {}
        Public Structure Data_Key
            Public intDENP As Integer
            Public intKUBN As Integer
            Public intSIIRE As Integer
            Public intS_DATE As Integer
            Public intTENPO As Integer
        End Structure
        Public Structure Data_M
            Public decDKIN As Decimal
            Public decDKINS As Decimal
            Public decKOSU As Decimal
            Public decSIKOSU As Decimal
            Public decUKIN As Decimal
            Public decUKINS As Decimal
            Public intBUMON As Integer
            Public intCOLONO As Integer
            Public intGENKA As Integer
            Public intGYO As Integer
            Public intHAHOU As Integer
            Public intHINKUBN1 As Integer
            Public intHINKUBN2 As Integer
            Public intITAK As Integer
            Public intKIKAKCD1 As Integer
            Public intKIKAKCD2 As Integer
            Public intKIKAKCD3 As Integer
            Public intKIKAKCD4 As Integer
            Public intKIKAKCD5 As Integer
            Public intKIKAKCD6 As Integer
            Public intKISETU As Integer
            Public intMAKER As Integer
            Public intMGYO As Integer
            Public intNDATE As Integer
            Public intNDATE1 As Integer
            Public intPRES As Integer
            Public intSIZENO As Integer
            Public intTAXKUBN As Integer
            Public intTOKUBAI As Integer
            Public lngJAN As Long
            Public strCOLONAME As String
            Public strHINBAN As String
            Public strSIZENAME As String
        End Structure
        Public Function FncFindJAN(ByVal lngJAN As Long) As Boolean
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
