' スタブ：メーカーの clsSITZ ライブラリ（仕入・返品伝票：見出し SITZT、明細 SITZM）の代わり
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
        ' 仕入・返品伝票を書く：見出し SITZT（mudtKey・mudtT）と明細 SITZM（mudtM(1～mintM_udt_Max) を行番号 GYO、
        ' セット構成 mudtMB(1～mintMB_udt_Max) は親の行番号 GYO と構成行 BGYO）。同じキーの伝票があれば主キーで失敗する。
        ' 発注から起こした明細（HDENP あり）の数量は発注明細 HACYM の仕入済数 SIKOSU に足す（発注は FncFindJAN が区分 1 で見つけたもの）。
        Public Function FncSITZ_Insert_Syori() As Boolean
            Return StubDB.InTransaction(mcnnMate, mobjcommDB, "FncSITZ_Insert_Syori", _
                Sub()
                    Dim dicKey As Dictionary(Of String, Object) = StubDB.ValuesOf(mudtKey)
                    dicKey("KAISYA") = mintKaisya
                    Dim dicT As New Dictionary(Of String, Object)(dicKey)
                    dicT("GYO") = mintM_udt_Max
                    dicT("TANTO") = mlngTANTO
                    dicT("TNMTNO") = mintTNMTNO
                    dicT("PGMID") = mstrPGMID
                    StubDB.Insert(mcnnMate, "SITZT", mudtT, dicT)
                    For i As Integer = 1 To mintM_udt_Max
                        Dim dicM As New Dictionary(Of String, Object)(dicKey)
                        dicM("GYO") = i
                        StubDB.Insert(mcnnMate, "SITZM", mudtM(i), dicM)
                        For j As Integer = 1 To mintMB_udt_Max
                            If mudtMB(j).intLine = mudtM(i).intLine Then StubDB.Insert(mcnnMate, "SITZM", mudtMB(j), dicM)
                        Next
                        If mudtM(i).intHDenp <> 0 Then
                            Dim dicH As Dictionary(Of String, Object) = StubDB.ValuesOf(mudtM(i))
                            dicH("KAISYA") = mintKaisya
                            StubDB.Execute(mcnnMate, "update HACYM set SIKOSU = SIKOSU + :HSIKOSU where KAISYA = :KAISYA and S_DATE = :HSDATE and TENPO = :HTENPO and KUBN = 1 and SIIRE = :HSIIRE and DENP = :HDENP and GYO = :HGYO", dicH)
                        End If
                    Next
                End Sub)
        End Function
    End Class
End Namespace
