' Builds one purchase slip in memory from parsed input rows and then writes it out in one insert.
' fncAdd仕入明細 is called once per row: it checks the supplier and department masters, works out
' tax-exclusive and tax-inclusive cost and selling amounts, and expands set items into component
' lines through fncAdd仕入バラ. It also adds normal lines into the running totals in gobjSITZ.mudtT
' through subAdd仕入合計. The module-level lists and gobjSITZ.mudtT hold this state across calls, so
' every row of one slip must be added before fnc仕入_1伝票_Insert is called. That insert then clears
' the totals and all three lists for the next slip.
Option Strict Off
Option Explicit On

Module mod仕入

    ''' <summary>
    ''' Slip key, overwritten by every added row, so the insert uses the values from the last row of
    ''' the slip.
    ''' </summary>
    Private mudtKey As clsSITZ.ClsSITZ.Data_Key
    'リストオブジェクト
    Private mlstM As New List(Of clsSITZ.ClsSITZ.Data_M)   '明細Listオブジェクト
    ''' <summary>
    ''' Component lines expanded from set items; each one carries the intLine of its parent detail
    ''' line.
    ''' </summary>
    Private mlstBara As New List(Of clsSITZ.ClsSITZ.Data_M)   '明細Listオブジェクト
    Private mlstT As New List(Of clsSITZ.ClsSITZ.Data_T)   '合計Listオブジェクト
    ''' <summary>
    ''' Source record numbers of the slip's rows; passed to fncReWriteFlg_C only after a successful
    ''' insert.
    ''' </summary>
    Private mlstRecNum As New List(Of Long)
    ''' <summary>
    ''' Returns 0 on success, or an error code while continuing when gblnErrOK is set; otherwise it
    ''' returns a negative code at once without storing anything. When errors are tolerated, the
    ''' line is still stored but marked with _999_項目誤り and left out of the totals.
    ''' </summary>
    Public Function fncAdd仕入明細(ByVal strRowData() As String, ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data _
                                 , ByVal intErrField As Integer) As Integer
        Dim strOutData As String = fncMake1Line(strRowData)

        Dim udtM As New clsSITZ.ClsSITZ.Data_M

        Dim i区分 As Integer = 1
        Dim i原価 As Decimal = CType(strRowData(HtFldNum.原価), Decimal)
        Dim i売価 As Decimal = CType(strRowData(HtFldNum.売価), Decimal)
        Dim i仕入先_仮 As Integer = 0
        Dim i相手先CD_仮 As Integer = 0
        Dim i消費税転嫁 As Integer = 0
        Dim i産直取引 As Integer = 0

        Dim intJ As Integer = 0
        Dim intRetCode As Integer = 0
        Dim blnRetCode As Boolean

        ' Input division "23" becomes 11; every other value becomes 1.
        If strRowData(HtFldNum.区分) = "23" Then i区分 = 11
        i相手先CD_仮 = CInt(strRowData(HtFldNum.帳合))
        i仕入先_仮 = CInt(strRowData(HtFldNum.仕入))

        ' The settlement partner (帳合) is checked only when it differs from the supplier: zero is
        ' an error, and any other value must exist in the supplier master.
        If i仕入先_仮 <> i相手先CD_仮 Then
            If i相手先CD_仮 = 0 Then
                If gblnErrOK Then
                    intRetCode = Integer_定数.gerr仕入先ＣＤエラー
                Else
                    Return -4
                End If
            Else
                gobjSIIRE.mudtSIIRE = New clsSIIRE.mclsSIIRE.Data(0) {}
                gobjSIIRE.mudtSIIRE(0).mintKAISYA = gintIni会社
                gobjSIIRE.mudtSIIRE(0).mintCD = i相手先CD_仮

                blnRetCode = gobjSIIRE.fnc仕入先_get()

                If blnRetCode = False Then
                    If gblnErrOK Then
                        intRetCode = Integer_定数.gerr仕入先ＣＤエラー
                    Else
                        Return -4
                    End If
                End If
            End If
        End If

        ' This lookup replaces the partner record in gobjSIIRE, so the later reads of SOUGAKU and
        ' HAHOU come from the supplier itself.
        gobjSIIRE.mudtSIIRE = New clsSIIRE.mclsSIIRE.Data(0) {}
        gobjSIIRE.mudtSIIRE(0).mintKAISYA = gintIni会社
        gobjSIIRE.mudtSIIRE(0).mintCD = i仕入先_仮

        blnRetCode = gobjSIIRE.fnc仕入先_get()

        If blnRetCode = False Then
            If gblnErrOK Then
                intRetCode = -12
            Else
                Return Integer_定数.gerr仕入先マスタ未登録
            End If
        Else
            i消費税転嫁 = gobjSIIRE.mudtSIIRE(0).mintTAXCOMP
            i産直取引 = gobjSIIRE.mudtSIIRE(0).mintTAXKUBN
        End If

        ' An omitted purchase tax class on the product is taken from its department master.
        If udtSYOHN.mintSIRTAX = Byte_SIRTAX.省略 Then
            gobjBumon.mudtBUMON = New clsBUMON.mclsBUMON.Data(0) {}
            gobjBumon.mudtBUMON(0).mintKAISYA = gintIni会社
            gobjBumon.mudtBUMON(0).mintCD = udtSYOHN.mintBUMON

            blnRetCode = gobjBumon.fnc部門_get()

            If blnRetCode = False Then
                If gblnErrOK Then
                    intRetCode = -13
                Else
                    Return Integer_定数.gerr部門マスタ未登録
                End If
            End If
            udtSYOHN.mintSIRTAX = gobjBumon.mudtBUMON(0).mintSIRTAX
        End If

        ' A supplier with SOUGAKU = 1 forces every taxable line to tax-included; non-taxable lines
        ' keep their class.
        If gobjSIIRE.mudtSIIRE(0).mintSOUGAKU = 1 And Not udtSYOHN.mintSIRTAX = Byte_SIRTAX.非課税 Then
            udtSYOHN.mintSIRTAX = Byte_SIRTAX.内税
        End If

        mudtKey.intS_DATE = gintPC処理日
        mudtKey.intTENPO = CInt(strRowData(HtFldNum.店番))
        mudtKey.intKUBN = i区分
        mudtKey.intSIIRE = i仕入先_仮
        ' The input date has no century, so "20" is prefixed to build an eight-digit date number.
        mudtKey.intDDATE = CInt("20" & strRowData(HtFldNum.日付))
        mudtKey.intDENP = CInt(strRowData(HtFldNum.汎用))
        mudtKey.intCYOUAI = i相手先CD_仮

        gobjSITZ.mlngTANTO = CLng(strRowData(HtFldNum.担当))

        ' Numbered from 1, which matches the 1-based arrays built by fnc仕入_1伝票_Insert.
        ' Zero-quantity lines are never stored, so the numbering stays contiguous.
        udtM.intLine = mlstM.Count + 1
        udtM.intMKUBN = udtSYOHN.mintSETKUB
        udtM.intBGYO = 0

        udtM.lngTANTO = gobjSITZ.mlngTANTO
        udtM.intMAKER = udtSYOHN.mintMAKER
        udtM.intBUMON = udtSYOHN.mintBUMON
        udtM.lngJAN = udtSYOHN.mlngCD
        udtM.intTOKUBAI = 0

        udtM.intHAHOU = gobjSIIRE.mudtSIIRE(0).mintHAHOU
        udtM.intITAK = udtSYOHN.mintITAK
        udtM.intTAXKUBN = udtSYOHN.mintSIRTAX
        udtM.decKOSU = CDec(strRowData(HtFldNum.数量))
        udtM.decDKIN = udtSYOHN.mdecDKIN
        udtM.decDKINS = udtSYOHN.mdecDKINS
        udtM.decUKIN = udtSYOHN.mdecUKIN
        udtM.decUKINS = udtSYOHN.mdecUKINS

        ' A positive input cost or price overrides the master amounts. It is read as tax-exclusive
        ' for 外税 and tax-inclusive for 内税, and the other form is derived from it. Zero or negative
        ' input keeps the product master values.
        If udtM.intTAXKUBN = Byte_SIRTAX.外税 Then
            If i原価 > 0 Then
                udtM.decDKIN = i原価
                udtM.decDKINS = fncGet税込額(udtM.decDKIN, gint端数処理, udtM.intBUMON)
            End If
            If i売価 > 0 Then
                udtM.decUKIN = i売価
                udtM.decUKINS = fncGet税込額(udtM.decUKIN, gint端数処理, udtM.intBUMON)
            End If
        ElseIf udtM.intTAXKUBN = Byte_SIRTAX.内税 Then
            If i原価 > 0 Then
                udtM.decDKINS = i原価
                udtM.decDKIN = fncGet税抜額(udtM.decDKINS, gint端数処理, udtM.intBUMON)
            End If
            If i売価 > 0 Then
                udtM.decUKINS = i売価
                udtM.decUKIN = fncGet税抜額(udtM.decUKINS, gint端数処理, udtM.intBUMON)
            End If
        ElseIf udtM.intTAXKUBN = Byte_SIRTAX.非課税 Then
            If i原価 > 0 Then
                udtM.decDKINS = i原価
                udtM.decDKIN = i原価
            End If
            If i売価 > 0 Then
                udtM.decUKINS = i売価
                udtM.decUKIN = i売価
            End If
        End If

        ' Extended amounts are unit price times quantity, rounded by fncRound with 0 and the cost
        ' or selling rounding setting. For example, a unit cost of 98.5 with quantity 3 gives
        ' 295.5 before rounding.
        udtM.decDKEI = fncRound(udtM.decDKIN * udtM.decKOSU, 0, gintRound仕入_原価)
        udtM.decDKEIS = fncRound(udtM.decDKINS * udtM.decKOSU, 0, gintRound仕入_原価)
        udtM.decUKEI = fncRound(udtM.decUKIN * udtM.decKOSU, 0, gintRound仕入_売価)
        udtM.decUKEIS = fncRound(udtM.decUKINS * udtM.decKOSU, 0, gintRound仕入_売価)

        udtM.intZKOSIN = 0

        ' The N fields are the amounts written out: the tax-inclusive set for 内税, the
        ' tax-exclusive set otherwise.
        If udtM.intTAXKUBN = Byte_SIRTAX.内税 Then
            '税込額で出力する
            udtM.decDKINN = udtM.decDKINS
            udtM.decUKINN = udtM.decUKINS
            udtM.decDKEIN = udtM.decDKEIS
            udtM.decUKEIN = udtM.decUKEIS
        Else
            '以外の場合は税抜額で出力する
            udtM.decDKINN = udtM.decDKIN
            udtM.decUKINN = udtM.decUKIN
            udtM.decDKEIN = udtM.decDKEI
            udtM.decUKEIN = udtM.decUKEI
        End If

        udtM.intchkDelete = TRADING_ZUN._0_通常
        ' A line is normal only if the caller reported no field error and no master check above
        ' failed.
        If intErrField = 0 And intRetCode = 0 Then
            udtM.intERR = TRADING_ERR._0_正常
        Else
            udtM.intERR = TRADING_ERR._999_項目誤り
        End If

        ' Only a valid set item with nonzero quantity is expanded. If fncAdd仕入バラ reports zero
        ' components, the line is downgraded to a normal item.
        If udtSYOHN.mintSETKUB = SET_KBN._1_SET品 AndAlso udtM.intERR = TRADING_ERR._0_正常 AndAlso udtM.decKOSU <> 0 Then
            intJ = fncAdd仕入バラ(udtM, udtSYOHN)

            If intJ < 0 Then
                udtM.intERR = TRADING_ERR._999_項目誤り
                intRetCode = -11
            End If

            If intJ = 0 Then
                udtM.intMKUBN = SET_KBN._0_通常
            End If
        End If

        ' intJ stays 0 for non-set items, so they always pass. A failed expansion is stored only
        ' when errors are tolerated.
        If 0 <= intJ Or gblnErrOK Then
            If udtM.decKOSU <> 0 Then
                mlstM.Add(udtM)
            End If
            ' The record number is kept even for zero-quantity rows, so their source flag is also
            ' rewritten after the insert.
            mlstRecNum.Add(glngNowRecNum)
        End If

        ' Totals take only normal, nonzero lines; error lines are stored but not summed.
        If udtM.intERR = TRADING_ERR._0_正常 And udtM.decKOSU <> 0 Then
            subAdd仕入合計(udtM, udtSYOHN, i消費税転嫁, i産直取引)
        End If

        Return intRetCode
    End Function
    ''' <summary>
    ''' Returns the number of components from the set master, the non-positive result of fncGetAll
    ''' when there are none, or -1 if the loop is left early. Each component becomes a line in
    ''' mlstBara that is linked to the parent by intLine and numbered by intBGYO.
    ''' </summary>
    Private Function fncAdd仕入バラ(ByVal udtM As clsSITZ.ClsSITZ.Data_M, ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data) As Integer

        Dim blnErrOK As Boolean = True
        Dim blnRetCode As Boolean
        Dim udtMB As New clsSITZ.ClsSITZ.Data_M
        Dim i As Integer = 0
        Dim intSetCnt As Integer

        'セット品マスタ取得
        With gobjSETMF
            .mintKaisya = udtSYOHN.mintKAISYA
            .mintTenpo = udtSYOHN.mintTENPO
            .mlngCd = udtSYOHN.mlngCD
            ' When store lock is on, set definitions are looked up under store 0 instead of the
            ' product's store.
            If gintSyohnTenpoLock = Byte_定数.gbyte有効 Then .mintTenpo = 0
        End With

        intSetCnt = gobjSETMF.fncGetAll()

        If intSetCnt <= 0 Then
            Return intSetCnt
        End If

        ' mudtSETMF is read from index 1 to intSetCnt.
        For i = 1 To intSetCnt

            gobjSYOHN.sub商品_Clear_All()
            With gobjSYOHN
                With .mudtSYOHN(0)
                    .mintKAISYA = gintIni会社
                    .mintTENPO = udtSYOHN.mintTENPO
                    .mlngCD = gobjSETMF.mudtSETMF(i).mlngJAN
                End With
            End With

            blnRetCode = gobjSYOHN.fnc商品_get()

            If blnRetCode = True Or blnErrOK = True Then

                udtMB.intLine = udtM.intLine
                udtMB.intMKUBN = gobjSYOHN.mudtSYOHN(0).mintSETKUB
                udtMB.intBGYO = gobjSETMF.mudtSETMF(i).mintGYO

                udtMB.lngTANTO = udtM.lngTANTO
                udtMB.intMAKER = gobjSYOHN.mudtSYOHN(0).mintMAKER
                udtMB.intBUMON = gobjSYOHN.mudtSYOHN(0).mintBUMON
                udtMB.lngJAN = gobjSETMF.mudtSETMF(i).mlngJAN
                udtMB.intTOKUBAI = 0

                udtMB.intHAHOU = udtM.intHAHOU
                udtMB.intITAK = gobjSYOHN.mudtSYOHN(0).mintITAK
                udtMB.intTAXKUBN = gobjSYOHN.mudtSYOHN(0).mintSIRTAX
                ' Component quantity is the per-set quantity times the parent quantity: 2 per set
                ' and 3 sets gives 6.
                udtMB.decKOSU = gobjSETMF.mudtSETMF(i).mdecKOSU * udtM.decKOSU

                ' Component unit amounts come from the set master as they are; the input cost and
                ' price overrides apply only to the parent line.
                udtMB.decDKIN = gobjSETMF.mudtSETMF(i).mdecDKIN
                udtMB.decDKINS = gobjSETMF.mudtSETMF(i).mdecDKINS
                udtMB.decUKIN = gobjSETMF.mudtSETMF(i).mdecUKIN
                udtMB.decUKINS = gobjSETMF.mudtSETMF(i).mdecUKINS

                udtMB.decDKEI = fncRound(udtMB.decDKIN * udtMB.decKOSU, 0, gintRound仕入_原価)
                udtMB.decDKEIS = fncRound(udtMB.decDKINS * udtMB.decKOSU, 0, gintRound仕入_原価)
                udtMB.decUKEI = fncRound(udtMB.decUKIN * udtMB.decKOSU, 0, gintRound仕入_売価)
                udtMB.decUKEIS = fncRound(udtMB.decUKINS * udtMB.decKOSU, 0, gintRound仕入_売価)

                udtMB.intZKOSIN = 0

                ' Which amounts are output is chosen by the parent product's tax class, not by the
                ' component's own class set below.
                If udtSYOHN.mintSIRTAX = Byte_SIRTAX.内税 Then
                    '税込額で出力する
                    udtMB.decDKINN = udtMB.decDKINS
                    udtMB.decUKINN = udtMB.decUKINS
                    udtMB.decDKEIN = udtMB.decDKEIS
                    udtMB.decUKEIN = udtMB.decUKEIS
                Else
                    '以外の場合は税抜額で出力する
                    udtMB.decDKINN = udtMB.decDKIN
                    udtMB.decUKINN = udtMB.decUKIN
                    udtMB.decDKEIN = udtMB.decDKEI
                    udtMB.decUKEIN = udtMB.decUKEI
                End If

                udtMB.intchkDelete = TRADING_ZUN._0_通常

                ' An omitted tax class is filled from the department when that lookup succeeds;
                ' otherwise it stays omitted.
                If udtMB.intTAXKUBN = Byte_SIRTAX.省略 Then
                    gobjBumon.mudtBUMON = New clsBUMON.mclsBUMON.Data(0) {}
                    gobjBumon.mudtBUMON(0).mintKAISYA = gintIni会社
                    gobjBumon.mudtBUMON(0).mintCD = udtMB.intBUMON

                    If gobjBumon.fnc部門_get() Then
                        udtMB.intTAXKUBN = gobjBumon.mudtBUMON(0).mintSIRTAX
                    End If
                End If

                mlstBara.Add(udtMB)

            Else
                intSetCnt = -1

                Exit For

            End If
        Next

        Return intSetCnt

    End Function

    ''' <summary>
    ''' Must be called after all rows of one slip have been added. Returns the result of the last
    ''' insert attempt, and always clears the in-memory slip, whatever that result is.
    ''' </summary>
    Public Function fnc仕入_1伝票_Insert() As Boolean

        Dim blnRet As Boolean = False
        Dim intCount As Integer
        ' Arrays are sized Count + 1 and filled from index 1, so index 0 stays empty and each Max
        ' value equals the line count.
        gobjSITZ.mudtM = New clsSITZ.ClsSITZ.Data_M(mlstM.Count) {}
        gobjSITZ.mudtMB = New clsSITZ.ClsSITZ.Data_M(mlstBara.Count) {}
        mlstM.CopyTo(gobjSITZ.mudtM, 1)
        mlstBara.CopyTo(gobjSITZ.mudtMB, 1)

        gobjSITZ.mudtKey = mudtKey

        With gobjSITZ

            .mintTNMTNO = gintIni端末
            .mintKaisya = gintIni会社
            .mstrPGMID = gstrPGMID

            '添字番号をセット
            .mintM_udt_Max = gobjSITZ.mudtM.Length - 1
            .mintMB_udt_Max = gobjSITZ.mudtMB.Length - 1

        End With

        ' Up to three attempts, with a 5-second wait between attempts but none after the last.
        ' intCount holds the attempt number that ended the loop, and that number is logged.
        For intCount = 1 To 3
            blnRet = gobjSITZ.FncSITZ_Insert_Syori()

            If blnRet = True Or intCount = 3 Then
                'リトライオーバー時にループを抜ける
                Exit For
            End If

            System.Threading.Thread.Sleep(5000)
        Next

        ' On failure the number of detail lines is added to the failure count, and the source
        ' records are left unflagged.
        If blnRet = True Then
            fncReWriteFlg_C(mlstRecNum)
        Else
            gint書込失敗件数 += gobjSITZ.mintM_udt_Max
        End If

        Write_Log("仕入Insert", "仕入Insert Ret=" & blnRet.ToString & "  リトライ回数=" & intCount.ToString _
            & "  明細件数=" & gobjSITZ.mintM_udt_Max.ToString & "  バラ件数=" & gobjSITZ.mintMB_udt_Max.ToString)
        ' Both clears run after success and after failure alike, so a failed slip is not kept for
        ' another try.
        subClearT()
        subClear仕入()

        Return blnRet

    End Function
    ''' <summary>
    ''' Adds one normal detail line into the slip totals held in gobjSITZ.mudtT. Counts and extended
    ''' amounts are summed, and the cost and selling amounts go into the external-tax, internal-tax
    ''' or non-taxable bucket according to the product's tax class.
    ''' </summary>
    Public Sub subAdd仕入合計(ByVal udtM As clsSITZ.ClsSITZ.Data_M, ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data, _
                            ByVal intTAXCOMP As Integer, ByVal intTAXKUBN As Integer)
        Dim decKEI As Decimal
        decKEI = 0

        With gobjSITZ

            .mudtT.lngTANTO = udtM.lngTANTO
            .mudtT.decTKOSU = .mudtT.decTKOSU + udtM.decKOSU
            .mudtT.decTDKEI = .mudtT.decTDKEI + udtM.decDKEI
            .mudtT.decTDKEIS = .mudtT.decTDKEIS + udtM.decDKEIS
            .mudtT.decTDKEIN = .mudtT.decTDKEIN + udtM.decDKEIN
            .mudtT.decTUKEI = .mudtT.decTUKEI + udtM.decUKEI
            .mudtT.decTUKEIS = .mudtT.decTUKEIS + udtM.decUKEIS
            .mudtT.decTUKEIN = .mudtT.decTUKEIN + udtM.decUKEIN

            ' A tax class outside these three cases adds to the overall totals but to no bucket.
            Select Case udtSYOHN.mintSIRTAX

                Case Byte_SIRTAX.外税
                    .mudtT.decSZEI_TAISYO_D = .mudtT.decSZEI_TAISYO_D + udtM.decDKEI
                    .mudtT.decSZEI_TAISYO_U = .mudtT.decSZEI_TAISYO_U + udtM.decUKEI

                Case Byte_SIRTAX.内税

                    .mudtT.decUZEI_TAISYO_D = .mudtT.decUZEI_TAISYO_D + udtM.decDKEI
                    .mudtT.decUZEI_TAISYO_U = .mudtT.decUZEI_TAISYO_U + udtM.decUKEI

                Case Byte_SIRTAX.非課税

                    .mudtT.decHZEI_TAISYO_D = .mudtT.decHZEI_TAISYO_D + udtM.decDKEI
                    .mudtT.decHZEI_TAISYO_U = .mudtT.decHZEI_TAISYO_U + udtM.decUKEI

            End Select

            ' Tax is recomputed from the whole running external-tax cost base on each call, not
            ' summed line by line. For example, if fncGet税込額 gives 1100 for a base of 1000, TAXKIN
            ' becomes 100. The supplier's TAXCOMP value is passed where other calls pass the
            ' rounding setting.
            decKEI = fncGet税込額(.mudtT.decSZEI_TAISYO_D, intTAXCOMP, 0)

            .mudtT.decNEBIKI = 0
            .mudtT.decSORYO = 0

            ' Tax is kept only when the supplier's TAXKUBN is 1; any other value sets it to zero.
            If intTAXKUBN = 1 Then

                .mudtT.decTAXKIN = decKEI - .mudtT.decSZEI_TAISYO_D

            Else

                .mudtT.decTAXKIN = 0

            End If

            .mudtT.intITAK = udtM.intITAK
            .mudtT.decSKEI = 0
            .mudtT.lngTEGATA = 0
            .mudtT.intTEDATE = 0
            .mudtT.decTESURYO = 0
            .mudtT.lngZAN = 0
            .mudtT.strMEMO = ""

        End With

    End Sub
    ''' <summary>
    ''' Resets every slip total so the next slip starts summing from zero; fnc仕入_1伝票_Insert calls it
    ''' after each insert.
    ''' </summary>
    Public Sub subClearT()

        With gobjSITZ
            .mudtT.intGYO = 0
            .mudtT.lngTANTO = 0
            .mudtT.decTKOSU = 0
            .mudtT.decTDKEI = 0
            .mudtT.decTDKEIS = 0
            .mudtT.decTDKEIN = 0
            .mudtT.decTUKEI = 0
            .mudtT.decTUKEIS = 0
            .mudtT.decTUKEIN = 0

            .mudtT.decSZEI_TAISYO_D = 0
            .mudtT.decSZEI_TAISYO_U = 0
            .mudtT.decUZEI_TAISYO_D = 0
            .mudtT.decUZEI_TAISYO_U = 0
            .mudtT.decHZEI_TAISYO_D = 0
            .mudtT.decHZEI_TAISYO_U = 0

            .mudtT.decNEBIKI = 0
            .mudtT.decSORYO = 0
            .mudtT.decTAXKIN = 0
            .mudtT.intITAK = 0
            .mudtT.decSKEI = 0
            .mudtT.lngTEGATA = 0
            .mudtT.intTEDATE = 0
            .mudtT.decTESURYO = 0
            .mudtT.lngZAN = 0
            .mudtT.strMEMO = " "
        End With

    End Sub
    ''' <summary>
    ''' Empties the detail, component and record-number lists. mudtKey is not reset here; the next
    ''' added row overwrites it.
    ''' </summary>
    Public Sub subClear仕入()

        If Not mlstM Is Nothing Then
            mlstM.Clear()
        End If

        If Not mlstBara Is Nothing Then
            mlstBara.Clear()
        End If

        If Not mlstRecNum Is Nothing Then
            mlstRecNum.Clear()
        End If

    End Sub
End Module
