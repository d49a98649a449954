' スタブ：メーカーの clsTRTZ ライブラリ（取置・前受の伝票：見出し TRTZT、明細 TRTZM）の代わり
Namespace clsTRTZ

    Public Class ClsTRTZ
        Public mcnnMate As System.Data.OracleClient.OracleConnection
        Public mintKaisya As Integer
        Public mintMB_udt_Max As Integer
        Public mintM_Raed_Max As Integer
        Public mintM_udt_Max As Integer
        Public mintTNMTNO As Integer
        Public mintT_udt_Max As Integer
        Public mlngTANTO As Long
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mstrPGMID As String = ""
        Public mudtKey As Data_Key
        Public mudtM As Data_M() = New Data_M(0) {}
        Public mudtMB As Data_M() = New Data_M(0) {}
        Public mudtT As Data_T() = New Data_T(0) {}
        Public Structure Data_Key
            Public intDDATE As Integer
            Public intDENP As Integer
            Public intKUBN As Integer
            Public intREGNO As Integer
            Public lngKYAKU As Long
            Public intS_DATE As Integer
            Public intTENPO As Integer
            Public lngCCD As Long
        End Structure
        Public Structure Data_M
            Public intchkDelete As Integer
            Public decDKEI As Decimal
            Public decDKEIS As Decimal
            Public decDKIN As Decimal
            Public decDKINS As Decimal
            Public decKOSU As Decimal
            Public decMIXANBN As Decimal
            Public decNEBK As Decimal
            Public decNEBKS As Decimal
            Public decSKEIANBN As Decimal
            Public decTAXANBN As Decimal
            Public decUKEI As Decimal
            Public decUKEIS As Decimal
            Public decUKIN As Decimal
            Public decUKINS As Decimal
            Public decURKEN As Decimal
            Public decURKES As Decimal
            Public decURKIN As Decimal
            Public decURKINS As Decimal
            Public decZDKEI_Old As Decimal
            Public decZKOSU_Old As Decimal
            Public decZUKEI_Old As Decimal
            Public intBGYO As Integer
            Public intBUMON As Integer
            Public intCOLONO As Integer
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
            Public intKYKSO As Integer
            Public intKYKSO1 As Integer
            Public intKYKSU As Integer
            Public intLine As Integer
            Public intMAKER As Integer
            Public intMIX As Integer
            Public intMKUBN As Integer
            Public intNKUBN As Integer
            Public intPACKFLAG As Integer
            Public intPRES As Integer
            Public intSIIRE As Integer
            Public intSIRTAX As Integer
            Public intSIZENO As Integer
            Public intTAXKUBN As Integer
            Public intTOKUBAI As Integer
            Public intUTIME As Integer
            Public intZKOSIN As Integer
            Public lngJAN As Long
            Public lngJan_Old As Long
            Public lngTANTO As Long
            Public strCOLONAME As String
            Public strHINBAN As String
            Public strNAME As String
            Public strSIZENAME As String
        End Structure
        Public Structure Data_T
            Public DecDATA1 As Decimal
            Public DecDATA10 As Decimal
            Public DecDATA11 As Decimal
            Public DecDATA12 As Decimal
            Public DecDATA13 As Decimal
            Public DecDATA2 As Decimal
            Public DecDATA3 As Decimal
            Public DecDATA4 As Decimal
            Public DecDATA5 As Decimal
            Public DecDATA6 As Decimal
            Public DecDATA7 As Decimal
            Public DecDATA8 As Decimal
            Public DecDATA9 As Decimal
            Public intDKUBN As Integer
            Public intGYO As Integer
            Public intKYKSO As Integer
            Public intUTIME As Integer
            Public lngTANTO As Long
            Public strMEMO1 As String
            Public strMEMO2 As String
        End Structure
        ' 伝票のキー：会社と mudtKey（売上日・店舗・レジ・区分・得意先・顧客・伝票日付・伝票番号）
        Private Function KeyValues() As Dictionary(Of String, Object)
            Dim dic As Dictionary(Of String, Object) = StubDB.ValuesOf(mudtKey)
            dic("KAISYA") = mintKaisya
            Return dic
        End Function

        ' 同じ伝票（会社・売上日・店舗・レジ・区分・伝票日付・伝票番号）が TRTZT にあれば 1、無ければ 0。
        ' blnLock（行の施錠）はプログラムがいつも False で渡すので使わない
        Public Function FncTRTZ_Check(ByVal blnLock As Boolean) As Integer
            Return If(StubDB.Exists(mcnnMate, "select 1 from TRTZT where KAISYA = :KAISYA and S_DATE = :S_DATE and TENPO = :TENPO" & _
                " and REGNO = :REGNO and KUBN = :KUBN and DDATE = :DDATE and DENP = :DENP", KeyValues()), 1, 0)
        End Function

        ' 合計 mudtT(1～mintT_udt_Max) を TRTZT へ、明細 mudtM(1～) とバラ mudtMB(1～) を TRTZM へ、
        ' どれもキーと登録日・端末・PGMID を付けて一度に書く。blnFirst（集計の起動）はこのスタブに集計表が無いので使わない
        Public Function FncTRTZ_Insert_Syori(ByVal blnFirst As Boolean) As Boolean
            Dim dic As Dictionary(Of String, Object) = KeyValues()
            dic("SETDATE") = CInt(Now.ToString("yyyyMMdd"))
            dic("KOSDATE") = dic("SETDATE")
            dic("KOSTIME") = CInt(Now.ToString("HHmmss"))
            dic("TNMTNO") = mintTNMTNO
            dic("PGMID") = mstrPGMID
            Return StubDB.InTransaction(mcnnMate, mobjcommDB, "FncTRTZ_Insert_Syori", _
                Sub()
                    StubDB.InsertRows(mcnnMate, "TRTZT", mudtT, mintT_udt_Max, dic)
                    StubDB.InsertRows(mcnnMate, "TRTZM", mudtM, mintM_udt_Max, dic)
                    StubDB.InsertRows(mcnnMate, "TRTZM", mudtMB, mintMB_udt_Max, dic)
                End Sub)
        End Function
    End Class
End Namespace
