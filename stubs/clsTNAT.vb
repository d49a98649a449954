' スタブ：メーカーの clsTNAT ライブラリの代わり（列は PostgreSQL の表）
Namespace clsTNAT

    Public Class ClsTNAT
        Public mcnnMate As System.Data.OracleClient.OracleConnection
        Public mintKaisya As Integer
        Public mintMB_udt_Max As Integer
        Public mintM_udt_Max As Integer
        Public mintTNMTNO As Integer
        Public mlngTANTO As Long
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mstrPGMID As String = ""
        Public mudtKey As Data_Key
        Public mudtM As Data_M() = New Data_M(0) {}
        Public mudtMB As Data_M() = New Data_M(0) {}
        Public Structure Data_Key
            Public intDENP As Integer
            Public intHTNO As Integer
            Public intKAISYA As Integer
            Public intKUBN As Integer
            Public intTENPO As Integer
        End Structure
        Public Structure Data_M
            Public decDKEI As Decimal
            Public decDKEIS As Decimal
            Public decDKIN As Decimal
            Public decDKINS As Decimal
            Public decKOSU As Decimal
            Public decUKEI As Decimal
            Public decUKEIS As Decimal
            Public decUKIN As Decimal
            Public decUKINS As Decimal
            Public intBGYO As Integer
            Public intBUMON As Integer
            Public intCOLONO As Integer
            Public intESDATE As Integer
            Public intGENKA As Integer
            Public intGYO As Integer
            Public intHINKUBN1 As Integer
            Public intHINKUBN2 As Integer
            Public intITAK As Integer
            Public intJAN_Flag As Integer
            Public intKIKAKCD1 As Integer
            Public intKIKAKCD2 As Integer
            Public intKIKAKCD3 As Integer
            Public intKIKAKCD4 As Integer
            Public intKIKAKCD5 As Integer
            Public intKIKAKCD6 As Integer
            Public intKISETU As Integer
            Public intLine As Integer
            Public intMAKER As Integer
            Public intMKUBN As Integer
            Public intPRES As Integer
            Public intSDATE As Integer
            Public intSIIRE As Integer
            Public intSIRTAX As Integer
            Public intSIZENO As Integer
            Public intSKUBN As Integer
            Public intSSDATE As Integer
            Public intSTIME As Integer
            Public intTANA As Integer
            Public intTAXKUBN As Integer
            Public intTNAERR As Integer
            Public lngJAN As Long
            Public lngTANTO As Long
            Public strCOLONAME As String
            Public strHINBAN As String
            Public strNAME As String
            Public strSIZENAME As String
        End Structure
        Public Function FncTNATZ_Insert_Syori() As Boolean
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
