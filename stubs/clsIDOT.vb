' スタブ：メーカーの clsIDOT ライブラリ（移動・廃棄伝票 IDOTZT と明細 IDOTZM）の代わり
Namespace clsIDOT

    Public Class ClsIDOT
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
            Public intATEN As Integer
            Public intDDATE As Integer
            Public intDENP As Integer
            Public intKAISYA As Integer
            Public intKUBN As Integer
            Public intS_DATE As Integer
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
            Public intABUMON As Integer
            Public intBGYO As Integer
            Public intBUMON As Integer
            Public intCOLONO As Integer
            Public intERR As Integer
            Public intFRKUBN As Integer
            Public intGENKA As Integer
            Public intGYO As Integer
            Public intHINKUBN1 As Integer
            Public intHINKUBN2 As Integer
            Public intITAK As Integer
            Public intJAN_In_Flag As Integer
            Public intJAN_Out_Flag As Integer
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
            Public intNDATE As Integer
            Public intPRES As Integer
            Public intSIIRE As Integer
            Public intSIRTAX As Integer
            Public intSIZENO As Integer
            Public intSKUBN As Integer
            Public intTAXKUBN As Integer
            Public intZKOSIN As Integer
            Public lngJAN As Long
            Public lngTANTO As Long
            Public strBUMONNM As String
            Public strCOLONAME As String
            Public strHINBAN As String
            Public strHINKUBNNM As String
            Public strKISETUNM As String
            Public strMEMO As String
            Public strNAME As String
            Public strSIZENAME As String
        End Structure
        Public Function FncIdotz_Insert_Syori() As Boolean
            ' mudtKey の伝票を IDOTZT へ、明細 mudtM(1～) とセット構成 mudtMB(1～) を IDOTZM へ１トランザクションで書く。
            ' 伝票NO が 0 なら会社・店舗の最大＋1 を採り、書けたら mudtKey.intDENP へ返す。明細が無ければ何も書かない
            If mintM_udt_Max < 1 Then Return True
            Dim intDENP As Integer = mudtKey.intDENP
            If Not StubDB.InTransaction(mcnnMate, mobjcommDB, "FncIdotz_Insert_Syori", _
                Sub()
                    If intDENP = 0 Then
                        intDENP = CInt(StubDB.Fill(mcnnMate, "select coalesce(max(DENP), 0) + 1 from IDOTZT where KAISYA = :KAISYA and TENPO = :TENPO", mudtKey).Rows(0)(0))
                    End If
                    Dim dicKey As New Dictionary(Of String, Object) From {{"KAISYA", mudtKey.intKAISYA}, {"TENPO", mudtKey.intTENPO}, {"DENP", intDENP}}
                    StubDB.Insert(mcnnMate, "IDOTZT", mudtKey, New Dictionary(Of String, Object)(dicKey) From {{"TANTO", mlngTANTO}, {"TNMTNO", mintTNMTNO}, {"PGMID", mstrPGMID}})
                    StubDB.InsertRows(mcnnMate, "IDOTZM", mudtM, mintM_udt_Max, dicKey)
                    StubDB.InsertRows(mcnnMate, "IDOTZM", mudtMB, mintMB_udt_Max, dicKey)
                End Sub) Then Return False
            mudtKey.intDENP = intDENP
            Return True
        End Function
    End Class
End Namespace
