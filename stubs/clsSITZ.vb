' スタブ：メーカーの clsSITZ ライブラリの代わり（列は PostgreSQL の表）
Namespace clsSITZ

    Public Class ClsSITZ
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
        Public mudtT As Data_T
        Public Structure Data_Key
            Public intCYOUAI As Integer
            Public intDDATE As Integer
            Public intDENP As Integer
            Public intKUBN As Integer
            Public intSIIRE As Integer
            Public intS_DATE As Integer
            Public intTENPO As Integer
        End Structure
        Public Structure Data_M
            Public intchkDelete As Integer
            Public decDKEI As Decimal
            Public decDKEIN As Decimal
            Public decDKEIS As Decimal
            Public decDKIN As Decimal
            Public decDKINN As Decimal
            Public decDKINS As Decimal
            Public decKKEI As Decimal
            Public decKKEIN As Decimal
            Public decKKEIS As Decimal
            Public decKOSU As Decimal
            Public decPKEIN As Decimal
            Public decTAGKOSU As Decimal
            Public decUKEI As Decimal
            Public decUKEIN As Decimal
            Public decUKEIS As Decimal
            Public decUKIN As Decimal
            Public decUKINN As Decimal
            Public decUKINS As Decimal
            Public decZDKEI_Old As Decimal
            Public decZKOSU_Old As Decimal
            Public decZUKEI_Old As Decimal
            Public intBGYO As Integer
            Public intBUMON As Integer
            Public intCOLONO As Integer
            Public intERR As Integer
            Public intGENKA As Integer
            Public intGYO As Integer
            Public intHAHOU As Integer
            Public intHDenp As Integer
            Public intHGyo As Integer
            Public intHINBAN_Flag As Integer
            Public intHINKUBN1 As Integer
            Public intHINKUBN2 As Integer
            Public intHSDate As Integer
            Public intHSIDate As Integer
            Public intHSIDenp As Integer
            Public intHSIENDDate As Integer
            Public intHSIKosu As Integer
            Public intHSiire As Integer
            Public intHTenpo As Integer
            Public intITAK As Integer
            Public intJAN_Flag As Integer
            Public intKIKAKCD1 As Integer
            Public intKIKAKCD2 As Integer
            Public intKIKAKCD3 As Integer
            Public intKIKAKCD4 As Integer
            Public intKIKAKCD5 As Integer
            Public intKIKAKCD6 As Integer
            Public intKISETU As Integer
            Public intLABELNO As Integer
            Public intLine As Integer
            Public intMAKER As Integer
            Public intMGyo As Integer
            Public intMKUBN As Integer
            Public intNDATE As Integer
            Public intNDATE1 As Integer
            Public intPRES As Integer
            Public intSIRTAX As Integer
            Public intSIZENO As Integer
            Public intTAG_Flag As Integer
            Public intTAXKUBN As Integer
            Public intTOKUBAI As Integer
            Public intZKOSIN As Integer
            Public lngJAN As Long
            Public lngJan_Old As Long
            Public lngTANTO As Long
            Public strBUMONNM As String
            Public strCOLONAME As String
            Public strHINBAN As String
            Public strHINKUBNNM As String
            Public strKISETUNM As String
            Public strNAME As String
            Public strSIZENAME As String
        End Structure
        Public Structure Data_T
            Public decHZEI_TAISYO_D As Decimal
            Public decHZEI_TAISYO_U As Decimal
            Public decNEBIKI As Decimal
            Public decSKEI As Decimal
            Public decSORYO As Decimal
            Public decSZEI_TAISYO_D As Decimal
            Public decSZEI_TAISYO_U As Decimal
            Public decTAXKIN As Decimal
            Public decTDKEI As Decimal
            Public decTDKEIN As Decimal
            Public decTDKEIS As Decimal
            Public decTESURYO As Decimal
            Public decTKOSU As Decimal
            Public decTUKEI As Decimal
            Public decTUKEIN As Decimal
            Public decTUKEIS As Decimal
            Public decUZEI_TAISYO_D As Decimal
            Public decUZEI_TAISYO_U As Decimal
            Public intGYO As Integer
            Public intITAK As Integer
            Public intTEDATE As Integer
            Public lngTANTO As Long
            Public lngTEGATA As Long
            Public lngZAN As Long
            Public strMEMO As String
        End Structure
        Public Function FncSITZ_Insert_Syori() As Boolean
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
