' Builds one return slip in module-level lists, one input row at a time, and then writes it as a
' unit. fncAdd返品明細 is called for each row. It checks the supplier, account and department codes
' against their masters, prices the line, expands set items into component lines through
' fncAdd返品バラ, and queues the line and its record number. fnc返品_1伝票_Insert copies the queued lines
' into gobjSITZ, inserts them with retries, flags the source records on success, and empties the
' lists through subClear返品. All add calls for one slip must therefore come before its single
' insert call.
Imports Microsoft.VisualBasic
Imports System
Imports System.Math
Imports System.Runtime.InteropServices

Module mod返品
    ''' <summary>
    ''' Slip key shared by every line of the current slip; each added row overwrites it, so the key
    ''' of the last row added is the one inserted.
    ''' </summary>
    Private mudtKey As clsSITZ.ClsSITZ.Data_Key
    ''' <summary>
    ''' Detail lines in the order they were added; each line's intLine equals its position counted
    ''' from 1.
    ''' </summary>
    Private mlstM As New List(Of clsSITZ.ClsSITZ.Data_M)
    ''' <summary>
    ''' Component lines of set items; each one carries the intLine of its parent detail line.
    ''' </summary>
    Private mlstBara As New List(Of clsSITZ.ClsSITZ.Data_M)
    Private mlstT As New List(Of clsSITZ.ClsSITZ.Data_T)
    ''' <summary>
    ''' Record numbers of the rows accepted into this slip, including zero-quantity rows that add no
    ''' detail line; they are passed to fncReWriteFlg_C after a successful insert.
    ''' </summary>
    Private mlstRecNum As New List(Of Long)

    ''' <summary>
    ''' Returns 0 for a clean line, or a negative code. The -4, -11, -12, -13 and master-missing
    ''' codes either come back at once or, when gblnErrOK is set, are kept in intBaraReturn while
    ''' the line is still queued, marked as an error.
    ''' </summary>
    Public Function fncAdd返品明細(ByVal strRowData() As String, _
    ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data, _
    ByVal intErrField As Integer _
    ) As Integer
        Dim udtM As New clsSITZ.ClsSITZ.Data_M
        Dim munClaimKingaku As Decimal
        Dim munUketoriKingaku As Decimal
        Dim mintSetKbnNum As Integer = 0
        ' The purchase division defaults to 2, and becomes 12 only when the row's division field
        ' is exactly "53".
        Dim mintSiiireKbn As Integer = 2
        Dim mintSiireSu As Integer = 0
        Dim mintCyouai As Integer = 0
        Dim mintSiiireTaxComp As Integer = 0
        Dim mintSiiireTaxKbn As Integer = 0
        Dim intBaraReturn As Integer = 0
        Dim intRet As Integer = 0
        Dim blnResult As Boolean

        '単価情報を取得
        munClaimKingaku = CDec(strRowData(HtFldNum.原価))
        munUketoriKingaku = CDec(strRowData(HtFldNum.売価))

        If strRowData(HtFldNum.区分) = "53" Then
            mintSiiireKbn = 12
        End If

        '帳合先コードの設定
        mintCyouai = CInt(strRowData(HtFldNum.帳合))

        '仕入先コードの設定
        mintSiireSu = CInt(strRowData(HtFldNum.仕入))

        '帳合先の存在チェック
        If mintSiireSu <> mintCyouai Then
            ' When the account code differs from the supplier code, it must be non-zero and
            ' present in the supplier master.
            If mintCyouai = 0 Then
                If gblnErrOK Then
                    intBaraReturn = Integer_定数.gerr仕入先ＣＤエラー
                Else
                    Return -4
                End If
            Else
                ' Each lookup replaces gobjSiire.mudtSIIRE with a new one-element array that holds
                ' only the company and code keys.
                gobjSiire.mudtSIIRE = _
                        New clsSIIRE.mclsSIIRE.Data(0) {}
                gobjSiire.mudtSIIRE(0).mintKAISYA = gintIni会社
                gobjSiire.mudtSIIRE(0).mintCD = mintCyouai

                blnResult = gobjSiire.fnc仕入先_get
                If blnResult = False Then
                    If gblnErrOK Then
                        intBaraReturn = Integer_定数.gerr仕入先ＣＤエラー
                    Else
                        Return -4
                    End If
                End If
            End If
        End If

        '仕入先の存在チェック
        '登録
        gobjSiire.mudtSIIRE = _
                New clsSIIRE.mclsSIIRE.Data(0) {}
        gobjSiire.mudtSIIRE(0).mintKAISYA = gintIni会社
        gobjSiire.mudtSIIRE(0).mintCD = mintSiireSu

        ' This lookup runs after the account lookup and replaces its result. The later reads of
        ' mintSOUGAKU and mintHAHOU therefore come from the supplier's record, not the account's.
        blnResult = gobjSiire.fnc仕入先_get
        If blnResult = False Then
            If gblnErrOK Then
                intBaraReturn = -12
            Else
                Return Integer_定数.gerr仕入先マスタ未登録
            End If
        Else
            mintSiiireTaxComp = gobjSiire.mudtSIIRE(0).mintTAXCOMP
            mintSiiireTaxKbn = gobjSiire.mudtSIIRE(0).mintTAXKUBN
        End If

        ' A product whose purchase tax class is 省略 takes its class from its department.
        If udtSYOHN.mintSIRTAX = Byte_SIRTAX.省略 Then
            '登録
            gobjBumon.mudtBUMON = _
                New clsBUMON.mclsBUMON.Data(0) {}
            gobjBumon.mudtBUMON(0).mintKAISYA = gintIni会社
            gobjBumon.mudtBUMON(0).mintCD = udtSYOHN.mintBUMON

            blnResult = gobjBumon.fnc部門_get
            If blnResult = False Then
                If gblnErrOK Then
                    intBaraReturn = -13
                Else
                    Return Integer_定数.gerr部門マスタ未登録
                End If
            End If
            udtSYOHN.mintSIRTAX = gobjBumon.mudtBUMON(0).mintSIRTAX
        End If
        ' When the supplier's mintSOUGAKU is 1, every taxable line is forced to 内税; 非課税 lines are
        ' left as they are.
        If gobjSiire.mudtSIIRE(0).mintSOUGAKU = 1 _
       And udtSYOHN.mintSIRTAX <> Byte_SIRTAX.非課税 Then
            udtSYOHN.mintSIRTAX = Byte_SIRTAX.内税
        End If

        '_____________データの設定_____________

        '-----　キー情報の設定　-----
        mudtKey.intS_DATE = gintPC処理日
        mudtKey.intTENPO = strRowData(HtFldNum.店番)
        mudtKey.intKUBN = mintSiiireKbn
        mudtKey.intSIIRE = mintSiireSu
        ' The row date is prefixed with "20", so a row value of 123456 becomes the integer
        ' 20123456.
        mudtKey.intDDATE = CInt("20" & strRowData(HtFldNum.日付))
        mudtKey.intDENP = strRowData(HtFldNum.汎用)
        mudtKey.intCYOUAI = mintCyouai

        '-----　明細情報の設定　-----
        gobjSITZ.mlngTANTO = CLng(strRowData(HtFldNum.担当))

        ' Numbered from 1, matching the 1-based arrays built in fnc返品_1伝票_Insert.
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
        ' Prices start from the product master. A row price replaces them only when it is above
        ' zero, so a zero or negative row price keeps the master price. Under 外税 the row price is
        ' tax-exclusive and the inclusive price is derived. Under 内税 it is tax-inclusive and the
        ' exclusive price is derived. Under 非課税 both prices are equal.
        If udtM.intTAXKUBN = Byte_SIRTAX.外税 Then
            If 0 < munClaimKingaku Then
                udtM.decDKIN = munClaimKingaku
                udtM.decDKINS = modMT0103MyTool.fncGet税込額(udtM.decDKIN, gint端数処理, udtM.intBUMON)
            End If
            If 0 < munUketoriKingaku Then
                udtM.decUKIN = munUketoriKingaku
                udtM.decUKINS = modMT0103MyTool.fncGet税込額(udtM.decUKIN, gint端数処理, udtM.intBUMON)
            End If
        ElseIf udtM.intTAXKUBN = Byte_SIRTAX.内税 Then
            If 0 < munClaimKingaku Then
                udtM.decDKINS = munClaimKingaku
                udtM.decDKIN = modMT0103MyTool.fncGet税抜額(udtM.decDKINS, gint端数処理, udtM.intBUMON)
            End If
            If 0 < munUketoriKingaku Then
                udtM.decUKINS = munUketoriKingaku
                udtM.decUKIN = modMT0103MyTool.fncGet税抜額(udtM.decUKINS, gint端数処理, udtM.intBUMON)
            End If
        ElseIf udtM.intTAXKUBN = Byte_SIRTAX.非課税 Then
            If 0 < munClaimKingaku Then
                udtM.decDKINS = munClaimKingaku
                udtM.decDKIN = munClaimKingaku
            End If
            If 0 < munUketoriKingaku Then
                udtM.decUKINS = munUketoriKingaku
                udtM.decUKIN = munUketoriKingaku
            End If
        End If




        ' Line amounts are unit price times quantity, rounded to whole units with the configured
        ' mode. For example, 98.5 × 3 = 295.5 becomes 295 or 296 depending on gintRound仕入_原価.
        udtM.decDKEI = modMT0103MyTool.fncRound(udtM.decDKIN * udtM.decKOSU, 0, gintRound仕入_原価)
        udtM.decDKEIS = modMT0103MyTool.fncRound(udtM.decDKINS * udtM.decKOSU, 0, gintRound仕入_原価)

        udtM.decUKEI = modMT0103MyTool.fncRound(udtM.decUKIN * udtM.decKOSU, 0, gintRound仕入_売価)
        udtM.decUKEIS = modMT0103MyTool.fncRound(udtM.decUKINS * udtM.decKOSU, 0, gintRound仕入_売価)

        udtM.intZKOSIN = 0

        ' The N amounts hold the tax-inclusive figures for 内税 lines and the tax-exclusive figures
        ' for all other classes.
        If udtM.intTAXKUBN = Byte_SIRTAX.内税 Then
            udtM.decDKINN = udtM.decDKINS
            udtM.decUKINN = udtM.decUKINS
            udtM.decDKEIN = udtM.decDKEIS
            udtM.decUKEIN = udtM.decUKEIS
        Else
            udtM.decDKINN = udtM.decDKIN
            udtM.decUKINN = udtM.decUKIN
            udtM.decDKEIN = udtM.decDKEI
            udtM.decUKEIN = udtM.decUKEI
        End If

        udtM.intchkDelete = TRADING_ZUN._0_通常

        'クリア
        If intErrField = 0 And intBaraReturn = 0 Then
            udtM.intERR = TRADING_ERR._0_正常
        Else
            udtM.intERR = TRADING_ERR._999_項目誤り
        End If

        'セット区分　＜　数量がゼロの場合は、ヘッダー生成のみ
        If udtSYOHN.mintSETKUB = SET_KBN._1_SET品 _
        AndAlso udtM.intERR = TRADING_ERR._0_正常 _
        AndAlso udtM.decKOSU <> 0 Then
            ' A positive result is the number of components added. 0 means no set definition was
            ' found, so the line is stored as an ordinary item. A negative result marks the line
            ' as an error.
            intRet = fncAdd返品バラ(udtM, udtSYOHN)
            If intRet < 0 Then
                udtM.intERR = TRADING_ERR._999_項目誤り
                intBaraReturn = -11
            End If

            If intRet = 0 Then
                udtM.intMKUBN = SET_KBN._0_通常
            End If
        End If
        ' Without gblnErrOK, a line whose set expansion failed is dropped entirely, record number
        ' included. A zero-quantity row adds no detail line but still records its record number.
        If intRet >= 0 Or gblnErrOK = True Then
            If udtM.decKOSU <> 0 Then
                mlstM.Add(udtM)
            End If
            mlstRecNum.Add(glngNowRecNum)
        End If

        ' Only normal lines with a non-zero quantity count toward the supplier totals.
        If udtM.intERR = TRADING_ERR._0_正常 _
        And udtM.decKOSU <> 0 Then
            Call subAdd仕入合計(udtM, udtSYOHN, mintSiiireTaxComp, mintSiiireTaxKbn)
        End If

        Return intBaraReturn

    End Function

    ''' <summary>
    ''' Reads the set master for the parent product and appends one component line per entry to
    ''' mlstBara. Returns the component count, or fncGetAll's non-positive result unchanged.
    ''' </summary>
    Private Function fncAdd返品バラ(ByVal udtM As clsSITZ.ClsSITZ.Data_M, _
                                ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data _
                                ) As Integer

        Dim blnAddAlways As Boolean = True

        Dim intRet As Integer = 0
        Dim intLoop As Integer = 0

        Dim udtSetM As New clsSITZ.ClsSITZ.Data_M

        Dim blnResult As Boolean


        With gobjSETMF
            .mintKaisya = udtSYOHN.mintKAISYA
            .mintTenpo = udtSYOHN.mintTENPO
            .mlngCd = udtSYOHN.mlngCD
            ' When the product store lock is enabled, set definitions are looked up under store 0
            ' instead of the product's store.
            If gintSyohnTenpoLock = Byte_定数.gbyte有効 Then
                .mintTenpo = 0
            End If
        End With

        intRet = gobjSETMF.fncGetAll()
        If intRet <= 0 Then
            Return intRet
        End If
        '_____________バラ明細__________________

        For intLoop = 1 To intRet

            '商品の読込み
            gobjSYOHN.sub商品_Clear_All()
            With gobjSYOHN
                .mudtSYOHN(0).mintKAISYA = gintIni会社
                .mudtSYOHN(0).mintTENPO = udtSYOHN.mintTENPO
                .mudtSYOHN(0).mlngCD = gobjSETMF.mudtSETMF(intLoop).mlngJAN
            End With

            blnResult = gobjSYOHN.fnc商品_get()

            ' blnAddAlways is True, so each component is added whether or not its product lookup
            ' succeeded; the Exit For branch is not reached.
            If blnResult = True Or blnAddAlways = True Then
                udtSetM.intLine = udtM.intLine
                udtSetM.intMKUBN = gobjSYOHN.mudtSYOHN(0).mintSETKUB
                udtSetM.intBGYO = gobjSETMF.mudtSETMF(intLoop).mintGYO
                udtSetM.lngTANTO = udtM.lngTANTO
                udtSetM.intMAKER = gobjSYOHN.mudtSYOHN(0).mintMAKER
                udtSetM.intBUMON = gobjSYOHN.mudtSYOHN(0).mintBUMON
                udtSetM.lngJAN = gobjSETMF.mudtSETMF(intLoop).mlngJAN
                udtSetM.intTOKUBAI = 0
                udtSetM.intHAHOU = udtM.intHAHOU
                udtSetM.intITAK = gobjSYOHN.mudtSYOHN(0).mintITAK
                udtSetM.intTAXKUBN = gobjSYOHN.mudtSYOHN(0).mintSIRTAX
                ' Component quantity is the per-set quantity times the returned set count; for
                ' example, 2 per set with 3 sets returned gives 6.
                udtSetM.decKOSU = gobjSETMF.mudtSETMF(intLoop).mdecKOSU * udtM.decKOSU
                ' Component unit prices come from the set master entry, not from the component's
                ' product record.
                udtSetM.decDKIN = gobjSETMF.mudtSETMF(intLoop).mdecDKIN
                udtSetM.decDKINS = gobjSETMF.mudtSETMF(intLoop).mdecDKINS
                udtSetM.decUKIN = gobjSETMF.mudtSETMF(intLoop).mdecUKIN
                udtSetM.decUKINS = gobjSETMF.mudtSETMF(intLoop).mdecUKINS

                udtSetM.decDKEI = modMT0103MyTool.fncRound(udtSetM.decDKIN * udtSetM.decKOSU, 0, gintRound仕入_原価)
                udtSetM.decDKEIS = modMT0103MyTool.fncRound(udtSetM.decDKINS * udtSetM.decKOSU, 0, gintRound仕入_原価)
                udtSetM.decUKEI = modMT0103MyTool.fncRound(udtSetM.decUKIN * udtSetM.decKOSU, 0, gintRound仕入_売価)
                udtSetM.decUKEIS = modMT0103MyTool.fncRound(udtSetM.decUKINS * udtSetM.decKOSU, 0, gintRound仕入_売価)
                udtSetM.intZKOSIN = 0

                ' The N amounts follow the parent product's tax class: tax-exclusive under 外税,
                ' tax-inclusive for every other class.
                If udtSYOHN.mintSIRTAX = Byte_SIRTAX.外税 Then
                    udtSetM.decDKINN = udtSetM.decDKIN
                    udtSetM.decUKINN = udtSetM.decUKIN
                    udtSetM.decDKEIN = udtSetM.decDKEI
                    udtSetM.decUKEIN = udtSetM.decUKEI
                Else
                    udtSetM.decDKINN = udtSetM.decDKINS
                    udtSetM.decUKINN = udtSetM.decUKINS
                    udtSetM.decDKEIN = udtSetM.decDKEIS
                    udtSetM.decUKEIN = udtSetM.decUKEIS
                End If

                udtSetM.intchkDelete = TRADING_ZUN._0_通常

                ' A 省略 component takes its department's class; if the department is not found, it
                ' stays 省略.
                If udtSetM.intTAXKUBN = Byte_SIRTAX.省略 Then
                    '登録
                    gobjBumon.mudtBUMON = _
                        New clsBUMON.mclsBUMON.Data(0) {}
                    gobjBumon.mudtBUMON(0).mintKAISYA = gintIni会社
                    gobjBumon.mudtBUMON(0).mintCD = udtSetM.intBUMON

                    If gobjBumon.fnc部門_get = True Then
                        udtSetM.intTAXKUBN = gobjBumon.mudtBUMON(0).mintSIRTAX
                    End If
                End If

                'バラとして追加
                mlstBara.Add(udtSetM)

            Else
                intRet = -1
                Exit For
            End If
        Next


        Return intRet

    End Function

    ''' <summary>
    ''' Returns True only if one of up to three insert attempts succeeded. In every case both the
    ''' staged data and this module's lists are cleared afterward, so a failed slip is not kept for
    ''' another attempt.
    ''' </summary>
    Public Function fnc返品_1伝票_Insert() As Boolean
        Dim blnResult As Boolean = False
        Dim intLoop As Integer

        ' Each array is sized one more than its list, and the lists are copied starting at index
        ' 1, leaving slot 0 empty. Each Max value is then exactly the number of lines.
        ReDim gobjSITZ.mudtM(mlstM.Count)
        ReDim gobjSITZ.mudtMB(mlstBara.Count)

        mlstM.CopyTo(gobjSITZ.mudtM, 1)
        mlstBara.CopyTo(gobjSITZ.mudtMB, 1)

        gobjSITZ.mudtKey = mudtKey

        gobjSITZ.mintTNMTNO = gintIni端末
        gobjSITZ.mintKaisya = gintIni会社
        gobjSITZ.mstrPGMID = gstrPGMID

        gobjSITZ.mintM_udt_Max = gobjSITZ.mudtM.Length - 1
        gobjSITZ.mintMB_udt_Max = gobjSITZ.mudtMB.Length - 1

        intLoop = 1

        ' Waits 5000 ms after each failed attempt except the third. intLoop exits holding the
        ' number of attempts made, and that number is logged as the retry count.
        Do
            blnResult = gobjSITZ.FncSITZ_Insert_Syori                       'インサート処理

            If blnResult = True _
            Or intLoop = 3 Then
                Exit Do
            Else
                System.Threading.Thread.Sleep(5000)                     'リトライ待機時間
            End If

            intLoop = intLoop + 1
        Loop Until intLoop > 3


        If blnResult = True Then
            Call fncReWriteFlg_C(mlstRecNum)
        Else
            ' On failure, the failed-write count grows by the number of detail lines; component
            ' lines are not counted.
            gint書込失敗件数 = gint書込失敗件数 + gobjSITZ.mintM_udt_Max
        End If

        Write_Log("返品Insert", "返品Insert Ret=" & blnResult.ToString & _
                  "  リトライ回数=" & intLoop.ToString & _
                  "  明細件数=" & gobjSITZ.mintM_udt_Max.ToString & _
                  "  バラ件数=" & gobjSITZ.mintMB_udt_Max.ToString _
                  )

        Call subClearT()
        Call subClear返品()

        Return blnResult
    End Function

    ''' <summary>
    ''' Empties the three line lists; mudtKey is not reset here and is overwritten by the next added
    ''' row.
    ''' </summary>
    Public Sub subClear返品()
        If Not (mlstM Is Nothing) Then
            mlstM.Clear()
        End If
        If Not (mlstBara Is Nothing) Then
            mlstBara.Clear()
        End If
        If Not (mlstRecNum Is Nothing) Then
            mlstRecNum.Clear()
        End If
    End Sub

End Module
