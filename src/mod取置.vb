' Turns the parsed records of one register slip into detail lines, set-component lines and totals
' lines, then writes them as a single slip through gobjTRTZ. fncSetMeisaiData_TR appends one
' detail line to lstM per record, fncAdd売上バラ_TR expands a set item into component lines in
' lstBara, and subSetGoukeiData_TR appends totals lines to lstT, filling gobjTRTZ.mudtKey from the
' first one. fncCheckExistsInsert_TR then copies the three lists into gobjTRTZ, inserts unless the
' check finds the slip, logs and shows the outcome, and clears the lists. The global lookup
' objects gobjSYOHN, gobjBumon, gobjSName, gobjSETMF and gobjKmf act as single-record buffers, so
' each lookup overwrites what the previous one left there.
Imports clsCommDB
Module mod取置


    ''' <summary>
    ''' Builds one detail line from a register record and appends it to lstM. The line is added even
    ''' when a lookup fails. It returns the product lookup, or the department lookup when there is
    ''' no product code.
    ''' </summary>
    Public Function fncSetMeisaiData_TR(ByVal strFields() As String, ByVal lstM As List(Of clsTRTZ.ClsTRTZ.Data_M)) As Boolean

        fncSetMeisaiData_TR = False
        Dim udtM As New clsTRTZ.ClsTRTZ.Data_M
        ' CLng throws on a non-numeric JAN field; a code of 0 takes the department branch instead
        ' of a product lookup.
        Dim lngCD As Long = CLng(strFields(Field_M.JAN))

        ' ReDim without Preserve leaves a single fresh element, so the department lookup fills
        ' slot 0 and no department from an earlier line survives.
        ReDim gobjBumon.mudtBUMON(0)
        If lngCD = 0 Then
            gobjBumon.mudtBUMON(0).mintKAISYA = gintNowKaisya
            gobjBumon.mudtBUMON(0).mintCD = CInt(strFields(Field_M.BUMON))
            fncSetMeisaiData_TR = gobjBumon.fnc部門_get()
            Dim decGENKARITU As Decimal = gobjBumon.mudtBUMON(0).mdecGENKARITU
            ' A department rate of 0 falls back to Get原価率 for that department and the record's
            ' store, but only when the department was found.
            If decGENKARITU = 0 And fncSetMeisaiData_TR Then
                decGENKARITU = Get原価率(gobjBumon.mudtBUMON(0).mintCD, strFields(Field_M.TENPO))
            End If
            ' The product buffer is cleared and filled from the department because the
            ' line-building code below reads only gobjSYOHN, so both branches feed it the same
            ' way.
            gobjSYOHN.sub商品_Clear_All()
            With gobjSYOHN
                With .mudtSYOHN(0)
                    .mintURITAX = gobjBumon.mudtBUMON(0).mintURITAX
                    .mintBUMON = gobjBumon.mudtBUMON(0).mintCD
                    .mintITAK = gobjBumon.mudtBUMON(0).mintIKUBN
                    ' Cost is the sales unit price scaled by the rate as a percentage: URKIN 1000
                    ' at rate 60 gives 600. fncRound then rounds it to 0 places using the gint端数処理
                    ' mode.
                    .mdecDKIN = CDec(strFields(Field_M.URKIN)) * decGENKARITU / 100
                    .mdecDKIN = fncRound(.mdecDKIN, 0, gint端数処理)
                    .mdecDKINS = fncGet税込額(.mdecDKIN, gint端数処理, .mintBUMON)
                    .mdecUKIN = CDec(strFields(Field_M.URKIN))
                    .mdecUKINS = CDec(strFields(Field_M.URKINS))
                End With
            End With
        Else
            gobjSYOHN.sub商品_Clear_All()
            ' With the store lock set, products are looked up at store 0 instead of the record's
            ' store.
            If gintSyohnTenpoLock = Byte_定数.gbyte有効 Then
                gobjSYOHN.mudtSYOHN(0).mintTENPO = 0
            Else
                gobjSYOHN.mudtSYOHN(0).mintTENPO = CInt(strFields(Field_M.TENPO))
            End If
            With gobjSYOHN
                With .mudtSYOHN(0)
                    .mintKAISYA = gintNowKaisya
                    .mlngCD = lngCD
                End With
            End With
            fncSetMeisaiData_TR = gobjSYOHN.fnc商品_get()
            ' A product that was not found or is deleted (DELDATE not 0) is retried at store 0
            ' only when gblnCreateFlagSyohn is set. CreateSyohn is told whether a live store-0
            ' product exists, and the retry's result replaces the function result. Under the store
            ' lock the first lookup already used store 0.
            If Not fncSetMeisaiData_TR Or gobjSYOHN.mudtSYOHN(0).mintDELDATE <> 0 Then
                If gblnCreateFlagSyohn Then
                    With gobjSYOHN
                        With .mudtSYOHN(0)
                            .mintKAISYA = gintNowKaisya
                            .mintTENPO = 0
                            .mlngCD = lngCD
                        End With
                    End With
                    fncSetMeisaiData_TR = gobjSYOHN.fnc商品_get()
                    If fncSetMeisaiData_TR And gobjSYOHN.mudtSYOHN(0).mintDELDATE = 0 Then
                        CreateSyohn(strFields, True)
                    Else
                        CreateSyohn(strFields, False)
                    End If
                End If
            End If
        End If

        With udtM
            ' Line numbers are 1-based in order of addition, so the first detail line gets 1.
            .intLine = lstM.Count + 1
            ' Fields read from gobjSYOHN come from the found product, from the department fill-in,
            ' or, after a failed lookup, from whatever the buffer then holds, because the line is
            ' built in every case.
            .intMKUBN = gobjSYOHN.mudtSYOHN(0).mintSETKUB
            .intGYO = CInt(strFields(Field_M.GYO))
            .intBGYO = 0
            .lngTANTO = CInt(strFields(Field_M.TANTO))
            .intSIIRE = gobjSYOHN.mudtSYOHN(0).mintSIIRE
            .intMAKER = gobjSYOHN.mudtSYOHN(0).mintMAKER
            .intBUMON = CInt(strFields(Field_M.BUMON))
            .intKYKSU = CInt(strFields(Field_M.KYKSU))
            .lngJan_Old = 0
            .decZKOSU_Old = 0
            .decZDKEI_Old = 0
            .decZUKEI_Old = 0

            .lngJAN = CLng(strFields(Field_M.JAN))
            .intMIX = CInt(strFields(Field_M.MIX))
            .intITAK = gobjSYOHN.mudtSYOHN(0).mintITAK
            .intTOKUBAI = CInt(strFields(Field_M.TOKUBAI))
            .intTAXKUBN = CInt(strFields(Field_M.TAXKUBN))
            .decKOSU = CDec(strFields(Field_M.KOSU))
            .decDKIN = gobjSYOHN.mudtSYOHN(0).mdecDKIN
            .decDKINS = gobjSYOHN.mudtSYOHN(0).mdecDKINS
            .decUKIN = gobjSYOHN.mudtSYOHN(0).mdecUKIN
            .decUKINS = gobjSYOHN.mudtSYOHN(0).mdecUKINS
            .decURKIN = CDec(strFields(Field_M.URKIN))
            .decURKINS = CDec(strFields(Field_M.URKINS))
            ' Extended amounts are unit amount times quantity: DKIN 600 with KOSU 3 gives DKEI
            ' 1800.
            .decDKEI = .decDKIN * .decKOSU
            .decDKEIS = .decDKINS * .decKOSU
            .decUKEI = .decUKIN * .decKOSU
            .decUKEIS = .decUKINS * .decKOSU
            .decURKEN = CDec(strFields(Field_M.URKEI))
            ' When NEBKS is 0, URKEN is replaced by the list extension UKEI, so the discount NEBK
            ' below comes out 0. Otherwise, with UKIN 500, KOSU 3 and URKEI 1400, UKEI is 1500 and
            ' NEBK is 100.
            If CDec(strFields(Field_M.NEBKS)) = 0 Then .decURKEN = .decUKEI
            .decURKES = CDec(strFields(Field_M.URKEIS))
            .intNKUBN = CInt(strFields(Field_M.NKUBN))
            .decNEBK = .decUKEI - .decURKEN
            .decNEBKS = CDec(strFields(Field_M.NEBKS))
            .decSKEIANBN = CDec(strFields(Field_M.SKEIANBN))
            .decMIXANBN = CDec(strFields(Field_M.MIXANBN))
            .decTAXANBN = 0
            ' intKYKSO and intKYKSO1 both come from the same KYKSO field.
            .intKYKSO = CDec(strFields(Field_M.KYKSO))
            .intKYKSO1 = CInt(strFields(Field_M.KYKSO))
            .intUTIME = CInt(strFields(Field_M.UTIME))

            .intZKOSIN = 0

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
            ' Colour and size names are filled only when gintIniMATE is not 1; otherwise they are
            ' left as the new line holds them.
            If gintIniMATE <> 1 Then
                .strCOLONAME = ""
                If gblnColorNameType Then
                    .strCOLONAME = gobjSYOHN.mudtSYOHN(0).mstrCOLOR
                Else
                    ' The name master is searched under main key 8 with the colour number;
                    ' strCOLONAME stays empty when fncSname_Check finds nothing.
                    gobjSName.subその他名_Clear_All()
                    With gobjSName
                        .mintKaisya = gintNowKaisya
                        .mintMain = 8
                        .mlngSub = gobjSYOHN.mudtSYOHN(0).mintCOLONO

                    End With
                    If gobjSName.fncSname_Check Then
                        .strCOLONAME = gobjSName.mstrSname_Name
                    End If
                End If
                .strSIZENAME = ""
                If gblnSizeNameType Then
                    .strSIZENAME = gobjSYOHN.mudtSYOHN(0).mstrSSIZE
                Else
                    ' Same lookup for the size name, under main key 6 with the size number.
                    gobjSName.subその他名_Clear_All()
                    With gobjSName
                        .mintKaisya = gintNowKaisya
                        .mintMain = 6
                        .mlngSub = gobjSYOHN.mudtSYOHN(0).mintSIZENO
                    End With
                    If gobjSName.fncSname_Check Then
                        .strSIZENAME = gobjSName.mstrSname_Name
                    End If
                End If
            End If
            .intSIRTAX = gobjSYOHN.mudtSYOHN(0).mintSIRTAX
        End With
        ' The line is appended whatever the lookups returned; the caller learns of a failure only
        ' through the return value.
        lstM.Add(udtM)

    End Function

    ''' <summary>
    ''' Appends one component line to lstBara per row of udtM.lngJAN's set definition. Returns the
    ''' row count from fncGetAll, passes a count of 0 or less through unchanged, and returns -1 as
    ''' soon as a component product is missing. Component lines added before the miss stay in
    ''' lstBara.
    ''' </summary>
    Public Function fncAdd売上バラ_TR(ByVal udtM As clsTRTZ.ClsTRTZ.Data_M, ByRef lstBara As List(Of clsTRTZ.ClsTRTZ.Data_M), ByVal intTenpo As Integer) As Integer
        Dim udtBara As New clsTRTZ.ClsTRTZ.Data_M
        Dim intRecCnt As Integer = 0
        Dim intCntR As Integer = 0
        Dim intMaxR As Integer

        With gobjSETMF
            .mintKaisya = gintNowKaisya
            .mintTenpo = intTenpo
            .mlngCd = udtM.lngJAN
            ' With the store lock set, the set definition and its components are read for store 0.
            If gintSyohnTenpoLock = Byte_定数.gbyte有効 Then
                .mintTenpo = 0
            End If
        End With

        ' fncGetAll loads the definition rows into mudtSETMF, which is indexed from 1 to the
        ' returned count.
        intMaxR = gobjSETMF.fncGetAll

        If intMaxR <= 0 Then
            Return intMaxR
        Else
            For intCntR = 1 To intMaxR

                With gobjSYOHN
                    .sub商品_Clear_All()
                    With .mudtSYOHN(0)
                        .mintKAISYA = gintNowKaisya
                        ' Component products follow the same store rule as the set definition:
                        ' store 0 under the lock, otherwise intTenpo.
                        .mintTENPO = If(gintSyohnTenpoLock = Byte_定数.gbyte有効, 0, intTenpo)
                        .mlngCD = gobjSETMF.mudtSETMF(intCntR).mlngJAN
                    End With
                    If gobjSYOHN.fnc商品_get() Then
                        With udtBara
                            ' The parent's line number ties each component to its detail line, and
                            ' BGYO holds the component's row number within the set.
                            .intLine = udtM.intLine
                            .intMKUBN = gobjSYOHN.mudtSYOHN(0).mintSETKUB
                            .intBGYO = gobjSETMF.mudtSETMF(intCntR).mintGYO
                            .lngTANTO = udtM.lngTANTO
                            .intSIIRE = gobjSYOHN.mudtSYOHN(0).mintSIIRE
                            .intMAKER = gobjSYOHN.mudtSYOHN(0).mintMAKER
                            .intBUMON = gobjSYOHN.mudtSYOHN(0).mintBUMON
                            .intKYKSU = 1
                            .lngJAN = gobjSETMF.mudtSETMF(intCntR).mlngJAN
                            .intMIX = 0
                            .intITAK = gobjSYOHN.mudtSYOHN(0).mintITAK
                            .intTOKUBAI = 0
                            .intTAXKUBN = gobjSYOHN.mudtSYOHN(0).mintURITAX
                            ' Component quantity is quantity per set times sets sold: 2 per set
                            ' with a parent KOSU of 3 gives 6.
                            .decKOSU = gobjSETMF.mudtSETMF(intCntR).mdecKOSU * udtM.decKOSU
                            ' Prices come from the set-definition row, not from the component's
                            ' product master.
                            .decDKIN = gobjSETMF.mudtSETMF(intCntR).mdecDKIN
                            .decDKINS = gobjSETMF.mudtSETMF(intCntR).mdecDKINS
                            .decUKIN = gobjSETMF.mudtSETMF(intCntR).mdecUKIN
                            .decUKINS = gobjSETMF.mudtSETMF(intCntR).mdecUKINS
                            .decURKIN = .decUKIN
                            .decURKINS = .decUKINS
                            .decDKEI = .decDKIN * .decKOSU
                            .decDKEIS = .decDKINS * .decKOSU
                            .decUKEI = .decUKIN * .decKOSU
                            .decUKEIS = .decUKINS * .decKOSU
                            ' Components carry no discount, so the actual sales extension equals
                            ' unit price times quantity, and the discount and apportion fields
                            ' below are 0.
                            .decURKEN = .decURKIN * .decKOSU
                            .decURKES = .decURKINS * .decKOSU
                            .intNKUBN = 0
                            .decNEBK = 0
                            .decNEBKS = 0
                            .decSKEIANBN = 0
                            .decMIXANBN = 0
                            .decTAXANBN = 0
                            .intKYKSO = 0
                            .intKYKSO1 = 0
                            .intUTIME = udtM.intUTIME
                            .intZKOSIN = 0
                            .intchkDelete = TRADING_ZUN._0_通常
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
                            If gintIniMATE <> 1 Then
                                .strCOLONAME = ""
                                If gblnColorNameType Then
                                    .strCOLONAME = gobjSYOHN.mudtSYOHN(0).mstrCOLOR
                                Else
                                    gobjSName.subその他名_Clear_All()
                                    With gobjSName
                                        .mintKaisya = gintNowKaisya
                                        .mintMain = 8
                                        .mlngSub = gobjSYOHN.mudtSYOHN(0).mintCOLONO

                                    End With
                                    If gobjSName.fncSname_Check Then
                                        .strCOLONAME = gobjSName.mstrSname_Name
                                    End If
                                End If
                                .strSIZENAME = ""
                                If gblnSizeNameType Then
                                    .strSIZENAME = gobjSYOHN.mudtSYOHN(0).mstrSSIZE
                                Else
                                    gobjSName.subその他名_Clear_All()
                                    With gobjSName
                                        .mintKaisya = gintNowKaisya
                                        .mintMain = 6
                                        .mlngSub = gobjSYOHN.mudtSYOHN(0).mintSIZENO
                                    End With
                                    If gobjSName.fncSname_Check Then
                                        .strSIZENAME = gobjSName.mstrSname_Name
                                    End If
                                End If
                            End If
                            .intSIRTAX = gobjSYOHN.mudtSYOHN(0).mintSIRTAX

                        End With
                        lstBara.Add(udtBara)
                    Else
                        ' A missing component ends the expansion immediately with -1.
                        Return -1
                    End If
                End With

            Next intCntR

            Return intMaxR
        End If
    End Function

    ''' <summary>
    ''' Appends one totals line to lstT. Only the first totals line added after the lists were last
    ''' cleared sets the slip key in gobjTRTZ.mudtKey; later records leave the key alone.
    ''' </summary>
    Public Sub subSetGoukeiData_TR(ByVal strFields() As String, ByVal lstT As List(Of clsTRTZ.ClsTRTZ.Data_T))
        Dim udtT As New clsTRTZ.ClsTRTZ.Data_T
        With udtT
            ' Totals rows are numbered from 0 (the count before Add), unlike the 1-based detail
            ' lines.
            .intGYO = lstT.Count
            .lngTANTO = CLng(strFields(Field_G.TANTO))
            .intKYKSO = CInt(strFields(Field_G.KYKSO))
            .intUTIME = CInt(strFields(Field_G.UTIME))
            .intDKUBN = CInt(strFields(Field_G.DKUBN))
            .DecDATA1 = CDec(strFields(Field_G.DATA1))
            .DecDATA2 = CDec(strFields(Field_G.DATA2))
            .DecDATA3 = CDec(strFields(Field_G.DATA3))
            .DecDATA4 = CDec(strFields(Field_G.DATA4))
            .DecDATA5 = CDec(strFields(Field_G.DATA5))
            .DecDATA6 = CDec(strFields(Field_G.DATA6))
            .DecDATA7 = CDec(strFields(Field_G.DATA7))
            .DecDATA8 = CDec(strFields(Field_G.DATA8))
            .DecDATA9 = CDec(strFields(Field_G.DATA9))
            .DecDATA10 = CDec(strFields(Field_G.DATA10))
            .DecDATA11 = CDec(strFields(Field_G.DATA11))
            .DecDATA12 = CDec(strFields(Field_G.DATA12))
            .DecDATA13 = CDec(strFields(Field_G.DATA13))

            ' Memo fields get a single space rather than an empty string.
            .strMEMO1 = " "
            .strMEMO2 = " "
        End With
        lstT.Add(udtT)
        If lstT.Count = 1 Then
            With gobjTRTZ
                .mudtKey.intS_DATE = CInt(strFields(Field_G.S_DATE))
                .mudtKey.intTENPO = CInt(strFields(Field_G.TENPO))
                .mudtKey.intREGNO = CInt(strFields(Field_G.REGNO))
                .mudtKey.intKUBN = CInt(strFields(Field_G.KUBN))
                .mudtKey.lngCCD = CLng(strFields(Field_G.CCD))
                gobjKmf.mintKaisya = gintNowKaisya
                ' A positive card code is resolved through the customer master. A known card gives
                ' the master's customer code. An unknown one uses the card code itself and
                ' registers a placeholder customer. A card code of 0 or below is copied straight
                ' into lngKYAKU.
                If 0 < .mudtKey.lngCCD Then
                    If gobjKmf.fncGetByCCD(.mudtKey.lngCCD) Then
                        .mudtKey.lngKYAKU = gobjKmf.mudtKMF(0).mlngCD
                    Else
                        .mudtKey.lngKYAKU = .mudtKey.lngCCD
                        Make_Kyaku_TR(gobjTRTZ.mudtKey, udtT)
                    End If
                Else
                    .mudtKey.lngKYAKU = .mudtKey.lngCCD
                End If

                ' Receipt date and slip number are set after the customer step, still only on the
                ' first totals line.
                .mudtKey.intDDATE = CInt(strFields(Field_G.DDATE))
                .mudtKey.intDENP = CInt(strFields(Field_G.DENP))
            End With

        End If



    End Sub

    ''' <summary>
    ''' Registers a placeholder customer whose code and card code both equal the unknown card code,
    ''' with fixed placeholder name and kana, the slip's store, the slip date as join date, and the
    ''' terminal and program ids. The caller has already set lngKYAKU to the card code, and the
    ''' result of fnc顧客_新規 is not checked.
    ''' </summary>
    Private Sub Make_Kyaku_TR(ByVal udtKey As clsTRTZ.ClsTRTZ.Data_Key, ByVal udtT As clsTRTZ.ClsTRTZ.Data_T)
        gobjKmf.sub顧客_Clear_All()
        With gobjKmf
            With .mudtKMF(0)
                .mintKAISYA = gintNowKaisya
                .mlngCD = udtKey.lngCCD
                .mlngCCD = udtKey.lngCCD
                .mstrNM = "？？？？？？？？？？"
                .mstrKANA = "??????????"
                .mintTENPO = udtKey.intTENPO
                .mintNYUKAI = udtKey.intS_DATE
                .mintTNMTNO = gintIni端末
                .mstrPGMID = gstrPGMID
            End With
            Call gobjKmf.fnc顧客_新規()
        End With

    End Sub

    ''' <summary>
    ''' Writes the gathered slip. Returns the detail line count on success, 0 when the check reports
    ''' the slip as existing, and -1 when the insert fails. In every case it logs, shows the outcome
    ''' on frmMT0103B and empties the three lists.
    ''' </summary>
    Public Function fncCheckExistsInsert_TR(ByVal strFileForLog As String, ByVal lstM As List(Of clsTRTZ.ClsTRTZ.Data_M), ByVal lstBara As List(Of clsTRTZ.ClsTRTZ.Data_M), ByVal lstT As List(Of clsTRTZ.ClsTRTZ.Data_T)) As Integer
        Dim strLog1 As String = ""
        Dim strLog2 As String = ""
        Dim blnSuccess As Boolean = False
        Dim intCount As Integer = -1
        ' Each array gets Count + 1 elements and the lists are copied from index 1, so index 0
        ' stays unused and data sits at 1..Count.
        ReDim gobjTRTZ.mudtM(lstM.Count)
        ReDim gobjTRTZ.mudtMB(lstBara.Count)
        ReDim gobjTRTZ.mudtT(lstT.Count)
        lstM.CopyTo(gobjTRTZ.mudtM, 1)
        lstBara.CopyTo(gobjTRTZ.mudtMB, 1)
        lstT.CopyTo(gobjTRTZ.mudtT, 1)

        With gobjTRTZ
            .mintTNMTNO = gintIni端末
            ' The slip's staff code comes from the last totals line.
            .mlngTANTO = gobjTRTZ.mudtT(lstT.Count).lngTANTO
            .mintKaisya = gintNowKaisya
            .mstrPGMID = gstrPGMID
            ' Because of the unused slot 0, each Max equals its list's count.
            .mintM_udt_Max = gobjTRTZ.mudtM.Length - 1
            .mintMB_udt_Max = gobjTRTZ.mudtMB.Length - 1
            .mintT_udt_Max = gobjTRTZ.mudtT.Length - 1
            .mintM_Raed_Max = 0
        End With
        ' Any nonzero result from FncTRTZ_Check is treated as the slip already existing, and
        ' nothing is written.
        If gobjTRTZ.FncTRTZ_Check(False) = 0 Then
            blnSuccess = gobjTRTZ.FncTRTZ_Insert_Syori(True)
            If blnSuccess Then
                ' The count is read here because the lists are cleared before returning.
                intCount = lstM.Count
                strLog2 = "○取置 書込成功。"
                strLog1 = "    伝票番号=" & gobjTRTZ.mudtKey.intDENP.ToString & _
                "    レジ番号=" & gobjTRTZ.mudtKey.intREGNO.ToString & _
                "    ﾌｧｲﾙ名=" & strFileForLog
            Else
                strLog2 = "■取置 書込失敗。"
                strLog1 = "    伝票番号=" & gobjTRTZ.mudtKey.intDENP.ToString & _
                "    レジ番号=" & gobjTRTZ.mudtKey.intREGNO.ToString & _
                "    ﾌｧｲﾙ名=" & strFileForLog
            End If
        Else
            intCount = 0
            strLog2 = "■取置 既に存在。"
            strLog1 = "    伝票番号=" & gobjTRTZ.mudtKey.intDENP.ToString & _
            "    レジ番号=" & gobjTRTZ.mudtKey.intREGNO.ToString & _
            "    ﾌｧｲﾙ名=" & strFileForLog
        End If
        ' The log line and the form labels use the key set by subSetGoukeiData_TR from the first
        ' totals record.
        Write_Log("CheckExistsInsert_TR", strLog2 & strLog1)
        With frmMT0103B
            .lblDenp.Text = gobjTRTZ.mudtKey.intDENP.ToString
            .lblRegNo.Text = gobjTRTZ.mudtKey.intREGNO.ToString
            .lblUriFile.Text = strFileForLog
            .lblUriResult.Text = strLog2
        End With
        ' Clearing in every outcome lets the next slip start with empty lists, so its first totals
        ' record sets the key again.
        lstM.Clear()
        lstBara.Clear()
        lstT.Clear()
        Return intCount
    End Function

End Module
