' スタブ：メーカーの clsHACY ライブラリ（発注伝票：見出し HACYT、明細 HACYM）の代わり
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
        ' 会社 mintKaisya・mudtKey の店舗・区分・仕入先で、この JAN の仕入が済んでいない（SIKOSU < KOSU）発注明細 HACYM を探す。
        ' 一番古い発注伝票のキーを mudtKey へ、その伝票のこの JAN の明細を行順に mudtM(1～) へ、件数を mintM_Raed_Max へ
        Public Function FncFindJAN(ByVal lngJAN As Long) As Boolean
            Dim dic As Dictionary(Of String, Object) = StubDB.ValuesOf(mudtKey)
            dic("KAISYA") = mintKaisya
            dic("JAN") = lngJAN
            Dim dtb As DataTable = StubDB.Fill(mcnnMate, "select * from HACYM where KAISYA = :KAISYA and TENPO = :TENPO and KUBN = :KUBN and SIIRE = :SIIRE and JAN = :JAN and SIKOSU < KOSU order by S_DATE, DENP, GYO", dic)
            mintM_Raed_Max = 0
            mudtKey.intS_DATE = 0
            mudtKey.intDENP = 0
            mudtM = New Data_M(0) {}
            If dtb.Rows.Count = 0 Then Return False
            StubDB.CopyRow(dtb.Rows(0), mudtKey)
            Dim rows() As DataRow = dtb.Select("S_DATE = " & mudtKey.intS_DATE & " and DENP = " & mudtKey.intDENP, "GYO")
            mudtM = New Data_M(rows.Length) {}
            For i As Integer = 1 To rows.Length
                StubDB.CopyRow(rows(i - 1), mudtM(i))
            Next
            mintM_Raed_Max = rows.Length
            Return True
        End Function
    End Class
End Namespace
