' Turns split sales-slip records into detail rows, set-component rows and summary rows, fills in
' missing product and customer masters along the way, and writes the finished slip through
' gobjURTZ. fncSetMeisaiData runs once per detail record into lstM, and fncAdd売上バラ expands a set
' item into component rows in lstBara. subSetGoukeiData runs once per summary record into lstT,
' and its first row sets the slip key. fncCheckExistsInsert then copies all three lists into
' gobjURTZ, writes the slip if it is not already stored, logs the outcome and clears the lists.
' The global objects gobjSYOHN, gobjBumon, gobjSName and gobjKmf act as single-record buffers at
' element 0, so each lookup overwrites the last and values must be copied out before the next
' lookup. Option Strict Off lets string fields be assigned straight to numeric members.
Option Strict Off
Option Explicit On

Imports System.Data.OracleClient
Imports System.Math

Module mod売上共通

    ''' <summary>
    ''' Builds one detail row from a split slip record and appends it to lstM. Fields used here
    ''' include 2 store, 8 line, 9 clerk, 10 department, 12 product code, 16 quantity, and 17 and 18
    ''' price without and with tax. All master-derived values come from whatever gobjSYOHN holds
    ''' after the lookup or creation. The returned blnFind holds the product lookup, or the
    ''' department lookup when there is no product code.
    ''' </summary>
    Public Function fncSetMeisaiData(ByVal strFields() As String, ByVal lstM As List(Of clsURTZ.ClsURTZ.Data_M)) As Boolean
        ' Holds the last lookup made in whichever branch runs. When the product is re-searched
        ' under store 0, that store-0 result is what gets returned.
        Dim blnFind As Boolean
        Dim udtM As New clsURTZ.ClsURTZ.Data_M
        Dim decGenkaRitu As Decimal

        ' A product code of zero marks a line sold by department only. CLng raises an exception on
        ' text that is not numeric.
        Dim Jan As Long = CLng(strFields(Field_M.JAN))
        ' Shrinks the department buffer to one cleared element, so the lookup key below does not
        ' mix with values from an earlier record.
        ReDim gobjBumon.mudtBUMON(0)

        If Jan = 0 Then

            'マスターが無い場合は部門粗利率を原価として仮登録する 20130905
            gobjBumon.mudtBUMON(0).mintKAISYA = gintNowKaisya
            gobjBumon.mudtBUMON(0).mintCD = CInt(strFields(Field_M.BUMON))
            blnFind = gobjBumon.fnc部門_get()

            '仮登録する原価は粗利率。この場合は進捗累計テーブルの粗利率を使う
            decGenkaRitu = gobjBumon.mudtBUMON(0).mdecGENKARITU
            ' A department that exists but has no stored rate falls back to the store's recent
            ' cost ratio. If the department is not found, the rate stays at the cleared value of
            ' zero, which makes the cost price zero.
            If decGenkaRitu = 0 And blnFind = True Then
                decGenkaRitu = Get原価率(gobjBumon.mudtBUMON(0).mintCD, strFields(Field_M.TENPO))
            End If

            With gobjSYOHN
                Call .sub商品_Clear_All()
                '各項目の初期値を設定
                .mudtSYOHN(0).mintURITAX = gobjBumon.mudtBUMON(0).mintURITAX
                .mudtSYOHN(0).mintBUMON = gobjBumon.mudtBUMON(0).mintCD
                .mudtSYOHN(0).mintITAK = gobjBumon.mudtBUMON(0).mintIKUBN
                ' The cost price is the slip's selling price scaled by a percentage rate. Example:
                ' URKIN 1000 at rate 62.5 gives 625 before fncRound applies gint端数処理.
                .mudtSYOHN(0).mdecDKIN = CDec(strFields(Field_M.URKIN)) * decGenkaRitu / 100
                .mudtSYOHN(0).mdecDKIN = fncRound(.mudtSYOHN(0).mdecDKIN, 0, gint端数処理)    '20130708　小数第２位四捨五入
                .mudtSYOHN(0).mdecDKINS = fncGet税込額(.mudtSYOHN(0).mdecDKIN, gint端数処理, .mudtSYOHN(0).mintBUMON)
                ' The selling prices are copied from the slip, so a line without a product code
                ' reproduces exactly what was rung.
                .mudtSYOHN(0).mdecUKIN = CDec(strFields(Field_M.URKIN))
                .mudtSYOHN(0).mdecUKINS = CDec(strFields(Field_M.URKINS))
            End With
        Else
            '商品検索
            Call gobjSYOHN.sub商品_Clear_All()
            ' Under the store lock, products are looked up and created under store 0 instead of
            ' the slip's store.
            If gintSyohnTenpoLock = Byte_定数.gbyte有効 Then
                gobjSYOHN.mudtSYOHN(0).mintTENPO = 0
            Else
                gobjSYOHN.mudtSYOHN(0).mintTENPO = CInt(strFields(Field_M.TENPO))
            End If
            With gobjSYOHN
                .mudtSYOHN(0).mintKAISYA = gintNowKaisya
                .mudtSYOHN(0).mlngCD = Jan
                blnFind = gobjSYOHN.fnc商品_get()
            End With
            ' A record carrying a delete date is treated the same as a missing one.
            If blnFind = False Or gobjSYOHN.mudtSYOHN(0).mintDELDATE <> 0 Then
                ' Without the create flag, the line is still built from whatever gobjSYOHN holds
                ' after the failed lookup.
                If gblnCreateFlagSyohn Then
                    With gobjSYOHN
                        ' 全店検索
                        .mudtSYOHN(0).mintKAISYA = gintNowKaisya
                        .mudtSYOHN(0).mintTENPO = 0
                        .mudtSYOHN(0).mlngCD = Jan
                        ' A live store-0 master makes CreateSyohn copy it into a store record
                        ' (True). Otherwise CreateSyohn builds a placeholder product from the
                        ' department (False).
                        blnFind = gobjSYOHN.fnc商品_get()
                        If blnFind = True And gobjSYOHN.mudtSYOHN(0).mintDELDATE = 0 Then
                            Call CreateSyohn(strFields, True)
                        Else
                            Call CreateSyohn(strFields, False)
                        End If
                    End With
                End If
            End If
        End If
        '-------------------------------------------------
        'メインデータ設定
        '-------------------------------------------------
        udtM.intLine = lstM.Count + 1
        ' Only records with at least 30 fields carry the pack columns. Shorter records are treated
        ' like MKUBN 0 and take the set class from the product master.
        If UBound(strFields) >= 29 Then '20130920
            ' Example: MKUBN 3 gives intMKUBN 1, BGYO from the record and PACKFLAG 3, while MKUBN
            ' 4 gives intMKUBN 2 and PACKFLAG 4. Any other value leaves all three at the defaults
            ' of the new row.
            Select Case CInt(strFields(Field_M.MKUBN))
                Case 0
                    udtM.intMKUBN = gobjSYOHN.mudtSYOHN(0).mintSETKUB
                    udtM.intBGYO = 0
                    udtM.intPACKFLAG = 0
                Case 3, 4
                    If CInt(strFields(Field_M.MKUBN)) = 3 Then
                        udtM.intMKUBN = 1
                    Else
                        udtM.intMKUBN = 2
                    End If
                    udtM.intBGYO = CInt(strFields(Field_M.BGYO))
                    udtM.intPACKFLAG = CInt(strFields(Field_M.MKUBN))
            End Select
        Else
            udtM.intMKUBN = gobjSYOHN.mudtSYOHN(0).mintSETKUB
            udtM.intBGYO = 0
            udtM.intPACKFLAG = 0
        End If
        udtM.intGYO = CInt(strFields(Field_M.GYO))
        udtM.lngTANTO = CLng(strFields(Field_M.TANTO))
        udtM.intSIIRE = gobjSYOHN.mudtSYOHN(0).mintSIIRE
        udtM.intMAKER = gobjSYOHN.mudtSYOHN(0).mintMAKER
        udtM.intBUMON = CInt(strFields(Field_M.BUMON))
        udtM.intKYKSU = CInt(strFields(Field_M.KYKSU))

        '再計算の場合 前回のｷｰを保存
        udtM.lngJan_Old = 0
        udtM.decZKOSU_Old = 0
        udtM.decZDKEI_Old = 0
        udtM.decZUKEI_Old = 0

        udtM.lngJAN = CLng(strFields(Field_M.JAN))
        udtM.intMIX = CInt(strFields(Field_M.MIX))
        udtM.intITAK = gobjSYOHN.mudtSYOHN(0).mintITAK
        udtM.intTOKUBAI = CInt(strFields(Field_M.TOKUBAI))
        udtM.intTAXKUBN = CInt(strFields(Field_M.TAXKUBN))
        udtM.decKOSU = CDec(strFields(Field_M.KOSU))

        '個数×単価＝金額ではない場合があるので、金額は自律マスタの金額を使用する。
        udtM.decDKIN = gobjSYOHN.mudtSYOHN(0).mdecDKIN
        udtM.decDKINS = gobjSYOHN.mudtSYOHN(0).mdecDKINS
        udtM.decUKIN = gobjSYOHN.mudtSYOHN(0).mdecUKIN
        udtM.decUKINS = gobjSYOHN.mudtSYOHN(0).mdecUKINS

        udtM.decURKIN = CDec(strFields(Field_M.URKIN))
        udtM.decURKINS = CDec(strFields(Field_M.URKINS))

        ' The extensions are unit price times quantity, rounded to zero digits. Cost uses
        ' gintRound売上_原価 and selling price uses gintRound売上_売価, so the two sides can round
        ' differently. Example: DKIN 120 times KOSU 3 gives 360.
        udtM.decDKEI = fncRound(udtM.decDKIN * udtM.decKOSU, 0, gintRound売上_原価)   '20172016災対２Ａ外税対応対応
        udtM.decDKEIS = fncRound(udtM.decDKINS * udtM.decKOSU, 0, gintRound売上_原価) '20180112災対２Ａ総額税率違い対応
        udtM.decUKEI = fncRound(udtM.decUKIN * udtM.decKOSU, 0, gintRound売上_売価)   '20160607更新
        udtM.decUKEIS = fncRound(udtM.decUKINS * udtM.decKOSU, 0, gintRound売上_売価)

        ' URKEN and URKES are the slip's own line amounts, separate from UKEI, which is the master
        ' price times the quantity. The discount derivation below relies on the gap between them.
        udtM.decURKEN = CDec(strFields(Field_M.URKEI))
        udtM.decURKES = CDec(strFields(Field_M.URKEIS))
        udtM.intNKUBN = CInt(strFields(Field_M.NKUBN))

        '値引計算方法に合わせて計算する 20170220A
        If gbln値引計算 = True Then
            ' When gbln値引計算 is on, the slip's discount is taken as is.
            udtM.decNEBK = CDec(strFields(Field_M.NEBK))
        Else
            ' A zero discount on the slip stays zero even if UKEI and URKEN differ. Otherwise the
            ' discount is rebuilt as master extension minus slip amount. Example: UKEI 1000 and
            ' URKEN 880 give NEBK 120.
            If CDec(strFields(Field_M.NEBK)) = 0 Then
                udtM.decNEBK = 0                                      '20170924依頼082着服。
            Else
                udtM.decNEBK = udtM.decUKEI - udtM.decURKEN
            End If
        End If

        udtM.decNEBKS = CDec(strFields(Field_M.NEBKS))
        udtM.decSKEIANBN = CDec(strFields(Field_M.SKEIANBN))
        udtM.decMIXANBN = CDec(strFields(Field_M.MIXANBN))
        udtM.decTAXANBN = 0
        ' Both KYKSO members come from the same field. The first is assigned through CDec and
        ' relies on implicit conversion.
        udtM.intKYKSO = CDec(strFields(Field_M.KYKSO))
        udtM.intKYKSO1 = CInt(strFields(Field_M.KYKSO))
        udtM.intUTIME = CInt(strFields(Field_M.UTIME))
        udtM.intZKOSIN = 0 '前回更新された
        '-------------------------------------------------
        '商品データからの設定
        '-------------------------------------------------
        udtM.strHINBAN = "" & gobjSYOHN.mudtSYOHN(0).mstrHINBAN
        udtM.intCOLONO = gobjSYOHN.mudtSYOHN(0).mintCOLONO
        udtM.intSIZENO = gobjSYOHN.mudtSYOHN(0).mintSIZENO
        udtM.intKISETU = gobjSYOHN.mudtSYOHN(0).mintKISETU
        udtM.intKIKAKCD1 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD1
        udtM.intKIKAKCD2 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD2
        udtM.intKIKAKCD3 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD3
        udtM.intKIKAKCD4 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD4
        udtM.intKIKAKCD5 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD5
        udtM.intKIKAKCD6 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD6
        udtM.intHINKUBN1 = gobjSYOHN.mudtSYOHN(0).mintHINKUBN1
        udtM.intHINKUBN2 = gobjSYOHN.mudtSYOHN(0).mintHINKUBN2
        udtM.intGENKA = gobjSYOHN.mudtSYOHN(0).mintGENKA
        udtM.intPRES = gobjSYOHN.mudtSYOHN(0).mintPRES

        udtM.intJAN_Flag = 0 '前回ＭＡＸを超えていないケース

        '-------------------------------------------------
        '商品名(名称種類〇（商品は551）区分９ＣＤ１で取得)
        '-------------------------------------------------
        udtM.strNAME = "" & gobjSYOHN.mudtSYOHN(0).mstrNM '20100407
        ' When gintIniMATE is 1, the color and size names are never assigned and keep the defaults
        ' of the new row.
        If gintIniMATE = 1 Then
            '-----------------------------------------
            'イニマテの検品コードは検品色とカラーサイズマスタで素早く表示できる。
            'よって色とサイズはブランク
            '-----------------------------------------
        Else
            '-------------------------------------------------
            '色名称
            '20140119　ｶﾗｰとｻｲｽﾞは名称種類を参照
            '-------------------------------------------------
            udtM.strCOLONAME = ""
            ' The color name comes either from the product's own color text or from the name table
            ' under main 8, keyed by color number. It stays empty when that lookup fails.
            If gblnColorNameType = True Then
                udtM.strCOLONAME = "" & gobjSYOHN.mudtSYOHN(0).mstrCOLOR
            Else
                gobjSName.subその他名_Clear_All()
                With gobjSName
                    .mintKaisya = gintNowKaisya
                    .mintMain = 8
                    .mlngSub = gobjSYOHN.mudtSYOHN(0).mintCOLONO
                End With
                If gobjSName.fncSname_Check() Then
                    udtM.strCOLONAME = "" & gobjSName.mstrSname_Name
                End If
            End If
            '-------------------------------------------------
            'サイズ名称
            '-------------------------------------------------
            udtM.strSIZENAME = ""
            ' Same choice for size, using the product's size text or the name table under main 6
            ' keyed by size number.
            If gblnSizeNameType = True Then
                udtM.strSIZENAME = "" & gobjSYOHN.mudtSYOHN(0).mstrSSIZE
            Else
                gobjSName.subその他名_Clear_All()
                With gobjSName
                    .mintKaisya = gintNowKaisya
                    .mintMain = 6
                    .mlngSub = gobjSYOHN.mudtSYOHN(0).mintSIZENO
                End With
                If gobjSName.fncSname_Check() Then
                    udtM.strSIZENAME = "" & gobjSName.mstrSname_Name
                End If
            End If
            '-------------------------------------------------
        End If
        '-------------------------------------------------
        '仕入課税区分
        '-------------------------------------------------
        udtM.intSIRTAX = gobjSYOHN.mudtSYOHN(0).mintSIRTAX
        '-------------------------------------------------
        '売単価、売上額
        '-------------------------------------------------
        If 0 < CLng(strFields(Field_M.JAN)) AndAlso gblnUpdateFlagSyohn = True AndAlso udtM.decNEBKS = 0 Then
            If udtM.decNEBK = 0 AndAlso udtM.decSKEIANBN = 0 AndAlso udtM.decMIXANBN = 0 Then
                Call UpdateSyohnUKIN(strFields)
            End If
        End If

        '-------------------------------------------------
        '美建連項目纏 20170427
        '-------------------------------------------------
        If strFields.Length > 34 Then
            udtM.intMENKUBN = CInt(strFields(Field_M.MENKUBN))
            udtM.intMEN_KIN = CInt(strFields(Field_M.MEN_KIN))
            ' The trimmed text is cut by fncTrimByteSize to 3, and that cut text is also the key
            ' used for the code lookup.
            udtM.strMEN_STATE = fncTrimByteSize(Trim(strFields(Field_M.MEN_STATE)), 3)
            'マスター参照する
            udtM.intMEN_STATE_CD = Get国籍Code(udtM.strMEN_STATE)
        End If
        ' The row is appended only after every lookup has finished. Each call adds exactly one row
        ' to the caller's list.
        lstM.Add(udtM)

        Return blnFind
    End Function

    ''' <summary>
    ''' Expands the set item udtM into one row per component from the set master, then spreads the
    ''' gap between the component amounts and the parent's line amount over those rows as discounts.
    ''' Returns the component count, or the zero or negative value from fncGetAll unchanged, or -1
    ''' when a component is missing from the product master. Rows added before a missing component
    ''' stay in lstBara and still receive the correction.
    ''' </summary>
    Public Function fncAdd売上バラ(ByVal udtM As clsURTZ.ClsURTZ.Data_M, _
                            ByRef lstBara As List(Of clsURTZ.ClsURTZ.Data_M), ByVal intTenpo As Integer) As Integer
        Dim blnFind As Boolean
        Dim udtBara As New clsURTZ.ClsURTZ.Data_M
        Dim decNEBKSA As Decimal
        Dim decNEBKSAS As Decimal
        Dim decKOMENEBKS As Decimal
        Dim decKOMENEBKSS As Decimal
        Dim decKOMENKIN As Decimal
        Dim decKOMENKINS As Decimal
        Dim intCnt As Integer
        Dim intSAIDAI As Integer
        Dim intS As Integer
        Dim intE As Integer
        Dim decSAIDAI As Decimal
        Dim intSAIDAI1 As Integer

        intS = 0
        intE = 0
        decNEBKSA = 0
        decNEBKSAS = 0
        ' Marks where this call's rows begin in lstBara, so the correction below touches only
        ' them.
        intCnt = lstBara.Count
        With gobjSETMF
            .mintKaisya = gintNowKaisya
            .mintTenpo = intTenpo
            .mlngCd = udtM.lngJAN
            ' Under the store lock the set master, and the component products below, are read from
            ' store 0.
            If gintSyohnTenpoLock = Byte_定数.gbyte有効 Then
                .mintTenpo = 0
            End If
            ' fncGetAll fills mudtSETMF from index 1 and returns how many components it loaded,
            ' which is why the loop runs from 1 to intE.
            intE = gobjSETMF.fncGetAll()
            If intE <= 0 Then
                Return intE
            End If
        End With
        For intS = 1 To intE
            Call gobjSYOHN.sub商品_Clear_All()
            With gobjSYOHN
                .mudtSYOHN(0).mintKAISYA = gintNowKaisya
                ' Component products follow the same store-lock rule as the set master.
                .mudtSYOHN(0).mintTENPO = If(gintSyohnTenpoLock = Byte_定数.gbyte有効, 0, intTenpo)
                .mudtSYOHN(0).mlngCD = gobjSETMF.mudtSETMF(intS).mlngJAN
                blnFind = gobjSYOHN.fnc商品_get()
            End With
            If blnFind = True Then
                '-------------------------------------------------
                'メインデータ設定
                '-------------------------------------------------
                udtBara.intLine = udtM.intLine
                udtBara.intMKUBN = gobjSYOHN.mudtSYOHN(0).mintSETKUB
                udtBara.intBGYO = gobjSETMF.mudtSETMF(intS).mintGYO
                udtBara.lngTANTO = udtM.lngTANTO
                udtBara.intSIIRE = gobjSYOHN.mudtSYOHN(0).mintSIIRE
                udtBara.intMAKER = gobjSYOHN.mudtSYOHN(0).mintMAKER
                udtBara.intBUMON = gobjSYOHN.mudtSYOHN(0).mintBUMON
                udtBara.intKYKSU = 1
                udtBara.lngJAN = gobjSETMF.mudtSETMF(intS).mlngJAN
                udtBara.intMIX = 0
                udtBara.intITAK = gobjSYOHN.mudtSYOHN(0).mintITAK
                udtBara.intTOKUBAI = 0
                udtBara.intTAXKUBN = gobjSYOHN.mudtSYOHN(0).mintURITAX
                ' The component quantity scales with the parent. Example: 2 per set times 3 sets
                ' sold gives 6.
                udtBara.decKOSU = gobjSETMF.mudtSETMF(intS).mdecKOSU * udtM.decKOSU
                udtBara.decDKIN = gobjSETMF.mudtSETMF(intS).mdecDKIN
                udtBara.decDKINS = gobjSETMF.mudtSETMF(intS).mdecDKINS
                udtBara.decUKIN = gobjSETMF.mudtSETMF(intS).mdecUKIN
                udtBara.decUKINS = gobjSETMF.mudtSETMF(intS).mdecUKINS
                ' Each component sells at its set-master price. Any difference from the parent's
                ' actual amount is handled afterwards as a discount.
                udtBara.decURKIN = udtBara.decUKIN
                udtBara.decURKINS = udtBara.decUKINS

                udtBara.decDKEI = fncRound(udtBara.decDKIN * udtBara.decKOSU, 0, gintRound売上_原価)   '20172016災対２Ａ外税対応
                udtBara.decDKEIS = fncRound(udtBara.decDKINS * udtBara.decKOSU, 0, gintRound売上_原価) '20180112災対２Ａ総額税率違い対応
                udtBara.decUKEI = fncRound(udtBara.decUKIN * udtBara.decKOSU, 0, gintRound売上_売価)   '20160607更新
                udtBara.decUKEIS = fncRound(udtBara.decUKINS * udtBara.decKOSU, 0, gintRound売上_売価)
                ' The component line amount is the rounded set-master price times the quantity. It
                ' feeds both this row and the running total below.
                udtBara.decURKEN = fncRound(udtBara.decURKIN * udtBara.decKOSU, 0, gintRound売上_売価) '20160607補正　売上額と一致しない場合があると指摘あり
                udtBara.decURKES = fncRound(udtBara.decURKINS * udtBara.decKOSU, 0, gintRound売上_売価)

                ' These running totals are the denominators for the pro-rata split.
                decNEBKSA = decNEBKSA + udtBara.decURKEN
                decNEBKSAS = decNEBKSAS + udtBara.decURKES

                ' The discount fields start at zero and are filled only by the correction pass.
                udtBara.intNKUBN = 0
                udtBara.decNEBK = 0
                udtBara.decNEBKS = 0
                udtBara.decSKEIANBN = 0
                udtBara.decMIXANBN = 0
                udtBara.decTAXANBN = 0
                udtBara.intKYKSO = 0
                udtBara.intKYKSO1 = 0
                udtBara.intUTIME = udtM.intUTIME
                udtBara.intZKOSIN = 0 '前回更新された
                udtBara.intchkDelete = TRADING_ZUN._0_通常
                '-------------------------------------------------
                '商品データからの設定
                '-------------------------------------------------
                udtBara.strHINBAN = gobjSYOHN.mudtSYOHN(0).mstrHINBAN
                udtBara.intCOLONO = gobjSYOHN.mudtSYOHN(0).mintCOLONO
                udtBara.intSIZENO = gobjSYOHN.mudtSYOHN(0).mintSIZENO
                udtBara.intKISETU = gobjSYOHN.mudtSYOHN(0).mintKISETU
                udtBara.intKIKAKCD1 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD1
                udtBara.intKIKAKCD2 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD2
                udtBara.intKIKAKCD3 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD3
                udtBara.intKIKAKCD4 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD4
                udtBara.intKIKAKCD5 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD5
                udtBara.intKIKAKCD6 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD6
                udtBara.intHINKUBN1 = gobjSYOHN.mudtSYOHN(0).mintHINKUBN1
                udtBara.intHINKUBN2 = gobjSYOHN.mudtSYOHN(0).mintHINKUBN2
                udtBara.intGENKA = gobjSYOHN.mudtSYOHN(0).mintGENKA
                udtBara.intPRES = gobjSYOHN.mudtSYOHN(0).mintPRES

                udtBara.intJAN_Flag = 0   '前回ＭＡＸを超えていないケース

                '-------------------------------------------------
                '商品名(名称種類〇（商品は551）区分９ＣＤ１で取得)
                '-------------------------------------------------
                udtBara.strNAME = "" & gobjSYOHN.mudtSYOHN(0).mstrNM '20100815
                '-------------------------------------------------
                If udtBara.intTAXKUBN = 9 Then       '20160607補正　
                    With gobjBumon
                        '------------------------------
                        'キーセット
                        '------------------------------
                        .mudtBUMON(0).mintKAISYA = gintNowKaisya
                        .mudtBUMON(0).mintCD = udtBara.intBUMON

                        ' blnFind is reused here and by the name lookups. The loop has already
                        ' checked the product result, so this reuse does not affect which branch
                        ' runs.
                        blnFind = .fnc部門_get()
                        If blnFind = True Then
                            udtBara.intTAXKUBN = .mudtBUMON(0).mintURITAX
                        End If
                    End With
                End If
                If gintIniMATE = 1 Then
                    '-----------------------------------------
                    'イニマテの検品コードは検品色とカラーサイズマスタで素早く表示できる。
                    'よって色とサイズはブランク
                    '-----------------------------------------
                Else
                    '-------------------------------------------------
                    '色名称
                    '20140119　ｶﾗｰとｻｲｽﾞは名称種類を参照
                    '-------------------------------------------------
                    udtBara.strCOLONAME = ""
                    If gblnColorNameType = True Then
                        udtBara.strCOLONAME = "" & gobjSYOHN.mudtSYOHN(0).mstrCOLOR
                    Else
                        gobjSName.subその他名_Clear_All()
                        With gobjSName
                            .mintKaisya = gintNowKaisya
                            .mintMain = 8
                            .mlngSub = gobjSYOHN.mudtSYOHN(0).mintCOLONO
                        End With
                        blnFind = gobjSName.fncSname_Check()
                        If blnFind = True Then
                            udtBara.strCOLONAME = "" & gobjSName.mstrSname_Name
                        End If
                    End If
                    '-------------------------------------------------
                    'サイズ名称
                    '-------------------------------------------------
                    udtBara.strSIZENAME = ""
                    If gblnSizeNameType = True Then
                        udtBara.strSIZENAME = "" & gobjSYOHN.mudtSYOHN(0).mstrSSIZE
                    Else
                        gobjSName.subその他名_Clear_All()
                        With gobjSName
                            .mintKaisya = gintNowKaisya
                            .mintMain = 6
                            .mlngSub = gobjSYOHN.mudtSYOHN(0).mintSIZENO
                        End With
                        blnFind = gobjSName.fncSname_Check()
                        If blnFind = True Then
                            udtBara.strSIZENAME = "" & gobjSName.mstrSname_Name
                        End If
                    End If
                End If
                '-------------------------------------------------
                '仕入課税区分
                '-------------------------------------------------
                udtBara.intSIRTAX = gobjSYOHN.mudtSYOHN(0).mintSIRTAX
                lstBara.Add(udtBara)
            Else
                ' Stops at the first missing component and reports -1. Earlier rows are kept and
                ' still corrected below.
                intE = -1
                Exit For
            End If
        Next intS
        ' With no component row added by this call there is nothing to correct.
        If lstBara.Count = intCnt Then Return intE
        '--------------------------------------------------
        '明細．値引額＜＞中項目値引額の場合するの補正
        '--------------------------------------------------
        decKOMENEBKS = decNEBKSA - udtM.decURKEN
        decKOMENEBKSS = decNEBKSAS - udtM.decURKES
        decSAIDAI = 0
        intSAIDAI1 = intCnt
        decKOMENKIN = 0
        decKOMENKINS = 0

        ' Only the rows added by this call, from intCnt to the end of the list, are adjusted.
        For intSAIDAI = intCnt To lstBara.Count - 1
            udtBara = lstBara(intSAIDAI)
            '値引けている売単価がある　かつ　値引きしていない売単価が有る
            If decKOMENEBKS <> 0 AndAlso decNEBKSA <> 0 Then
                ' Each row takes the difference in proportion to its own amount, and the division
                ' runs only when the total is non-zero. Example: 67 times 500/1000 = 33.5 becomes
                ' 33, then 20 and 13, which add up to 66. Int rounds toward negative infinity, so
                ' a negative difference such as -33.5 becomes -34.
                udtBara.decNEBK = Int(decKOMENEBKS * udtBara.decURKEN / decNEBKSA)  'ここは特殊仕様：行うこと(経緯不明）
                udtBara.decURKEN = udtBara.decURKEN - udtBara.decNEBK
                ' NKUBN 1 marks the row as discounted.
                udtBara.intNKUBN = 1    '区分変更　Update起動 20170121
                decKOMENKIN = decKOMENKIN + udtBara.decNEBK
            End If
            '値引けている売単価がある　かつ　値引きしていない売単価が有る
            If decKOMENEBKSS <> 0 AndAlso decNEBKSAS <> 0 Then
                ' Same split for the tax-included side, using the tax-included totals.
                udtBara.decNEBKS = Int(decKOMENEBKSS * udtBara.decURKES / decNEBKSAS)
                udtBara.decURKES = udtBara.decURKES - udtBara.decNEBKS
                udtBara.intNKUBN = 1    '区分変更　Update起動 20170121
                decKOMENKINS = decKOMENKINS + udtBara.decNEBKS
            End If
            '一番金額が多い部分を記録する
            lstBara(intSAIDAI) = udtBara
            ' This records the row with the largest tax-included amount after its share is taken.
            ' Strict less-than keeps the first row on a tie, and the first row added by this call
            ' stays when none is positive. That row takes the remainder for both the tax-excluded
            ' and the tax-included side.
            If decSAIDAI < udtBara.decURKES Then
                decSAIDAI = udtBara.decURKES
                intSAIDAI1 = intSAIDAI
            End If
        Next
        '-------------------------------------------------
        '端数は一番金額が多い部分に吸収する
        '-------------------------------------------------
        If decKOMENKIN <> decKOMENEBKS Then
            udtBara = lstBara(intSAIDAI1)
            udtBara.decNEBK = udtBara.decNEBK + (decKOMENEBKS - decKOMENKIN)
            udtBara.decURKEN = udtBara.decURKEN - (decKOMENEBKS - decKOMENKIN)
            lstBara(intSAIDAI1) = udtBara
        End If

        ' The tax-included remainder goes to the same row as the tax-excluded one.
        If decKOMENKINS <> decKOMENEBKSS Then
            udtBara = lstBara(intSAIDAI1)
            udtBara.decNEBKS = udtBara.decNEBKS + (decKOMENEBKSS - decKOMENKINS)
            udtBara.decURKES = udtBara.decURKES - (decKOMENEBKSS - decKOMENKINS)
            lstBara(intSAIDAI1) = udtBara
        End If
        Return intE
    End Function

    ''' <summary>
    ''' Builds one summary row from a summary record and appends it to lstT. For point rows it
    ''' recomputes the balance from the customer master. The first summary row of a slip also sets
    ''' the slip key in gobjURTZ and resolves the customer number.
    ''' </summary>
    Public Sub subSetGoukeiData(ByVal strFields() As String, ByVal lstT As List(Of clsURTZ.ClsURTZ.Data_T))
        Dim blnFind As Boolean
        Dim udtT As New clsURTZ.ClsURTZ.Data_T

        ' The row number is the list count before adding, so summary rows are numbered from 0.
        udtT.intGYO = lstT.Count

        udtT.lngTANTO = CLng(strFields(Field_G.TANTO))
        udtT.intKYKSO = CInt(strFields(Field_G.KYKSO))
        udtT.intUTIME = CInt(strFields(Field_G.UTIME))
        udtT.intDKUBN = CInt(strFields(Field_G.DKUBN))
        udtT.DecDATA1 = CDec(strFields(Field_G.DATA1))
        udtT.DecDATA2 = CDec(strFields(Field_G.DATA2))
        udtT.DecDATA3 = CDec(strFields(Field_G.DATA3))
        udtT.DecDATA4 = CDec(strFields(Field_G.DATA4))
        udtT.DecDATA5 = CDec(strFields(Field_G.DATA5))
        udtT.DecDATA6 = CDec(strFields(Field_G.DATA6))
        udtT.DecDATA7 = CDec(strFields(Field_G.DATA7))
        udtT.DecDATA8 = CDec(strFields(Field_G.DATA8))
        udtT.DecDATA9 = CDec(strFields(Field_G.DATA9))
        udtT.DecDATA10 = CDec(strFields(Field_G.DATA10))
        udtT.DecDATA11 = CDec(strFields(Field_G.DATA11))
        udtT.DecDATA12 = CDec(strFields(Field_G.DATA12))
        udtT.DecDATA13 = CDec(strFields(Field_G.DATA13))

        udtT.strMEMO1 = " "
        udtT.strMEMO2 = " "

        ' For a DKUBN 28 row not flagged with DATA13 = 1, DATA5 becomes the master's POINT plus
        ' DATA2 plus DATA4. Example: 120 + 30 + 5 = 155.
        If udtT.intDKUBN = 28 And udtT.DecDATA13 <> 1 Then
            With gobjKmf
                .mudtKMF(0).mintKAISYA = gintNowKaisya
                .mudtKMF(0).mlngCCD = CLng(strFields(Field_G.CCD))
                blnFind = .fnc顧客_get2()
                If blnFind = True Then
                    udtT.DecDATA5 = .mudtKMF(0).mintPOINT + udtT.DecDATA2 + udtT.DecDATA4
                Else
                    ' On a failed customer lookup, DATA5 keeps the record's own value and the card
                    ' code is logged.
                    Write_Log("subSetGoukeiData", "■顧客ﾏｽﾀｰ取得失敗 CCD=" & strFields(Field_G.CCD))
                End If
            End With
        End If

        lstT.Add(udtT)

        ' Only the first summary row sets the key, so later rows of the same slip cannot change
        ' it.
        If lstT.Count = 1 Then
            With gobjURTZ
                .mudtKey.intS_DATE = CInt(strFields(Field_G.S_DATE))
                .mudtKey.intTENPO = CInt(strFields(Field_G.TENPO))
                .mudtKey.intREGNO = CInt(strFields(Field_G.REGNO))
                .mudtKey.intKUBN = CInt(strFields(Field_G.KUBN))
                .mudtKey.lngCCD = CLng(strFields(Field_G.CCD))
                gobjKmf.mintKaisya = gintNowKaisya
                'ｷｬｯｼｭカードCD=0の場合は即顧客NO
                If 0 < .mudtKey.lngCCD Then
                    If gobjKmf.fncGetByCCD(.mudtKey.lngCCD) Then
                        .mudtKey.lngKYAKU = gobjKmf.mudtKMF(0).mlngCD
                    Else
                        .mudtKey.lngKYAKU = .mudtKey.lngCCD
                        ' Make_Kyaku reads S_DATE, TENPO and CCD, which are already set above.
                        ' DDATE and DENP are set afterwards and are not read by it.
                        Call Make_Kyaku(gobjURTZ.mudtKey, udtT)   '20110920
                    End If
                Else
                    ' A card code of zero or less is used directly as the customer number, and no
                    ' lookup or creation takes place.
                    .mudtKey.lngKYAKU = .mudtKey.lngCCD
                End If
                .mudtKey.intDDATE = CInt(strFields(Field_G.DDATE))
                .mudtKey.intDENP = CInt(strFields(Field_G.DENP))
            End With
        End If

    End Sub

    ''' <summary>
    ''' Registers a placeholder customer whose code and card code both equal the slip's card code,
    ''' so later lookups by customer number find it. The join date is the slip's S_DATE. The result
    ''' of fnc顧客_新規 is not checked.
    ''' </summary>
    Public Sub Make_Kyaku(ByVal udtKey As clsURTZ.ClsURTZ.Data_Key, _
                            ByVal udtT As clsURTZ.ClsURTZ.Data_T)

        ' Clearing first keeps fields from the earlier card-code lookup out of the new record.
        Call gobjKmf.sub顧客_Clear_All()

        With gobjKmf
            .mudtKMF(0).mintKAISYA = gintNowKaisya
            .mudtKMF(0).mlngCD = udtKey.lngCCD
            .mudtKMF(0).mlngCCD = udtKey.lngCCD
            .mudtKMF(0).mstrNM = "？？？？？？？？？？"
            .mudtKMF(0).mstrKANA = "??????????"
            .mudtKMF(0).mintTENPO = udtKey.intTENPO
            .mudtKMF(0).mintNYUKAI = udtKey.intS_DATE
            .mudtKMF(0).mintMARR = 1
            .mudtKMF(0).mintTNMTNO = gintIni端末
            .mudtKMF(0).mstrPGMID = gstrPGMID
            Call .fnc顧客_新規()
        End With
    End Sub

    ''' <summary>
    ''' Copies the three lists into gobjURTZ and writes the slip unless FncURTZ_CheckPos reports it
    ''' is already present. Logs the outcome and shows it on frmMT0103B. Returns the detail count on
    ''' success, 0 when the slip already exists, and -1 on a failed write. The lists are cleared in
    ''' every case.
    ''' </summary>
    Public Function fncCheckExistsInsert(ByVal strFileForLog As String, _
                                        ByVal lstM As List(Of clsURTZ.ClsURTZ.Data_M), _
                                        ByVal lstBara As List(Of clsURTZ.ClsURTZ.Data_M), _
                                        ByVal lstT As List(Of clsURTZ.ClsURTZ.Data_T) _
                                        ) As Integer
        Dim blnInsert As Boolean  '挿入起動した場合（KEYブレーク在り）
        Dim blnFirst As Boolean   '初回KEYブレークか？ 初回ならサマリ起動なし
        Dim blnResult As Boolean  '戻りは失敗
        Dim intResult As Integer  '戻りは失敗
        Dim strLog As String = ""    'LOG用
        Dim strSeiri As String = ""    'LOG用

        blnResult = False
        intResult = -1
        blnInsert = False
        blnFirst = False
        'ﾛｼﾞｯｸ変更 20090306　売上データに伴い売上マスタを作成
        Dim udtT As clsURTZ.ClsURTZ.Data_T

        ' ReDim(n) creates n+1 elements, and copying from index 1 leaves element 0 empty. Example:
        ' 3 details give mudtM(0..3), and the Max member set below is 3.
        ReDim gobjURTZ.mudtM(lstM.Count)  'ROWNO=0は未使用とする
        ReDim gobjURTZ.mudtMB(lstBara.Count) 'ROWNO=0は未使用とする
        ReDim gobjURTZ.mudtT(lstT.Count)  'ROWNO=0は未使用とする
        lstM.CopyTo(gobjURTZ.mudtM, 1)
        lstBara.CopyTo(gobjURTZ.mudtMB, 1)
        lstT.CopyTo(gobjURTZ.mudtT, 1)

        With gobjURTZ
            .mintTNMTNO = gintIni端末
            ' The operator recorded for the slip comes from the last summary row.
            .mlngTANTO = gobjURTZ.mudtT(lstT.Count).lngTANTO
            .mintKaisya = gintNowKaisya
            .mstrPGMID = gstrPGMID
            .mintM_udt_Max = gobjURTZ.mudtM.Length - 1
            .mintMB_udt_Max = gobjURTZ.mudtMB.Length - 1
            .mintT_udt_Max = gobjURTZ.mudtT.Length - 1
            .mintM_Raed_Max = 0
        End With

        ' Reset on each call so a flag from the previous slip does not carry over.
        gobjURTZ.mblnKmfUpdate禁止 = False

        ' Only the first DKUBN 28 row decides. Its DATA13 either blocks the customer update or
        ' requests the customer send file later.
        For Each udtT In lstT
            If udtT.intDKUBN = 28 Then
                If udtT.DecDATA13 = 1 Then
                    gobjURTZ.mblnKmfUpdate禁止 = True
                Else
                    blnInsert = True
                End If
                Exit For
            End If
        Next

        ' Zero from FncURTZ_CheckPos means the slip is not stored yet. Any other value is reported
        ' as already existing, and nothing is written.
        If 0 = gobjURTZ.FncURTZ_CheckPos(False) Then
            If lstM.Count = 0 Then
                blnFirst = True
            End If
            blnResult = gobjURTZ.FncURTZ_Insert_Syori(blnFirst)
            If blnResult = True Then
                ' A successful write with no detail rows also returns 0, the same value as the
                ' already-existing case.
                intResult = lstM.Count
                strSeiri = "○売上 書込成功。"
                strLog = "    伝票番号=" & gobjURTZ.mudtKey.intDENP.ToString & _
                        "    レジ番号=" & gobjURTZ.mudtKey.intREGNO.ToString & _
                        "    ﾌｧｲﾙ名=" & strFileForLog
            Else
                strSeiri = "■売上 書込失敗。"
                strLog = "    伝票番号=" & gobjURTZ.mudtKey.intDENP.ToString & _
                        "    レジ番号=" & gobjURTZ.mudtKey.intREGNO.ToString & _
                        "    ﾌｧｲﾙ名=" & strFileForLog
            End If
        Else
            intResult = 0
            strSeiri = "▲売上 既に存在。"
            strLog = "    伝票番号=" & gobjURTZ.mudtKey.intDENP.ToString & _
                    "    レジ番号=" & gobjURTZ.mudtKey.intREGNO.ToString & _
                    "    ﾌｧｲﾙ名=" & strFileForLog
        End If

        Call Write_Log("CheckExistsInsert", strSeiri & strLog)

        ' The customer send file is made only after a successful write and only when a point row
        ' was not flagged with DATA13 = 1.
        If blnResult = True And blnInsert = True Then
            Call fncMakeSKMF(gobjURTZ.mudtKey)
        End If

        With My.Forms.frmMT0103B
            .lblDenp.Text = gobjURTZ.mudtKey.intDENP.ToString
            .lblRegNo.Text = gobjURTZ.mudtKey.intREGNO.ToString
            .lblUriFile.Text = strFileForLog
            .lblUriResult.Text = strSeiri
        End With

        ' The caller's lists are emptied after every outcome, so the next slip starts with no
        ' leftover rows.
        lstM.Clear()        'メインは成功時大分類のループ間クリア
        '20130903　バラは小分類のループ間クリアはストコンに移動後。
        lstBara.Clear()     'バラだけは失敗時もクリア
        lstT.Clear()        'サマリーは失敗時もクリア

        fncCheckExistsInsert = intResult

    End Function

    'サマリをInsert 
    'Now ｻﾏﾘ項目は先頭の明細と同じ  20110106
    Private Function fncMakeInsertSQL(ByVal lstT As List(Of clsURTZ.ClsURTZ.Data_T) _
                                    ) As String
        ' Builds the INSERT text for one URTZT row from the slip key and the first summary row
        ' only, with GYO fixed at 1. lstT must hold at least one row, because lstT(0) raises an
        ' exception on an empty list. Text values are wrapped in single quotes by plain
        ' concatenation.
        Dim StrCmd As String = ""
        Dim udtT As New clsURTZ.ClsURTZ.Data_T

        '----------------------------------
        'URTZT用
        '----------------------------------
        StrCmd = StrCmd & " INSERT   INTO  URTZT  ( "
        StrCmd = StrCmd & "  KAISYA  "
        StrCmd = StrCmd & " ,S_DATE  "
        StrCmd = StrCmd & " ,TENPO   "
        StrCmd = StrCmd & " ,REGNO   "
        StrCmd = StrCmd & " ,KUBN    "
        StrCmd = StrCmd & " ,KYAKU   "
        StrCmd = StrCmd & " ,CCD     "
        StrCmd = StrCmd & " ,DDATE   "
        StrCmd = StrCmd & " ,DENP    "
        StrCmd = StrCmd & " ,GYO     "
        StrCmd = StrCmd & " ,TANTO   "
        StrCmd = StrCmd & " ,KYKSO   "
        StrCmd = StrCmd & " ,UTIME   "
        StrCmd = StrCmd & " ,DKUBN   "
        StrCmd = StrCmd & " ,DATA1   "
        StrCmd = StrCmd & " ,DATA2   "
        StrCmd = StrCmd & " ,DATA3   "
        StrCmd = StrCmd & " ,DATA4   "
        StrCmd = StrCmd & " ,DATA5   "
        StrCmd = StrCmd & " ,DATA6   "
        StrCmd = StrCmd & " ,DATA7   "
        StrCmd = StrCmd & " ,DATA8   "
        StrCmd = StrCmd & " ,DATA9   "
        StrCmd = StrCmd & " ,DATA10  "
        StrCmd = StrCmd & " ,DATA11  "
        StrCmd = StrCmd & " ,DATA12  "
        StrCmd = StrCmd & " ,DATA13  "
        StrCmd = StrCmd & " ,MEMO1         "
        StrCmd = StrCmd & " ,MEMO2         "
        StrCmd = StrCmd & " ,SETDATE       "
        StrCmd = StrCmd & " ,HENDATE       "
        StrCmd = StrCmd & " ,DELDATE       "
        StrCmd = StrCmd & " ,KOSDATE       "
        StrCmd = StrCmd & " ,KOSTIME       "
        StrCmd = StrCmd & " ,TNMTNO        "
        StrCmd = StrCmd & " ,PGMID         "
        StrCmd = StrCmd & "     )  Values (  "
        With gobjURTZ
            StrCmd = StrCmd & "   " & gintNowKaisya                        '会社
            StrCmd = StrCmd & " , " & .mudtKey.intS_DATE.ToString          'システム日付
            StrCmd = StrCmd & " , " & .mudtKey.intTENPO.ToString           '店舗
            StrCmd = StrCmd & " , " & .mudtKey.intREGNO.ToString           'レジ
            StrCmd = StrCmd & " , " & .mudtKey.intKUBN.ToString            '区分
            StrCmd = StrCmd & " , " & .mudtKey.lngKYAKU.ToString           '顧客
            StrCmd = StrCmd & " , " & .mudtKey.lngCCD.ToString             '顧客
            StrCmd = StrCmd & " , " & .mudtKey.intDDATE.ToString           '伝票日付期
            StrCmd = StrCmd & " , " & .mudtKey.intDENP.ToString            '伝票      期
            StrCmd = StrCmd & " , " & "1"                                  '行
            udtT = lstT(0)
            StrCmd = StrCmd & " , " & udtT.lngTANTO.ToString               '担当
            StrCmd = StrCmd & " , " & udtT.intKYKSO.ToString               '供給相手     
            StrCmd = StrCmd & " , " & udtT.intUTIME.ToString               '打時
            StrCmd = StrCmd & " , " & udtT.intDKUBN.ToString               '区分
            StrCmd = StrCmd & " , " & udtT.DecDATA1.ToString               'DATA１
            StrCmd = StrCmd & " , " & udtT.DecDATA2.ToString               'DATA２
            StrCmd = StrCmd & " , " & udtT.DecDATA3.ToString               'DATA３
            StrCmd = StrCmd & " , " & udtT.DecDATA4.ToString               'DATA４
            StrCmd = StrCmd & " , " & udtT.DecDATA5.ToString               'DATA５
            StrCmd = StrCmd & " , " & udtT.DecDATA6.ToString               'DATA６
            StrCmd = StrCmd & " , " & udtT.DecDATA7.ToString               'DATA７
            StrCmd = StrCmd & " , " & udtT.DecDATA8.ToString               'DATA８
            StrCmd = StrCmd & " , " & udtT.DecDATA9.ToString               'DATA９
            StrCmd = StrCmd & " , " & udtT.DecDATA10.ToString              'DATA１０
            StrCmd = StrCmd & " , " & udtT.DecDATA11.ToString              'DATA１１
            StrCmd = StrCmd & " , " & udtT.DecDATA12.ToString              'DATA１２
            StrCmd = StrCmd & " , " & udtT.DecDATA13.ToString              'DATA１３
            StrCmd = StrCmd & " , " & "'" & udtT.strMEMO1 & "'"           'MEMO
            StrCmd = StrCmd & " , " & "'" & udtT.strMEMO2 & "'"           'MEMO
            ' SETDATE and KOSDATE both get today's date as yyyyMMdd and KOSTIME gets the current
            ' HHmmss, while HENDATE and DELDATE start at 0.
            StrCmd = StrCmd & " , " & Format(Today, "yyyyMMdd")           '登録日付
            StrCmd = StrCmd & " , " & "0 "                                '変更日付
            StrCmd = StrCmd & " , " & "0 "                                '削除日付
            StrCmd = StrCmd & " , " & Format(Today, "yyyyMMdd")           '更新日付
            StrCmd = StrCmd & " , " & Format(Now, "HHmmss")               '更新時刻
            StrCmd = StrCmd & " , " & gintIni端末.ToString                 '端末
            StrCmd = StrCmd & " , " & "'" & gstrPGMID & "'"               'ＰＧ名
            StrCmd = StrCmd & "     ) "
        End With
        '----------------------------------
        fncMakeInsertSQL = StrCmd
    End Function

    ''' <summary>
    ''' Runs the given SQL text on the shared connection gobjCommDB.mcnnMate. Returns the row count
    ''' from ExecuteNonQuery, or -1 after logging the SQL when an exception occurs.
    ''' </summary>
    Private Function fncInsertT(ByVal strSQL As String) As Integer
        '-----------------------------
        'URTZTへINSERT
        '-----------------------------
        Dim ocmdSQL As New OracleCommand
        Dim intResult As Integer = -1

        Try
            With ocmdSQL
                .CommandType = CommandType.Text
                .CommandText = strSQL
                .Connection = gobjCommDB.mcnnMate
            End With
            intResult = ocmdSQL.ExecuteNonQuery
        Catch ex As Exception
            gobjCommDB.psbログ出力ERR(gstrPGMID, strSQL, Nothing)
        End Try
        fncInsertT = intResult
    End Function

    Public Function CreateSyohn(ByVal strFields() As String, ByVal blnFlag As Boolean) As Boolean
        Dim boolValue As Boolean
        ' These placeholder values apply when the department is not found. The cost rate then
        ' stays 0, so the cost price is 0.
        Dim strNM As String = ("未登録")
        Dim strKANA As String = ("ﾐﾄｳﾛｸ")
        Dim URITAX As Integer = 1
        Dim SIRTAX As Integer = 0
        Dim decGenkaRitu As Decimal = 0
        Dim intPBAISU As Integer

        ' テンポのロックチェック
        If gintSyohnTenpoLock = Byte_定数.gbyte有効 Then
            gobjSYOHN.mudtSYOHN(0).mintTENPO = 0
        Else
            gobjSYOHN.mudtSYOHN(0).mintTENPO = strFields(Field_M.TENPO)
        End If
        ' 全店フラグのチェック
        If blnFlag = True Then
            '全て検索
        Else
            '単体
            gobjBumon.mudtBUMON = New clsBUMON.mclsBUMON.Data(0) {}
            ' Replacing the array with a single new element clears any earlier department values
            ' before the lookup.
            With gobjBumon
                .mudtBUMON(0).mintKAISYA = gintNowKaisya
                .mudtBUMON(0).mintCD = CInt(strFields(Field_M.BUMON))
            End With
            ' A found department supplies the name, tax classes, multiplier and cost rate. A zero
            ' rate falls back to Get原価率 for the slip's store.
            If gobjBumon.fnc部門_get Then
                strNM = gobjBumon.mudtBUMON(0).mstrNM
                strKANA = gobjBumon.mudtBUMON(0).mstrKANA
                URITAX = gobjBumon.mudtBUMON(0).mintURITAX
                SIRTAX = gobjBumon.mudtBUMON(0).mintSIRTAX
                decGenkaRitu = gobjBumon.mudtBUMON(0).mdecGENKARITU
                If decGenkaRitu = 0 Then
                    decGenkaRitu = Get原価率(gobjBumon.mudtBUMON(0).mintCD, strFields(Field_M.TENPO))
                End If
                intPBAISU = gobjBumon.mudtBUMON(0).mintPBAISU
            End If

            ' 商品マスタの項目設定
            With gobjSYOHN
                .mudtSYOHN(0).mintKAISYA = gintNowKaisya
                .mudtSYOHN(0).mlngCD = strFields(Field_M.JAN)
                .mudtSYOHN(0).mlngSCD = .mudtSYOHN(0).mlngCD
                .mudtSYOHN(0).mstrNM = strNM
                .mudtSYOHN(0).mstrKANA = strKANA
                .mudtSYOHN(0).mintBUMON = strFields(Field_M.BUMON)
                .mudtSYOHN(0).mintMAKER = GetMakerFromJan(.mudtSYOHN(0).mlngCD)
                .mudtSYOHN(0).mintURITAX = URITAX
                .mudtSYOHN(0).mintSIRTAX = SIRTAX
                .mudtSYOHN(0).mintPBAISU = intPBAISU 'PCﾊﾞｲｽ:20190116
                .mudtSYOHN(0).mintMIX = strFields(Field_M.MIX)
                .mudtSYOHN(0).mlngTANTO = strFields(Field_M.TANTO)
                .mudtSYOHN(0).mdecUKIN = CDec(strFields(Field_M.URKIN))
                .mudtSYOHN(0).mdecUKINS = CDec(strFields(Field_M.URKINS))
                ' Example: UKIN 980 at rate 60 gives 588 before fncRound applies gint端数処理.
                .mudtSYOHN(0).mdecDKIN = .mudtSYOHN(0).mdecUKIN * decGenkaRitu / 100
                .mudtSYOHN(0).mdecDKIN = fncRound(.mudtSYOHN(0).mdecDKIN, 0, gint端数処理) '20130708　小数第2位を四捨五入
                .mudtSYOHN(0).mdecDKINS = fncGet税込額(.mudtSYOHN(0).mdecDKIN, gint端数処理, .mudtSYOHN(0).mintBUMON)
            End With
        End If

        ' 個別項目の設定
        gobjSYOHN.mudtSYOHN(0).mintTNMTNO = gintIni端末
        gobjSYOHN.mudtSYOHN(0).mstrPGMID = gstrPGMID
        gobjSYOHN.mudtSYOHN(0).mintKINKYU = 4
        ' Key and mode are set for the delete (mode 3) that runs before the insert (mode 1) under
        ' the same company, store and code.
        With gobjSYOHN
            .mintKaisya = gintNowKaisya
            .mintTenpo = .mudtSYOHN(0).mintTENPO
            .mlngCd = .mudtSYOHN(0).mlngCD
            .mlngSyohnPR_TANTO = strFields(Field_M.TANTO)
            .mintSyohnPR_Mode = 3
        End With

        ' 商品の削除
        gobjSYOHN.fnc商品_削除()

        ' 商品変更
        gobjSYOHN.mintSyohnPR_Mode = 1 '8 ->　@1　20130306

        ' 商品の新規
        boolValue = gobjSYOHN.fnc商品_新規()

        ' 商品の送信ファイル
        If boolValue = True Then
            ' The send file is made only after a successful insert, so the return value is false
            ' if either step fails.
            boolValue = gobjSYOHN.Fnc送信商品ファイル処理(1)
        End If

        Return boolValue
    End Function

    ' Janコードよりメーカーコードの取得
    Public Function GetMakerFromJan(ByVal lngJan As Long) As Integer
        ' Derives a maker number from a product code by dropping trailing digits and removing a
        ' fixed leading block. Codes outside the four ranges, including each lower bound itself,
        ' give 0.
        Dim intMaker As Integer = 0
        ' Example: 49123456 / 100 gives 491234, and Mod 490000 leaves 1234.
        If lngJan > 49000000 And lngJan <= 49999999 Then
            intMaker = Int(lngJan / 100) Mod 490000
        ElseIf lngJan > 4900000000000 And lngJan <= 4999999999999 Then
            intMaker = Int(lngJan / 1000000) Mod 4900000
        ElseIf lngJan > 4500000000000 And lngJan <= 4559999999999 Then
            intMaker = Int(lngJan / 1000000) Mod 4500000
        ElseIf lngJan > 4560000000000 And lngJan <= 4599999999999 Then
            intMaker = Int(lngJan / 10000) Mod 450000000
        End If

        Return intMaker

    End Function

    ''' <summary>
    ''' Computes a cost-to-sales percentage for one department and store from the last two months of
    ''' SITZM rows, limited to undeleted, non-set, non-special-price rows with KUBN 1.
    ''' </summary>
    Public Function Get原価率(ByVal intBumon As Integer, ByVal strTenpo As String) As Decimal

        Dim strSql As String = ""
        Dim ocmdSQL As OracleCommand
        Dim orstSQL As OracleDataReader
        Dim udecDEKI As Decimal = 0
        Dim udecUEKI As Decimal = 0
        ' 50 is returned whenever there are no sales in the window or the query fails.
        Dim decNaiBaiRitu As Decimal = 50
        Dim strSDATEBegin As String
        ' The window runs from two months before today through today, both compared as yyyyMMdd
        ' numbers against S_DATE.
        strSDATEBegin = Today.AddMonths(-2).ToString("yyyyMMdd")

        strSql = strSql & " select"
        strSql = strSql & " NVL(SUM(DKEI), 0 ) as SUM_DEKI"
        strSql = strSql & ",NVL(SUM(UKEI), 0 ) as SUM_UEKI"
        strSql = strSql & " from SITZM"
        strSql = strSql & " where KAISYA = " & gintNowKaisya.ToString
        strSql = strSql & "  and TENPO = :TENPO"
        strSql = strSql & "  and BUMON = " & intBumon.ToString
        strSql = strSql & "  and S_DATE between " & strSDATEBegin & " and " & Format(Today, "yyyyMMdd")
        strSql = strSql & "  and KUBN = 1"
        strSql = strSql & "  and MKUBN = 0"
        strSql = strSql & "  and BGYO = 0"
        strSql = strSql & "  and TOKUBAI = 0"
        strSql = strSql & "  and DELDATE = 0"
        ocmdSQL = New OracleCommand
        Try
            With ocmdSQL
                .CommandType = CommandType.Text
                .CommandText = strSql
                .Connection = gobjCommDB.mcnnMate
                ' The store is bound as a parameter, while the company and department are placed
                ' directly into the text.
                .Parameters.AddWithValue("TENPO", strTenpo)
            End With
            'データセット 
            orstSQL = ocmdSQL.ExecuteReader
            With orstSQL
                If .Read Then
                    udecDEKI = .Item(0)
                    udecUEKI = .Item(1)
                End If
            End With
            orstSQL.Close()
        Catch ex As Exception
            Write_Log("Get原価率", "■SqlRead Failure  SQL = " & strSql & "  " & ex.Message)
        End Try

        '原価率の計算
        If udecUEKI <> Nothing Then
            decNaiBaiRitu = fncRound((udecDEKI / udecUEKI) * 100, 2, 0)
        End If
        Get原価率 = decNaiBaiRitu

    End Function


    ' 商品を新規にするフラグを返す
    Public Function CheckCreateFlagSyohn() As Boolean
        ' Creation is allowed unless name entry 999/43 exists with VALUE1 equal to 1. And
        ' evaluates both sides, so VALUE1 is converted even after a failed lookup, but the result
        ' can only turn False when both sides hold.
        Dim bolValue As Boolean = True
        With gobjSName
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 43
            '新規処理しない
            If gobjSName.fncその他名_get And Convert.ToInt32(gobjSName.mudtSNAME(0).mdecVALUE1) = 1 Then
                bolValue = False
            End If
        End With
        Return bolValue
    End Function

    ' 商品の更新フラグを返す
    Public Function CheckUpdateFlagSyohn() As Boolean
        ' Updating is off unless name entry 999/29 exists with VALUE1 equal to 1. The same
        ' both-sides evaluation of And applies.
        Dim bolValue As Boolean = False
        With gobjSName
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 29
            '更新処理する
            If gobjSName.fncその他名_get And Convert.ToInt32(gobjSName.mudtSNAME(0).mdecVALUE1) = 1 Then
                bolValue = True
            End If
        End With
        Return bolValue
    End Function

    ''' <summary>
    ''' Requests the customer send file for the slip's customer number and logs success or failure.
    ''' Returns the send result.
    ''' </summary>
    Private Function fncMakeSKMF(ByVal udtKey As clsURTZ.ClsURTZ.Data_Key) As Boolean
        'CCD=0は削除予定
        With gobjKmf
            .mudtKMF(0).mintKAISYA = gintNowKaisya
            .mudtKMF(0).mlngCD = udtKey.lngKYAKU
            fncMakeSKMF = .Fnc送信顧客ファイル処理(1)
        End With

        If fncMakeSKMF = True Then
            Call Write_Log("fncMakeSKMF", "○SKMF Insert Success 顧客CD=" & udtKey.lngKYAKU.ToString)
        Else
            Call Write_Log("fncMakeSKMF", "■SKMF Insert Failure 顧客CD=" & udtKey.lngKYAKU.ToString)
        End If
    End Function

    ''' <summary>
    ''' Writes the slip's unit selling prices back to the product master. Every entry of mbln有効 is
    ''' cleared and only entries 33 and 34 are set before fnc商品_変更 runs in mode 2. A failure is
    ''' logged with the product code.
    ''' </summary>
    Private Function UpdateSyohnUKIN(ByVal strFields() As String) As Boolean
        Dim i As Integer
        With gobjSYOHN
            For i = 0 To .mbln有効.Length - 1
                .mbln有効(i) = False
            Next
            .mbln有効(33) = True
            .mbln有効(34) = True
        End With

        With gobjSYOHN
            .mudtSYOHN(0).mintKAISYA = gintNowKaisya
            ' The key follows the same store-lock rule used when the product was looked up.
            .mudtSYOHN(0).mintTENPO = If(gintSyohnTenpoLock = Byte_定数.gbyte有効, 0, CInt(strFields(Field_M.TENPO)))
            .mudtSYOHN(0).mlngCD = strFields(Field_M.JAN)
            .mudtSYOHN(0).mintTNMTNO = gintIni端末
            .mudtSYOHN(0).mstrPGMID = gstrPGMID
            .mudtSYOHN(0).mdecUKINS = CDec(strFields(Field_M.URKINS))
            .mudtSYOHN(0).mdecUKIN = CDec(strFields(Field_M.URKIN))
        End With

        gobjSYOHN.mlngSyohnPR_TANTO = CLng(strFields(Field_M.TANTO))
        gobjSYOHN.mintSyohnPR_Mode = 2  '13 ->  2 へ変更 20130207
        UpdateSyohnUKIN = gobjSYOHN.fnc商品_変更()

        If UpdateSyohnUKIN = False Then
            Write_Log("UpdateSyohnUKIN", "■SYOHN UPDATE Failure CD=" & strFields(Field_M.JAN))
        End If

    End Function

    ''' <summary>
    ''' Looks up the SNAME entry under main 57 whose NM equals the given text and returns its SUB.
    ''' Returns 0 when no row matches or the query fails, and only the first row read is used.
    ''' </summary>
    Private Function Get国籍Code(ByVal strMEM_STATE As String) As Integer
        Dim sqlCmd As OracleCommand
        Dim sqlReader As OracleDataReader
        Dim strSQL As String = ""

        Get国籍Code = 0

        '------------------------------
        'SQL文
        '------------------------------

        strSQL = strSQL & " select nvl(SUB, 0) as MEN_STATE_CD from SNAME"
        strSQL = strSQL & " where KAISYA = " & gintNowKaisya.ToString
        strSQL = strSQL & "   and MAIN = 57"
        strSQL = strSQL & "   and NM = :NM"


        '------------------------------
        'データセット
        '------------------------------
        sqlCmd = New OracleCommand
        sqlReader = Nothing

        Try
            With sqlCmd
                .CommandType = CommandType.Text
                .CommandText = strSQL
                .Connection = gobjCommDB.mcnnMate
                .Parameters.AddWithValue("NM", strMEM_STATE)
            End With
            sqlReader = sqlCmd.ExecuteReader

            With sqlReader
                If .Read Then
                    Get国籍Code = .Item(0)
                End If
            End With
        Catch ex As Exception
            Write_Log("Get国籍Code", "■SqlRead Failure  SQL = " & strSQL & "  " & ex.Message)
        End Try

        ' The reader is closed only if ExecuteReader returned one, and the command is disposed in
        ' every case.
        If sqlReader Is Nothing = False Then
            sqlReader.Close()
            sqlReader.Dispose()
        End If

        sqlCmd.Dispose()

    End Function


End Module
