' Collects the rows of one inter-store transfer slip and writes them in a single insert.
' fncAdd移動明細 is called once per input row. Each call overwrites the module-level slip key, builds
' a detail from the row and the product master, expands set products into component rows through
' fncAdd移動バラ, and remembers the row's record number. fnc移動_1伝票_Insert copies the gathered details
' and components into gobjIDOTZ as 1-based arrays, retries the insert, and marks the source
' records only on success. It then clears the lists through subClear移動. The key and all three
' lists are module state shared by these calls, so rows of two slips must not be mixed before an
' insert.
Option Strict Off
Option Explicit On

Imports System.Data.OracleClient
Imports clsCommDB
Imports clsHACF
Imports clsTNAT
Imports clsIDOT
Imports clsSITZ
Imports clsURTZ
Imports clsHACY
Imports clsTRTZ
Imports clsTENPO
Imports clsREGMF
Imports clsBUMON
Imports clsSYOHN
Imports clsSIIRE
Imports clsSETMF
Imports clsSYOHN_H
Imports clsTAXMF
Imports clsSYSTM
Imports clsHINBAN
Imports clsSNAME
Imports clsKMF
Imports clsMAKER
Imports modMyMF_IndexGet
Imports modMT0103MyTool
Imports clsMyMF_IndexGet
Imports clsIDOT.ClsIDOT

Module mod移動

#Region "メンバー定数"

#End Region

#Region "変数"

    ''' <summary>
    ''' Slip header sent with the insert. Every fncAdd移動明細 call rewrites it, so the values from the
    ''' last row added before the insert are the ones written.
    ''' </summary>
    Private mudtKey As Data_Key
    ''' <summary>
    ''' Detail rows of the current slip in input order. Each row's intLine is its 1-based position
    ''' here, which matches the array index it gets after CopyTo at index 1.
    ''' </summary>
    Private mlstM As New List(Of Data_M)
    ''' <summary>
    ''' Component rows produced when a set product is expanded. They are inserted alongside the
    ''' details and linked to their parent through intLine and intGYO.
    ''' </summary>
    Private mlstBara As New List(Of Data_M)
    ''' <summary>
    ''' Record numbers (glngNowRecNum) of the input rows accepted into this slip. They are handed to
    ''' fncReWriteFlg_C only after a successful insert.
    ''' </summary>
    Private mlstRecNum As New List(Of Long)

#End Region

#Region "◆移動明細データ作成"
    ''' <summary>
    ''' Builds one detail from a split input row and its product master record. It updates the
    ''' shared slip key and appends the detail, any set components and the record number to the
    ''' module lists. Returns 0 for a normal row, the component count for an expanded set, or the
    ''' non-positive value from fncAdd移動バラ.
    ''' </summary>
    Public Function fncAdd移動明細(ByVal strRowData() As String, _
                            ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data, _
                            ByVal int行番号 As Integer, _
                            ByVal intErrField As Integer) As Integer


        Dim strSHUKKEN As String = fncMake1Line(strRowData)

        Dim udtM As New Data_M

        Dim intFRKUBN As Integer = 0
        Dim intSKUBN As Integer = 1
        Dim intNDATE As Integer = 0
        Dim intZKOSIN As Integer = 0
        Dim intErrFlagKubun As Integer = 0
        Dim decDKIN As Decimal = CDec(strRowData(HtFldNum.原価)) 'R:原単価
        Dim decUKIN As Decimal = CDec(strRowData(HtFldNum.売価)) 'S:売単価
        ' The 汎用 field holds the source store in its first four characters and the destination
        ' store in the next four. A value shorter than eight characters, or a non-numeric one,
        ' makes Substring or CInt throw.
        Dim intTENPO As Integer = CInt(strRowData(HtFldNum.汎用).Substring(0, 4))
        Dim intATEN As Integer = CInt(strRowData(HtFldNum.汎用).Substring(4, 4))

        Dim intKUBUN As Integer
        If strRowData(HtFldNum.区分) = "40" Then
            intKUBUN = 1
        Else
            intKUBUN = 1
        End If

        '<<<データＲｏｗ作成>>>
        mudtKey.intKAISYA = gintIni会社                     '会社CD
        mudtKey.intS_DATE = gintPC処理日                    '処理日付
        mudtKey.intTENPO = intTENPO             '店舗CD
        mudtKey.intATEN = intATEN                           '後店舗CD
        mudtKey.intKUBN = intKUBUN       '処理区分
        ' The date field is prefixed with "20" before conversion, so a field with a two-digit year
        ' becomes an eight-digit integer with a four-digit year.
        mudtKey.intDDATE = CInt("20" & strRowData(HtFldNum.日付))     '出庫日
        mudtKey.intDENP = 0             '伝票NO
        ' The person in charge is also put on the shared insert object, so the last row added
        ' decides the value written with the slip.
        gobjIDOTZ.mlngTANTO = CLng(strRowData(HtFldNum.担当))

        '<<<データＲｏｗ作成>>>
        udtM.intLine = mlstM.Count + 1       'LineNO                   999
        '伝票作成区分       SETMFの税抜き設定   1 末端が"4"の時だけ退避用
        udtM.intMKUBN = udtSYOHN.mintSETKUB
        udtM.intGYO = int行番号                  '行NO（末端の入力順   999
        udtM.intBGYO = 0                     '得意先行No               999
        udtM.lngTANTO = CLng(strRowData(HtFldNum.担当))
        udtM.intSIIRE = udtSYOHN.mintSIIRE                '指定仕入先       999
        udtM.intMAKER = udtSYOHN.mintMAKER               'メーカーコード      999
        udtM.intBUMON = udtSYOHN.mintBUMON                         '部門               999
        udtM.intABUMON = udtSYOHN.mintBUMON       '後部門             9999
        udtM.lngJAN = udtSYOHN.mlngCD               'ＪＡＮコード OR 品番
        udtM.intITAK = udtSYOHN.mintITAK      '委託区分  0：現単，1：委託      9
        udtM.intTAXKUBN = udtSYOHN.mintSIRTAX                 '消費税区分       9
        udtM.decKOSU = CDec(strRowData(HtFldNum.数量))                  '個数             999999
        udtM.decDKIN = udtSYOHN.mdecDKIN                    '卸売単価         999999999
        udtM.decDKINS = udtSYOHN.mdecDKINS                  '卸売単価（税込）   999999999
        udtM.decUKIN = udtSYOHN.mdecUKIN                    '売上単価         999999999
        udtM.decUKINS = udtSYOHN.mdecUKINS                  '売上単価（税込）   999999999
        ' A positive cost on the input row replaces the master cost. Zero or negative leaves the
        ' master values. For a tax-exempt item the tax-included price equals the price; otherwise
        ' it is computed with the configured rounding for the item's department.
        If CDec(0) < decDKIN Then
            If udtM.intTAXKUBN = Byte_SIRTAX.非課税 Then           '税込の時
                udtM.decDKIN = decDKIN
                udtM.decDKINS = decDKIN


            Else
                udtM.decDKIN = decDKIN
                udtM.decDKINS = fncGet税込額(udtM.decDKIN, gint端数処理, udtM.intBUMON)

            End If
        End If
        ' Same override for the selling price: the input value is used only when it is above zero.
        If CDec(0) < decUKIN Then
            If udtM.intTAXKUBN = Byte_SIRTAX.非課税 Then           '税込の時
                udtM.decUKIN = decUKIN
                udtM.decUKINS = decUKIN
            Else
                udtM.decUKIN = decUKIN
                udtM.decUKINS = fncGet税込額(udtM.decUKIN, gint端数処理, udtM.intBUMON)

            End If
        End If

        ' Line totals are unit price times quantity, rounded to zero decimals using the transfer
        ' rounding modes for cost and for selling price. For example, 123.4 × 3 = 370.2 becomes a
        ' whole amount under gintRound移動_原価.
        udtM.decDKEI = fncRound(udtM.decDKIN * udtM.decKOSU, 0, gintRound移動_原価)          '原単価金額計      99999999999
        udtM.decDKEIS = fncRound(udtM.decDKINS * udtM.decKOSU, 0, gintRound移動_原価)        '原単価金額計（税込） 99999999999
        udtM.decUKEI = fncRound(udtM.decUKIN * udtM.decKOSU, 0, gintRound移動_売価)          '売上単価金額計     99999999999
        udtM.decUKEIS = fncRound(udtM.decUKINS * udtM.decKOSU, 0, gintRound移動_売価)        '売上単価金額計（税込）99999999999
        udtM.intFRKUBN = intFRKUBN         '付替区分 0:付替でない。1:付替
        udtM.intSKUBN = intSKUBN         '摘要区分 1:通常 2平均 3差益
        udtM.strMEMO = ""       '摘要
        udtM.intZKOSIN = intZKOSIN         '在庫更新区分 1:在庫更新する 0:在庫更新しない
        udtM.intNDATE = intNDATE          '納品日    0：未納品，それ以外は納品年月日
        udtM.strHINBAN = udtSYOHN.mstrHINBAN             '品番
        udtM.intCOLONO = udtSYOHN.mintCOLONO               '色
        udtM.intSIZENO = udtSYOHN.mintSIZENO                   'サイズ
        udtM.intKISETU = udtSYOHN.mintKISETU                 '季節
        udtM.intKIKAKCD1 = udtSYOHN.mintKIKAKCD1             '企画コード
        udtM.intKIKAKCD2 = udtSYOHN.mintKIKAKCD2             '企画コード
        udtM.intKIKAKCD3 = udtSYOHN.mintKIKAKCD3             '企画コード
        udtM.intKIKAKCD4 = udtSYOHN.mintKIKAKCD4             '企画コード
        udtM.intKIKAKCD5 = udtSYOHN.mintKIKAKCD5             '企画コード
        udtM.intKIKAKCD6 = udtSYOHN.mintKIKAKCD6             '企画コード
        udtM.intHINKUBN1 = udtSYOHN.mintHINKUBN1       '品区1
        udtM.intHINKUBN2 = udtSYOHN.mintHINKUBN2       '品区2
        udtM.intGENKA = udtSYOHN.mintGENKA             '原価項目
        udtM.intPRES = udtSYOHN.mintPRES                   'プレス年月
        udtM.strNAME = udtSYOHN.mstrNM                    '商品名
        ' Color and size names come either as text from the product master, or from the lookup
        ' table by number, cut to 10 bytes so they fit the detail field.
        If gblnColorNameType Then                        ' 色名
            udtM.strCOLONAME = udtSYOHN.mstrCOLOR             '色
        Else
            udtM.strCOLONAME = fncGetNM_MyTable(gdtbCOLOR, udtSYOHN.mintCOLONO)
            udtM.strCOLONAME = fncTrimByteSize(udtM.strCOLONAME, 10)
        End If
        If gblnSizeNameType Then                        ' サイズ名
            udtM.strSIZENAME = udtSYOHN.mstrSSIZE             'サイズ
        Else
            udtM.strSIZENAME = fncGetNM_MyTable(gdtbSIZE, udtSYOHN.mintSIZENO)
            udtM.strSIZENAME = fncTrimByteSize(udtM.strSIZENAME, 10)
        End If
        udtM.intSIRTAX = udtSYOHN.mintSIRTAX                 '消費税率      0:5% 1:8% 2:なし
        '部門マスタから部門名を取得--------------------------------------------------------------------
        gobjBumon.mintKaisya = gintIni会社
        gobjBumon.mintCd = udtSYOHN.mintBUMON
        ' If the department is not found, the name is a single space rather than empty.
        If gobjBumon.fncBumon_Check Then
            udtM.strBUMONNM = gobjBumon.mstrBumon_Name
        Else
            udtM.strBUMONNM = " "
        End If
        '---------------------------------------------------------------------------------------------
        udtM.strKISETUNM = fncGetNM_MyTable(gdtb季節, udtM.intKISETU)     '-----
        ' The maker's name is stored in strHINKUBNNM. An unknown maker gives a single space.
        gobjMaker.mintKaisya = gintIni会社
        gobjMaker.mintCd = udtSYOHN.mintMAKER
        If gobjMaker.fncMaker_Check Then
            udtM.strHINKUBNNM = gobjMaker.mstrMaker_Name
        Else
            udtM.strHINKUBNNM = " "
        End If
        udtM.intJAN_Out_Flag = 0                               'JANコード（出荷元）存在FLG 0:存在する、１：存在しない　-1:チェックせず
        udtM.intJAN_In_Flag = 0 'JANコード（出荷先）存在FLG 0:存在する、１：存在しない　-1:チェックせず
        ' The destination check runs only for a real JAN on a row with no field error. It looks
        ' the product up at the destination store (intATEN). A JAN that already appears in an
        ' earlier detail of this slip also passes. Otherwise the in-flag becomes 2.
        If 0 < udtM.lngJAN And intErrField = 0 Then
            gobjSYOHN.mintKaisya = gintIni会社
            gobjSYOHN.mintTenpo = intATEN
            gobjSYOHN.mlngCd = udtM.lngJAN
            If gobjSYOHN.fncSyohn_Check OrElse fncCheckSameJAN(udtM.lngJAN) Then
            Else
                udtM.intJAN_In_Flag = 2
            End If
        End If
        '項目チェック（エラーフィールドNoによってエラーFlg設定）
        If intErrField = 0 And intErrFlagKubun = 0 Then
            udtM.intERR = TRADING_ERR._0_正常
        Else
            udtM.intERR = TRADING_ERR._999_項目誤り
        End If

        Dim intRtn As Integer = 0
        '伝票作成区分が1の場合のみバラ処理を行う
        If udtSYOHN.mintSETKUB = SET_KBN._1_SET品 AndAlso udtM.intERR = TRADING_ERR._0_正常 AndAlso udtM.decKOSU <> 0 Then
            intRtn = fncAdd移動バラ(udtM, udtSYOHN)
            If intRtn = 0 Then udtM.intMKUBN = SET_KBN._0_通常
        End If
        ' Rows whose expansion returned a negative value are dropped unless gblnErrOK allows them.
        ' A zero-quantity row adds no detail, but its record number is still kept, so it is marked
        ' on a successful insert.
        If 0 <= intRtn Or gblnErrOK Then
            If udtM.decKOSU <> 0 Then
                mlstM.Add(udtM)
            End If
            mlstRecNum.Add(glngNowRecNum)
        End If

        Return intRtn

    End Function

#End Region

    '--------------------------------------------------------------------------------------------------
    '移動明細バラ追加
    '--------------------------------------------------------------------------------------------------
    Private Function fncAdd移動バラ(ByVal udtM As Data_M, _
                                   ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data) As Integer
        Dim udtMB As New Data_M
        Dim blnRet As Boolean
        Dim i As Integer = 0
        Dim blnChk As Boolean = True

        'SETMFよりバラ作成--------------------------------------------------------------------------
        With gobjSETMF
            .mintKaisya = udtSYOHN.mintKAISYA
            .mintTenpo = udtSYOHN.mintTENPO

            .mlngCd = udtSYOHN.mlngCD
            ' With the store lock setting active, set entries are looked up with store 0 instead
            ' of the product's own store.
            If gintSyohnTenpoLock = Byte_定数.gbyte有効 Then
                .mintTenpo = 0
            End If
        End With
        Dim intCount As Integer = gobjSETMF.fncGetAll()
        If intCount <= 0 Then
            Return intCount
        End If
        ' Set master entries are indexed from 1 to intCount.
        For i = 1 To intCount


            ' The product object is cleared before each read so fields from the previous component
            ' cannot carry over.
            gobjSYOHN.sub商品_Clear_All()
            With gobjSYOHN
                .mudtSYOHN(0).mintKAISYA = gintIni会社     '会社
                .mudtSYOHN(0).mintTENPO = udtSYOHN.mintTENPO       '店舗
                .mudtSYOHN(0).mlngCD = gobjSETMF.mudtSETMF(i).mlngJAN         'ＪＡＮ
                blnRet = gobjSYOHN.fnc商品_get()      '店舗商品マスタ読込
                ' blnChk is never changed from True, so a component row is built whether or not
                ' the product read succeeds.
                If blnRet Or blnChk = True Then
                    With udtMB
                        ' Line and input row are copied from the parent so the component can be
                        ' matched back to its detail. intBGYO takes the set entry's own row
                        ' number.
                        .intLine = udtM.intLine                ' Line
                        .intMKUBN = gobjSYOHN.mudtSYOHN(0).mintSETKUB
                        .intGYO = udtM.intGYO                'Line
                        .intBGYO = gobjSETMF.mudtSETMF(i).mintGYO
                        .lngTANTO = udtM.lngTANTO
                        .intSIIRE = gobjSYOHN.mudtSYOHN(0).mintSIIRE
                        .intMAKER = gobjSYOHN.mudtSYOHN(0).mintMAKER
                        .intBUMON = gobjSYOHN.mudtSYOHN(0).mintBUMON
                        .intABUMON = udtSYOHN.mintBUMON
                        .lngJAN = gobjSETMF.mudtSETMF(i).mlngJAN               'ＪＡＮ
                        .intITAK = gobjSYOHN.mudtSYOHN(0).mintITAK
                        .intTAXKUBN = gobjSYOHN.mudtSYOHN(0).mintSIRTAX
                        ' Component quantity scales with the parent. For example, 2 per set × 3
                        ' sets gives 6.
                        .decKOSU = gobjSETMF.mudtSETMF(i).mdecKOSU * udtM.decKOSU     '個数
                        ' Unit prices come from the set master entry, not from the component's
                        ' product master. Totals are then rounded like the parent detail's.
                        .decDKIN = gobjSETMF.mudtSETMF(i).mdecDKIN                '卸売単価
                        .decDKINS = gobjSETMF.mudtSETMF(i).mdecDKINS                '卸売単価（税込）

                        .decUKIN = gobjSETMF.mudtSETMF(i).mdecUKIN                '売上単価
                        .decUKINS = gobjSETMF.mudtSETMF(i).mdecUKINS               '売上単価（税込）

                        .decDKEI = fncRound(.decDKIN * .decKOSU, 0, gintRound移動_原価)        '原単価金額計
                        .decDKEIS = fncRound(.decDKINS * .decKOSU, 0, gintRound移動_原価)       '原単価金額計（税込）

                        .decUKEI = fncRound(.decUKIN * .decKOSU, 0, gintRound移動_売価)        '売上単価金額計
                        .decUKEIS = fncRound(.decUKINS * .decKOSU, 0, gintRound移動_売価)       '売上単価金額計（税込）
                        .intFRKUBN = udtM.intFRKUBN                 '付替区分
                        .intSKUBN = udtM.intSKUBN                  '摘要区分 1:通常 2平均 3差益
                        .strMEMO = udtM.strMEMO                    '摘要
                        .intZKOSIN = udtM.intZKOSIN                 '在庫更新区分
                        .intNDATE = udtM.intNDATE

                        ' When the product's tax class is 省略, the class is taken from the
                        ' department master. A fresh one-element array is set up for that lookup;
                        ' if the department is missing, the class stays 省略.
                        If .intTAXKUBN = Byte_SIRTAX.省略 Then
                            gobjBumon.mudtBUMON = New clsBUMON.mclsBUMON.Data(0) {}
                            '消費税率を部門マスタから再取得する
                            gobjBumon.mudtBUMON(0).mintKAISYA = gintIni会社
                            gobjBumon.mudtBUMON(0).mintCD = .intBUMON
                            If gobjBumon.fnc部門_get() Then
                                .intTAXKUBN = gobjBumon.mudtBUMON(0).mintSIRTAX
                            End If

                        End If

                        .strHINBAN = gobjSYOHN.mudtSYOHN(0).mstrHINBAN               '品番
                        .intCOLONO = gobjSYOHN.mudtSYOHN(0).mintCOLONO             '色
                        .intSIZENO = gobjSYOHN.mudtSYOHN(0).mintSIZENO             'サイズ
                        .intKISETU = gobjSYOHN.mudtSYOHN(0).mintKISETU               '季節
                        .intKIKAKCD1 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD1             '企画コード
                        .intKIKAKCD2 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD2             '企画コード
                        .intKIKAKCD3 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD3             '企画コード
                        .intKIKAKCD4 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD4             '企画コード
                        .intKIKAKCD5 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD5             '企画コード
                        .intKIKAKCD6 = gobjSYOHN.mudtSYOHN(0).mintKIKAKCD6             '企画コード
                        .intHINKUBN1 = gobjSYOHN.mudtSYOHN(0).mintHINKUBN1       '品区1
                        .intHINKUBN2 = gobjSYOHN.mudtSYOHN(0).mintHINKUBN2       '品区2
                        .intGENKA = gobjSYOHN.mudtSYOHN(0).mintGENKA             '原価項目
                        .intPRES = gobjSYOHN.mudtSYOHN(0).mintPRES                   'プレス年月
                        .strNAME = gobjSYOHN.mudtSYOHN(0).mstrNM                    '商品名
                        If gblnColorNameType Then                        ' 色名
                            .strCOLONAME = gobjSYOHN.mudtSYOHN(0).mstrCOLOR
                        Else
                            .strCOLONAME = fncGetNM_MyTable(gdtbCOLOR, gobjSYOHN.mudtSYOHN(0).mintCOLONO)
                            .strCOLONAME = fncTrimByteSize(.strCOLONAME, 10)
                        End If
                        If gblnSizeNameType Then                        ' サイズ名
                            .strSIZENAME = gobjSYOHN.mudtSYOHN(0).mstrSSIZE
                        Else
                            .strSIZENAME = fncGetNM_MyTable(gdtbSIZE, gobjSYOHN.mudtSYOHN(0).mintSIZENO)
                            .strSIZENAME = fncTrimByteSize(.strSIZENAME, 10)
                        End If
                        .intSIRTAX = gobjSYOHN.mudtSYOHN(0).mintSIRTAX             '消費税率      0:5% 1:8% 2:なし

                        '部門マスタから部門名を取得--------------------------------------------------------------------
                        gobjBumon.mintKaisya = gintIni会社
                        gobjBumon.mintCd = gobjSYOHN.mudtSYOHN(0).mintBUMON
                        If gobjBumon.fncBumon_Check Then
                            .strBUMONNM = gobjBumon.mstrBumon_Name
                        Else
                            .strBUMONNM = " "

                        End If
                        '---------------------------------------------------------------------------------------------

                        .strKISETUNM = fncGetNM_MyTable(gdtb季節, .intKISETU) '-----
                        gobjMaker.mintKaisya = gintIni会社
                        gobjMaker.mintCd = gobjSYOHN.mudtSYOHN(0).mintMAKER
                        If gobjMaker.fncMaker_Check Then
                            .strHINKUBNNM = gobjMaker.mstrMaker_Name
                        Else
                            .strHINKUBNNM = " "

                        End If
                        .intJAN_Out_Flag = 0                               'JANコード（出荷元）存在FLG 0:存在する、１：存在しない　-1:チェックせず
                        .intJAN_In_Flag = 0 'JANコード（出荷先）存在FLG 0:存在する、１：存在しない　-1:チェックせず
                        ' Rows are appended as they are built, so every component already added
                        ' stays in mlstBara.
                        mlstBara.Add(udtMB)
                    End With
                Else
                    Return -1
                End If
            End With
        Next
        Return intCount

    End Function
#Region "◆移動データInsert処理"
    ''' <summary>
    ''' Writes the collected slip through gobjIDOTZ and returns whether the insert succeeded. The
    ''' lists are cleared on both outcomes, so a failed slip's rows are not retried by a later call.
    ''' </summary>
    Public Function fnc移動_1伝票_Insert() As Boolean

        Dim blnRet As Boolean
        Dim i As Integer

        ' ReDim to Count gives Count + 1 elements, and the copies start at index 1, leaving slot 0
        ' unused. For example, 3 details give an array of 4 and mintM_udt_Max of 3.
        ReDim gobjIDOTZ.mudtM(mlstM.Count)
        ReDim gobjIDOTZ.mudtMB(mlstBara.Count)

        mlstM.CopyTo(gobjIDOTZ.mudtM, 1)
        mlstBara.CopyTo(gobjIDOTZ.mudtMB, 1)

        gobjIDOTZ.mudtKey = mudtKey

        With gobjIDOTZ
            .mintTNMTNO = gintIni端末                       '端末№
            .mintKaisya = gintIni会社
            .mstrPGMID = gstrPGMID                         'プログラムID
            .mintM_udt_Max = gobjIDOTZ.mudtM.Length - 1
            .mintMB_udt_Max = gobjIDOTZ.mudtMB.Length - 1
        End With

        ' Up to three attempts, with five seconds between them. i ends as the number of the last
        ' attempt and is written to the log.
        i = 1
        Do
            blnRet = gobjIDOTZ.FncIdotz_Insert_Syori()
            If blnRet Or i = 3 Then Exit Do
            System.Threading.Thread.Sleep(5000)
            i += 1
        Loop While i <= 3

        ' Only a successful insert rewrites the flags of the source records. A failure adds the
        ' detail count, not the component count, to the failure total.
        If blnRet Then
            fncReWriteFlg_C(mlstRecNum)
        Else
            gint書込失敗件数 += gobjIDOTZ.mintM_udt_Max
        End If
        Write_Log("移動Insert", "移動Insert Ret=" & blnRet.ToString & "  リトライ回数=" & i.ToString & "  明細件数=" & gobjIDOTZ.mintM_udt_Max.ToString & "  バラ件数=" & gobjIDOTZ.mintMB_udt_Max.ToString)

        '次の伝票用変数クリア
        subClear移動()

        Return blnRet

    End Function

    ''' <summary>
    ''' Reports whether a JAN already appears among the details of the current slip. Component rows
    ''' in mlstBara are not searched.
    ''' </summary>
    Private Function fncCheckSameJAN(ByVal lngJAN As Long) As Boolean
        Dim i As Integer
        For i = 0 To mlstM.Count - 1
            If lngJAN = mlstM.Item(i).lngJAN Then
                Return True
            End If
        Next

        Return False
    End Function

    '---------------------------------------------------------------------
    '次の伝票用変数クリア
    '---------------------------------------------------------------------
    Public Sub subClear移動()
        ' Empties the three lists for the next slip. mudtKey is left as is; the next fncAdd移動明細
        ' call rewrites it.
        If mlstM IsNot Nothing Then
            mlstM.Clear()
        End If
        If mlstBara IsNot Nothing Then
            mlstBara.Clear()
        End If
        If mlstRecNum IsNot Nothing Then
            mlstRecNum.Clear()
        End If

    End Sub
#End Region

End Module
