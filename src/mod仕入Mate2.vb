''' <summary>
''' Builds one purchase slip in memory from imported rows and writes it with a single insert. Each
''' row goes through fncAdd仕入明細Mate2商品ﾏｽﾀ, which takes prices and attributes from a product-master
''' record, or through fncAdd仕入明細Mate2, which takes them from the first detail of an order object.
''' Both paths check the supplier codes, set the shared header key mudtKey, work out tax-exclusive
''' and tax-inclusive amounts, append the line to mlstM with its source record number, and add valid
''' lines to the running totals in gobjSITZ.mudtT. In the product-master path, set products are also
''' expanded into component lines in mlstBara. Once every row of a slip has been added,
''' fnc仕入Mate2_1伝票_Insert copies the lists into gobjSITZ, retries the insert, flags the source
''' records on success and clears the lists for the next slip.
''' </summary>
Module mod仕入Mate2

    ''' <summary>
    ''' Slip header key. Every added row overwrites every field, so the values from the last row
    ''' added before the insert are the ones written; all rows of one slip are expected to carry the
    ''' same store, supplier, date and slip number.
    ''' </summary>
    Private mudtKey As clsSITZ.ClsSITZ.Data_Key
    ''' <summary>
    ''' Accepted detail lines in arrival order. Each line's intLine is the list count plus one at
    ''' the time it was built, which matches its 1-based position once the insert copies the list
    ''' into gobjSITZ.mudtM from index 1.
    ''' </summary>
    Private mlstM As New List(Of clsSITZ.ClsSITZ.Data_M)
    ''' <summary>
    ''' Component lines produced by expanding set products. Each one carries the intLine of its
    ''' parent detail line, and they are copied into gobjSITZ.mudtMB from index 1.
    ''' </summary>
    Private mlstBara As New List(Of clsSITZ.ClsSITZ.Data_M)
    Private mlstT As New List(Of clsSITZ.ClsSITZ.Data_T)
    ''' <summary>
    ''' Source record numbers (glngNowRecNum) of the rows this slip has accepted, including rows
    ''' with zero quantity that never reach mlstM. After a successful insert they are passed to
    ''' fncReWriteFlg_C.
    ''' </summary>
    Private mlstRecNum As New List(Of Long)

    ''' <summary>
    ''' Returns 0 when the row is clean, a negative code when it must be rejected (only when
    ''' gblnErrOK is False), or, when gblnErrOK is True, the last error flag raised while the line
    ''' was still stored as an erroneous line. intErrField is a field-level error count or flag
    ''' supplied by the caller; any nonzero value marks the line as erroneous.
    ''' </summary>
    Public Function fncAdd仕入明細Mate2商品ﾏｽﾀ(ByVal strRowData() As String _
                                        , ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data _
                                        , ByVal intErrField As Integer) As Integer

        Dim str1Line As String = fncMake1Line(strRowData)
        Dim intCyouai As Integer
        Dim strSTR As String
        Dim udtM As clsSITZ.ClsSITZ.Data_M
        udtM = New clsSITZ.ClsSITZ.Data_M

        Dim intSIIRE As Integer
        Dim intSIIRE_KBN As Integer
        Dim intGyoCYO As Integer
        Dim intTaxComp As Integer
        Dim intTaxKubn As Integer
        Dim intBGyo As Integer
        Dim decUANKA As Decimal
        Dim decBAIKA As Decimal
        Dim intErrFlg As Integer

        Dim blnChk As Boolean

        intSIIRE = 0
        intSIIRE_KBN = 1
        intTaxComp = 0
        intTaxKubn = 0
        intBGyo = 0
        intGyoCYO = 10
        intCyouai = 0
        intErrFlg = 0
        ' Row cost and selling prices override the master prices further down, but only when they
        ' are greater than zero. Zero or negative values keep the prices from the product master.
        decUANKA = CDec(strRowData(HtFldNum.原価))
        decBAIKA = CDec(strRowData(HtFldNum.売価))

        ' Slip type 11 is used for rows whose 区分 field is "23"; every other value gives type 1.
        If strRowData(HtFldNum.区分) = "23" Then
            intSIIRE_KBN = 11
        End If
        intCyouai = CInt(strRowData(HtFldNum.帳合))
        intSIIRE = CInt(strRowData(HtFldNum.仕入))

        ' The settlement supplier (帳合) is only checked when it differs from the purchase supplier.
        ' A zero settlement code paired with a nonzero supplier counts as an error without any
        ' master lookup.
        If intSIIRE <> intCyouai Then
            If intCyouai = 0 Then
                If gblnErrOK Then
                    intErrFlg = Integer_定数.gerr仕入先ＣＤエラー
                Else
                    Return -4
                End If
            Else
                ' The lookup works on a one-element array that is rebuilt for each query. A second
                ' lookup for the purchase supplier follows, so afterwards gobjSIIRE.mudtSIIRE(0)
                ' holds that supplier rather than the settlement one.
                gobjSIIRE.mudtSIIRE = New clsSIIRE.mclsSIIRE.Data(0) {}
                gobjSIIRE.mudtSIIRE(0).mintKAISYA = gintIni会社
                gobjSIIRE.mudtSIIRE(0).mintCD = intCyouai
                blnChk = gobjSIIRE.fnc仕入先_get

                If Not blnChk Then
                    If gblnErrOK Then
                        intErrFlg = Integer_定数.gerr仕入先ＣＤエラー
                    Else
                        Return -4
                    End If
                End If
            End If
        End If

        ' mudtSIIRE(0) from this lookup also supplies the SOUGAKU check and the payment method
        ' (HAHOU) used further down.
        gobjSIIRE.mudtSIIRE = New clsSIIRE.mclsSIIRE.Data(0) {}
        gobjSIIRE.mudtSIIRE(0).mintKAISYA = gintIni会社
        gobjSIIRE.mudtSIIRE(0).mintCD = intSIIRE
        blnChk = gobjSIIRE.fnc仕入先_get

        If Not blnChk Then
            If gblnErrOK Then
                ' Under gblnErrOK each later error overwrites intErrFlg, so the returned value is
                ' the last error detected. The order of checks is supplier code, supplier master,
                ' department master, then set expansion (-11).
                intErrFlg = -12
            Else
                Return Integer_定数.gerr仕入先マスタ未登録
            End If
        Else
            ' TAXCOMP and TAXKUBN are not stored on the line. They are only passed into the slip
            ' totals, where they control how consumption tax is computed.
            intTaxComp = gobjSIIRE.mudtSIIRE(0).mintTAXCOMP
            intTaxKubn = gobjSIIRE.mudtSIIRE(0).mintTAXKUBN
        End If

        ' When the product leaves its purchase tax class as 省略, the class is taken from its
        ' department master.
        If udtSYOHN.mintSIRTAX = Byte_SIRTAX.省略 Then
            gobjBumon.mudtBUMON = New clsBUMON.mclsBUMON.Data(0) {}
            gobjBumon.mudtBUMON(0).mintKAISYA = gintIni会社
            gobjBumon.mudtBUMON(0).mintCD = udtSYOHN.mintBUMON
            blnChk = gobjBumon.fnc部門_get

            If Not blnChk Then
                If gblnErrOK Then
                    intErrFlg = -13
                Else
                    Return Integer_定数.gerr部門マスタ未登録
                End If
            End If
            udtSYOHN.mintSIRTAX = gobjBumon.mudtBUMON(0).mintSIRTAX
        End If

        ' A supplier with SOUGAKU = 1 forces every taxable product to tax-inclusive (内税) handling.
        ' Tax-exempt products keep their class.
        If gobjSIIRE.mudtSIIRE(0).mintSOUGAKU = 1 And udtSYOHN.mintSIRTAX <> Byte_SIRTAX.非課税 Then
            udtSYOHN.mintSIRTAX = Byte_SIRTAX.内税
        End If

        mudtKey.intS_DATE = gintPC処理日
        mudtKey.intTENPO = CInt(strRowData(HtFldNum.店番))
        mudtKey.intKUBN = intSIIRE_KBN
        mudtKey.intSIIRE = intSIIRE
        ' "20" is prepended to the row's date field before conversion, so the field is expected to
        ' carry a two-digit year and the key holds a four-digit-year number.
        mudtKey.intDDATE = CInt("20" & strRowData(HtFldNum.日付))
        mudtKey.intDENP = CInt(strRowData(HtFldNum.汎用))
        mudtKey.intCYOUAI = intCyouai
        gobjSITZ.mlngTANTO = CLng(strRowData(HtFldNum.担当))

        ' Zero-quantity rows are never added to mlstM. The next row therefore reuses the same line
        ' number, which keeps numbering continuous over the stored lines.
        udtM.intLine = mlstM.Count + 1
        udtM.intMKUBN = SET_KBN._0_通常
        udtM.intGYO = 0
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
        '原単価入れ直し
        If udtM.intTAXKUBN = Byte_SIRTAX.外税 Then     '外税
            If decUANKA > 0 Then
                udtM.decDKIN = decUANKA
                udtM.decDKINS = fncGet税込額(udtM.decDKIN, gint端数処理, udtM.intBUMON)
            End If

            If decBAIKA > 0 Then
                udtM.decUKIN = decBAIKA
                udtM.decUKINS = fncGet税込額(udtM.decUKIN, gint端数処理, udtM.intBUMON)
            End If

        ElseIf udtM.intTAXKUBN = Byte_SIRTAX.内税 Then     '内税

            If decUANKA > 0 Then
                udtM.decDKINS = decUANKA
                udtM.decDKIN = fncGet税抜額(udtM.decDKINS, gint端数処理, udtM.intBUMON)
            End If

            If decBAIKA > 0 Then
                udtM.decUKINS = decBAIKA
                udtM.decUKIN = fncGet税抜額(udtM.decUKINS, gint端数処理, udtM.intBUMON)
            End If
        ElseIf udtM.intTAXKUBN = Byte_SIRTAX.非課税 Then      '非課税

            If decUANKA > 0 Then
                udtM.decDKINS = decUANKA
                udtM.decDKIN = decUANKA
            End If

            If decBAIKA > 0 Then
                udtM.decUKINS = decBAIKA
                udtM.decUKIN = decBAIKA
            End If
        End If

        ' Line amounts are unit price times quantity, rounded to 0 decimals using the cost or
        ' selling-price rounding mode. For example, a unit cost of 123.4 and quantity 3 give
        ' 370.2, which becomes 370 or 371 depending on gintRound仕入_原価.
        udtM.decDKEI = fncRound(udtM.decDKIN * udtM.decKOSU, 0, gintRound仕入_原価)
        udtM.decDKEIS = fncRound(udtM.decDKINS * udtM.decKOSU, 0, gintRound仕入_原価)
        udtM.decUKEI = fncRound(udtM.decUKIN * udtM.decKOSU, 0, gintRound仕入_売価)
        udtM.decUKEIS = fncRound(udtM.decUKINS * udtM.decKOSU, 0, gintRound仕入_売価)

        udtM.intZKOSIN = 0
        ' The *N fields hold whichever price basis the line is kept in: tax-inclusive for 内税
        ' lines, tax-exclusive for all others. The KKEI* copies further down follow that same
        ' basis.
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

        ' A line is only normal when the caller reported no field error and none of the master
        ' checks above failed. Only normal lines with nonzero quantity feed the slip totals and
        ' set expansion.
        If intErrField = 0 And intErrFlg = 0 Then
            udtM.intERR = TRADING_ERR._0_正常
        Else
            udtM.intERR = TRADING_ERR._999_項目誤り
        End If

        '品番
        udtM.strHINBAN = "" & udtSYOHN.mstrHINBAN
        '色
        udtM.intCOLONO = udtSYOHN.mintCOLONO
        '寸法
        udtM.intSIZENO = udtSYOHN.mintSIZENO
        '季節
        udtM.intKISETU = udtSYOHN.mintKISETU

        udtM.decKKEIN = udtM.decDKEIN
        udtM.decPKEIN = 0
        udtM.decKKEI = udtM.decDKEI
        udtM.decKKEIS = udtM.decDKEIS


        udtM.intNDATE1 = 0 '共通単価フラグ
        '企画分類コード
        udtM.intKIKAKCD1 = udtSYOHN.mintKIKAKCD1
        udtM.intKIKAKCD2 = udtSYOHN.mintKIKAKCD2
        udtM.intKIKAKCD3 = udtSYOHN.mintKIKAKCD3
        udtM.intKIKAKCD4 = udtSYOHN.mintKIKAKCD4
        udtM.intKIKAKCD5 = udtSYOHN.mintKIKAKCD5
        udtM.intKIKAKCD6 = udtSYOHN.mintKIKAKCD6
        '品番区分
        udtM.intHINKUBN1 = udtSYOHN.mintHINKUBN1
        udtM.intHINKUBN2 = udtSYOHN.mintHINKUBN2
        '原価
        udtM.intGENKA = udtSYOHN.mintGENKA
        '通常売価(人為)
        udtM.intPRES = udtSYOHN.mintPRES
        '明細行番号
        udtM.intMGyo = 0

        ' With the name-type flag set, colour text comes straight from the product. Otherwise it
        ' is looked up by colour number and cut by fncTrimByteSize to intGyoCYO (10).
        If gblnColorNameType = True Then
            udtM.strCOLONAME = "" & udtSYOHN.mstrCOLOR
        Else
            strSTR = fncGetNM_MyTable(gdtbCOLOR, udtM.intCOLONO)
            udtM.strCOLONAME = fncTrimByteSize(strSTR, intGyoCYO)
        End If

        If gblnSizeNameType = True Then
            udtM.strSIZENAME = "" & udtSYOHN.mstrSSIZE
        Else
            strSTR = fncGetNM_MyTable(gdtbSIZE, udtM.intSIZENO)
            udtM.strSIZENAME = fncTrimByteSize(strSTR, intGyoCYO)
        End If

        udtM.strHINKUBNNM = fncGet品番区分名称(udtM.intHINKUBN1, udtM.intHINKUBN2)
        udtM.strKISETUNM = fncGetNM_MyTable(gdtb季節, udtM.intKISETU)

        udtM.strBUMONNM = ""
        udtM.decTAGKOSU = 0
        udtM.intTAG_Flag = 0

        udtM.intHINBAN_Flag = 0

        '品番がある時 
        If udtM.intMAKER <> 0 And Trim(udtM.strHINBAN) <> "" Then
            '品番の場合
            gobjHinban.mintKAISYA = gintIni会社
            gobjHinban.mintMAKER = udtM.intMAKER
            gobjHinban.mstrHINBAN = "" & udtM.strHINBAN

            blnChk = gobjHinban.Fnc品番_Check

            If blnChk Then
                udtM.strNAME = "" & gobjHinban.mstrHINBAN_NM
                If Not fncCheckSameHINBAN(udtM.strHINBAN) Then
                    udtM.intHINBAN_Flag = 1 '取得済品番
                End If
            Else
                If Not fncCheckSameHINBAN(udtM.strHINBAN) Then
                    udtM.intHINBAN_Flag = 2
                End If
            End If
        End If

        udtM.intSIRTAX = udtM.intTAXKUBN
        udtM.intLABELNO = 0
        udtM.intNDATE = 0

        udtM.lngJan_Old = 0
        udtM.decZKOSU_Old = 0
        udtM.decZDKEI_Old = 0
        udtM.decZUKEI_Old = 0

        ' Only clean set products with nonzero quantity are expanded into components. A negative
        ' result from fncAdd仕入バラ2 turns the parent line into an error. Components appended before
        ' the failure stay in mlstBara.
        If udtSYOHN.mintSETKUB = SET_KBN._1_SET品 AndAlso udtM.intERR = TRADING_ERR._0_正常 _
            AndAlso udtM.decKOSU <> 0 Then

            intBGyo = fncAdd仕入バラ2(udtM, udtSYOHN)

            If intBGyo < 0 Then
                udtM.intERR = TRADING_ERR._999_項目誤り
                intErrFlg = -11
            End If

            If intBGyo = 0 Then
                udtM.intMKUBN = SET_KBN._0_通常
            End If
        End If

        ' intBGyo is negative only after a failed set expansion. In that case the row is dropped
        ' entirely, with no line and no record number, unless gblnErrOK allows erroneous lines to
        ' be kept. The record number is still kept for rows whose quantity is zero.
        If 0 <= intBGyo Or gblnErrOK Then
            If udtM.decKOSU <> 0 Then
                mlstM.Add(udtM)
            End If
            mlstRecNum.Add(glngNowRecNum)
        End If

        If udtM.intERR = TRADING_ERR._0_正常 And udtM.decKOSU <> 0 Then
            ' The tax class passed here is the product's class after the department and SOUGAKU
            ' adjustments above.
            Call subAdd仕入合計Mate2(udtM, udtSYOHN.mintSIRTAX, intTaxComp, intTaxKubn)
        End If

        Return intErrFlg

    End Function

    ''' <summary>
    ''' Same flow as fncAdd仕入明細Mate2商品ﾏｽﾀ, but line attributes and default prices come from the
    ''' first detail (index 1) of the given order object, and the line records links back to that
    ''' order. There is no department fallback for 省略, no SOUGAKU override and no set expansion, so
    ''' intBGyo stays 0.
    ''' </summary>
    Public Function fncAdd仕入明細Mate2(ByVal strRowData() As String _
                                        , ByVal objHACYU As clsHACY.ClsHACY _
                                        , ByVal intErrField As Integer) As Integer

        Dim str1Line As String = fncMake1Line(strRowData)
        Dim intCyouai As Integer
        Dim strSTR As String

        Dim intSIIRE As Integer
        Dim intSIIRE_KBN As Integer
        Dim intGyoCYO As Integer
        Dim intTaxComp As Integer
        Dim intTaxKubn As Integer
        Dim udtHACM As clsHACY.ClsHACY.Data_M
        Dim udtM As clsSITZ.ClsSITZ.Data_M
        Dim intBGyo As Integer
        Dim decUANKA As Decimal
        Dim decBAIKA As Decimal
        Dim intErrFlg As Integer
        Dim blnChk As Boolean

        intSIIRE = 0
        intSIIRE_KBN = 1
        intTaxComp = 0
        intTaxKubn = 0
        intBGyo = 0
        intGyoCYO = 10
        ' Only the detail at index 1 is read, so each call links the receipt row to a single order
        ' line.
        udtHACM = objHACYU.mudtM(1)
        intCyouai = 0
        intErrFlg = 0

        decUANKA = CDec(strRowData(HtFldNum.原価))
        decBAIKA = CDec(strRowData(HtFldNum.売価))


        If strRowData(HtFldNum.区分) = "23" Then
            intSIIRE_KBN = 11
        End If
        intCyouai = CInt(strRowData(HtFldNum.帳合))
        intSIIRE = CInt(strRowData(HtFldNum.仕入))

        ' The supplier and settlement-supplier checks and their return codes match
        ' fncAdd仕入明細Mate2商品ﾏｽﾀ.
        If intSIIRE <> intCyouai Then
            If intCyouai = 0 Then

                If gblnErrOK Then
                    intErrFlg = Integer_定数.gerr仕入先ＣＤエラー
                Else
                    Return -4
                End If

            Else
                gobjSIIRE.mudtSIIRE = New clsSIIRE.mclsSIIRE.Data(0) {}
                gobjSIIRE.mudtSIIRE(0).mintKAISYA = gintIni会社
                gobjSIIRE.mudtSIIRE(0).mintCD = intCyouai
                blnChk = gobjSIIRE.fnc仕入先_get

                If Not blnChk Then

                    If gblnErrOK Then
                        intErrFlg = Integer_定数.gerr仕入先ＣＤエラー
                    Else
                        Return -4
                    End If

                End If
            End If
        End If

        gobjSIIRE.mudtSIIRE = New clsSIIRE.mclsSIIRE.Data(0) {}
        gobjSIIRE.mudtSIIRE(0).mintKAISYA = gintIni会社
        gobjSIIRE.mudtSIIRE(0).mintCD = intSIIRE
        blnChk = gobjSIIRE.fnc仕入先_get

        If Not blnChk Then

            If gblnErrOK Then
                intErrFlg = -12
            Else
                Return Integer_定数.gerr仕入先マスタ未登録
            End If

        Else
            intTaxComp = gobjSIIRE.mudtSIIRE(0).mintTAXCOMP
            intTaxKubn = gobjSIIRE.mudtSIIRE(0).mintTAXKUBN
        End If

        ' The key is overwritten in the same way as in the product-master path. The link fields
        ' set further down read mudtKey after this point, so this assignment has to come first.
        mudtKey.intS_DATE = gintPC処理日
        mudtKey.intTENPO = CInt(strRowData(HtFldNum.店番))
        mudtKey.intKUBN = intSIIRE_KBN
        mudtKey.intSIIRE = intSIIRE
        mudtKey.intDDATE = CInt("20" & strRowData(HtFldNum.日付))
        mudtKey.intDENP = CInt(strRowData(HtFldNum.汎用))
        mudtKey.intCYOUAI = intCyouai

        gobjSITZ.mlngTANTO = CLng(strRowData(HtFldNum.担当))

        udtM.intLine = mlstM.Count + 1
        udtM.intMKUBN = SET_KBN._0_通常
        udtM.intGYO = 0
        udtM.intBGYO = 0
        udtM.lngTANTO = gobjSITZ.mlngTANTO

        udtM.intMAKER = udtHACM.intMAKER
        udtM.intBUMON = udtHACM.intBUMON
        udtM.lngJAN = udtHACM.lngJAN
        udtM.intTOKUBAI = udtHACM.intTOKUBAI
        udtM.intHAHOU = udtHACM.intHAHOU
        udtM.intITAK = udtHACM.intITAK
        udtM.intTAXKUBN = udtHACM.intTAXKUBN

        udtM.decKOSU = CDec(strRowData(HtFldNum.数量))
        udtM.decDKIN = udtHACM.decDKIN
        udtM.decDKINS = udtHACM.decDKINS
        udtM.decUKIN = udtHACM.decUKIN
        udtM.decUKINS = udtHACM.decUKINS
        '原単価入れ直し

        If udtM.intTAXKUBN = Byte_SIRTAX.外税 Then     '外税

            If decUANKA > 0 Then
                udtM.decDKIN = decUANKA
                udtM.decDKINS = fncGet税込額(udtM.decDKIN, gint端数処理, udtM.intBUMON)
            End If

            If decBAIKA > 0 Then
                udtM.decUKIN = decBAIKA
                udtM.decUKINS = fncGet税込額(udtM.decUKIN, gint端数処理, udtM.intBUMON)
            End If

        ElseIf udtM.intTAXKUBN = Byte_SIRTAX.内税 Then     '内税

            If decUANKA > 0 Then
                udtM.decDKINS = decUANKA
                udtM.decDKIN = fncGet税抜額(udtM.decDKINS, gint端数処理, udtM.intBUMON)
            End If

            If decBAIKA > 0 Then
                udtM.decUKINS = decBAIKA
                udtM.decUKIN = fncGet税抜額(udtM.decUKINS, gint端数処理, udtM.intBUMON)
            End If
        ElseIf udtM.intTAXKUBN = Byte_SIRTAX.非課税 Then      '非課税

            If decUANKA > 0 Then
                udtM.decDKINS = decUANKA
                udtM.decDKIN = decUANKA
            End If

            If decBAIKA > 0 Then
                udtM.decUKINS = decBAIKA
                udtM.decUKIN = decBAIKA
            End If
        End If

        udtM.decDKEI = fncRound(udtM.decDKIN * udtM.decKOSU, 0, gintRound仕入_原価)
        udtM.decDKEIS = fncRound(udtM.decDKINS * udtM.decKOSU, 0, gintRound仕入_原価)
        udtM.decUKEI = fncRound(udtM.decUKIN * udtM.decKOSU, 0, gintRound仕入_売価)
        udtM.decUKEIS = fncRound(udtM.decUKINS * udtM.decKOSU, 0, gintRound仕入_売価)

        udtM.intZKOSIN = 0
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

        If intErrField = 0 And intErrFlg = 0 Then
            udtM.intERR = TRADING_ERR._0_正常
        Else
            udtM.intERR = TRADING_ERR._999_項目誤り
        End If

        ' Link fields tie this receipt line to its order: the order's date, store, supplier, slip
        ' and line, plus this receipt's processing date, quantity and slip number. CInt rounds
        ' fractional quantities.
        udtM.intHSDate = objHACYU.mudtKey.intS_DATE
        udtM.intHTenpo = objHACYU.mudtKey.intTENPO
        udtM.intHSiire = objHACYU.mudtKey.intSIIRE
        udtM.intHDenp = objHACYU.mudtKey.intDENP
        udtM.intHGyo = udtHACM.intGYO
        udtM.intHSIDate = mudtKey.intS_DATE
        udtM.intHSIKosu = CInt(udtM.decKOSU)
        udtM.intHSIDenp = mudtKey.intDENP

        udtM.strHINBAN = "" & udtHACM.strHINBAN
        udtM.intCOLONO = udtHACM.intCOLONO
        udtM.intSIZENO = udtHACM.intSIZENO
        udtM.intKISETU = udtHACM.intKISETU

        udtM.decKKEIN = udtM.decDKEIN
        udtM.decPKEIN = 0
        udtM.decKKEI = udtM.decDKEI
        udtM.decKKEIS = udtM.decDKEIS

        ' The order counts as fully received when its quantity is no greater than this receipt
        ' plus the earlier received quantity (SIKOSU). For example, ordered 10 with 6 already
        ' received: receiving 4 gives 10 <= 10, so the end date is set; receiving 3 gives 10 <= 9,
        ' so it stays 0.
        If udtHACM.decKOSU <= (udtM.intHSIKosu + CInt(udtHACM.decSIKOSU)) Then
            udtM.intHSIENDDate = udtM.intHSIDate
        Else
            udtM.intHSIENDDate = 0
        End If

        udtM.intNDATE1 = udtHACM.intNDATE1 '共通単価フラグ
        '企画分類コード
        udtM.intKIKAKCD1 = udtHACM.intKIKAKCD1
        udtM.intKIKAKCD2 = udtHACM.intKIKAKCD2
        udtM.intKIKAKCD3 = udtHACM.intKIKAKCD3
        udtM.intKIKAKCD4 = udtHACM.intKIKAKCD4
        udtM.intKIKAKCD5 = udtHACM.intKIKAKCD5
        udtM.intKIKAKCD6 = udtHACM.intKIKAKCD6
        '品番区分
        udtM.intHINKUBN1 = udtHACM.intHINKUBN1
        udtM.intHINKUBN2 = udtHACM.intHINKUBN2
        '原価	
        udtM.intGENKA = udtHACM.intGENKA
        '通常売価(人為)
        udtM.intPRES = udtHACM.intPRES
        '明細行番号
        udtM.intMGyo = udtHACM.intMGYO

        If gblnColorNameType = True Then
            udtM.strCOLONAME = "" & udtHACM.strCOLONAME
        Else
            strSTR = fncGetNM_MyTable(gdtbCOLOR, udtM.intCOLONO)
            udtM.strCOLONAME = fncTrimByteSize(strSTR, intGyoCYO)
        End If

        If gblnSizeNameType = True Then
            udtM.strSIZENAME = "" & udtHACM.strSIZENAME
        Else
            strSTR = fncGetNM_MyTable(gdtbSIZE, udtM.intSIZENO)
            udtM.strSIZENAME = fncTrimByteSize(strSTR, intGyoCYO)
        End If

        udtM.strHINKUBNNM = fncGet品番区分名称(udtM.intHINKUBN1, udtM.intHINKUBN2)
        udtM.strKISETUNM = fncGetNM_MyTable(gdtb季節, udtM.intKISETU)
        udtM.strBUMONNM = fncGetBumonNMForTag(udtM.intBUMON, udtM.intKIKAKCD1)

        udtM.decTAGKOSU = 0
        udtM.intTAG_Flag = 0

        udtM.intHINBAN_Flag = 0

        ' The part-number object's keys are set even when the check is skipped. The check itself
        ' only runs when a maker code and a part number are both present.
        gobjHinban.mintKAISYA = gintIni会社
        gobjHinban.mintMAKER = udtM.intMAKER
        gobjHinban.mstrHINBAN = "" & udtM.strHINBAN

        If Not udtM.intMAKER = 0 And Not Trim(gobjHinban.mstrHINBAN) = "" Then
            blnChk = gobjHinban.Fnc品番_Check

            If blnChk Then
                udtM.strNAME = "" & gobjHinban.mstrHINBAN_NM

                If Not fncCheckSameHINBAN(udtM.strHINBAN) Then
                    udtM.intHINBAN_Flag = 1
                End If

            Else
                If Not fncCheckSameHINBAN(udtM.strHINBAN) Then
                    udtM.intHINBAN_Flag = 2
                End If
            End If
        End If

        ' The JAN is checked against the product master for this store. If the part number was not
        ' registered (flag 2), the product name is used instead. A JAN that is not found is marked
        ' with JAN_Flag = 2.
        gobjSYOHN.mintKaisya = gintIni会社
        gobjSYOHN.mintTenpo = mudtKey.intTENPO
        gobjSYOHN.mlngCd = udtM.lngJAN
        blnChk = gobjSYOHN.fncSyohn_Check

        If blnChk Then

            If udtM.intHINBAN_Flag = 2 Then
                udtM.strNAME = "" & gobjSYOHN.mstrSyohn_Name
            End If

        Else    '商品マスタ保存ありの場合も『商品マスタが存在しない』は
            '商品が存在しない扱いにする（赤）
            udtM.intJAN_Flag = 2
        End If


        udtM.intSIRTAX = udtM.intTAXKUBN
        udtM.intLABELNO = 0

        udtM.intNDATE = udtHACM.intNDATE

        udtM.lngJan_Old = 0
        udtM.decZKOSU_Old = 0
        udtM.decZDKEI_Old = 0
        udtM.decZUKEI_Old = 0

        ' intBGyo is never changed in this path, so the condition always holds here. The line is
        ' stored unless its quantity is zero, and the record number is always kept.
        If 0 <= intBGyo Or gblnErrOK Then
            If udtM.decKOSU <> 0 Then
                mlstM.Add(udtM)
            End If
            mlstRecNum.Add(glngNowRecNum)
        End If

        If udtM.intERR = TRADING_ERR._0_正常 And udtM.decKOSU <> 0 Then
            Call subAdd仕入合計Mate2(udtM, udtHACM.intTAXKUBN, intTaxComp, intTaxKubn)
        End If

        Return intErrFlg

    End Function

    ''' <summary>
    ''' Expands a set product into one component line per set-master row and appends them to
    ''' mlstBara. Returns the component count, or the nonpositive value from fncGetAll unchanged
    ''' when there is nothing to expand or the read fails. -1 means a component line could not be
    ''' built.
    ''' </summary>
    Private Function fncAdd仕入バラ2(ByVal udtM As clsSITZ.ClsSITZ.Data_M _
                            , ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data) As Integer

        Dim blnOK As Boolean = True
        Dim blnChk As Boolean
        Dim udtM2 As clsSITZ.ClsSITZ.Data_M
        Dim intLoopCnt As Integer
        Dim intMax As Integer
        Dim intLoop As Integer
        Dim strSTR As String
        Dim intGyoCYO As Integer
        Dim objSETMF As clsSETMF.mclsSETMF
        udtM2 = New clsSITZ.ClsSITZ.Data_M

        intLoopCnt = 0
        intMax = 0

        strSTR = ""
        intGyoCYO = 10

        'セット名のデータを取得する
        objSETMF = gobjSETMF
        ' The set-master key is set through objSETMF, which is assigned from gobjSETMF, and then
        ' gobjSETMF.fncGetAll reads the rows. With the store lock flag enabled, set definitions
        ' are read with store 0 instead of the product's store.
        With objSETMF
            .mintKaisya = udtSYOHN.mintKAISYA
            .mintTenpo = udtSYOHN.mintTENPO
            .mlngCd = udtSYOHN.mlngCD
            If gintSyohnTenpoLock = Byte_定数.gbyte有効 Then
                .mintTenpo = 0
            End If
        End With
        intMax = gobjSETMF.fncGetAll
        If intMax <= 0 Then
            Return intMax
        End If

        ' Set-master rows are indexed from 1 to intMax. Each component's product record is loaded
        ' using the set product's own store, even when the set master itself was read with store
        ' 0.
        For intLoop = 1 To intMax

            gobjSYOHN.sub商品_Clear_All()
            With gobjSYOHN
                .mudtSYOHN(0).mintKAISYA = gintIni会社
                .mudtSYOHN(0).mintTENPO = udtSYOHN.mintTENPO
                .mudtSYOHN(0).mlngCD = gobjSETMF.mudtSETMF(intLoop).mlngJAN

                blnChk = gobjSYOHN.fnc商品_get
            End With

            If blnChk Or blnOK Then
                'ヘッダ情報

                udtM2.intLine = udtM.intLine
                udtM2.intMKUBN = gobjSYOHN.mudtSYOHN(0).mintSETKUB
                udtM2.intBGyo = gobjSETMF.mudtSETMF(intLoop).mintGYO
                udtM2.lngTANTO = udtM.lngTANTO

                udtM2.intMAKER = gobjSYOHN.mudtSYOHN(0).mintMAKER
                udtM2.intBUMON = gobjSYOHN.mudtSYOHN(0).mintBUMON
                udtM2.lngJAN = gobjSETMF.mudtSETMF(intLoop).mlngJAN
                udtM2.intTOKUBAI = 0
                udtM2.intHAHOU = udtM.intHAHOU
                udtM2.intITAK = gobjSYOHN.mudtSYOHN(0).mintITAK
                udtM2.intTAXKUBN = gobjSYOHN.mudtSYOHN(0).mintSIRTAX
                '明細行
                udtM2.decKOSU = gobjSETMF.mudtSETMF(intLoop).mdecKOSU * udtM.decKOSU
                udtM2.decDKIN = gobjSETMF.mudtSETMF(intLoop).mdecDKIN
                udtM2.decDKINS = gobjSETMF.mudtSETMF(intLoop).mdecDKINS
                udtM2.decUKIN = gobjSETMF.mudtSETMF(intLoop).mdecUKIN
                udtM2.decUKINS = gobjSETMF.mudtSETMF(intLoop).mdecUKINS
                udtM2.decDKEI = fncRound(udtM2.decDKIN * udtM2.decKOSU, 0, gintRound仕入_原価)
                udtM2.decDKEIS = fncRound(udtM2.decDKINS * udtM2.decKOSU, 0, gintRound仕入_原価)
                udtM2.decUKEI = fncRound(udtM2.decUKIN * udtM2.decKOSU, 0, gintRound仕入_売価)
                udtM2.decUKEIS = fncRound(udtM2.decUKINS * udtM2.decKOSU, 0, gintRound仕入_売価)
                udtM2.intZKOSIN = 0
                ' The *N basis here follows the parent set product's tax class, not the
                ' component's. It is chosen before the component's own 省略 class is resolved from
                ' its department.
                If udtSYOHN.mintSIRTAX = Byte_SIRTAX.内税 Then
                    udtM2.decDKINN = udtM2.decDKINS
                    udtM2.decUKINN = udtM2.decUKINS
                    udtM2.decDKEIN = udtM2.decDKEIS
                    udtM2.decUKEIN = udtM2.decUKEIS
                Else
                    udtM2.decDKINN = udtM2.decDKIN
                    udtM2.decUKINN = udtM2.decUKIN
                    udtM2.decDKEIN = udtM2.decDKEI
                    udtM2.decUKEIN = udtM2.decUKEI
                End If
                udtM2.intchkDelete = TRADING_ZUN._0_通常

                ' A 省略 class is only replaced when the department is found. Otherwise the
                ' component keeps 省略, and that value is also copied into intSIRTAX.
                If udtM2.intTAXKUBN = Byte_SIRTAX.省略 Then
                    gobjBumon.mudtBUMON = New clsBUMON.mclsBUMON.Data(0) {}
                    gobjBumon.mudtBUMON(0).mintKAISYA = gintIni会社
                    gobjBumon.mudtBUMON(0).mintCD = udtM2.intBUMON
                    blnChk = gobjBumon.fnc部門_get

                    If blnChk Then
                        udtM2.intTAXKUBN = gobjBumon.mudtBUMON(0).mintSIRTAX
                    End If
                End If
                '品番
                udtM2.strHINBAN = "" & gobjSYOHN.mudtSYOHN(0).mstrHINBAN
                '色
                udtM2.intCOLONO = gobjSYOHN.mudtSYOHN(0).mintCOLONO
                '寸法
                udtM2.intSIZENO = gobjSYOHN.mudtSYOHN(0).mintSIZENO
                '季節
                udtM2.intKISETU = gobjSYOHN.mudtSYOHN(0).mintKISETU

                udtM2.decKKEIN = udtM2.decDKEIN
                udtM2.decPKEIN = 0
                udtM2.decKKEI = udtM2.decDKEI
                udtM2.decKKEIS = udtM2.decDKEIS
                udtM2.intNDATE1 = 0 '共通単価フラグ
                '企画分類コード
                udtM2.intKIKAKCD1 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD1
                udtM2.intKIKAKCD2 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD2
                udtM2.intKIKAKCD3 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD3
                udtM2.intKIKAKCD4 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD4
                udtM2.intKIKAKCD5 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD5
                udtM2.intKIKAKCD6 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD6
                '品番区分
                udtM2.intHINKUBN1 = gobjSYOHN.mudtSYOHN(0).mintHINKUBN1
                udtM2.intHINKUBN2 = gobjSYOHN.mudtSYOHN(0).mintHINKUBN2
                '原価
                udtM2.intGENKA = gobjSYOHN.mudtSYOHN(0).mintGENKA
                '通常売価(人為)
                udtM2.intPRES = gobjSYOHN.mudtSYOHN(0).mintPRES
                '明細行番号
                udtM2.intMGyo = 0

                If gblnColorNameType = True Then
                    udtM2.strCOLONAME = "" & gobjSYOHN.mudtSYOHN(0).mstrCOLOR

                Else
                    strSTR = fncGetNM_MyTable(gdtbCOLOR, udtM2.intCOLONO)
                    udtM2.strCOLONAME = fncTrimByteSize(strSTR, intGyoCYO)

                End If

                If gblnSizeNameType = True Then
                    udtM2.strSIZENAME = "" & gobjSYOHN.mudtSYOHN(0).mstrSSIZE
                Else
                    strSTR = fncGetNM_MyTable(gdtbSIZE, udtM2.intSIZENO)
                    udtM2.strSIZENAME = fncTrimByteSize(strSTR, intGyoCYO)
                End If

                udtM2.strHINKUBNNM = fncGet品番区分名称(udtM2.intHINKUBN1, udtM2.intHINKUBN2)
                udtM2.strKISETUNM = fncGetNM_MyTable(gdtb季節, udtM2.intKISETU)

                udtM2.strBUMONNM = ""
                udtM2.decTAGKOSU = 0
                udtM2.intTAG_Flag = 0
                udtM2.intHINBAN_Flag = 0

                ' Components only take their name from the part-number master. No HINBAN_Flag is
                ' set for them, and they are not compared against lines already stored.
                If Not udtM2.intMAKER = 0 And Not Trim(udtM2.strHINBAN) = "" Then
                    gobjHinban.mintKAISYA = gintIni会社
                    gobjHinban.mintMAKER = udtM2.intMAKER
                    gobjHinban.mstrHINBAN = "" & udtM2.strHINBAN

                    blnChk = gobjHinban.Fnc品番_Check

                    If blnChk Then
                        udtM2.strNAME = "" & gobjHinban.mstrHINBAN_NM
                    End If

                End If

                udtM2.intJAN_Flag = 0 '0:SQL実行時にも値が入る可能性あり

                udtM2.intSIRTAX = udtM2.intTAXKUBN
                udtM2.intLABELNO = 0
                udtM2.intNDATE = 0
                udtM2.lngJan_Old = 0
                udtM2.decZKOSU_Old = 0
                udtM2.decZDKEI_Old = 0
                udtM2.decZUKEI_Old = 0

                mlstBara.Add(udtM2)

            Else
                Return -1   '明細作成失敗

            End If

        Next

        Return intMax

    End Function

    ''' <summary>
    ''' Writes the accumulated slip and then resets the module lists. Returns True only when one of
    ''' up to three insert attempts succeeds.
    ''' </summary>
    Public Function fnc仕入Mate2_1伝票_Insert() As Boolean

        Dim blnChk As Boolean = False

        ' Arrays are sized Count + 1 and filled from index 1, leaving slot 0 at its default value.
        ' For example, 4 lines give a length of 5, entries 1 to 4, and mintM_udt_Max = 4.
        gobjSITZ.mudtM = New clsSITZ.ClsSITZ.Data_M(mlstM.Count) {}
        gobjSITZ.mudtMB = New clsSITZ.ClsSITZ.Data_M(mlstBara.Count) {}

        mlstM.CopyTo(gobjSITZ.mudtM, 1)
        mlstBara.CopyTo(gobjSITZ.mudtMB, 1)
        gobjSITZ.mudtKey = mudtKey

        With gobjSITZ
            .mintTNMTNO = gintIni端末
            .mintKaisya = gintIni会社
            .mstrPGMID = gstrPGMID
            .mintM_udt_Max = gobjSITZ.mudtM.Length - 1
            .mintMB_udt_Max = gobjSITZ.mudtMB.Length - 1
        End With

        Dim intLoop As Integer

        '2006/08/04 0to3リトライ→1to3に変更
        For intLoop = 1 To 3

            blnChk = gobjSITZ.FncSITZ_Insert_Syori

            If (blnChk = True) Or (intLoop = 3) Then
                Exit For

            Else

                System.Threading.Thread.Sleep(5000)

            End If

        Next

        ' Source records are only flagged after a successful insert. On failure, the failed-write
        ' counter grows by the number of detail lines; component lines are not counted.
        If blnChk Then
            Call fncReWriteFlg_C(mlstRecNum)
        Else
            gint書込失敗件数 = gint書込失敗件数 + gobjSITZ.mintM_udt_Max
        End If

        Write_Log("仕入Mate2Insert", "仕入Mate2Insert Ret=" & blnChk.ToString & "  リトライ回数=" & intLoop.ToString _
                & "  明細件数=" & gobjSITZ.mintM_udt_Max.ToString & "  バラ件数=" & gobjSITZ.mintMB_udt_Max.ToString)

        ' Both clears run whatever the outcome, so a failed slip is not kept for another attempt.
        ' mudtKey is not reset here; the next row added overwrites it.
        Call subClearT()
        Call subClear仕入Mate2()

        Return blnChk
    End Function

    ''' <summary>
    ''' Adds one valid line into the slip totals in gobjSITZ.mudtT and recomputes the slip's tax.
    ''' Because the totals carry over between calls, lines must be added in slip order, and the
    ''' totals must be cleared before the next slip starts.
    ''' </summary>
    Private Sub subAdd仕入合計Mate2(ByVal udtM As clsSITZ.ClsSITZ.Data_M _
                                    , ByVal intSIRTAX As Integer _
                                    , ByVal intTAXCOMP As Integer _
                                    , ByVal intTAXKUBN As Integer)

        Dim decTAX As Decimal

        decTAX = 0

        With gobjSITZ

            .mudtT.lngTANTO = udtM.lngTANTO
            ' Quantities and the three cost and selling-price amount bases are running sums. Tanto
            ' and ITAK are simply overwritten with the values of the latest line.
            .mudtT.decTKOSU = .mudtT.decTKOSU + udtM.decKOSU
            .mudtT.decTDKEI = .mudtT.decTDKEI + udtM.decDKEI
            .mudtT.decTDKEIS = .mudtT.decTDKEIS + udtM.decDKEIS
            .mudtT.decTDKEIN = .mudtT.decTDKEIN + udtM.decDKEIN

            .mudtT.decTUKEI = .mudtT.decTUKEI + udtM.decUKEI
            .mudtT.decTUKEIS = .mudtT.decTUKEIS + udtM.decUKEIS
            .mudtT.decTUKEIN = .mudtT.decTUKEIN + udtM.decUKEIN

            ' The tax buckets always take the tax-exclusive amounts (DKEI and UKEI), split by tax
            ' class. Lines of any other class add to the overall totals but to no bucket.
            Select Case intSIRTAX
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

            '消費税算出
            decTAX = fncGet税込額(.mudtT.decSZEI_TAISYO_D, intTAXCOMP, 0)

            .mudtT.decNEBIKI = 0
            .mudtT.decSORYO = 0
            ' Tax is only recorded when the supplier's TAXKUBN is 1. Any other value leaves TAXKIN
            ' at 0.
            If intTAXKUBN = 1 Then
                .mudtT.decTAXKIN = decTAX - .mudtT.decSZEI_TAISYO_D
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
    ''' Returns True when an already stored detail line in this slip has exactly the same part
    ''' number. The current line has not been added yet, so only earlier lines are compared;
    ''' component lines in mlstBara are not checked.
    ''' </summary>
    Private Function fncCheckSameHINBAN(ByVal strHINBAN As String) As Boolean

        Dim intGyo As Integer

        For intGyo = 0 To (mlstM.Count) - 1
            If strHINBAN = mlstM(intGyo).strHINBAN Then _
            Return True
        Next

        Return False

    End Function


    Public Sub subClear仕入Mate2()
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
