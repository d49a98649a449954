''' <summary>
''' Validates one order record and writes it as a single order row. fnc発注処理 looks up the supplier,
''' the order-product settings and the department, appending a note to strErr for each problem. Any
''' note marks the row cancelled, but the row is still written. The delivery date comes from the
''' record's numeric field or, failing that, from fncGet納品日 and the supplier's weekly cycle. The row
''' is inserted through gobjHACF with retries, and mlstRecNum holds only the current record's
''' number, which is flagged as sent on success and cleared before returning.
''' </summary>
Friend Module mod発注

    ' 発注テーブル書き込み用 RecNum
    Private mlstRecNum As New List(Of Long)

#Region "○発注処理"
    ''' <summary>
    ''' 発注処理
    ''' </summary>
    ''' <param name="strRowData"></param>
    ''' <param name="udtSYOHN"></param>
    ''' <param name="strErr"></param>
    ''' <returns>0:成功/-1:失敗</returns>
    ''' <remarks></remarks>
    Public Function fnc発注処理(ByVal strRowData() As String _
                                , ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data _
                                , ByRef strErr As String) As Integer
        Dim blnRet As Boolean
        Dim int納品日 As Integer = 0
        Dim l発注番号 As Long = CLng(strRowData(HtFldNum.汎用))
        Dim int仕入先 As Integer = udtSYOHN.mintSIIRE
        Dim int課税区分 As Integer = udtSYOHN.mintSIRTAX
        Dim int取消YN As Integer = 0
        Dim intRet As Integer = -1

        Dim int税転嫁区分 As Integer = 0
        Dim decSINKA As Decimal = CDec(strRowData(HtFldNum.原価))
        Dim decSHNK As Decimal = CDec(strRowData(HtFldNum.売価))

        '確認票に発注先が入っている場合
        If 86 <= gintDataKeta AndAlso 0 < Val(strRowData(HtFldNum.仕入)) Then
            int仕入先 = CInt(strRowData(HtFldNum.仕入))
        End If

        gobjSIIRE.mudtSIIRE = New clsSIIRE.mclsSIIRE.Data(0) {}
        gobjSIIRE.mudtSIIRE(0).mintKAISYA = gintIni会社
        gobjSIIRE.mudtSIIRE(0).mintCD = int仕入先
        blnRet = gobjSIIRE.fnc仕入先_get()

        If blnRet = False Then
            strErr = strErr & "　／仕入先未登録"
        Else
            int税転嫁区分 = gobjSIIRE.mudtSIIRE(0).mintTAXCOMP
        End If

        ' A supplier flagged 1 here adds a note but does not stop the write.
        If gobjSIIRE.mudtSIIRE(0).mintHAKUBN = 1 Then
            strErr = strErr & "　／発注外仕入先"
        End If

        '納品日の決定（発注番号の後ろ８桁）
        If IsNumeric(strRowData(HtFldNum.汎用)) = True Then
            int納品日 = CInt(strRowData(HtFldNum.汎用)) + 20000000
        Else
            '発注番号数値変換不可の場合
            If blnRet = True Then
                int納品日 = fncGet納品日(gobjSIIRE.mudtSIIRE(0))
            End If
        End If

        gobjSYOHN_H.mudtSYOHN_H = New clsSYOHN_H.mclsSYOHN_H.Data(0) {}
        gobjSYOHN_H.mudtSYOHN_H(0).mintKAISYA = gintIni会社
        gobjSYOHN_H.mudtSYOHN_H(0).mintTENPO = CInt(strRowData(HtFldNum.店番))
        gobjSYOHN_H.mudtSYOHN_H(0).mlngCD = udtSYOHN.mlngCD
        blnRet = gobjSYOHN_H.fnc発注商品_get()
        ' Uses And, so a missing order-product record adds no note.
        If blnRet = True And gobjSYOHN_H.mudtSYOHN_H(0).mintHATDATE = 1 Then
            strErr = strErr & "　／発注日相違"
        End If

        gobjBumon.mudtBUMON = New clsBUMON.mclsBUMON.Data(0) {}
        gobjBumon.mudtBUMON(0).mintKAISYA = gintIni会社
        gobjBumon.mudtBUMON(0).mintCD = udtSYOHN.mintBUMON
        blnRet = gobjBumon.fnc部門_get()

        If blnRet = False Then
            strErr = strErr & "　／部門未登録"
        End If

        '取消処理
        If strErr <> "" Then
            int取消YN = 1
        End If

        '発注データセット
        With gobjHACF
            ' Only element 1 is filled, and mintM_udt_Max is set to 1 to match.
            ReDim .mudtM(1)

            With .mudtM(1)
                .intKAISYA = gintIni会社
                .intTENPO = CInt(strRowData(HtFldNum.店番)) ' 店舗
                .intSDATE = gintPC処理日        ' 作成日付
                .intNDATE = int納品日           ' 納品日
                ' The record's date field is prefixed with 20 before conversion.
                .intHDATE = CInt("20" & strRowData(HtFldNum.日付)) ' 発注年月日（予定）
                .lngJAN = CLng(strRowData(HtFldNum.商品)) 'JAN(検索キー)
                .strJANNM = udtSYOHN.mstrNM     ' 品名漢字（JAN.より）
                .intBUNRI = gobjBumon.mudtBUMON(0).mintGRUP
                .intBUMON = udtSYOHN.mintBUMON ' 部門
                .intSIIRE = int仕入先           ' 仕入先 
                .strSIIRENM = gobjSIIRE.mudtSIIRE(0).mstrNM ' 仕入先名
                .lngTANTO = CLng(strRowData(HtFldNum.担当)) ' 依頼者コード
                .intKUBN = 0
                .intHAHOU = gobjSIIRE.mudtSIIRE(0).mintHAHOU '発注方法
                .intIKUBN = udtSYOHN.mintITAK
                .intTAXKUBN = udtSYOHN.mintSIRTAX '課税区分（JAN.より）
                .intERFLAG = int取消YN
                .decUKIN = udtSYOHN.mdecUKIN    '売上金額
                .decDKIN = udtSYOHN.mdecDKIN    '仕入金額
                ' Record prices above zero override the product's. The tax-included figures are
                ' written into udtSYOHN and copied to the row below, so without an override the
                ' product's own tax-included prices are used.
                If decSINKA > 0 Then
                    If (.intTAXKUBN = Byte_SIRTAX.非課税) Then
                        .decDKIN = decSINKA         '仕入金額
                        udtSYOHN.mdecDKINS = decSINKA '仕入金額（税込）
                    Else
                        .decDKIN = decSINKA         '仕入金額
                        udtSYOHN.mdecDKINS = fncGet税込額(.decDKIN, gint端数処理, .intBUMON)
                    End If
                End If

                If decSHNK > 0 Then
                    If (.intTAXKUBN = Byte_SIRTAX.非課税) Then
                        .decUKIN = decSHNK          '売上金額
                        udtSYOHN.mdecUKINS = decSHNK  '売上金額（税込）
                    Else
                        .decUKIN = decSHNK          '売上金額
                        udtSYOHN.mdecUKINS = fncGet税込額(.decUKIN, gint端数処理, .intBUMON)
                    End If
                End If
                .decUKINS = udtSYOHN.mdecUKINS  '売上後原単価
                .decDKINS = udtSYOHN.mdecDKINS            '仕入後原単価
                .decKOSU = CDec(strRowData(HtFldNum.数量)) '棚入数（数量）
                .intKOSI = 0 '込数：単品
                .strMEMO1 = " " : .strMEMO2 = " "
                .intHTNO = CInt(strRowData(HtFldNum.号機)) ' 発注伝票番号
                .intTNMTNO = gintIni端末
                .strPGMID = gstrPGMID
            End With
            .mintM_udt_Max = 1
            .mintKaisya = gintIni会社
            .mlngTANTO = CLng(strRowData(HtFldNum.担当)) ' 依頼者コード
            .mintTNMTNO = gintIni端末
            .mstrPGMID = gstrPGMID
        End With

        ' Queued before the insert so the record can be flagged as sent once the write succeeds.
        mlstRecNum.Add(glngNowRecNum)
        Dim i As Integer = 1
        Do
            ' A zero quantity skips the insert and counts as success, so the record is still
            ' flagged as sent.
            If gobjHACF.mudtM(1).decKOSU = 0 Then
                blnRet = True
                Exit Do
            End If

            blnRet = gobjHACF.FncHACFL_Insert_Syori
            ' At most three attempts, 5 seconds apart; a final failure adds one to the failure
            ' total.
            If blnRet = True Or i = 3 Then
                Exit Do
            End If

            Threading.Thread.Sleep(5000)
            i += 1
        Loop While i <= 3

        '書き込み成功 → 送信済み
        If blnRet = True Then
            fncReWriteFlg_C(mlstRecNum)
            intRet = 0
        Else
            gint書込失敗件数 += 1
        End If

        If mlstRecNum Is Nothing = False Then
            mlstRecNum.Clear()
        End If

        Return intRet
    End Function

    ''' <summary>
    ''' 納品日取得
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>仕入先が設定している発注納品日で最小のものを返す</remarks>
    Public Function fncGet納品日(ByVal udtSIIRE As clsSIIRE.mclsSIIRE.Data) As Integer
        Dim intNDATE As Integer
        Dim arrNCYCLE(6) As Integer
        Dim intTODAY As Integer
        Dim dtm納品日 As Date
        Dim intCount As Integer

        ' Each arrNCYCLE index is treated as a DayOfWeek value (0 = Sunday to 6 = Saturday),
        ' starting from tomorrow's weekday; a positive entry marks that day as usable.
        intTODAY = Date.Today.AddDays(1).DayOfWeek

        dtm納品日 = Nothing
        intNDATE = 0

        arrNCYCLE(0) = udtSIIRE.mintNCYCLE1
        arrNCYCLE(1) = udtSIIRE.mintNCYCLE2
        arrNCYCLE(2) = udtSIIRE.mintNCYCLE3
        arrNCYCLE(3) = udtSIIRE.mintNCYCLE4
        arrNCYCLE(4) = udtSIIRE.mintNCYCLE5
        arrNCYCLE(5) = udtSIIRE.mintNCYCLE6
        arrNCYCLE(6) = udtSIIRE.mintNCYCLE7

        '① 明日以降で一番近い発注納品日
        For intCount = intTODAY To 6
            If 0 < arrNCYCLE(intCount) Then
                '取得した発注納品日を納品日とする
                dtm納品日 = Today.AddDays(intCount - intTODAY + 1)
                Exit For
            End If
        Next

        '棚卸当日の発注納品日が存在せず(1日～今日)
        If (dtm納品日.Equals(DateTime.MinValue) = True) AndAlso (0 < intTODAY) Then
            '② 1日～今日までで一番近い発注納品日
            For intCount = 0 To (intTODAY - 1)
                If 0 < arrNCYCLE(intCount) Then
                    '取得した発注納品日の5日後を納品日とする
                    dtm納品日 = Today.AddDays(5 - intCount)
                    Exit For
                End If
            Next
        End If

        ' Nothing left the date at MinValue, so with no positive cycle entry the result is 0;
        ' otherwise it is the date as a yyyyMMdd integer.
        If dtm納品日.Equals(DateTime.MinValue) = False Then
            intNDATE = CInt(Format(dtm納品日, "yyyyMMdd"))
        End If

        fncGet納品日 = intNDATE
    End Function
#End Region
End Module
