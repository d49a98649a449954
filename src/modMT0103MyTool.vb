' Converts amounts between tax-exclusive and tax-inclusive form, picks a printer name that is
' actually installed, cleans numeric and date strings typed by users, and sizes strings by their
' Shift_JIS byte count. Both tax functions take the same path: an optional department lookup in
' gobjBumon supplies the tax number, gobjTaxmf loads that tax record, the record's switch date is
' compared with the database system date to choose one of two rates, and the shared gobj共通TAX
' object does the calculation. Rounding is handed to gobj共通4Out5in in the same way. Each call
' overwrites fields on these shared global objects before reading their output, so their state
' afterwards belongs to the last call.
Option Strict On
Option Explicit On
Module modMT0103MyTool

    '2012/03/22 ADD Start
    ''' <summary>
    ''' 税込金額を返す
    ''' </summary>
    ''' <param name="dec税抜額"></param>
    ''' <param name="int端数処理"></param>
    ''' <param name="intBumon"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function fncGet税込額(ByVal dec税抜額 As Decimal, ByVal int端数処理 As Integer, ByVal intBumon As Integer) As Decimal
        ' Tax number 1 is used when no department is given (intBumon zero or less); a positive
        ' department replaces it with that department's TAXNO.
        Dim intTAXNO As Integer = 1
        Dim dec消費税 As Decimal = 0
        Dim bOK As Boolean = True
        Dim rtn内容 As String = ""
        If 0 < intBumon Then
            With gobjBumon
                ' A fresh one-element array is assigned so the lookup keys, company and department
                ' code, sit in element 0, which is also where the found TAXNO is read back.
                .mudtBUMON = New clsBUMON.mclsBUMON.Data() {New clsBUMON.mclsBUMON.Data}
                .mudtBUMON(0).mintKAISYA = gintNowKaisya
                .mudtBUMON(0).mintCD = intBumon
                bOK = .fnc部門_get
            End With
            If bOK = True Then
                intTAXNO = gobjBumon.mudtBUMON(0).mintTAXNO
            End If
        End If

        ' bOK is still True here only if no department was requested or the department lookup
        ' succeeded; a failed department lookup skips the tax master entirely.
        If bOK = True Then
            With gobjTaxmf
                .mudtTAXMF = New clsTAXMF.mclsTAXMF.Data() {New clsTAXMF.mclsTAXMF.Data}
                .mintKAISYA = gintNowKaisya
                .mintCD = intTAXNO
                bOK = .fncTAXMF_Check
                If bOK = True Then
                    ' The system date is refreshed from the database so the comparison below uses
                    ' a current mintSYSDATE.
                    gobjCommDB.pfcGetSysdate()

                    ' RITU1 applies while the switch date ZDATE is zero (unset) or still later
                    ' than the system date; once the system date reaches ZDATE, equal included,
                    ' RITU2 applies.
                    If gobjTaxmf.mudtTAXMF(0).mintZDATE = 0 Or gobjTaxmf.mudtTAXMF(0).mintZDATE > gobjCommDB.mintSYSDATE Then
                        dec消費税 = .mdecRITU1
                    Else
                        dec消費税 = .mdecRITU2
                    End If
                End If
            End With
        End If
        ' On any lookup failure the rate stays 0, so the calculation below still runs and the
        ' failure shows only in the log.
        If bOK = False Then
            rtn内容 = "▲税率の取得失敗。 税率 = 0"
            Write_Log("fncGet税込額", rtn内容)
        End If

        With gobj共通TAX
            .mdecTAXOutData = dec税抜額
            .mintInType = int端数処理
            ' mintInKeta is fixed at 0 for every call, so only int端数処理 varies the rounding passed
            ' to the tax object.
            .mintInKeta = 0
            ' Convert.ToInt32 turns the Decimal rate into a whole number, rounding any fractional
            ' part, before it is handed to mintTAX.
            .mintTAX = Convert.ToInt32(dec消費税)
            .subTAXIN()
        End With

        ' The inclusive amount is read back from mdecTAXInData; in this pair TAXOutData carries
        ' the exclusive amount in and TAXInData carries the inclusive amount out.
        Return gobj共通TAX.mdecTAXInData
    End Function 'fncGet税込額
    ''' <summary>
    ''' 税抜額を求める
    ''' </summary>
    ''' <param name="dec税込額"></param>
    ''' <param name="int端数処理"></param>
    ''' <param name="intBumon"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function fncGet税抜額(ByVal dec税込額 As Decimal, ByVal int端数処理 As Integer, ByVal intBumon As Integer) As Decimal
        ' Mirrors fncGet税込額 step for step, including the default tax number 1 and the zero rate on
        ' failure; only the direction of the calculation differs.
        Dim intTAXNO As Integer = 1
        Dim dec消費税 As Decimal = 0
        Dim bOK As Boolean = True
        Dim rtn内容 As String = ""
        If 0 < intBumon Then
            With gobjBumon
                .mudtBUMON = New clsBUMON.mclsBUMON.Data() {New clsBUMON.mclsBUMON.Data}
                .mudtBUMON(0).mintKAISYA = gintNowKaisya
                .mudtBUMON(0).mintCD = intBumon
                bOK = .fnc部門_get
            End With
            If bOK = True Then
                intTAXNO = gobjBumon.mudtBUMON(0).mintTAXNO
            End If
        End If

        If bOK = True Then
            With gobjTaxmf
                .mudtTAXMF = New clsTAXMF.mclsTAXMF.Data() {New clsTAXMF.mclsTAXMF.Data}
                .mintKAISYA = gintNowKaisya
                .mintCD = intTAXNO
                bOK = .fncTAXMF_Check
                If bOK = True Then
                    gobjCommDB.pfcGetSysdate()

                    If gobjTaxmf.mudtTAXMF(0).mintZDATE = 0 Or gobjTaxmf.mudtTAXMF(0).mintZDATE > gobjCommDB.mintSYSDATE Then
                        dec消費税 = .mdecRITU1
                    Else
                        dec消費税 = .mdecRITU2
                    End If
                End If
            End With

        End If
        If bOK = False Then
            rtn内容 = "▲税率の取得失敗。 税率 = 0"
            Write_Log("fncGet税込額", rtn内容)
        End If

        ' Here the inclusive amount goes into mdecTAXInData and subTAXOut leaves the exclusive
        ' amount in mdecTAXOutData, the reverse of the pair used by fncGet税込額.
        With gobj共通TAX
            .mdecTAXInData = dec税込額
            .mintInType = int端数処理
            .mintInKeta = 0
            .mintTAX = Convert.ToInt32(dec消費税)
            .subTAXOut()
        End With

        Return gobj共通TAX.mdecTAXOutData
    End Function 'fncGet税抜額
    ''' <summary>
    ''' 存在するプリンター名を返却する
    ''' </summary>
    ''' <param name="strMyPrinter"></param>
    ''' <returns></returns>
    ''' <remarks>2012/02/14 ADD</remarks>
    Public Function fncCheckPrinter(ByVal strMyPrinter As String) As String
        '初期化
        Dim bIni As Boolean = False
        Dim default_prnName As String = ""
        ' One PrinterSettings instance is reused; assigning PrinterName to each installed printer
        ' in turn lets IsDefaultPrinter report on that printer.
        Dim setting As New System.Drawing.Printing.PrinterSettings
        'プリンタのインストール数だけ繰り返し、内容をチェック
        For Each printer As String In Drawing.Printing.PrinterSettings.InstalledPrinters
            setting.PrinterName = printer
            If setting.IsDefaultPrinter = True Then default_prnName = printer
            If printer = gstrIniプリンター Then bIni = True
            If printer = strMyPrinter Then Return strMyPrinter
        Next
        Return If(bIni, gstrIniプリンター, default_prnName)
    End Function 'fncCheckPrinter
    ''' <summary>
    ''' 指定された値が Nothing ならゼロ文字を設定｡
    ''' </summary>
    ''' <param name="objValue">検査するオブジェクトを設定</param>
    ''' <returns> 文字列変換されたオブジェクトを返す</returns>
    ''' <remarks>Nothing なら "0"を返す｡</remarks>
    Public Function fncCheckNothing(ByVal objValue As Object) As String
        Dim strBuf As String = ""

        ' Nothing yields "0" rather than an empty string, so a caller converting the result to a
        ' number gets zero.
        If objValue Is Nothing Then Return "0"

        ' Thousands separators and backslashes (shown as the yen sign in Japanese fonts) are
        ' removed, e.g. "\1,234" becomes "1234".
        strBuf = Replace(objValue.ToString, ",", "")
        strBuf = Replace(strBuf, "\", "")
        Return strBuf

    End Function 'fncCheckNothing
    ''' <summary>
    ''' CInt チェック
    ''' </summary>
    ''' <param name="strValue"></param>
    ''' <returns></returns>
    ''' <remarks>2007/1/25</remarks>
    Public Function fncCheck_CInt(ByVal strValue As String) As Integer

        Dim strDATA As String

        ' Nothing, empty or blank input returns 0. The separators ',', '/' and ':' are removed, so
        ' "1,234" gives 1234 and "12:30" gives 1230; other non-numeric text makes CInt throw, and
        ' values beyond Integer range overflow.
        If Trim(strValue) = "" Then Return 0

        strDATA = Replace(strValue, ",", "")
        strDATA = Replace(strDATA, "/", "")
        strDATA = Replace(strDATA, ":", "")
        Return CInt(strDATA)

    End Function 'fncCheck_CInt
    ''' <summary>
    ''' CLng チェック
    ''' </summary>
    ''' <param name="strValue"></param>
    ''' <returns></returns>
    ''' <remarks>2007/1/25</remarks>
    Public Function fncCheck_CLng(ByVal strValue As String) As Long

        Dim strDATA As String

        ' Same cleanup as fncCheck_CInt with a Long result, so values such as "2,147,483,648"
        ' convert without overflow.
        If Trim(strValue) = "" Then Return CLng(0)

        strDATA = Replace(strValue, ",", "")
        strDATA = Replace(strDATA, "/", "")
        strDATA = Replace(strDATA, ":", "")
        Return CLng(strDATA)

    End Function 'fncCheck_CLng
    ''' <summary>
    ''' 指定した文字列をバイト数に合わせて返す
    ''' </summary>
    ''' <param name="strSorce"></param>
    ''' <param name="intWidth"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function fncPadRightByte(ByVal strSorce As String, ByVal intWidth As Integer) As String
        Dim strResult As String
        Dim intByteCount As Integer

        '【初期化】
        strResult = strSorce
        '文字列のバイト数を取得する
        intByteCount = System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(strSorce)

        ' Width is counted in Shift_JIS bytes, full-width characters 2 and half-width 1: "あA" is 3
        ' bytes, so width 5 appends 2 spaces. A string already at or over the width is returned
        ' unchanged, not cut.
        If intWidth > intByteCount Then
            '半角スペースで文字列を右に拡張する
            strResult = strSorce & Space(intWidth - intByteCount)
        End If

        Return strResult
    End Function 'fncPadRightByte
    ''' <summary>
    ''' 指定文字列をバイト数に合わせて返す
    ''' </summary>
    ''' <param name="strSorce"></param>
    ''' <param name="intWidth"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function fncTrimByteSize(ByVal strSorce As String, ByVal intWidth As Integer) As String
        Dim i As Integer
        Dim intByteCount As Integer
        Dim strResult As String

        '【初期化】
        strResult = strSorce

        ' Nothing returns an empty string; an empty string skips the loop and is returned as is.
        If strSorce Is Nothing Then Return ""
        'i:文字数を随時減らしながら、バイト数をチェックし、バイト数が指定数以内であればループを抜ける
        For i = strSorce.Length To 1 Step -1
            strResult = strSorce.Substring(0, i)
            intByteCount = System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(strResult)
            If intByteCount <= intWidth Then Exit For
        Next

        Return strResult
    End Function 'fncTrimByteSize
    ''' <summary>
    ''' 指定された文字列に２バイトの文字が含まれるならTrue
    ''' </summary>
    ''' <param name="strStr"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function fncCheck_2ByteStr(ByVal strStr As String) As Boolean
        Dim i As Integer
        '２バイト文字チェック
        i = System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(strStr)
        ' A string whose Shift_JIS byte count equals its character count has only single-byte
        ' characters; any double-byte character raises the count and gives True. An empty string
        ' gives False.
        If strStr.Length = i Then Return False '半角のみ
        Return True
    End Function 'fncCheck_2ByteStr
#Region "日付チェック 2008/3/21"
    ''' <summary>
    ''' 日付チェック
    ''' </summary>
    ''' <param name="strValue"></param>
    ''' <returns></returns>
    ''' <remarks>20080321追加</remarks>
    Public Function fcCheckDate(ByVal strValue As String) As String
        Dim fmt_date As Integer
        ' Slashes are removed first, so "3/15" and "315" are treated alike.
        Dim set_day As String = strValue.Replace("/", "")
        Dim now_day As String = Format(Now, "yyyyMMdd")

        If set_day = "" Then
            ' Empty input returns today's date as yyyy/MM/dd.
            Return Format(Now(), "yyyy/MM/dd")
        End If

        ' Missing leading digits come from today's yyyyMMdd: 1–2 digits keep this year and month
        ' and set the day, 3–4 keep the year, 5–6 keep the century, 7 keep the first year digit.
        ' Longer input matches no case and leaves fmt_date at 0, which IsDate rejects; non-digit
        ' characters make CInt throw.
        Select Case Len(set_day)
            Case 1, 2 '日付のみ入力された
                fmt_date = CInt(now_day.Substring(0, 6)) * 100 + CInt(set_day)
            Case 3, 4 '月日入力された
                fmt_date = CInt(now_day.Substring(0, 4)) * 10000 + CInt(set_day)
            Case 5, 6 '年(下2桁)月日が入力された
                fmt_date = CInt(now_day.Substring(0, 2)) * 1000000 + CInt(set_day)
            Case 7 '年が入力された
                fmt_date = CInt(now_day.Substring(0, 1)) * 10000000 + CInt(set_day)
            Case 8 '年月日が入力された
                fmt_date = CInt(set_day)
        End Select

        ' The digits are formatted as yyyy/MM/dd, and IsDate rejects impossible values such as
        ' month 13 or day 32, so an empty string marks an invalid date.
        If IsDate(Format(fmt_date, "####/##/##")) Then Return Format(fmt_date, "####/##/##")

        Return "" '日付エラー

    End Function '日付チェック 2008/3/21
#End Region
#Region "4捨5入関数"
    ''' <summary>
    ''' 4捨5入関数 
    ''' </summary>
    ''' <param name="decValue"></param>
    ''' <param name="intDigit"></param>
    ''' <returns></returns>
    ''' <remarks>小数点以下の4捨5入する。</remarks>
    Public Function fncRound(ByVal decValue As Decimal, ByVal intDigit As Integer, ByVal intType As Integer) As Decimal

        ' Value, rounding type and digit count are set on the shared gobj共通4Out5in object,
        ' sub4Out5In runs, and the result is read from its mdecOutData.
        With gobj共通4Out5in
            .mdecInData = decValue
            .mintInType = intType
            .mintInKETA = intDigit
            .sub4Out5In()
        End With

        Return gobj共通4Out5in.mdecOutData
    End Function
#End Region
End Module
