''' <summary>
''' Turns the fields of rows read from a file into line (M), component (バラ) and total (T) records,
''' then writes them together as one slip through gobjTRTZ. fncSetMeisaiData_MA builds an M record
''' from a row, taking prices from the product master, or from the department cost rate when the JAN
''' field is 0. fncAddバラ_MA expands a set line into component records from the set master, and
''' subSetGoukeiData_MA adds a T record and fills the slip key from the first one.
''' fncCheckExistsInsert_MA copies the three lists into gobjTRTZ arrays starting at index 1, inserts
''' only when the existence check returns 0, logs the outcome, shows it on the form and clears the
''' lists. Line numbers and the one-time key fill assume the lists start empty, which that clearing
''' provides for the next slip. Master lookups run through shared global objects whose first record
''' slot acts as a buffer, so each lookup overwrites the one before.
''' </summary>
Module mod前受
    ''********************************************************************************
    '''<summary>
    '''     CSVファイルより読込んだデータM分を クラスにセットする(M+バラのみ)
    '''</summary>
    '''
    '''<param name="strFields">      (INPUT)     読込データ</param>
    '''<param name="lstM">      (INPUT/OUTPUT)     M(+バラ)データ</param>
    '''
    '''<returns>  0:正常終了 , -1:異常終了</returns>
    '''
    '''<remarks></remarks>
    '''********************************************************************************
    Public Function fncSetMeisaiData_MA(ByVal strFields() As String _
                                     , ByVal lstM As List(Of clsTRTZ.ClsTRTZ.Data_M) _
                                     ) As Boolean
        ' Holds the department lookup result on the no-JAN path and the product lookup result
        ' otherwise; it becomes the return value.
        Dim blnFound As Boolean
        Dim lngJan As Long
        Dim udtM As New clsTRTZ.ClsTRTZ.Data_M
        Dim decGenkaRitu As Decimal

        ' A JAN of 0 chooses the department-priced path below, and any other value is looked up as
        ' a product code.
        lngJan = CLng(strFields(Field_M.JAN))
        ' ReDim without Preserve leaves a single cleared department slot, so no values from an
        ' earlier row reach this lookup.
        ReDim gobjBumon.mudtBUMON(0)

        ' JAN has shouhin code?
        If (lngJan = 0) Then
            ' No
            ' Get genkaritu
            gobjBumon.mudtBUMON(0).mintKAISYA = gintNowKaisya
            gobjBumon.mudtBUMON(0).mintCD = CInt(strFields(Field_M.BUMON))
            blnFound = gobjBumon.fnc部門_get()
            decGenkaRitu = gobjBumon.mudtBUMON(0).mdecGENKARITU
            ' Get原価率 is used only when the department was found but carries a zero rate. If the
            ' department is missing, the rate stays at whatever fnc部門_get left in the slot.
            If (decGenkaRitu = 0) And (blnFound = True) Then
                decGenkaRitu = Get原価率(gobjBumon.mudtBUMON(0).mintCD, strFields(Field_M.TENPO))
            End If

            '---Set data
            gobjSYOHN.sub商品_Clear_All()
            With gobjSYOHN
                .mudtSYOHN(0).mintURITAX = gobjBumon.mudtBUMON(0).mintURITAX
                .mudtSYOHN(0).mintBUMON = gobjBumon.mudtBUMON(0).mintCD
                .mudtSYOHN(0).mintITAK = gobjBumon.mudtBUMON(0).mintIKUBN
                ' Cost unit price = selling unit price × cost rate / 100. For example, URKIN 1000
                ' with a rate of 60 gives 600, which the next line rounds to 0 decimals using the
                ' gint端数処理 rounding mode.
                .mudtSYOHN(0).mdecDKIN = CDec(strFields(Field_M.URKIN)) * decGenkaRitu / 100
                .mudtSYOHN(0).mdecDKIN = fncRound(.mudtSYOHN(0).mdecDKIN, 0, gint端数処理)
                ' The tax-included cost is worked out from the rounded cost and the department
                ' code. It must therefore come after the rounding on the line above.
                .mudtSYOHN(0).mdecDKINS = fncGet税込額(.mudtSYOHN(0).mdecDKIN, gint端数処理, .mudtSYOHN(0).mintBUMON)
                ' On this path the master-style selling prices come straight from the row, so UKEI
                ' and URKEN are computed from the same unit price further down.
                .mudtSYOHN(0).mdecUKIN = CDec(strFields(Field_M.URKIN))
                .mudtSYOHN(0).mdecUKINS = CDec(strFields(Field_M.URKINS))

            End With
        Else
            ' Yes
            '---Set data
            gobjSYOHN.sub商品_Clear_All()
            ' When the store lock is on, products are read from the store-0 master and the row's
            ' store code is ignored.
            If (gintSyohnTenpoLock = Byte_定数.gbyte有効) Then
                gobjSYOHN.mudtSYOHN(0).mintTENPO = 0
            Else
                gobjSYOHN.mudtSYOHN(0).mintTENPO = CInt(strFields(Field_M.TENPO))
            End If
            With gobjSYOHN
                .mudtSYOHN(0).mintKAISYA = gintNowKaisya
                .mudtSYOHN(0).mlngCD = lngJan
                ' The with-block fields above form the lookup key. fnc商品_get fills mudtSYOHN(0)
                ' with the record it finds, and later lines copy from that slot.
                blnFound = gobjSYOHN.fnc商品_get()

                ' 商品未存在 or 削除データ
                If (blnFound = False) Or (gobjSYOHN.mudtSYOHN(0).mintDELDATE <> 0) Then
                    ' 商品マスタ未存在作成区分 (0:作成しない 1:作成する)
                    If (gblnCreateFlagSyohn = True) Then
                        ' 全店の商品マスタをチェックする

                        gobjSYOHN.mudtSYOHN(0).mintKAISYA = gintNowKaisya
                        ' The second lookup is repeated under store 0. Its result tells
                        ' CreateSyohn whether the product already exists in the store-0 master.
                        gobjSYOHN.mudtSYOHN(0).mintTENPO = 0
                        gobjSYOHN.mudtSYOHN(0).mlngCD = lngJan
                        blnFound = gobjSYOHN.fnc商品_get()

                        ' 全店に 商品コードが既に存在するか
                        If (blnFound = True) And (gobjSYOHN.mudtSYOHN(0).mintDELDATE = 0) Then
                            CreateSyohn(strFields, True)
                        Else
                            CreateSyohn(strFields, False)
                        End If
                    End If
                End If
            End With
        End If

        ' set 行番号
        udtM.intLine = lstM.Count + 1

        ' set M区分/G行
        If (UBound(strFields) >= 29) Then
            ' Any value other than 0, 3 or 4 matches no case, and the three fields keep the values
            ' of the freshly created udtM.
            Select Case CInt(strFields(Field_M.MKUBN))
                Case 0      '0:通常
                    udtM.intMKUBN = 0       '0:通常
                    udtM.intBGYO = 0        '0:通常
                    udtM.intPACKFLAG = 0    '0:通常
                Case 3, 4   '3:バラ+セット(ヘッダ)　4:バラ+セット(明細)
                    If CInt(strFields(Field_M.MKUBN)) = 3 Then
                        udtM.intMKUBN = 1       '1:バラ+セット(ヘッダ)
                    Else
                        udtM.intMKUBN = 2       '2:バラ+セット(明細)
                    End If
                    udtM.intBGYO = CInt(strFields(Field_M.BGYO))  '対象行番号
                    ' intMKUBN is renumbered to 1 or 2, but intPACKFLAG keeps the row's original 3
                    ' or 4.
                    udtM.intPACKFLAG = CInt(strFields(Field_M.MKUBN)) '3:バラ+セット(ヘッダ)　4:バラ+セット(明細)
            End Select
        Else
            udtM.intMKUBN = 0       '0:通常
            udtM.intBGYO = 0        '0:通常
            udtM.intPACKFLAG = 0    '0:通常
        End If

        udtM.intGYO = CInt(strFields(Field_M.GYO))
        udtM.lngTANTO = CLng(strFields(Field_M.TANTO))
        ' Supplier, maker, consignment and the descriptive fields below are taken from whatever
        ' mudtSYOHN(0) holds after the lookups. On the no-JAN path that is the slot that was
        ' cleared and partly filled above.
        udtM.intSIIRE = gobjSYOHN.mudtSYOHN(0).mintSIIRE
        udtM.intMAKER = gobjSYOHN.mudtSYOHN(0).mintMAKER
        udtM.intBUMON = CInt(strFields(Field_M.BUMON))
        udtM.intKYKSU = CInt(strFields(Field_M.KYKSU))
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
        udtM.decDKIN = gobjSYOHN.mudtSYOHN(0).mdecDKIN
        udtM.decDKINS = gobjSYOHN.mudtSYOHN(0).mdecDKINS
        udtM.decUKIN = gobjSYOHN.mudtSYOHN(0).mdecUKIN
        udtM.decUKINS = gobjSYOHN.mudtSYOHN(0).mdecUKINS
        udtM.decURKIN = CDec(strFields(Field_M.URKIN))
        udtM.decURKINS = CDec(strFields(Field_M.URKINS))
        ' Each total is unit price × quantity, rounded to 0 decimals. Cost totals use
        ' gintRound売上_原価 and selling totals use gintRound売上_売価. For example, DKIN 600 × KOSU 2.5
        ' gives DKEI 1500.
        udtM.decDKEI = fncRound(udtM.decDKIN * udtM.decKOSU, 0, gintRound売上_原価)
        udtM.decDKEIS = fncRound(udtM.decDKINS * udtM.decKOSU, 0, gintRound売上_原価)
        udtM.decUKEI = fncRound(udtM.decUKIN * udtM.decKOSU, 0, gintRound売上_売価)
        udtM.decUKEIS = fncRound(udtM.decUKINS * udtM.decKOSU, 0, gintRound売上_売価)
        udtM.decURKEN = CDec(strFields(Field_M.URKEI))
        udtM.decURKES = CDec(strFields(Field_M.URKEIS))
        udtM.intNKUBN = CInt(strFields(Field_M.NKUBN))
        ' When gbln値引計算 is set, the row's discount is used as it is. Otherwise a nonzero discount
        ' is recomputed as master selling total minus actual sales total, for example UKEI 3000 −
        ' URKEN 2700 = 300. A zero discount stays zero either way.
        If (gbln値引計算 = True) Then
            udtM.decNEBK = CDec(strFields(Field_M.NEBK))
        Else
            If (CDec(strFields(Field_M.NEBK)) = 0) Then
                udtM.decNEBK = 0
            Else
                udtM.decNEBK = udtM.decUKEI - udtM.decURKEN
            End If
        End If
        udtM.decNEBKS = CDec(strFields(Field_M.NEBKS))
        udtM.decSKEIANBN = CDec(strFields(Field_M.SKEIANBN))
        udtM.decMIXANBN = CDec(strFields(Field_M.MIXANBN))
        udtM.decTAXANBN = 0
        udtM.intKYKSO = CDec(strFields(Field_M.KYKSO))
        udtM.intKYKSO1 = CInt(strFields(Field_M.KYKSO))
        udtM.intUTIME = CInt(strFields(Field_M.UTIME))
        udtM.intZKOSIN = 0
        ' Concatenating with "" turns a Nothing string into an empty string, so strHINBAN is never
        ' Nothing.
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
        udtM.intJAN_Flag = 0
        udtM.strNAME = "" & gobjSYOHN.mudtSYOHN(0).mstrNM
        ' Color and size names are filled only when gintIniMATE is not 1. Otherwise both are left
        ' as udtM was created.
        If (gintIniMATE <> 1) Then  ' In case of NOT mate1002
            udtM.strCOLONAME = ""     ' NO  SET COLORNAME
            ' The color name comes either from the product master text or from the name master,
            ' under main code 8 with the product's color number as the sub code. If the name is
            ' not registered, the name stays empty.
            If (gblnColorNameType = True) Then  ' カラー名 名称区分
                udtM.strCOLONAME = "" & gobjSYOHN.mudtSYOHN(0).mstrCOLOR
            Else
                gobjSName.subその他名_Clear_All()
                With gobjSName
                    .mintKaisya = gintNowKaisya  ' 会社コード
                    .mintMain = 8               ' 名称区分 8:カラー
                    .mlngSub = gobjSYOHN.mudtSYOHN(0).mintCOLONO  ' 名称コード
                End With
                ' 登録済の場合名称を set
                If gobjSName.fncSname_Check() Then   ' 名称があるか 
                    udtM.strCOLONAME = "" & gobjSName.mstrSname_Name
                End If
            End If
            udtM.strSIZENAME = ""     ' NO  SET SIZENAME
            ' サイズ名 名称使用区分
            If (gblnSizeNameType = True) Then
                udtM.strSIZENAME = "" & gobjSYOHN.mudtSYOHN(0).mstrSSIZE
            Else
                gobjSName.subその他名_Clear_All()
                With gobjSName
                    .mintKaisya = gintNowKaisya ' 会社コード
                    .mintMain = 6               ' 名称区分 6:サイズ 
                    .mlngSub = gobjSYOHN.mudtSYOHN(0).mintSIZENO    ' 名称コード
                End With
                ' 登録済の場合名称を set
                If gobjSName.fncSname_Check() Then ' 名称があるか 
                    udtM.strSIZENAME = "" & gobjSName.mstrSname_Name
                End If
            End If
        End If
        udtM.intSIRTAX = gobjSYOHN.mudtSYOHN(0).mintSIRTAX

        ' add in list
        lstM.Add(udtM)

        ' blnFound holds the product lookup, or the department lookup when there is no product code.
        Return blnFound
    End Function
    ''********************************************************************************
    '''<summary>
    '''     バラリストを作成
    '''</summary>
    '''
    '''<param name="udtM">          (INPUT)     セットデータ連携ヘッダー情報</param>
    '''<param name="lstBara">       (INPUT/OUTPUT)     バラ(クラス)リスト</param>
    '''<param name="intTenpo">      (INPUT)     伝票部課セットマスタ用　店舗コード</param>
    '''
    '''<returns>      0:正常, -1:該当無し, 0以外:件数</returns>
    '''
    '''<remarks></remarks>
    '''********************************************************************************
    Public Function fncAddバラ_MA(ByVal udtM As clsTRTZ.ClsTRTZ.Data_M _
                               , ByRef lstBara As List(Of clsTRTZ.ClsTRTZ.Data_M) _
                               , ByVal intTenpo As Integer _
                               ) As Integer
        ' バラ set
        Dim intCnt As Integer
        ' Loop index into gobjSETMF.mudtSETMF, whose rows are read starting from index 1.
        Dim intLoop As Integer
        Dim udtBara As New clsTRTZ.ClsTRTZ.Data_M
        Dim blnFound As Boolean

        ' Returns the number of components added, the count from fncGetAll when it is zero or
        ' less, or -1 when a component product is missing.
        intCnt = 0
        intLoop = 0

        ' The set master is keyed by company, store and the header line's JAN, so the components
        ' found are those of that set product.
        With gobjSETMF
            .mintKaisya = gintNowKaisya
            .mintTenpo = intTenpo
            .mlngCd = udtM.lngJAN

            ' With the store lock on, the set master and its components are read under store 0.
            If (gintSyohnTenpoLock = Byte_定数.gbyte有効) Then        'ADD 2019/02/18 ここから
                .mintTenpo = 0
            End If                                  'ADD 2019/02/18 ここまで
        End With
        ' fncGetAll returns the number of component rows loaded into mudtSETMF(1..n).
        intCnt = gobjSETMF.fncGetAll()

        ' セットマスタに存在するか
        If (intCnt <= 0) Then
            ' A count of 0 or less is passed back unchanged, and no components are added.
            Return intCnt
        End If

        For intLoop = 1 To intCnt
            ' 商品コードをセット
            gobjSYOHN.sub商品_Clear_All()
            With gobjSYOHN
                .mudtSYOHN(0).mintKAISYA = gintNowKaisya
                ' Uses the same store-0 rule as the set-master key, so components are looked up in
                ' the same store as their set.
                .mudtSYOHN(0).mintTENPO = If(gintSyohnTenpoLock = Byte_定数.gbyte有効, 0, intTenpo)
                .mudtSYOHN(0).mlngCD = gobjSETMF.mudtSETMF(intLoop).mlngJAN
                blnFound = gobjSYOHN.fnc商品_get()

                ' 商品未存在
                If (blnFound = False) Then
                    ' The loop stops at the first missing component. Components already added stay
                    ' in lstBara, and the caller sees -1.
                    intCnt = -1
                    Exit For
                Else

                    'KEY Data set
                    udtBara.intLine = udtM.intLine          '行番号
                    udtBara.intMKUBN = gobjSYOHN.mudtSYOHN(0).mintSETKUB     '売上明細区分(1:M 2:M(バラ+セット) 3:バラ)
                    udtBara.intBGYO = gobjSETMF.mudtSETMF(intLoop).mintGYO '行位置(0:通常、 1-99:対象行位置)  
                    udtBara.lngTANTO = udtM.lngTANTO        '担当者

                    'バラset明細枚数が変わっても、伝票明細は１枚目にもとず販売個数４つ。
                    udtBara.intSIIRE = gobjSYOHN.mudtSYOHN(0).mintSIIRE    '仕入先コード
                    udtBara.intMAKER = gobjSYOHN.mudtSYOHN(0).mintMAKER    'メーカーコード
                    udtBara.intBUMON = gobjSYOHN.mudtSYOHN(0).mintBUMON    '部門コード
                    udtBara.intKYKSU = 1        ' Default: 1 バラで値が入る
                    udtBara.lngJAN = gobjSETMF.mudtSETMF(intLoop).mlngJAN    'JAN コード
                    udtBara.intMIX = 0      ' Default: 0
                    udtBara.intITAK = gobjSYOHN.mudtSYOHN(0).mintITAK    '委託区分
                    udtBara.intTOKUBAI = 0      ' Default: 0
                    'バラ行の税区分は商品マスタにもとず。但し、単価は消費税は一部抜かれている
                    udtBara.intTAXKUBN = gobjSYOHN.mudtSYOHN(0).mintURITAX '税区分
                    'バラset明細数量が変わると、（伝票明細数量に関わり）伝票数量は伝票数量=バラset・伝票明細数量が変わります。
                    udtBara.decKOSU = gobjSETMF.mudtSETMF(intLoop).mdecKOSU * udtM.decKOSU    '個数(小数点２桁)
                    ' Component unit prices come from the set master row, not from the product
                    ' master.
                    udtBara.decDKIN = gobjSETMF.mudtSETMF(intLoop).mdecDKIN    '伝票金額
                    udtBara.decDKINS = gobjSETMF.mudtSETMF(intLoop).mdecDKINS   '伝票課税金額
                    udtBara.decUKIN = gobjSETMF.mudtSETMF(intLoop).mdecUKIN    '売上金額
                    udtBara.decUKINS = gobjSETMF.mudtSETMF(intLoop).mdecUKINS    '売上課税金額
                    ' Actual selling prices equal the master selling prices, so URKEN and URKES
                    ' match UKEI and UKEIS, and no discount is carried.
                    udtBara.decURKIN = udtBara.decUKIN    '売上売上単価
                    udtBara.decURKINS = udtBara.decUKINS    '売上売上税込単価
                    ' The same rounding rules as the header line apply, using the component
                    ' quantity computed above.
                    udtBara.decDKEI = fncRound(udtBara.decDKIN * udtBara.decKOSU, 0, gintRound売上_原価) '伝票金額計
                    udtBara.decDKEIS = fncRound(udtBara.decDKINS * udtBara.decKOSU, 0, gintRound売上_原価) '伝票課税金額計
                    udtBara.decUKEI = fncRound(udtBara.decUKIN * udtBara.decKOSU, 0, gintRound売上_売価) '売上金額
                    udtBara.decUKEIS = fncRound(udtBara.decUKINS * udtBara.decKOSU, 0, gintRound売上_売価) '売上課税金額
                    udtBara.decURKEN = fncRound(udtBara.decURKIN * udtBara.decKOSU, 0, gintRound売上_売価) '売上売上金額
                    udtBara.decURKES = fncRound(udtBara.decURKINS * udtBara.decKOSU, 0, gintRound売上_売価) '売上課税売上金額
                    udtBara.intNKUBN = 0    '納品区分
                    udtBara.decNEBK = 0     '値引額
                    udtBara.decNEBKS = 0
                    udtBara.decSKEIANBN = 0
                    udtBara.decMIXANBN = 0
                    udtBara.decTAXANBN = 0
                    udtBara.intKYKSO = 0
                    udtBara.intKYKSO1 = 0
                    udtBara.intUTIME = udtM.intUTIME
                    udtBara.intZKOSIN = 0
                    udtBara.intchkDelete = TRADING_ZUN._0_通常
                    udtBara.strHINBAN = gobjSYOHN.mudtSYOHN(0).mstrHINBAN
                    udtBara.intCOLONO = gobjSYOHN.mudtSYOHN(0).mintCOLONO
                    udtBara.intSIZENO = gobjSYOHN.mudtSYOHN(0).mintSIZENO
                    udtBara.intKISETU = gobjSYOHN.mudtSYOHN(0).mintKISETU  '季節区分
                    udtBara.intKIKAKCD1 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD1
                    udtBara.intKIKAKCD2 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD2
                    udtBara.intKIKAKCD3 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD3
                    udtBara.intKIKAKCD4 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD4
                    udtBara.intKIKAKCD5 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD5
                    udtBara.intKIKAKCD6 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD6
                    udtBara.intHINKUBN1 = gobjSYOHN.mudtSYOHN(0).mintHINKUBN1
                    udtBara.intHINKUBN2 = gobjSYOHN.mudtSYOHN(0).mintHINKUBN2  '品区分２
                    udtBara.intGENKA = gobjSYOHN.mudtSYOHN(0).mintGENKA        '原価入力方法
                    udtBara.intPRES = gobjSYOHN.mudtSYOHN(0).mintPRES   'プレゼント税込
                    udtBara.intJAN_Flag = 0
                    udtBara.strNAME = "" & gobjSYOHN.mudtSYOHN(0).mstrNM        '商品名
                    If (gintIniMATE <> 1) Then  ' In case of NOT mate1002
                        udtBara.strCOLONAME = ""     ' NO  SET COLORNAME
                        If (gblnColorNameType = True) Then  ' カラー名 名称区分
                            udtBara.strCOLONAME = "" & gobjSYOHN.mudtSYOHN(0).mstrCOLOR
                        Else
                            gobjSName.subその他名_Clear_All()
                            With gobjSName
                                .mintKaisya = gintNowKaisya  ' 会社コード
                                .mintMain = 8               ' 名称区分 8:カラー
                                .mlngSub = gobjSYOHN.mudtSYOHN(0).mintCOLONO  ' 名称コード
                            End With
                            ' blnFound is reused for the name lookups here. It does not affect the
                            ' result, because the function returns intCnt.
                            blnFound = gobjSName.fncSname_Check()   ' 名称があるか 

                            ' 登録済の場合名称を set
                            If (blnFound = True) Then
                                udtBara.strCOLONAME = "" & gobjSName.mstrSname_Name
                            End If
                        End If
                        udtBara.strSIZENAME = ""     ' NO  SET SIZENAME
                        ' サイズ名 名称使用区分
                        If (gblnSizeNameType = True) Then
                            udtBara.strSIZENAME = "" & gobjSYOHN.mudtSYOHN(0).mstrSSIZE
                        Else
                            gobjSName.subその他名_Clear_All()
                            With gobjSName
                                .mintKaisya = gintNowKaisya ' 会社コード
                                .mintMain = 6               ' 名称区分 6:サイズ 
                                .mlngSub = gobjSYOHN.mudtSYOHN(0).mintSIZENO    ' 名称コード
                            End With
                            blnFound = gobjSName.fncSname_Check() ' 名称があるか 

                            ' 登録済の場合名称を set
                            If (blnFound = True) Then
                                udtBara.strSIZENAME = "" & gobjSName.mstrSname_Name
                            End If
                        End If
                    End If
                    udtBara.intSIRTAX = gobjSYOHN.mudtSYOHN(0).mintSIRTAX

                    ' バラ add in list
                    lstBara.Add(udtBara)
                End If
            End With
        Next

        ' After a complete loop this is still the component count from the set master.
        Return intCnt
    End Function
    ''********************************************************************************
    '''<summary>
    '''     CSVファイルより読込んだデータT分(クラス)を クラスにセットする
    '''</summary>
    '''
    '''<param name="strFields">      (INPUT)     読込データ</param>
    '''<param name="lstT">       (INPUT)         T(クラス)データ</param>
    '''
    '''<returns>        なし</returns>
    '''
    '''<remarks></remarks>
    '''********************************************************************************
    Public Sub subSetGoukeiData_MA(ByVal strFields() As String _
                                , ByVal lstT As List(Of clsTRTZ.ClsTRTZ.Data_T) _
                                )
        ' Total rows are numbered from 0 in the order they are added, because intGYO is set before
        ' the Add.
        Dim udtT As New clsTRTZ.ClsTRTZ.Data_T

        '--- T
        ' MORE THAN 1 SAME ROW
        '現在のリストへの行番号をセット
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
        ' The memo fields are set to a single space rather than being left empty.
        udtT.strMEMO1 = " "
        udtT.strMEMO2 = " "
        ' add in list
        lstT.Add(udtT)

        With gobjTRTZ
            ' The slip key is filled only from the first T row of a slip, which relies on lstT
            ' being cleared between slips.
            If (lstT.Count = 1) Then
                ' key一致判定用に最初に1回だけ
                .mudtKey.intS_DATE = CInt(strFields(Field_G.S_DATE))   '伝票日付
                .mudtKey.intTENPO = CInt(strFields(Field_G.TENPO))    '店舗コード
                .mudtKey.intREGNO = CInt(strFields(Field_G.REGNO))    'レジ番号
                .mudtKey.intKUBN = CInt(strFields(Field_G.KUBN))     '処理区分
                .mudtKey.lngCCD = CLng(strFields(Field_G.CCD))      '得意先コード
                ' DB登録用
                gobjKmf.mintKaisya = gintNowKaisya
                ' A positive customer code found in the customer master gets that master's code.
                ' Otherwise, including for zero or negative codes, the customer code itself is
                ' used.
                If (0 < .mudtKey.lngCCD) Then
                    If (gobjKmf.fncGetByCCD(.mudtKey.lngCCD) = True) Then
                        .mudtKey.lngKYAKU = gobjKmf.mudtKMF(0).mlngCD
                    Else  ' Error 得意先ｺｰﾄﾞに該当する顧客コードが無かった
                        ' マスタにない場合は、得意先コードを顧客コードにする
                        .mudtKey.lngKYAKU = .mudtKey.lngCCD
                    End If
                Else    ' クレジットじゃ無い場合は、顧客コードは 得意先コードと同じ
                    ' マスタにない場合は、得意先コードを顧客コードにする
                    .mudtKey.lngKYAKU = .mudtKey.lngCCD
                End If
                ' The slip number set here is what fncCheckExistsInsert_MA logs and shows on the
                ' form.
                .mudtKey.intDDATE = CInt(strFields(Field_G.DDATE))    '伝票日付
                .mudtKey.intDENP = CInt(strFields(Field_G.DENP))     '伝票番号
            End If
        End With
    End Sub

    ''********************************************************************************
    '''<summary>
    '''     RENKEI-M data 売上データ登録
    '''</summary>
    '''
    '''<returns>      0:正常, 0以外:件数</returns>
    '''
    '''<remarks></remarks>
    '''********************************************************************************
    Public Function fncCheckExistsInsert_MA(ByVal strFileForLog As String, ByVal lstM As List(Of clsTRTZ.ClsTRTZ.Data_M) _
                                                                         , ByVal lstBara As List(Of clsTRTZ.ClsTRTZ.Data_M) _
                                                                         , ByVal lstT As List(Of clsTRTZ.ClsTRTZ.Data_T) _
                                                                         ) As Integer
        ' The returned value is the number of M rows written, 0 if the slip already exists, or -1
        ' when the insert fails.
        Dim strSQLLog As String = ""
        Dim strResultLog As String = ""
        Dim blnReturn As Boolean = False
        Dim intReturn As Integer = -1

        ' Each array is one longer than its list. Slot 0 is left for reading, and CopyTo fills
        ' slots 1 to Count.
        gobjTRTZ.mudtM = New clsTRTZ.ClsTRTZ.Data_M(lstM.Count) {}
        gobjTRTZ.mudtMB = New clsTRTZ.ClsTRTZ.Data_M(lstBara.Count) {}
        gobjTRTZ.mudtT = New clsTRTZ.ClsTRTZ.Data_T(lstT.Count) {}
        lstM.CopyTo(gobjTRTZ.mudtM, 1)      '0番目はreadの時に値が入るので、1番目から
        lstBara.CopyTo(gobjTRTZ.mudtMB, 1)
        lstT.CopyTo(gobjTRTZ.mudtT, 1)
        With gobjTRTZ
            .mintTNMTNO = gintIni端末               ' 端末
            ' The staff code comes from the last T row copied in, at index lstT.Count.
            .mlngTANTO = gobjTRTZ.mudtT(lstT.Count).lngTANTO ' 担当者
            .mintKaisya = gintNowKaisya             ' 会社コード
            .mstrPGMID = gstrPGMID                  ' PGM-ID
            ' Each Max value equals its list's count, because Length − 1 drops slot 0.
            .mintM_udt_Max = gobjTRTZ.mudtM.Length - 1     ' 1:start
            .mintMB_udt_Max = gobjTRTZ.mudtMB.Length - 1   ' 1:start
            .mintT_udt_Max = gobjTRTZ.mudtT.Length - 1     ' 1:start
            ' Reset before the check so that no read count from an earlier slip remains.
            .mintM_Raed_Max = 0
        End With

        ' A result of 0 from the check is treated as the slip not yet existing. Any other result
        ' skips the insert and is reported as an existing slip.
        If (gobjTRTZ.FncTRTZ_Check(False) = 0) Then
            blnReturn = gobjTRTZ.FncTRTZ_Insert_Syori(False)     ' Insert Data
            If (blnReturn = True) Then
                ' On success the return value is the number of M lines, not counting the component
                ' rows.
                intReturn = lstM.Count
                strResultLog = "○前受 書込成功。"
                strSQLLog = "    伝票番号=" & gobjTRTZ.mudtKey.intDENP.ToString _
                          & "    レジ番号=" & gobjTRTZ.mudtKey.intREGNO.ToString _
                          & "    ﾌｧｲﾙ名=" & strFileForLog _
                          & ""
            Else
                strResultLog = "■前受 書込失敗。"
                strSQLLog = "    伝票番号=" & gobjTRTZ.mudtKey.intDENP.ToString _
                          & "    レジ番号=" & gobjTRTZ.mudtKey.intREGNO.ToString _
                          & "    ﾌｧｲﾙ名=" & strFileForLog _
                          & ""
            End If
        Else    ' Already Exists
            intReturn = 0
            strResultLog = "■前受 既に存在。"
            strSQLLog = "    伝票番号=" & gobjTRTZ.mudtKey.intDENP.ToString _
                      & "    レジ番号=" & gobjTRTZ.mudtKey.intREGNO.ToString _
                      & "    ﾌｧｲﾙ名=" & strFileForLog _
                      & ""
        End If
        ' Every outcome is logged with the slip number, register number and file name.
        Call Write_Log("fncCheckExistsInsert_MA", strResultLog & strSQLLog)
        ' The form labels show the slip that was handled most recently.
        With frmMT0103B
            .lblDenp.Text = gobjTRTZ.mudtKey.intDENP.ToString
            .lblRegNo.Text = gobjTRTZ.mudtKey.intREGNO.ToString
            .lblUriFile.Text = strFileForLog
            .lblUriResult.Text = strResultLog
        End With

        ' Emptying the lists resets M line numbering, T row numbering and the first-row key fill
        ' for the next slip.
        lstM.Clear()
        lstBara.Clear()
        lstT.Clear()

        Return intReturn
    End Function
End Module
