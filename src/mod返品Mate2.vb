' Builds return-slip detail rows for Mate2 from CSV records and writes each finished slip in one
' insert. fncAdd返品明細Mate2 is called once per CSV row. It checks the supplier and department
' masters, settles the row's tax kind and unit and extended prices, and expands set products into
' component rows through fncAdd返品バラ. It gathers everything in the module-level key and lists.
' fnc返品Mate2_1伝票_Insert is called after a slip's rows have been added. It copies the lists into
' gobjSITZ as 1-based arrays, inserts with up to three attempts, flags the source records on
' success and then empties the lists. The slip key is overwritten by every added row, so the last
' row's store, supplier, date and number are the ones written.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Module mod返品Mate2
    '**********************************************************************************
    '   返品明細作成処理(Mate2)
    '.       <argument>strRowData : CSVの１レコード
    '               udtSYOHN    　：　商品情報
    '               intErrField : 単価以外のエラーコード
    '.       <return>INTEGER :   0 = 正常
    '                          -2 = 仕入先マスタ未登録
    '                          -3 = 部門マスタ未登録
    '                          -4 = 直営セット子未登録
    '                          -11 = セット子エラー
    '                          -12 = 仕入先マスタエラー
    '                          -13 = 部門マスタエラー
    '                          -14 = 仕入先ＣＤエラー
    '   <HISTORY>2008/08/08 Excel版より作成
    '**********************************************************************************
    Private mudtKey As clsSITZ.ClsSITZ.Data_Key
    ''' <summary>
    ''' Detail rows of the current slip, in CSV order; only rows with a nonzero quantity are kept
    ''' here.
    ''' </summary>
    Private mlstM As New List(Of clsSITZ.ClsSITZ.Data_M)
    ''' <summary>
    ''' Component rows made from set products, linked to their parent detail row by intLine.
    ''' </summary>
    Private mlstBara As New List(Of clsSITZ.ClsSITZ.Data_M)
    Private mlstT As New List(Of clsSITZ.ClsSITZ.Data_T)
    ''' <summary>
    ''' Source record numbers gathered for fncReWriteFlg_C once the slip is written; this list also
    ''' gains an entry for zero-quantity rows.
    ''' </summary>
    Private mlstRecNum As New List(Of Long)
    Public Function fncAdd返品明細Mate2( _
                        ByVal strRowData() As String, _
                        ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data, _
                        ByVal intErrField As Integer) As Integer


        '２行目以降の処理
        'CSV エラー処理の為 240  
        Dim strMojiRetu As String = fncMake1Line(strRowData)

        Dim udtM As New clsSITZ.ClsSITZ.Data_M
        Dim intSIIRECD As Integer = 0
        Dim intDENKUBN As Integer = 2
        Dim intHAKN As Integer = 0
        Dim intTAXCOMP As Integer = 0
        Dim intTAXKUBN As Integer = 0
        Dim intSIIRECD前 As Integer = 0
        Dim intErrFlg As Integer = 0

        ' CSV cost and selling prices; with Option Strict Off the string fields are converted
        ' implicitly, so a non-numeric field raises a conversion error here. A value of zero or
        ' less means "use the product master price" further down.
        Dim decFukaDKEI As Decimal
        Dim decFukaUKEI As Decimal

        decFukaDKEI = strRowData(HtFldNum.原価)
        decFukaUKEI = strRowData(HtFldNum.売価)


        ' Record kind "53" makes slip kind 12; every other kind keeps the default 2.
        If strRowData(HtFldNum.区分) = "53" Then
            intDENKUBN = 12
        End If
        '仕入先コード(前)
        intSIIRECD前 = strRowData(HtFldNum.帳合)
        '仕入先コード
        intSIIRECD = strRowData(HtFldNum.仕入)
        '仕入先ＣＤ不一致チェック
        If intSIIRECD <> intSIIRECD前 Then
            If intSIIRECD前 = 0 Then
                ' With gblnErrOK set, errors are only recorded in intErrFlg and the row goes on as
                ' a faulty row (999). Without it, the function returns at once and nothing is
                ' added to the lists.
                If gblnErrOK = True Then
                    intErrFlg = Integer_定数.gerr仕入先ＣＤエラー
                Else
                    Return Integer_定数.gerr直営セット子未登録
                End If
            Else
                '仕入先マスタ存在チェック(FKey:毎回仕入先マスタをアクセスするため一度だけ)
                gobjSIIRE.mudtSIIRE = New clsSIIRE.mclsSIIRE.Data(0) {}
                gobjSIIRE.mudtSIIRE(0).mintKAISYA = gintIni会社
                gobjSIIRE.mudtSIIRE(0).mintCD = intSIIRECD前
                If gobjSIIRE.fnc仕入先_get() = False Then
                    If gblnErrOK = True Then
                        intErrFlg = Integer_定数.gerr仕入先ＣＤエラー
                    Else
                        Return Integer_定数.gerr直営セット子未登録
                    End If
                End If
            End If
        End If
        '仕入先マスタ存在チェック(FKey:毎回仕入先マスタをアクセスするため一度だけ)
        gobjSIIRE.mudtSIIRE = New clsSIIRE.mclsSIIRE.Data(0) {}
        gobjSIIRE.mudtSIIRE(0).mintKAISYA = gintIni会社
        gobjSIIRE.mudtSIIRE(0).mintCD = intSIIRECD
        If gobjSIIRE.fnc仕入先_get() = False Then
            If gblnErrOK = True Then
                ' Later errors overwrite earlier ones. For example, a supplier-code error set
                ' above and then a missing supplier ends as -12, and a missing department after
                ' that would end as -13.
                intErrFlg = -12
            Else
                Return Integer_定数.gerr仕入先マスタ未登録
            End If
        Else
            intTAXCOMP = gobjSIIRE.mudtSIIRE(0).mintTAXCOMP
            intTAXKUBN = gobjSIIRE.mudtSIIRE(0).mintTAXKUBN
        End If

        'Byte_SIRTAX = 9 仕入先マスタ参照（部門マスタ）
        If udtSYOHN.mintSIRTAX = Byte_SIRTAX.省略 Then
            gobjBumon.mudtBUMON = New clsBUMON.mclsBUMON.Data(0) {}
            gobjBumon.mudtBUMON(0).mintKAISYA = gintIni会社
            gobjBumon.mudtBUMON(0).mintCD = udtSYOHN.mintBUMON
            If gobjBumon.fnc部門_get() = False Then
                If gblnErrOK = True Then
                    intErrFlg = -13
                Else
                    Return Integer_定数.gerr部門マスタ未登録
                End If
            End If
            udtSYOHN.mintSIRTAX = gobjBumon.mudtBUMON(0).mintSIRTAX
        End If

        '仕入先.Byte_SOUGAKU = 1 非課税以外のとき Byte_SIRTAX=1固定
        If gobjSIIRE.mudtSIIRE(0).mintSOUGAKU = 1 And udtSYOHN.mintSIRTAX <> Byte_SIRTAX.非課税 Then
            udtSYOHN.mintSIRTAX = Byte_SIRTAX.内税
        End If

        '伝票情報のセット
        mudtKey.intS_DATE = gintPC処理日
        mudtKey.intTENPO = strRowData(HtFldNum.店番)
        mudtKey.intKUBN = intDENKUBN
        mudtKey.intSIIRE = intSIIRECD
        ' Prefixes "20" to the CSV date field, and the joined string is then converted implicitly
        ' to an integer.
        mudtKey.intDDATE = "20" & strRowData(HtFldNum.日付)
        mudtKey.intDENP = strRowData(HtFldNum.汎用)
        ' The person in charge is stored on the shared gobjSITZ and then copied into the row just
        ' below.
        gobjSITZ.mlngTANTO = strRowData(HtFldNum.担当)

        ' Line numbers are 1-based within the slip. Zero-quantity rows are never added, so the row
        ' that follows one gets the same number.
        udtM.intLine = mlstM.Count + 1

        udtM.intMKUBN = udtSYOHN.mintSETKUB                 'Byte_MKUBN = 1
        udtM.intBGYO = 0
        udtM.lngTANTO = gobjSITZ.mlngTANTO
        udtM.intMAKER = udtSYOHN.mintMAKER
        udtM.intBUMON = udtSYOHN.mintBUMON
        udtM.lngJAN = udtSYOHN.mlngCD
        udtM.intTOKUBAI = 0
        udtM.intHAHOU = gobjSIIRE.mudtSIIRE(0).mintHAHOU
        udtM.intITAK = udtSYOHN.mintITAK
        udtM.intTAXKUBN = udtSYOHN.mintSIRTAX               'Byte_TAXKUBN = 1 明細折返し
        udtM.decKOSU = strRowData(HtFldNum.数量)

        '消費税区分
        Select Case udtM.intTAXKUBN

            '本体課税
            Case Byte_SIRTAX.外税
                '--------------変更ー仕入先Ｍ.消費税区分による制御を無くす----------------Start
                'Byte_TAXKUBN = 0 明細折返し
                '原価(本体)
                If 0 < decFukaDKEI Then
                    udtM.decDKIN = decFukaDKEI
                Else
                    udtM.decDKIN = udtSYOHN.mintGENKA
                End If
                udtM.decDKINS = fncGet税込額(udtM.decDKIN, gint端数処理, udtM.intBUMON)

                '売価(本体)
                If 0 < decFukaUKEI Then
                    udtM.decUKIN = decFukaUKEI
                    udtM.decUKINS = fncGet税込額(udtM.decUKIN, gint端数処理, udtM.intBUMON)
                Else
                    udtM.decUKIN = udtSYOHN.mdecUKIN
                    udtM.decUKINS = udtSYOHN.mdecUKINS
                End If
                udtM.decDKINN = udtM.decDKIN
                udtM.decUKINN = udtM.decUKIN
                '--------------変更ー仕入先Ｍ.消費税区分による制御を無くす----------------End

                '税込み
                Case Byte_SIRTAX.内税
                    '原価(税込)
                    If 0 < decFukaDKEI Then
                        udtM.decDKINS = decFukaDKEI
                    Else
                        udtM.decDKINS = udtSYOHN.mintGENKA
                    End If
                    udtM.decDKIN = fncGet税抜額(udtM.decDKINS, gint端数処理, udtM.intBUMON)

                    '売価(税込)
                    If 0 < decFukaUKEI Then
                        udtM.decUKINS = decFukaUKEI
                        udtM.decUKIN = fncGet税抜額(udtM.decUKINS, gint端数処理, udtM.intBUMON)
                    Else
                        udtM.decUKIN = udtSYOHN.mdecUKIN
                        udtM.decUKINS = udtSYOHN.mdecUKINS
                    End If
                    udtM.decDKINN = udtM.decDKINS
                    udtM.decUKINN = udtM.decUKINS

                '非課税
                Case Byte_SIRTAX.非課税
                    '原価(税込)
                    If 0 < decFukaDKEI Then
                        udtM.decDKINS = decFukaDKEI
                    Else
                        udtM.decDKINS = udtSYOHN.mintGENKA
                    End If
                    udtM.decDKIN = udtM.decDKINS

                    '売価(税込)
                    If 0 < decFukaUKEI Then
                        udtM.decUKINS = decFukaUKEI
                        udtM.decUKIN = udtM.decUKINS
                    Else
                        udtM.decUKIN = udtSYOHN.mdecUKIN
                        udtM.decUKINS = udtSYOHN.mdecUKINS
                    End If
                    udtM.decDKINN = udtM.decDKINS
                    udtM.decUKINN = udtM.decUKINS

            End Select


        ' Extended amounts are the unit price times the quantity, rounded to 0 decimals with the
        ' purchase cost or selling rounding mode. For example, INN 120 × quantity 3 gives 360, and
        ' a fractional product is rounded by that mode.
        udtM.decDKEIN = fncRound(udtM.decDKINN * udtM.decKOSU, 0, gintRound仕入_原価)  '1Byte_decDKEIN
        udtM.decUKEIN = fncRound(udtM.decUKINN * udtM.decKOSU, 0, gintRound仕入_売価)  '1Byte_decUKEIN
        '商品マスタ単位のROUD処理がゆがんでしまうため、個数とROUD処理してから金額を計算する
        udtM.decDKEI = fncRound(udtM.decDKIN * udtM.decKOSU, 0, gintRound仕入_原価)     'Byte_decDKEI
        udtM.decDKEIS = fncRound(udtM.decDKINS * udtM.decKOSU, 0, gintRound仕入_原価)   'Byte_decDKEIS
        udtM.decUKEI = fncRound(udtM.decUKIN * udtM.decKOSU, 0, gintRound仕入_売価)     'Byte_decUKEI
        udtM.decUKEIS = fncRound(udtM.decUKINS * udtM.decKOSU, 0, gintRound仕入_売価)   'Byte_decUKEIS
        udtM.intZKOSIN = 0
        udtM.intchkDelete = TRADING_ZUN._0_通常

        ' A row is marked 999 if the caller reported a field error or any master check above
        ' failed.
        If intErrField = 0 And intErrFlg = 0 Then
            udtM.intERR = TRADING_ERR._0_正常
        Else
            udtM.intERR = TRADING_ERR._999_項目誤り
        End If


        udtM.strHINBAN = udtSYOHN.mstrHINBAN
        udtM.intCOLONO = udtSYOHN.mintCOLONO
        udtM.intSIZENO = udtSYOHN.mintSIZENO
        udtM.intKISETU = udtSYOHN.mintKISETU
        ' The K… totals start as copies of the cost totals.
        udtM.decKKEI = udtM.decDKEI
        udtM.decKKEIS = udtM.decDKEIS
        udtM.decKKEIN = udtM.decDKEIN
        udtM.decPKEIN = 0

        ' The colour name comes from the product master text, or it is looked up by number and cut
        ' to 10 bytes; the size name below works the same way.
        If gblnColorNameType = True Then
            udtM.strCOLONAME = udtSYOHN.mstrCOLOR
        Else
            udtM.strCOLONAME = fncGetNM_MyTable(gdtbCOLOR, udtSYOHN.mintCOLONO)
            udtM.strCOLONAME = fncTrimByteSize(udtM.strCOLONAME, 10)
        End If
        If gblnSizeNameType = True Then
            udtM.strSIZENAME = udtSYOHN.mstrSSIZE
        Else
            udtM.strSIZENAME = fncGetNM_MyTable(gdtbSIZE, udtSYOHN.mintSIZENO)
            udtM.strSIZENAME = fncTrimByteSize(udtM.strSIZENAME, 10)
        End If


        udtM.intHDenp = Byte_定数.gbyte無効
        udtM.intJAN_Flag = Byte_定数.gbyte無効
        udtM.intHINBAN_Flag = Byte_定数.gbyte無効
        udtM.intTAG_Flag = Byte_定数.gbyte無効
        udtM.intNDATE = 0
        udtM.lngJan_Old = 0
        udtM.decZKOSU_Old = 0
        udtM.decZDKEI_Old = 0
        udtM.decZUKEI_Old = 0

        'セット子はバラを作成（個数減のため）
        '＜セット子Ｍ作成処理＞
        If udtSYOHN.mintSETKUB = SET_KBN._1_SET品 AndAlso udtM.intERR = TRADING_ERR._0_正常 AndAlso udtM.decKOSU <> 0 Then
            intHAKN = fncAdd返品バラ(udtM, udtSYOHN)
            If intHAKN < 0 Then
                udtM.intERR = TRADING_ERR._999_項目誤り
                intErrFlg = -11
            End If
            If intHAKN = 0 Then
                udtM.intMKUBN = SET_KBN._0_通常
            End If
        End If
        ' intHAKN stays 0 for ordinary products, so only a failed expansion without gblnErrOK
        ' drops the row. Even then the function still returns -11.
        If intHAKN >= 0 Or gblnErrOK = True Then
            If udtM.decKOSU <> 0 Then
                mlstM.Add(udtM)
            End If

            '2007.02.05 STEP2での更新対象のレコード番号をためておく
            mlstRecNum.Add(glngNowRecNum)
        End If

        '2007-09-29 Mod Mate1,2ともに仕入計合計に加算していない。⇒2007年9月下旬作業
        If udtM.intERR = TRADING_ERR._0_正常 And udtM.decKOSU <> 0 Then
            Call subAdd仕入合計(udtM, udtSYOHN, intTAXCOMP, intTAXKUBN)
        End If

        ' 0 means a normal row. With gblnErrOK set, a negative value reports an error on a row
        ' that was still stored.
        Return intErrFlg

    End Function
    '**********************************************************************************
    '   商品セット子をメモリへ追加処理
    '.       <argument> udtM：商品セットＭ
    '                  udtSYOHN: 商品マスタ情報
    '.       <return>int  (セット子件数 / -1:エラー)
    '.       2008/08/09 Mate2用に再設計 Excel版より作成
    '**********************************************************************************
    Private Function fncAdd返品バラ( _
                ByVal udtM As clsSITZ.ClsSITZ.Data_M, _
                ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data _
                ) As Integer

        ' Reads the set's component list for the parent product and appends one component row per
        ' entry to mlstBara. It returns the component count: 0 means no components, and a negative
        ' value is an error passed back from the set lookup.
        Dim udtMB As New clsSITZ.ClsSITZ.Data_M
        Dim i As Integer
        Dim intcnt As Integer = 0
        Dim intzanko As Integer = 0
        Dim blnFindKEY As Boolean = True
        Dim intRec As Integer
        Dim strNM As String = ""
        Dim intColorLen As Integer = 10

        '入力されたセットの詳細情報を設定
        With gobjSETMF
            .mintKaisya = udtSYOHN.mintKAISYA
            .mintTenpo = udtSYOHN.mintTENPO
            .mlngCd = udtSYOHN.mlngCD
            ' When the store lock setting is on, set components are looked up under store 0 rather
            ' than the product's own store.
            If gintSyohnTenpoLock = Byte_定数.gbyte有効 Then
                .mintTenpo = 0
            End If

        End With
        ' fncGetAll returns how many component entries were loaded; mudtSETMF is read from index 1
        ' up to that count.
        intRec = gobjSETMF.fncGetAll

        ' Zero or negative counts go straight back to the caller, and no component rows are added.
        If intRec <= 0 Then
            Return intRec
        End If


        For i = 1 To intRec
            ' The product buffer is cleared and keyed anew for each component, so the fields read
            ' below belong to that component.
            Call gobjSYOHN.sub商品_Clear_All()
            With gobjSYOHN
                .mudtSYOHN(0).mintKAISYA = gintIni会社
                .mudtSYOHN(0).mintTENPO = udtSYOHN.mintTENPO
                .mudtSYOHN(0).mlngCD = gobjSETMF.mudtSETMF(i).mlngJAN
            End With

            If gobjSYOHN.fnc商品_get = True Or blnFindKEY = True Then
                udtMB.intLine = udtM.intLine
                udtMB.intMKUBN = gobjSYOHN.mudtSYOHN(0).mintSETKUB      'byte_SMKUBN = 2
                udtMB.intBGYO = gobjSETMF.mudtSETMF(i).mintGYO
                udtMB.lngTANTO = udtM.lngTANTO
                udtMB.intMAKER = gobjSYOHN.mudtSYOHN(0).mintMAKER
                udtMB.intBUMON = gobjSYOHN.mudtSYOHN(0).mintBUMON
                udtMB.lngJAN = gobjSETMF.mudtSETMF(i).mlngJAN
                udtMB.intTOKUBAI = 0
                udtMB.intHAHOU = udtM.intHAHOU
                udtMB.intITAK = gobjSYOHN.mudtSYOHN(0).mintITAK
                udtMB.intTAXKUBN = gobjSYOHN.mudtSYOHN(0).mintSIRTAX
                ' Component quantity is the per-set quantity times the returned set quantity; for
                ' example, 2 per set × 3 sets gives 6.
                udtMB.decKOSU = gobjSETMF.mudtSETMF(i).mdecKOSU * udtM.decKOSU
                ' Component unit prices come from the set master entry, not from the component's
                ' product record.
                udtMB.decDKIN = gobjSETMF.mudtSETMF(i).mdecDKIN
                udtMB.decDKINS = gobjSETMF.mudtSETMF(i).mdecDKINS
                udtMB.decUKIN = gobjSETMF.mudtSETMF(i).mdecUKIN
                udtMB.decUKINS = gobjSETMF.mudtSETMF(i).mdecUKINS
                udtMB.decDKEI = fncRound(udtMB.decDKIN * udtMB.decKOSU, 0, gintRound仕入_原価)
                udtMB.decDKEIS = fncRound(udtMB.decDKINS * udtMB.decKOSU, 0, gintRound仕入_原価)
                udtMB.decUKEI = fncRound(udtMB.decUKIN * udtMB.decKOSU, 0, gintRound仕入_売価)
                udtMB.decUKEIS = fncRound(udtMB.decUKINS * udtMB.decKOSU, 0, gintRound仕入_売価)
                udtMB.intZKOSIN = 0
                'Byte_SIRTAX = 1 内税
                If udtSYOHN.mintSIRTAX = Byte_SIRTAX.内税 Then
                    udtMB.decDKINN = udtMB.decDKINS
                    udtMB.decUKINN = udtMB.decUKINS
                    udtMB.decDKEIN = udtMB.decDKEIS
                    udtMB.decUKEIN = udtMB.decUKEIS
                Else
                    udtMB.decDKINN = udtMB.decDKIN
                    udtMB.decUKINN = udtMB.decUKIN
                    udtMB.decDKEIN = udtMB.decDKEI
                    udtMB.decUKEIN = udtMB.decUKEI
                End If
                udtMB.intchkDelete = TRADING_ZUN._0_通常

                'Byte_TAXKUBN = 9 仕入先マスタ参照（部門マスタ）
                If udtMB.intTAXKUBN = Byte_SIRTAX.省略 Then
                    gobjBumon.mudtBUMON = New clsBUMON.mclsBUMON.Data(0) {}
                    gobjBumon.mudtBUMON(0).mintKAISYA = gintIni会社
                    gobjBumon.mudtBUMON(0).mintCD = udtMB.intBUMON
                    If gobjBumon.fnc部門_get() = True Then
                        udtMB.intTAXKUBN = gobjBumon.mudtBUMON(0).mintSIRTAX
                    End If
                End If

                udtMB.strHINBAN = "" & gobjSYOHN.mudtSYOHN(0).mstrHINBAN
                udtMB.intCOLONO = gobjSYOHN.mudtSYOHN(0).mintCOLONO
                udtMB.intSIZENO = gobjSYOHN.mudtSYOHN(0).mintSIZENO
                udtMB.intKISETU = gobjSYOHN.mudtSYOHN(0).mintKISETU
                udtMB.decKKEIN = udtMB.decDKEIN
                udtMB.decPKEIN = 0
                udtMB.decKKEI = udtMB.decDKEI
                udtMB.decKKEIS = udtMB.decDKEIS
                udtMB.intNDATE1 = 0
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
                udtMB.intMGyo = 0
                If gblnColorNameType = True Then
                    udtMB.strCOLONAME = "" & gobjSYOHN.mudtSYOHN(0).mstrCOLOR
                Else
                    strNM = fncGetNM_MyTable(gdtbCOLOR, udtMB.intCOLONO)
                    udtMB.strCOLONAME = fncTrimByteSize(strNM, intColorLen)
                End If
                If gblnSizeNameType = True Then
                    udtMB.strSIZENAME = "" & gobjSYOHN.mudtSYOHN(0).mstrSSIZE
                Else
                    strNM = fncGetNM_MyTable(gdtbSIZE, udtMB.intSIZENO)
                    udtMB.strSIZENAME = fncTrimByteSize(strNM, intColorLen)
                End If
                udtMB.strHINKUBNNM = fncGet品番区分名称(udtMB.intHINKUBN1, udtMB.intHINKUBN2)
                udtMB.strKISETUNM = fncGetNM_MyTable(gdtb季節, udtMB.intKISETU)
                udtMB.strBUMONNM = ""
                '4行の隠し項目
                udtMB.decTAGKOSU = 0
                udtMB.intTAG_Flag = 0
                udtMB.intHINBAN_Flag = 0
                ' A product name is looked up only when both a maker and a non-blank item number
                ' are present.
                If udtMB.intMAKER <> 0 And Trim(udtMB.strHINBAN) <> "" Then
                    gobjHinban.mintKAISYA = gintIni会社
                    gobjHinban.mintMAKER = udtMB.intMAKER
                    gobjHinban.mstrHINBAN = "" & udtMB.strHINBAN
                    If gobjHinban.Fnc品番_Check = True Then
                        udtMB.strNAME = "" & gobjHinban.mstrHINBAN_NM
                    End If
                End If
                '//## 2003-10-15 MATE1 04.改定（133行目～137行目）
                udtMB.intJAN_Flag = 0
                udtMB.intSIRTAX = udtMB.intTAXKUBN
                udtMB.intLABELNO = 0
                udtMB.intNDATE = 0
                udtMB.lngJan_Old = 0
                udtMB.decZKOSU_Old = 0
                udtMB.decZDKEI_Old = 0
                udtMB.decZUKEI_Old = 0
                mlstBara.Add(udtMB)
            Else

                intRec = -1

                Exit For

            End If

        Next i

        ' On a normal run this is the component count from fncGetAll.
        Return intRec

    End Function
    '**********************************************************************************
    '   返品Mate2  登録処理
    '   <History>
    '   2009/09 del  (レコード数 > 0の場合ちぇっくに引っかかる)
    '**********************************************************************************
    Public Function fnc返品Mate2_1伝票_Insert() As Boolean
        '返品費はﾚｺｰﾄﾞ数０でも更新する（ «作業管理表.仮納品控除.控除額» の減算も兼ねている） 
        fnc返品Mate2_1伝票_Insert = False

        ' Each array is sized one larger than its list and filled from index 1, leaving slot 0
        ' unused. For example, three detail rows give a 4-element array with rows in 1–3 and a
        ' maximum of 3.
        ReDim gobjSITZ.mudtM(mlstM.Count)
        ReDim gobjSITZ.mudtMB(mlstBara.Count)
        mlstM.CopyTo(gobjSITZ.mudtM, 1)
        mlstBara.CopyTo(gobjSITZ.mudtMB, 1)
        gobjSITZ.mudtKey = mudtKey

        Dim intRETRY As Integer

        With gobjSITZ
            .mintTNMTNO = gintIni端末
            .mintKaisya = gintIni会社
            .mstrPGMID = gstrPGMID
            .mintM_udt_Max = gobjSITZ.mudtM.Length - 1
            .mintMB_udt_Max = gobjSITZ.mudtMB.Length - 1
        End With


        ' Tries the insert up to three times, waiting 5 seconds between attempts. After the loop
        ' intRETRY holds the number of the last attempt made.
        For intRETRY = 1 To 3
            fnc返品Mate2_1伝票_Insert = gobjSITZ.FncSITZ_Insert_Syori()
            If fnc返品Mate2_1伝票_Insert = True Or intRETRY = 3 Then
                'fnc返品Mate2_1伝票_Insert():処理結果がOK
                Exit For
            End If
            Threading.Thread.Sleep(5000)

        Next intRETRY

        ' Source records are flagged only after a successful write. On failure the detail count is
        ' added to the failed-write total instead.
        If fnc返品Mate2_1伝票_Insert = True Then
            fncReWriteFlg_C(mlstRecNum)
        Else
            gint書込失敗件数 = gint書込失敗件数 + gobjSITZ.mintM_udt_Max
        End If

        Write_Log("返品Mate2Insert", "返品Mate2Insert" & " Ret=" & fnc返品Mate2_1伝票_Insert.ToString & "  リトライ回数=" & intRETRY.ToString & "  明細件数=" & gobjSITZ.mintM_udt_Max.ToString & "  バラ件数=" & gobjSITZ.mintMB_udt_Max.ToString)

        ' The lists are emptied whether the write succeeded or not, so a failed slip is not
        ' carried into the next one.
        Call subClearT()
        Call subClear返品Mate2()

    End Function

    ''' <summary>
    ''' Empties the detail, component and record-number lists. The slip key is left as it is,
    ''' because the next added row rewrites it.
    ''' </summary>
    Public Sub subClear返品Mate2()


        If mlstM Is Nothing = False Then
            mlstM.Clear()
        End If


        If mlstBara Is Nothing = False Then
            mlstBara.Clear()
        End If


        If mlstRecNum Is Nothing = False Then
            mlstRecNum.Clear()
        End If

    End Sub
End Module
