''' <summary>
''' Accumulates one slip's worth of detail rows in module-level lists and then writes them together
''' through gobjIDOTZ. fncAdd廃棄明細 is called once per input row: it fills the shared header key,
''' builds a detail row from the split fields and the product record, and, for a set product, calls
''' fncAdd廃棄バラ to add one component row per set-master entry. fnc廃棄_1伝票_Insert then copies the lists
''' into 1-based arrays, inserts with up to three attempts, flags the source records on success and
''' always ends by calling subClear廃棄. The lists therefore hold state only between one insert and
''' the next.
''' </summary>
Module mod廃棄
    ''' <summary>
    ''' Header key shared by every row of the slip; each call to fncAdd廃棄明細 overwrites it, so only
    ''' the values from the most recent row reach the insert.
    ''' </summary>
    Private mudtKey As clsIDOT.ClsIDOT.Data_Key
    ''' <summary>
    ''' Detail rows in the order added; zero-quantity rows are never stored here.
    ''' </summary>
    Private mlstM As New List(Of clsIDOT.ClsIDOT.Data_M)
    ''' <summary>
    ''' Component rows expanded from set products; each carries its parent's intLine.
    ''' </summary>
    Private mlstBara As New List(Of clsIDOT.ClsIDOT.Data_M)
    ''' <summary>
    ''' Input record numbers (glngNowRecNum) of accepted rows, including zero-quantity ones, which
    ''' are passed to fncReWriteFlg_C after a successful insert.
    ''' </summary>
    Private mlstRecNum As New List(Of Long)

    ''' <summary>
    ''' Returns 0 for a normal row, the component count (positive) when a set was expanded, or the
    ''' non-positive result of fncAdd廃棄バラ when the set lookup failed; a negative result drops the
    ''' row unless gblnErrOK is set.
    ''' </summary>
    Public Function fncAdd廃棄明細(ByVal strRowData() As String, ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data, ByVal int行番号 As Integer, ByVal intErrField As Integer) As Integer
        Dim udtM As New clsIDOT.ClsIDOT.Data_M
        Dim intRetCod As Integer = 0
        Dim intKubun As Integer = 11
        Dim intF As Integer = 1
        Dim intS As Integer = 1
        Dim intZ As Integer = 0
        Dim int納品日 As Integer = 0
        Dim intErrCod As Integer = 0
        Dim decGENKA, deckingaku As Decimal

        decGENKA = CDec(strRowData(HtFldNum.原価))     ' 11:原価
        deckingaku = CDec(strRowData(HtFldNum.売価))   ' 12:売価
        mudtKey.intKAISYA = gintIni会社
        mudtKey.intS_DATE = gintPC処理日
        mudtKey.intTENPO = CInt(strRowData(HtFldNum.店番))
        mudtKey.intATEN = CInt(strRowData(HtFldNum.店番))
        mudtKey.intKUBN = intKubun
        ' Prefixes "20" to the date field before converting, so a six-digit field becomes an
        ' eight-digit number.
        mudtKey.intDDATE = CInt("20" & strRowData(HtFldNum.日付))   ' 6:納品日
        mudtKey.intDENP = 0
        gobjIDOTZ.mlngTANTO = CLng(strRowData(HtFldNum.担当))
        ' Line numbers are 1-based and count only stored rows, because zero-quantity rows never
        ' enter mlstM.
        udtM.intLine = mlstM.Count + 1
        udtM.intMKUBN = udtSYOHN.mintSETKUB   ' ｾｯﾄ区分を個別商品のまま設定。(本当は親商品区分を設定)
        udtM.intGYO = int行番号
        udtM.intBGYO = 0
        udtM.lngTANTO = CLng(strRowData(HtFldNum.担当))
        udtM.intSIIRE = udtSYOHN.mintSIIRE
        udtM.intMAKER = udtSYOHN.mintMAKER
        udtM.intBUMON = udtSYOHN.mintBUMON
        udtM.intABUMON = udtSYOHN.mintBUMON
        udtM.lngJAN = udtSYOHN.mlngCD
        udtM.intITAK = udtSYOHN.mintITAK
        udtM.intTAXKUBN = udtSYOHN.mintSIRTAX
        udtM.decKOSU = CDec(strRowData(HtFldNum.数量))              ' 5:確定数

        ' Master unit prices are the defaults; the blocks below replace them only when the input
        ' price is positive, so a zero or negative field keeps the master price.
        udtM.decDKIN = udtSYOHN.mdecDKIN
        udtM.decDKINS = udtSYOHN.mdecDKINS
        udtM.decUKIN = udtSYOHN.mdecUKIN
        udtM.decUKINS = udtSYOHN.mdecUKINS

        If 0 < decGENKA Then
            ' For a non-taxable item the tax-included price equals the base price; otherwise it is
            ' derived with fncGet税込額 using the rounding setting and department.
            If udtM.intTAXKUBN = Byte_SIRTAX.非課税 Then
                udtM.decDKIN = decGENKA
                udtM.decDKINS = decGENKA
            Else
                udtM.decDKIN = decGENKA
                udtM.decDKINS = fncGet税込額(udtM.decDKIN, gint端数処理, udtM.intBUMON)
            End If
        End If
        If 0 < deckingaku Then
            If udtM.intTAXKUBN = Byte_SIRTAX.非課税 Then
                udtM.decUKIN = deckingaku
                udtM.decUKINS = deckingaku
            Else
                udtM.decUKIN = deckingaku
                udtM.decUKINS = fncGet税込額(udtM.decUKIN, gint端数処理, udtM.intBUMON)
            End If
        End If

        ' Totals are price times quantity rounded to 0 decimals, with separate modes for cost and
        ' selling price; for example, 120.5 × 3 = 361.5 gives 361 or 362 depending on
        ' gintRound移動_原価.
        udtM.decDKEI = fncRound(udtM.decDKIN * udtM.decKOSU, 0, gintRound移動_原価)
        udtM.decDKEIS = fncRound(udtM.decDKINS * udtM.decKOSU, 0, gintRound移動_原価)
        udtM.decUKEI = fncRound(udtM.decUKIN * udtM.decKOSU, 0, gintRound移動_売価)
        udtM.decUKEIS = fncRound(udtM.decUKINS * udtM.decKOSU, 0, gintRound移動_売価)

        udtM.intFRKUBN = intF
        udtM.intSKUBN = intS
        udtM.strMEMO = ""
        udtM.intZKOSIN = intZ
        udtM.intNDATE = int納品日

        udtM.strHINBAN = udtSYOHN.mstrHINBAN
        udtM.intCOLONO = udtSYOHN.mintCOLONO
        udtM.intSIZENO = udtSYOHN.mintSIZENO
        udtM.intKISETU = udtSYOHN.mintKISETU
        udtM.intKIKAKCD1 = udtSYOHN.mintKIKAKCD1
        udtM.intKIKAKCD2 = udtSYOHN.mintKIKAKCD2
        udtM.intKIKAKCD3 = udtSYOHN.mintKIKAKCD3
        udtM.intKIKAKCD4 = udtSYOHN.mintKIKAKCD4
        udtM.intKIKAKCD5 = udtSYOHN.mintKIKAKCD5
        udtM.intKIKAKCD6 = udtSYOHN.mintKIKAKCD6

        udtM.intHINKUBN1 = udtSYOHN.mintHINKUBN1
        udtM.intHINKUBN2 = udtSYOHN.mintHINKUBN2
        udtM.intGENKA = udtSYOHN.mintGENKA
        udtM.intPRES = udtSYOHN.mintPRES

        udtM.strNAME = udtSYOHN.mstrNM      '商品名称


        If gblnColorNameType = True Then
            udtM.strCOLONAME = udtSYOHN.mstrCOLOR
        Else
            udtM.strCOLONAME = fncGetNM_MyTable(gdtbCOLOR, udtSYOHN.mintCOLONO)
            udtM.strCOLONAME = fncTrimByteSize(udtM.strCOLONAME, 10)
        End If


        If gblnSizeNameType = True Then
            udtM.strSIZENAME = udtSYOHN.mstrSSIZE
        Else
            udtM.strSIZENAME = fncGetNM_MyTable(gdtbSIZE, gobjSYOHN.mudtSYOHN(0).mintSIZENO)
            udtM.strSIZENAME = fncTrimByteSize(udtM.strSIZENAME, 10)
        End If

        udtM.intSIRTAX = udtSYOHN.mintSIRTAX
        udtM.intJAN_Out_Flag = 0
        udtM.intJAN_In_Flag = 0
                                        ' ｴﾗｰ発生時は異常レコードにする。
        If intErrField = 0 And intErrCod = 0 Then
            udtM.intERR = TRADING_ERR._0_正常
        Else
            udtM.intERR = TRADING_ERR._999_項目誤り
        End If

        ' Only an error-free set product with nonzero quantity is expanded; components inherit
        ' their quantity from this row.
        If udtSYOHN.mintSETKUB = SET_KBN._1_SET品 And udtM.intERR = TRADING_ERR._0_正常 And udtM.decKOSU <> 0 Then
            intRetCod = fncAdd廃棄バラ(udtM, udtSYOHN)
            ' A result of 0 means the set master had no entries, so the row is kept and
            ' reclassified as a normal item instead of a set.
            If intRetCod = 0 Then
                udtM.intMKUBN = SET_KBN._0_通常
            End If
        End If

        ' The record number is kept even for a zero-quantity row, so that row is still flagged
        ' after a successful insert.
        If 0 <= intRetCod Or gblnErrOK Then
            If udtM.decKOSU <> 0 Then
                mlstM.Add(udtM)         ' M_Data配列へCopy
            End If
            mlstRecNum.Add(glngNowRecNum)
        End If
        Return intRetCod
    End Function

    ''' <summary>
    ''' Reads the set master for the parent product and appends one component row to mlstBara per
    ''' entry. Returns the entry count, the non-positive fncGetAll result when nothing is found, or
    ''' -1 if the Else branch stops the loop.
    ''' </summary>
    Private Function fncAdd廃棄バラ(ByVal udtM As clsIDOT.ClsIDOT.Data_M, ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data) As Integer
        Dim intRow As Integer
        Dim intRowMax As Integer
        Dim udtMB As New clsIDOT.ClsIDOT.Data_M
        Dim blnRet As Boolean
        Dim blnMasterNoCheck As Boolean = True

        intRow = 0

        ' 該当ｾｯﾄ商品を読み込む
        With gobjSETMF
            .mintKaisya = udtSYOHN.mintKAISYA
            .mintTenpo = udtSYOHN.mintTENPO
            .mlngCd = udtSYOHN.mlngCD
            ' With the store lock enabled, the set master is looked up under store 0 instead of
            ' the product's store.
            If gintSyohnTenpoLock = Byte_定数.gbyte有効 Then .mintTenpo = 0               ' 商品マスタの店舗ロックの処理
        End With
        intRowMax = gobjSETMF.fncGetAll()
        ' A zero or negative count is returned unchanged, so the caller can tell an empty set (0)
        ' from a lookup failure (negative).
        If intRowMax <= 0 Then Return intRowMax

        ' Set-master entries are read from index 1 through intRowMax.
        For intRow = 1 To intRowMax

            ' The product buffer is cleared and reloaded for each component, so every
            ' gobjSYOHN.mudtSYOHN(0) read below reflects the current component.
            gobjSYOHN.sub商品_Clear_All()
            With gobjSYOHN
                .mudtSYOHN(0).mintKAISYA = gintIni会社
                .mudtSYOHN(0).mintTENPO = udtSYOHN.mintTENPO
                .mudtSYOHN(0).mlngCD = gobjSETMF.mudtSETMF(intRow).mlngJAN ' 商品ﾏｽﾀ読込用ｺｰﾄﾞ設定

                blnRet = gobjSYOHN.fnc商品_get()        ' 商品ﾏｽﾀ 読込 .

                ' blnMasterNoCheck is True here, so a component row is built even when fnc商品_get
                ' returns False.
                If blnRet = True Or blnMasterNoCheck Then
                    ' Components share the parent's intLine and intGYO and are told apart by the
                    ' set-master row number in intBGYO.
                    udtMB.intLine = udtM.intLine
                    udtMB.intMKUBN = gobjSYOHN.mudtSYOHN(0).mintSETKUB '2008-25
                    udtMB.intGYO = udtM.intGYO
                    udtMB.intBGYO = gobjSETMF.mudtSETMF(intRow).mintGYO
                    udtMB.lngTANTO = udtM.lngTANTO
                    udtMB.intSIIRE = gobjSYOHN.mudtSYOHN(0).mintSIIRE
                    udtMB.intMAKER = gobjSYOHN.mudtSYOHN(0).mintMAKER
                    udtMB.intBUMON = gobjSYOHN.mudtSYOHN(0).mintBUMON
                    udtMB.intABUMON = udtSYOHN.mintBUMON
                    udtMB.lngJAN = gobjSETMF.mudtSETMF(intRow).mlngJAN
                    udtMB.intITAK = gobjSYOHN.mudtSYOHN(0).mintITAK
                    udtMB.intTAXKUBN = gobjSYOHN.mudtSYOHN(0).mintSIRTAX        ' 税区分

                    ' Component quantity is the per-set quantity times the parent quantity, e.g. 2
                    ' per set × 3 sets = 6.
                    udtMB.decKOSU = gobjSETMF.mudtSETMF(intRow).mdecKOSU * udtM.decKOSU ' 予定数の計算

                    ' Component prices come from the set master, not from the product master or
                    ' the input row.
                    udtMB.decDKIN = gobjSETMF.mudtSETMF(intRow).mdecDKIN     ' 単価
                    udtMB.decDKINS = gobjSETMF.mudtSETMF(intRow).mdecDKINS
                    udtMB.decUKIN = gobjSETMF.mudtSETMF(intRow).mdecUKIN
                    udtMB.decUKINS = gobjSETMF.mudtSETMF(intRow).mdecUKINS

                    udtMB.decDKEI = fncRound(udtMB.decDKIN * udtMB.decKOSU, 0, gintRound移動_原価)    ' 原価統計額
                    udtMB.decDKEIS = fncRound(udtMB.decDKINS * udtMB.decKOSU, 0, gintRound移動_原価)
                    udtMB.decUKEI = fncRound(udtMB.decUKIN * udtMB.decKOSU, 0, gintRound移動_売価)    ' 売価統計額
                    udtMB.decUKEIS = fncRound(udtMB.decUKINS * udtMB.decKOSU, 0, gintRound移動_売価)

                    udtMB.intFRKUBN = udtM.intFRKUBN
                    udtMB.intSKUBN = udtM.intSKUBN
                    udtMB.strMEMO = udtM.strMEMO
                    udtMB.intZKOSIN = udtM.intZKOSIN
                    udtMB.intNDATE = udtM.intNDATE

                    ' When the product's tax class is 省略, it is replaced by the department's tax
                    ' class; if the department read fails, 省略 stays.
                    If udtMB.intTAXKUBN = Byte_SIRTAX.省略 Then
                        ' u税区分に商品マスタ９（部門）を設定していた時はｾｯﾄ内部門になるので、
                        ' ３％対応部門or委託課金部門の時、８％へする為、部門マスタ内容で再上書

                        ' ※ｾｯﾄ内商品に2%:8%特別税率境目夜間部品などが組まれた時、
                        '   正しい税区分判別ができない可能性がある。

                        gobjBumon.mudtBUMON = New clsBUMON.mclsBUMON.Data(0) {}
                        gobjBumon.mudtBUMON(0).mintKAISYA = gintIni会社
                        gobjBumon.mudtBUMON(0).mintCD = udtMB.intBUMON
                        blnRet = gobjBumon.fnc部門_get()
                        If blnRet = True Then
                            udtMB.intTAXKUBN = gobjBumon.mudtBUMON(0).mintSIRTAX
                        End If
                    End If

                    udtMB.strHINBAN = gobjSYOHN.mudtSYOHN(0).mstrHINBAN
                    udtMB.intCOLONO = gobjSYOHN.mudtSYOHN(0).mintCOLONO
                    udtMB.intSIZENO = gobjSYOHN.mudtSYOHN(0).mintSIZENO
                    udtMB.intKISETU = gobjSYOHN.mudtSYOHN(0).mintKISETU
                    udtMB.intKIKAKCD1 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD1
                    udtMB.intKIKAKCD2 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD2
                    udtMB.intKIKAKCD3 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD3
                    udtMB.intKIKAKCD4 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD4
                    udtMB.intKIKAKCD5 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD5
                    udtMB.intKIKAKCD6 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD6

                    udtMB.intHINKUBN1 = gobjSYOHN.mudtSYOHN(0).mintHINKUBN1
                    udtMB.intHINKUBN2 = gobjSYOHN.mudtSYOHN(0).mintHINKUBN2
                    udtMB.intGENKA = gobjSYOHN.mudtSYOHN(0).mintGENKA
                    udtMB.intPRES = gobjSYOHN.mudtSYOHN(0).mintPRES

                    udtMB.strNAME = gobjSYOHN.mudtSYOHN(0).mstrNM       '商品名称

                    If gblnColorNameType = True Then
                        udtMB.strCOLONAME = gobjSYOHN.mudtSYOHN(0).mstrCOLOR
                    Else
                        udtMB.strCOLONAME = fncGetNM_MyTable(gdtbCOLOR, gobjSYOHN.mudtSYOHN(0).mintCOLONO)
                        udtMB.strCOLONAME = fncTrimByteSize(udtMB.strCOLONAME, 10)
                    End If

                    If gblnSizeNameType = True Then
                        udtMB.strSIZENAME = gobjSYOHN.mudtSYOHN(0).mstrSSIZE
                    Else
                        udtMB.strSIZENAME = fncGetNM_MyTable(gdtbSIZE, gobjSYOHN.mudtSYOHN(0).mintSIZENO)
                        udtMB.strSIZENAME = fncTrimByteSize(udtMB.strSIZENAME, 10)
                    End If

                    udtMB.intSIRTAX = gobjSYOHN.mudtSYOHN(0).mintSIRTAX
                    ' 部門名称及びﾒｰｶｰ名称を取得する。
                    With gobjBumon
                        .mintKaisya = gintIni会社
                        .mintCd = gobjSYOHN.mudtSYOHN(0).mintBUMON
                        ' Department and maker names fall back to a single space when the lookup
                        ' fails.
                        blnRet = .fncBumon_Check
                        If blnRet = True Then
                            udtMB.strBUMONNM = .mstrBumon_Name
                        Else
                            udtMB.strBUMONNM = Space(1)
                        End If
                    End With
                    udtMB.strKISETUNM = fncGetNM_MyTable(gdtb季節, udtMB.intKISETU)
                    With gobjMaker
                        .mintKaisya = gintIni会社
                        .mintCd = gobjSYOHN.mudtSYOHN(0).mintMAKER
                        blnRet = .fncMaker_Check
                        If blnRet = True Then
                            udtMB.strHINKUBNNM = .mstrMaker_Name
                        Else
                            udtMB.strHINKUBNNM = Space(1)
                        End If
                    End With
                    udtMB.intJAN_Out_Flag = 0
                    udtMB.intJAN_In_Flag = 0
                    mlstBara.Add(udtMB)         ' バラデータ配列へ追加
                Else
                    ' 商品マスタにデータが無いとき
                    intRowMax = -1
                    Exit For
                End If


            End With

        Next intRow

        Return intRowMax

    End Function

    ''' <summary>
    ''' Returns True when the insert succeeded on any of up to three attempts.
    ''' </summary>
    Public Function fnc廃棄_1伝票_Insert() As Boolean
        Dim i As Integer
        Dim blnRetCod As Boolean

        ' ReDim to Count creates Count+1 elements; index 0 is left unused and CopyTo starts at 1,
        ' so Max equals the row count (0 for an empty list).
        ReDim gobjIDOTZ.mudtM(mlstM.Count)
        ReDim gobjIDOTZ.mudtMB(mlstBara.Count)
        mlstM.CopyTo(gobjIDOTZ.mudtM, 1)
        mlstBara.CopyTo(gobjIDOTZ.mudtMB, 1)
        gobjIDOTZ.mudtKey = mudtKey
        With gobjIDOTZ
            .mintTNMTNO = gintIni端末
            .mintKaisya = gintIni会社
            .mstrPGMID = gstrPGMID
            .mintM_udt_Max = gobjIDOTZ.mudtM.Length - 1
            .mintMB_udt_Max = gobjIDOTZ.mudtMB.Length - 1
        End With
        ' Retries up to three times with a 5-second pause between attempts; Exit For always runs
        ' by the third pass, so i holds the number of attempts used for the log.
        For i = 1 To 3
            blnRetCod = gobjIDOTZ.FncIdotz_Insert_Syori()
            If blnRetCod = True Or i = 3 Then
                Exit For
            Else
                System.Threading.Thread.Sleep(5000)
            End If
        Next i

        ' On success the source records are flagged; on failure only the detail count is added to
        ' the failure total, without the component rows.
        If blnRetCod = True Then
            fncReWriteFlg_C(mlstRecNum)
        Else
            gint書込失敗件数 += gobjIDOTZ.mintM_udt_Max
        End If

        Write_Log("廃棄Insert", "廃棄Insert Ret=" & blnRetCod.ToString & _
                "  リトライ回数=" & i.ToString & _
                "  明細件数=" & gobjIDOTZ.mintM_udt_Max.ToString & _
                "  バラ件数=" & gobjIDOTZ.mintMB_udt_Max.ToString)
        ' The lists are cleared whatever the outcome, so failed rows are not carried into the next
        ' slip.
        subClear廃棄()
        Return blnRetCod
    End Function

    ''' <summary>
    ''' Linear scan of the detail rows only (not components); returns True on the first matching
    ''' code.
    ''' </summary>
    Private Function fncCheckSameJAN(ByVal lngJAN As Long) As Boolean
        Dim i As Integer
        For i = 0 To mlstM.Count - 1
            If lngJAN = mlstM(i).lngJAN Then Return True
        Next
        Return False
    End Function

    Public Sub subClear廃棄()
        If Not mlstM Is Nothing Then mlstM.Clear()
        If Not mlstBara Is Nothing Then mlstBara.Clear()
        If Not mlstRecNum Is Nothing Then mlstRecNum.Clear()
    End Sub
End Module
