''' <summary>
''' Collects inventory-count rows from handheld records and writes them as one slip. Each fncAdd棚卸明細
''' call builds a detail row from one record plus its product data and adds it to mlstM. For set
''' items, it also expands the row into component rows in mlstBara, using fncAdd棚卸バラ and the set
''' master. It queues the record number in mlstRecNum as well. fnc棚卸_1伝票_Insert then hands the lists
''' to gobjTNATZ, retries the insert, flags the source records as sent on success and empties the
''' lists through subClear棚卸, so callers add all rows of a slip before calling the insert once.
''' </summary>
Friend Module mod棚卸

    ''' <summary>
    ''' Key of the slip being built. Every fncAdd棚卸明細 call overwrites it from its own record, so the
    ''' insert uses the store and unit number of the last row added.
    ''' </summary>
    Private mudtKey As clsTNAT.ClsTNAT.Data_Key
    ''' <summary>
    ''' Rows are appended in call order and later copied to positions 1 onward of gobjTNATZ.mudtM,
    ''' which is why intLine is set to Count + 1.
    ''' </summary>
    Private mlstM As New List(Of clsTNAT.ClsTNAT.Data_M) ' 棚卸データ（明細）TBL
    Private mlstBara As New List(Of clsTNAT.ClsTNAT.Data_M) ' 棚卸データ（バラ明細）TBL
    ' 棚卸テーブル書き込み用 RecNum
    Private mlstRecNum As New List(Of Long)

#Region "○棚卸処理"
    ''' <summary>
    ''' 棚卸処理
    ''' </summary>
    ''' <param name="strRowData">読込レコード</param>
    ''' <param name="udtSYOHN">商品情報</param>
    ''' <param name="int行番号">棚卸行番号</param>
    ''' <param name="intJAN_Flag">JANで取られた:1</param>
    ''' <param name="intErrField">エラー欄init値</param>
    ''' <returns>0以上:成功</returns>
    Public Function fncAdd棚卸明細(ByVal strRowData() As String _
                                  , ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data _
                                  , ByVal int行番号 As Integer _
                                  , ByVal intJAN_Flag As Integer _
                                  , ByVal intErrField As Integer) As Integer


        Dim udtM As New clsTNAT.ClsTNAT.Data_M
        Dim int行 As Integer = 1
        Dim ret As Integer = 0
        Dim cnt As Integer = 0
        ' Price fields from the record. A value above zero replaces the product master's unit
        ' price below, while zero or a negative value keeps the master price. CDec throws if the
        ' field is not numeric.
        Dim decSINKA As Decimal = CDec(strRowData(HtFldNum.原価))
        Dim decSHNK As Decimal = CDec(strRowData(HtFldNum.売価))

        With mudtKey
            .intKAISYA = gintIni会社
            .intTENPO = CInt(strRowData(HtFldNum.店番))
            .intHTNO = CInt(strRowData(HtFldNum.号機))
            .intDENP = 0
            ' int行 is fixed at 1 here, so every slip key gets 1 in intKUBN.
            .intKUBN = int行
        End With

        ' The person code is also stored on gobjTNATZ itself and is overwritten by each record in
        ' the same way as mudtKey.
        gobjTNATZ.mlngTANTO = CLng(strRowData(HtFldNum.担当))

        With udtM
            ' 1-based line index. The row will sit at this position once fnc棚卸_1伝票_Insert copies
            ' mlstM from index 1, and component rows reuse it to point back to their parent.
            .intLine = mlstM.Count + 1      '行Index
            .intMKUBN = udtSYOHN.mintSETKUB 'セット区分
            .intGYO = int行番号             '行番号
            .intBGYO = 0                    '見出番号
            .intSDATE = gintPC処理日        '作成日付
            ' Accepts a six-digit or four-digit time. Four digits get 00 seconds appended, so 0930
            ' becomes 093000 and is stored as 93000; any other length leaves intSTIME unset.
            If strRowData(HtFldNum.時刻).Length = 6 Then    '作成時刻
                .intSTIME = CInt(strRowData(HtFldNum.時刻))
            ElseIf strRowData(HtFldNum.時刻).Length = 4 Then
                .intSTIME = CInt(strRowData(HtFldNum.時刻) & "00")
            End If
            .intTANA = CInt(strRowData(HtFldNum.汎用))  '棚卸番号
            .lngTANTO = CLng(strRowData(HtFldNum.担当)) '依頼者コード
            .intSIIRE = udtSYOHN.mintSIIRE  '仕入先名
            .intMAKER = udtSYOHN.mintMAKER  'かな名（メーカー名？）
            .intBUMON = udtSYOHN.mintBUMON  '部門
            .lngJAN = udtSYOHN.mlngCD       'JAN.CD
            .intITAK = udtSYOHN.mintITAK    '委託区分
            .intTAXKUBN = udtSYOHN.mintSIRTAX
            .decKOSU = CDec(strRowData(HtFldNum.数量))  '棚入数（数量）（更新後）
            .decDKIN = udtSYOHN.mdecDKIN    '原単価（仕入）税抜
            .decDKINS = udtSYOHN.mdecDKINS  '原単価（仕入）税込
            .decUKIN = udtSYOHN.mdecUKIN    '上代（売上）単価
            .decUKINS = udtSYOHN.mdecUKINS  '消費税額（売上）単価

            ' Cost-price override. A non-taxable product keeps the same figure with and without
            ' tax, while any other tax category derives the tax-included price through fncGet税込額
            ' using the rounding setting and the department.
            If decSINKA > 0 Then
                If (udtSYOHN.mintSIRTAX = Byte_SIRTAX.非課税) Then
                    .decDKIN = decSINKA         '仕入金額
                    .decDKINS = decSINKA        '仕入金額（税込）
                Else
                    .decDKIN = decSINKA         '仕入金額
                    .decDKINS = fncGet税込額(.decDKIN, gint端数処理, .intBUMON)
                End If
            End If

            ' Same override for the selling price, driven by the record's selling-price field.
            If decSHNK > 0 Then
                If (udtSYOHN.mintSIRTAX = Byte_SIRTAX.非課税) Then
                    .decUKIN = decSHNK          '売上金額
                    .decUKINS = decSHNK            '売上金額（税込）
                Else
                    .decUKIN = decSHNK          '売上金額
                    .decUKINS = fncGet税込額(.decUKIN, gint端数処理, .intBUMON)
                End If
            End If

            '2016/08 09消費税対応
            .decDKEI = fncRound(.decDKIN * .decKOSU, 0, gintRound棚卸_原価) '仕入金額（仮）
            ' Each extended amount is unit price times counted quantity, rounded to 0 decimals
            ' with the inventory rounding setting for cost or selling price. For example, 120.5 ×
            ' 3 = 361.5 is rounded to a whole number according to gintRound棚卸_原価.
            .decDKEIS = fncRound(.decDKINS * .decKOSU, 0, gintRound棚卸_原価) '仕入金額（仮２）
            .decUKEI = fncRound(.decUKIN * .decKOSU, 0, gintRound棚卸_売価) '売上金額
            .decUKEIS = fncRound(.decUKINS * .decKOSU, 0, gintRound棚卸_売価) '消費税額

            .intSKUBN = 1
            ' The caller's error value stays on the row, and a nonzero value also stops set
            ' expansion below.
            .intTNAERR = intErrField
            .strHINBAN = udtSYOHN.mstrHINBAN
            .intCOLONO = udtSYOHN.mintCOLONO
            .intSIZENO = udtSYOHN.mintSIZENO
            .intKISETU = udtSYOHN.mintKISETU
            .intKIKAKCD1 = udtSYOHN.mintKIKAKCD1
            .intKIKAKCD2 = udtSYOHN.mintKIKAKCD2
            .intKIKAKCD3 = udtSYOHN.mintKIKAKCD3
            .intKIKAKCD4 = udtSYOHN.mintKIKAKCD4
            .intKIKAKCD5 = udtSYOHN.mintKIKAKCD5
            .intKIKAKCD6 = udtSYOHN.mintKIKAKCD6
            .intHINKUBN1 = udtSYOHN.mintHINKUBN1
            .intHINKUBN2 = udtSYOHN.mintHINKUBN2
            .intGENKA = udtSYOHN.mintGENKA
            .intPRES = udtSYOHN.mintPRES
            .intJAN_Flag = intJAN_Flag
            .strNAME = udtSYOHN.mstrNM
            '2017/12/07 カラー名・サイズ名の管理書き込み方法変更
            If gblnColorNameType = True Then
                .strCOLONAME = udtSYOHN.mstrCOLOR
            Else
                .strCOLONAME = fncGetNM_MyTable(gdtbCOLOR, udtSYOHN.mintCOLONO)
                .strCOLONAME = fncTrimByteSize(.strCOLONAME, 10)
            End If
            '2017/12/07 カラー名・サイズ名の管理書き込み方法変更
            If gblnSizeNameType Then
                .strSIZENAME = udtSYOHN.mstrSSIZE
            Else
                .strSIZENAME = fncGetNM_MyTable(gdtbSIZE, udtSYOHN.mintSIZENO)
                .strSIZENAME = fncTrimByteSize(.strSIZENAME, 10)
            End If
            .intSIRTAX = udtSYOHN.mintSIRTAX
            .intSSDATE = udtSYOHN.mintSSDATE
            .intESDATE = udtSYOHN.mintESDATE
        End With

        ' 明細データにバラデータを保持（在庫数しかないデータも対象）
        If udtSYOHN.mintSETKUB = SET_KBN._1_SET品 AndAlso udtM.intTNAERR = 0 AndAlso udtM.decKOSU <> 0 Then
            ret = fncAdd棚卸バラ(udtM, udtSYOHN)
            '1つ以上取り込めなかったら考慮しない
            If ret <= 0 Then
                udtM.intMKUBN = SET_KBN._0_通常
                ret = 0
            End If
        End If

        If 0 <= ret Or gblnErrOK Then
            ' 在庫数0は取らない
            ' 在庫マイナスは残しておく
            If udtM.decKOSU <> 0 Then
                mlstM.Add(udtM)
            End If

            ' The record number is queued even when a zero-count row was not added, so
            ' fnc棚卸_1伝票_Insert marks that record as sent too.
            mlstRecNum.Add(glngNowRecNum)
        End If

        fncAdd棚卸明細 = ret
    End Function

    ''' <summary>
    ''' 棚卸バラ追加
    ''' </summary>
    ''' <param name="udtM">棚卸情報</param>
    ''' <param name="udtSYOHN">商品情報</param>
    ''' <returns>取り込んだバラ数/0以下:失敗</returns>
    Private Function fncAdd棚卸バラ(ByVal udtM As clsTNAT.ClsTNAT.Data_M, ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data) As Integer

        ' Starting at True, this flag makes each component row be built whether or not its product
        ' lookup succeeds.
        Dim blnErrOK As Boolean = True
        Dim udtMB As New clsTNAT.ClsTNAT.Data_M
        Dim i As Integer = 0
        Dim int最大セット数 As Integer
        Dim blnRet As Boolean

        With gobjSETMF
            .mintKaisya = udtSYOHN.mintKAISYA
            .mintTenpo = udtSYOHN.mintTENPO
            .mlngCd = udtSYOHN.mlngCD
            ' When the store-lock setting is enabled, the set master is read with store 0 instead
            ' of the product's store.
            If gintSyohnTenpoLock = Byte_定数.gbyte有効 Then
                .mintTenpo = 0
            End If
        End With

        '該当セットマスタレコード読込
        int最大セット数 = gobjSETMF.fncGetAll()

        ' fncGetAll returns the component count loaded into gobjSETMF.mudtSETMF, which is read
        ' from index 1. Zero or a negative result is passed straight back, and the caller then
        ' treats the item as a normal one.
        If int最大セット数 <= 0 Then
            Return int最大セット数
        End If

        For i = 1 To int最大セット数

            ' gobjSYOHN is a global object, so it is cleared and refilled with the component's
            ' company, store and JAN before each lookup. Parent values come from udtSYOHN and udtM
            ' instead.
            gobjSYOHN.sub商品_Clear_All()
            With gobjSYOHN
                .mudtSYOHN(0).mintKAISYA = gintIni会社
                .mudtSYOHN(0).mintTENPO = udtSYOHN.mintTENPO
                .mudtSYOHN(0).mlngCD = gobjSETMF.mudtSETMF(i).mlngJAN
            End With

            'セット構成ＪＡＮコードを元に商品情報を取得
            blnRet = gobjSYOHN.fnc商品_get()
            If blnRet = True Or blnErrOK = True Then
                With udtMB
                    ' Component rows keep the parent's line index, line number, date, time, count
                    ' number and person, and are told apart by the set master's line number in
                    ' intBGYO.
                    .intLine = udtM.intLine      '行Index
                    .intMKUBN = gobjSYOHN.mudtSYOHN(0).mintSETKUB 'セット区分
                    .intGYO = udtM.intGYO           '行番号
                    .intBGYO = gobjSETMF.mudtSETMF(i).mintGYO '見出番号
                    .intSDATE = udtM.intSDATE        '作成日付
                    .intSTIME = udtM.intSTIME         '作成時刻
                    .intTANA = udtM.intTANA            '棚卸番号
                    '2013/08/13　ICSデータの依頼者コードを使用するように修正
                    .lngTANTO = udtM.lngTANTO  '依頼者コード
                    .intSIIRE = gobjSYOHN.mudtSYOHN(0).mintSIIRE  '仕入先名
                    .intMAKER = gobjSYOHN.mudtSYOHN(0).mintMAKER  'かな名（メーカー名？）
                    .intBUMON = gobjSYOHN.mudtSYOHN(0).mintBUMON  '部門
                    .lngJAN = gobjSETMF.mudtSETMF(i).mlngJAN      'JAN.CD
                    .intITAK = gobjSYOHN.mudtSYOHN(0).mintITAK    '委託区分
                    .intTAXKUBN = gobjSYOHN.mudtSYOHN(0).mintSIRTAX
                    ' Component quantity is the per-set quantity times the parent's counted
                    ' quantity: 2 per set with 3 sets counted gives 6.
                    .decKOSU = gobjSETMF.mudtSETMF(i).mdecKOSU * udtM.decKOSU   '棚入数（数量）（更新後）
                    ' Unit prices come from the set master row, not from the component's product
                    ' data.
                    .decDKIN = gobjSETMF.mudtSETMF(i).mdecDKIN   '原単価（仕入）
                    .decDKINS = gobjSETMF.mudtSETMF(i).mdecDKINS
                    .decUKIN = gobjSETMF.mudtSETMF(i).mdecUKIN    '上代（売上）単価
                    .decUKINS = gobjSETMF.mudtSETMF(i).mdecUKINS

                    '2016/08 09消費税対応
                    .decDKEI = fncRound(.decDKIN * .decKOSU, 0, gintRound棚卸_原価) '仕入金額（仮）
                    .decDKEIS = fncRound(.decDKINS * .decKOSU, 0, gintRound棚卸_原価) '仕入金額（仮２）
                    .decUKEI = fncRound(.decUKIN * .decKOSU, 0, gintRound棚卸_売価) '上代（売上）単価
                    .decUKEIS = fncRound(.decUKINS * .decKOSU, 0, gintRound棚卸_売価) '消費税額（売上）単価

                    .intSKUBN = 1   'セット区分
                    .intTNAERR = 0
                    '部門マスタに課税区分が設定されている場合
                    If .intTAXKUBN = Byte_SIRTAX.省略 Then
                        gobjBumon.mudtBUMON = New clsBUMON.mclsBUMON.Data(0) {}
                        gobjBumon.mudtBUMON(0).mintKAISYA = gintIni会社
                        gobjBumon.mudtBUMON(0).mintCD = .intBUMON
                        If gobjBumon.fnc部門_get() Then
                            .intTAXKUBN = gobjBumon.mudtBUMON(0).mintSIRTAX
                        End If
                    End If
                    .strHINBAN = gobjSYOHN.mudtSYOHN(0).mstrHINBAN
                    .intCOLONO = gobjSYOHN.mudtSYOHN(0).mintCOLONO
                    .intSIZENO = gobjSYOHN.mudtSYOHN(0).mintSIZENO
                    .intKISETU = gobjSYOHN.mudtSYOHN(0).mintKISETU
                    .intKIKAKCD1 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD1
                    .intKIKAKCD2 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD2
                    .intKIKAKCD3 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD3
                    .intKIKAKCD4 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD4
                    .intKIKAKCD5 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD5
                    .intKIKAKCD6 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD6
                    .intHINKUBN1 = gobjSYOHN.mudtSYOHN(0).mintHINKUBN1
                    .intHINKUBN2 = gobjSYOHN.mudtSYOHN(0).mintHINKUBN2
                    .intGENKA = gobjSYOHN.mudtSYOHN(0).mintGENKA
                    .intPRES = gobjSYOHN.mudtSYOHN(0).mintPRES
                    .intJAN_Flag = 0
                    .strNAME = gobjSYOHN.mudtSYOHN(0).mstrNM
                    '2017/12/07 カラー名・サイズ名の管理書き込み方法変更
                    If gblnColorNameType = True Then
                        .strCOLONAME = gobjSYOHN.mudtSYOHN(0).mstrCOLOR
                    Else
                        .strCOLONAME = fncGetNM_MyTable(gdtbCOLOR, gobjSYOHN.mudtSYOHN(0).mintCOLONO)
                        .strCOLONAME = fncTrimByteSize(.strCOLONAME, 10)
                    End If
                    '2017/12/07 カラー名・サイズ名の管理書き込み方法変更
                    If gblnSizeNameType Then
                        .strSIZENAME = gobjSYOHN.mudtSYOHN(0).mstrSSIZE
                    Else
                        .strSIZENAME = fncGetNM_MyTable(gdtbSIZE, gobjSYOHN.mudtSYOHN(0).mintSIZENO)
                        .strSIZENAME = fncTrimByteSize(.strSIZENAME, 10)
                    End If
                    .intSIRTAX = gobjSYOHN.mudtSYOHN(0).mintSIRTAX
                    .intSSDATE = gobjSYOHN.mudtSYOHN(0).mintSSDATE
                    .intESDATE = gobjSYOHN.mudtSYOHN(0).mintESDATE
                End With

                ' Component rows for every set item on the slip accumulate here until the insert.
                mlstBara.Add(udtMB)
            Else
                '落としたことを示すため、明細は自動削除
                int最大セット数 = -1
                Exit For
            End If
        Next

        ' On the normal path this is the number of component rows added for this item.
        Return int最大セット数
    End Function

    ''' <summary>
    ''' 棚卸明細配列初期化
    ''' </summary>
    Public Sub subClear棚卸()

        ' Empties all three lists so the next slip starts fresh; fnc棚卸_1伝票_Insert calls this after
        ' every insert attempt.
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

    ''' <summary>
    ''' 棚卸Insert処理
    ''' </summary>
    ''' <returns>True:成功/False:失敗</returns>
    Public Function fnc棚卸_1伝票_Insert() As Boolean

        Dim blnRet As Boolean = False 'DBアクセス結果

        '書込み
        gobjTNATZ.mudtM = New clsTNAT.ClsTNAT.Data_M(mlstM.Count) {}
        gobjTNATZ.mudtMB = New clsTNAT.ClsTNAT.Data_M(mlstBara.Count) {}
        ' Arrays are sized Count + 1 and filled from index 1, leaving element 0 empty, so the max
        ' indexes set below equal the row counts. For example, 3 rows give a 4-element array with
        ' max 3.
        mlstM.CopyTo(gobjTNATZ.mudtM, 1)
        mlstBara.CopyTo(gobjTNATZ.mudtMB, 1)

        ' The key comes from the last fncAdd棚卸明細 call.
        gobjTNATZ.mudtKey = mudtKey

        With gobjTNATZ
            .mintTNMTNO = gintIni端末
            .mintKaisya = gintIni会社
            .mstrPGMID = gstrPGMID
            .mintM_udt_Max = gobjTNATZ.mudtM.Length - 1
            .mintMB_udt_Max = gobjTNATZ.mudtMB.Length - 1
        End With

        ' Up to three insert attempts with a 5-second pause between them. i ends as the attempt
        ' that succeeded or the last one tried, which is the value logged.
        Dim i As Integer = 1
        Do
            blnRet = gobjTNATZ.FncTNATZ_Insert_Syori()
            If blnRet = True Or i = 3 Then
                Exit Do
            End If
            System.Threading.Thread.Sleep(5000)
            i += 1
        Loop While i <= 3

        '書き込み成功 → 送信済み
        If blnRet = True Then
            ' Marks every queued source record as sent; on failure the detail count is added to
            ' the failure total instead.
            fncReWriteFlg_C(mlstRecNum)
        Else
            gint書込失敗件数 += gobjTNATZ.mintM_udt_Max
        End If

        ' After logging, the lists are cleared whatever the outcome, so rows from a failed insert
        ' are not retried by a later call.
        Write_Log("棚卸Insert", String.Concat(New String() {"棚卸Insert Ret=", blnRet.ToString, "  リトライ回数=", i.ToString, "  明細件数=", gobjTNATZ.mintM_udt_Max.ToString, "  バラ件数=", gobjTNATZ.mintMB_udt_Max.ToString}))

        'クリア
        subClear棚卸()

        Return blnRet

    End Function

#End Region


End Module
