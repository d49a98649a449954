' スタブ：メーカーの clsTNAT ライブラリ（棚卸伝票：見出し TNATZT、明細 TNATZM）の代わり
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
        ' 棚卸伝票を書く：見出し TNATZT（mudtKey、伝票番号 0 なら同じキーの最大＋1）と明細 TNATZM
        '（mudtM(1～mintM_udt_Max) とセット構成 mudtMB(1～mintMB_udt_Max)、どちらも同じ伝票キー）
        Public Function FncTNATZ_Insert_Syori() As Boolean
            Return StubDB.InTransaction(mcnnMate, mobjcommDB, "FncTNATZ_Insert_Syori", _
                Sub()
                    If mudtKey.intDENP = 0 Then
                        mudtKey.intDENP = CInt(StubDB.Fill(mcnnMate, "select coalesce(max(DENP), 0) + 1 from TNATZT where KAISYA = :KAISYA and TENPO = :TENPO and HTNO = :HTNO and KUBN = :KUBN", mudtKey).Rows(0)(0))
                    End If
                    Dim dicKey As Dictionary(Of String, Object) = StubDB.ValuesOf(mudtKey)
                    StubDB.Insert(mcnnMate, "TNATZT", mudtKey, New Dictionary(Of String, Object) From {{"TNMTNO", mintTNMTNO}, {"TANTO", mlngTANTO}, {"PGMID", mstrPGMID}})
                    StubDB.InsertRows(mcnnMate, "TNATZM", mudtM, mintM_udt_Max, dicKey)
                    StubDB.InsertRows(mcnnMate, "TNATZM", mudtMB, mintMB_udt_Max, dicKey)
                End Sub)
        End Function
    End Class
End Namespace
