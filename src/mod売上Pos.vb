' Imports one POS register CSV file, sending each record by its trimmed first field to sales,
' layaway (取置) or advance-payment (前受) handling. Detail rows build up in module-level lists, and
' set items are expanded into component lists. Each basic total record then closes the pending
' transaction in one of four ways: it cancels it, drops its details, writes a weather code to
' EIGYO, or hands the lists to the matching module's insert routine. The lists are shared module
' state and are reset only at the start of ToUritzFromPos, so a transaction's detail records must
' come before its total record.
Option Explicit On

Module mod売上Pos

    ''' <summary>
    ''' Sales details, the set-item components expanded from them, and sales totals. They carry rows
    ''' from a transaction's detail records to the total record that closes it.
    ''' </summary>
    Private mlstM As New List(Of clsURTZ.ClsURTZ.Data_M)
    Private mlstBara As New List(Of clsURTZ.ClsURTZ.Data_M)
    Private mlstT As New List(Of clsURTZ.ClsURTZ.Data_T)

    ' 取置対応
    Private mlstM_TR As New List(Of clsTRTZ.ClsTRTZ.Data_M)
    Private mlstBara_TR As New List(Of clsTRTZ.ClsTRTZ.Data_M)
    Private mlstT_TR As New List(Of clsTRTZ.ClsTRTZ.Data_T)

    ' 前受対応
    Private mlstM_MA As New List(Of clsTRTZ.ClsTRTZ.Data_M)
    Private mlstBara_MA As New List(Of clsTRTZ.ClsTRTZ.Data_M)
    Private mlstT_MA As New List(Of clsTRTZ.ClsTRTZ.Data_T)

    ''' <summary>
    ''' Reads strFileName as comma-separated text in the system default encoding. Returns 1 if any
    ''' record threw, otherwise 9 if any insert or weather write returned a negative result,
    ''' otherwise 0. intCountTotal receives the sum of the non-negative results. A record that
    ''' throws is logged and skipped, and reading continues with the next record.
    ''' </summary>
    Public Function ToUritzFromPos(ByVal strFileName As String, ByRef intCountTotal As Integer) As Integer

        Dim strFieldData() As String
        Dim strSplit As String = ","

        Dim intCheck As Integer

        Dim intCount As Integer = 0
        Dim intCountDelete As Integer
        Dim intCountTemp As Integer = 0
        Dim intLogFlg As Integer = 0
        Dim blnError As Boolean = False

        Dim dr As DataRow

        ' Clearing all nine lists here keeps rows left from an earlier call from being inserted
        ' with this file's totals.
        mlstM.Clear()           '明細ﾃﾞｰﾀ
        mlstBara.Clear()        '明細ﾃﾞｰﾀ
        mlstT.Clear()
        mlstM_TR.Clear()        ' 取置対応
        mlstBara_TR.Clear()     ' 取置対応
        mlstT_TR.Clear()        ' 取置対応
        mlstM_MA.Clear()        ' 前受対応
        mlstBara_MA.Clear()     ' 前受対応
        mlstT_MA.Clear()        ' 前受対応
        intCountTotal = 0

        Using MyFile As New Microsoft.VisualBasic.FileIO.TextFieldParser(strFileName, System.Text.Encoding.Default)
            MyFile.SetDelimiters(strSplit)

            While Not MyFile.EndOfData
                Try

                    strFieldData = MyFile.ReadFields()

                    '******************************************
                    '* 部門変換
                    '******************************************
                    Dim intBumon As Integer
                    ' Field 10 is the department. Every row of gdtbConvertBumon whose VALUE1 and
                    ' KAISYA match the original department and the current company overwrites it
                    ' with SUB, so when several rows match, the last one wins. The comparison
                    ' always uses the unconverted value kept in intBumon, and a non-numeric field
                    ' 10 throws, which skips the record.
                    intBumon = CInt(strFieldData(10))
                    For Each dr In gdtbConvertBumon.Rows
                        If intBumon = CInt(dr.Item("VALUE1")) And gintNowKaisya = CInt(dr.Item("KAISYA")) Then
                            strFieldData(10) = CInt(dr.Item("SUB")).ToString ' 部門を変換
                        End If
                    Next dr

                    'DB書き込み処理
                    Dim strBox As String = Trim(strFieldData(0))
                    ' Record kinds that match no case are read and ignored.
                    Select Case strBox

                        '売上明細データ
                        Case C_URIAGE_MEISAI

                            If mod売上共通.fncSetMeisaiData(strFieldData, mlstM) Then

                                ' Only set items whose pack flag is 0 are expanded into mlstBara.
                                ' A negative result means no component data was found; this is
                                ' logged and the import goes on.
                                If mlstM(mlstM.Count - 1).intMKUBN = SET_KBN._1_SET品 And mlstM(mlstM.Count - 1).intPACKFLAG = 0 Then
                                    If 0 > mod売上共通.fncAdd売上バラ(mlstM(mlstM.Count - 1), mlstBara, CInt(strFieldData(Field_M.TENPO))) Then
                                        Write_Log("ToDBfromPos", "■異常売上ﾃﾞｰﾀ。バラ商品情報 無し。    " & "JAN = " & strFieldData(Field_M.JAN) & "    " & "部門番号=" & strFieldData(Field_M.BUMON) & "    " & "伝票番号=" & strFieldData(Field_M.TENPO) & "    " & "ﾌｧｲﾙ名=" & strFileName)
                                    End If
                                End If
                            End If

                            '売上合計データ
                        Case C_URIAGE_GOUKEI
                            ' The total is always appended to mlstT, but only records whose DKUBN
                            ' field is "0" go on to be cancelled, written or inserted. Otherwise
                            ' nothing is removed from the lists here.
                            mod売上共通.subSetGoukeiData(strFieldData, mlstT)

                            '売上合計データ基本のみ受け入れ
                            If Trim(strFieldData(Field_G.DKUBN)) = "0" Then

                                ' The transaction kind is read from the shared gobjURTZ key, not
                                ' from strFieldData.
                                Dim intKubn As Integer = gobjURTZ.mudtKey.intKUBN
                                Dim intRec As Integer = mlstT.Count - 1

                                ' Kinds 23–25 and 28–30 remove the just-added total and all
                                ' pending details, so nothing of that transaction is inserted.
                                ' Kinds 82 and 91–94 keep the total but drop the details.
                                If (23 <= intKubn And intKubn <= 25) Or (28 <= intKubn And intKubn <= 30) Then
                                    '両替(25)('釣銭準備釣機(26)('ハウス券購入(27)('レンタルビデオ購入(23)

                                    'レジへ入金してレジから出金するので全キャンセル
                                    mlstT.RemoveAt(intRec)
                                    mlstM.Clear()           'add
                                    mlstBara.Clear()        'add

                                ElseIf (91 <= intKubn And intKubn <= 94) Or intKubn = 82 Then
                                    '入庫(91)('出庫(92)('内部処理(93)('消費税(94)
                                    mlstM.Clear()           'add
                                    mlstBara.Clear()        'add
                                Else
                                    ' The newest total is moved to the front. With totals [A,B,C]
                                    ' and intRec 2, inserting C at 0 gives [C,A,B,C]. Every index
                                    ' has shifted by one, so the old copy now sits at intRec + 1,
                                    ' and removing it leaves [C,A,B].
                                    mlstT.Insert(0, mlstT.Item(intRec))
                                    mlstT.RemoveAt(intRec + 1)
                                End If


                                ' For kind 29 the weather code is taken from intDKUBN of the first
                                ' total in mlstT. All three lists are then emptied, so nothing of
                                ' the transaction is inserted.
                                If intKubn = 29 Then
                                    '29:天気
                                    intCheck = fncWeather(strFileName, mlstT(0).intDKUBN)
                                    mlstM.Clear()           'add
                                    mlstBara.Clear()        'add
                                    mlstT.Clear()

                                Else
                                    intCheck = mod売上共通.fncCheckExistsInsert(strFileName, mlstM, mlstBara, mlstT) ' 個数は 0 or 1
                                End If

                                ' A negative result sets the return value to 9 but does not stop
                                ' the loop. Non-negative results add to the caller's count.
                                If intCheck < 0 Then
                                    ' 挿入不良
                                    intLogFlg = 9
                                Else
                                    intCountTotal += intCheck
                                End If
                            Else

                            End If

                        ' 取置対応
                        Case C_TORIOKI_MEISAI
                            ' Layaway details go through mod取置. Unlike sales, every set item is
                            ' expanded regardless of its pack flag.
                            If mod取置.fncSetMeisaiData_TR(strFieldData, mlstM_TR) Then

                                If mlstM_TR(mlstM_TR.Count - 1).intMKUBN = SET_KBN._1_SET品 Then
                                    If 0 > mod取置.fncAdd売上バラ_TR(mlstM_TR(mlstM_TR.Count - 1), mlstBara_TR, CInt(strFieldData(Field_M.TENPO))) Then
                                        Write_Log("ToDBfromPos", "■異常取置ﾃﾞｰﾀ。バラ商品情報 無し。    " & "JAN = " & strFieldData(Field_M.JAN) & "    " & "部門番号=" & strFieldData(Field_M.BUMON) & "    " & "伝票番号=" & strFieldData(Field_M.TENPO) & "    " & "ﾌｧｲﾙ名=" & strFileName)
                                    End If
                                End If
                            End If

                        Case C_TORIOKI_GOUKEI
                            mod取置.subSetGoukeiData_TR(strFieldData, mlstT_TR)

                            '売上合計データ基本のみ受け入れ
                            If Trim(strFieldData(Field_G.DKUBN)) = "0" Then

                                ' The layaway kind comes from the shared gobjTRTZ key.
                                Dim intKubn As Integer = gobjTRTZ.mudtKey.intKUBN
                                Dim intRec As Integer = mlstT_TR.Count - 1

                                ' In this branch only 28–29 cancel the transaction and only 93–94
                                ' drop the details. Kinds that sales treats specially, such as
                                ' 23–25, 30, 82, 91 and 92, reach the else branch here and are
                                ' inserted.
                                If (28 <= intKubn And intKubn <= 29) Then
                                    ' 出庫(29)と返品(30)の全キャンセル
                                    ' ※売上伝票の取置分はレジから一旦売上受信後に出庫処理。売上(21)は扱わないor返品レジの在庫処理は売上(20)と同じ
                                    mlstT_TR.RemoveAt(intRec)
                                    mlstM_TR.Clear()
                                    mlstBara_TR.Clear()

                                ElseIf (93 <= intKubn And intKubn <= 94) Then
                                    '内部処理(93)('消費税(94)
                                    mlstM_TR.Clear()
                                    mlstBara_TR.Clear()
                                Else
                                    mlstT_TR.Insert(0, mlstT_TR.Item(intRec))
                                    mlstT_TR.RemoveAt(intRec + 1)
                                End If


                                ' As in sales, the weather code comes from the first total in the
                                ' list, and all three layaway lists are then emptied.
                                If intKubn = 29 Then
                                    '29:天気
                                    intCheck = fncWeather(strFileName, mlstT_TR(0).intDKUBN)
                                    mlstM_TR.Clear()
                                    mlstBara_TR.Clear()
                                    mlstT_TR.Clear()

                                Else
                                    intCheck = mod取置.fncCheckExistsInsert_TR(strFileName, mlstM_TR, mlstBara_TR, mlstT_TR) ' 個数は 0 or 1
                                End If

                                If intCheck < 0 Then
                                    ' 挿入不良
                                    intLogFlg = 9
                                Else
                                    intCountTotal += intCheck
                                End If
                            Else

                            End If

                        ' 前受対応
                        Case C_MAEUKE_MEISAI

                            ' Advance-payment details follow the layaway pattern and expand every
                            ' set item without checking the pack flag.
                            If mod前受.fncSetMeisaiData_MA(strFieldData, mlstM_MA) Then

                                If mlstM_MA(mlstM_MA.Count - 1).intMKUBN = SET_KBN._1_SET品 Then
                                    If 0 > mod前受.fncAddバラ_MA(mlstM_MA(mlstM_MA.Count - 1), mlstBara_MA, CInt(strFieldData(Field_M.TENPO))) Then
                                        Write_Log("ToDBfromPos", "■異常売上ﾃﾞｰﾀ。バラ商品情報 無し。    " & "JAN = " & strFieldData(Field_M.JAN) & "    " & "部門番号=" & strFieldData(Field_M.BUMON) & "    " & "伝票番号=" & strFieldData(Field_M.TENPO) & "    " & "ﾌｧｲﾙ名=" & strFileName)
                                    End If
                                End If
                            End If

                        Case C_MAEUKE_GOUKEI
                            mod前受.subSetGoukeiData_MA(strFieldData, mlstT_MA)

                            '売上合計データ基本のみ受け入れ
                            If Trim(strFieldData(Field_G.DKUBN)) = "0" Then

                                ' Layaway and advance payments take their type from the TRTZ key,
                                ' not the URTZ key used for sales.
                                Dim intKubn As Integer = gobjTRTZ.mudtKey.intKUBN
                                Dim intRec As Integer = mlstT_MA.Count - 1

                                ' Uses the same kind ranges as the layaway branch.
                                If (28 <= intKubn And intKubn <= 29) Then
                                    ' 出庫(29)と返品(30)の全キャンセル
                                    ' ※売上伝票の取置分はレジから一旦売上受信後に出庫処理。売上(21)は扱わないor返品レジの在庫処理は売上(20)と同じ
                                    mlstT_MA.RemoveAt(intRec)
                                    mlstM_MA.Clear()
                                    mlstBara_MA.Clear()

                                ElseIf (93 <= intKubn And intKubn <= 94) Then
                                    '内部処理(93)('消費税(94)
                                    mlstM_MA.Clear()
                                    mlstBara_MA.Clear()
                                Else
                                    mlstT_MA.Insert(0, mlstT_MA.Item(intRec))
                                    mlstT_MA.RemoveAt(intRec + 1)
                                End If


                                If intKubn = 29 Then
                                    '29:天気
                                    intCheck = fncWeather(strFileName, mlstT_MA(0).intDKUBN)
                                    mlstM_MA.Clear()
                                    mlstBara_MA.Clear()
                                    mlstT_MA.Clear()

                                Else
                                    intCheck = mod前受.fncCheckExistsInsert_MA(strFileName, mlstM_MA, mlstBara_MA, mlstT_MA) ' 個数は 0 or 1
                                End If

                                If intCheck < 0 Then
                                    ' 挿入不良
                                    intLogFlg = 9
                                Else
                                    intCountTotal += intCheck
                                End If
                            Else

                            End If

                    End Select

                Catch ex As Exception
                    ' Setting this flag makes the function return 1 whatever intLogFlg holds.
                    blnError = True

                    Write_Log("ToDBfromPos", "■レジ売上処理 読取異常  " & strFileName & "  " & ex.Message)

                End Try
            End While
        End Using

        If blnError = True Then
            Return 1
        Else
            Return intLogFlg
        End If


    End Function
    ''' <summary>
    ''' Writes a weather code into EIGYO for the current company and for the store and sales date in
    ''' the shared gobjURTZ key, creating the row first when none exists. The URTZ key is used here
    ''' even when the call comes from the layaway or advance-payment branch.
    ''' </summary>
    Private Function fncWeather(ByVal strFileForLog As String, ByVal intCode As Integer) As Integer

        '*********************************************
        '* {機能} 天気の場合EIGYO TBLの天気1を書き換える
        '* {戻値} 1=成功 それ以外=失敗
        '* {備考}
        '*********************************************

        Dim strMsg As String = ""
        Dim strMsgLog As String = ""
        Dim blnExistRec As Boolean = False
        Dim strRECLOG As String = ""

        Dim intRet As Integer = -1

        Dim objEIGYO As New clsEIGYO.mclsEIGYO()

        '同じレコードあるか
        strMsg = strMsg & " select COUNT(*) from EIGYO"
        strMsg = strMsg & " where "
        ' The key values are integers concatenated directly into the SQL text.
        strMsg = strMsg & "     KAISYA = " & gintNowKaisya.ToString
        strMsg = strMsg & " and TENPO  = " & gobjURTZ.mudtKey.intTENPO.ToString
        strMsg = strMsg & " and YMD    = " & gobjURTZ.mudtKey.intS_DATE.ToString

        ' intRet takes the row count. A count of 0 leads to creating the row and 1 means it
        ' exists. Any other value skips both creation and the update and is returned unchanged.
        intRet = fncExecuteRead(strMsg)

        If intRet = 0 Then
            With objEIGYO
                .mintKAISYA = gintNowKaisya
                .mintTENPO = gobjURTZ.mudtKey.intTENPO
                .mintYMD = gobjURTZ.mudtKey.intS_DATE    '売上日

                ' An empty weekday from GetDayOfWeek is logged, but the row is still created with
                ' it.
                .mstrYOUBI = GetDayOfWeek(.mintYMD)     '曜日(YYYYMMDD→曜日1文字)
                .mintTNMTNO = gintIni端末
                .mstrPGMID = gstrPGMID
                .mcnnMate = gobjCommDB.mcnnMate
                .mobjcommDB = gobjCommDB

                If .mstrYOUBI = "" Then
                    strMsgLog = "■曜日変換 Failure  日付: " & .mintYMD.ToString
                    Write_Log("fncWeather", strMsgLog)
                End If
            End With

            objEIGYO.sub_Clear_All()

            ' blnExistRec takes the creation result, so the update runs only if the new row was
            ' created.
            blnExistRec = objEIGYO.Fnc新規作成() 'EIGYO再作成

        ElseIf intRet = 1 Then
            blnExistRec = True
        End If

        If blnExistRec = True Then
            strMsg = ""
            strMsg = strMsg & " update  EIGYO set "
            strMsg = strMsg & " TENKICD1 = " & intCode.ToString
            ' HENDATE and KOSDATE are written as yyyyMMdd numbers and KOSTIME as HHmmss, each from
            ' its own call to Now.
            strMsg = strMsg & ",HENDATE = " & Now.ToString("yyyyMMdd")
            strMsg = strMsg & ",KOSDATE = " & Now.ToString("yyyyMMdd")
            strMsg = strMsg & ",KOSTIME = " & Now.ToString("HHmmss")
            strMsg = strMsg & ", TNMTNO = " & gintIni端末.ToString
            strMsg = strMsg & ", PGMID  = '" & gstrPGMID & "'"
            strMsg = strMsg & " where "
            strMsg = strMsg & "     KAISYA = " & gintNowKaisya.ToString
            strMsg = strMsg & " and TENPO  = " & gobjURTZ.mudtKey.intTENPO.ToString
            strMsg = strMsg & " and YMD    = " & gobjURTZ.mudtKey.intS_DATE.ToString

            ' When the row was just created, intRet becomes 1 only if the update changes at least
            ' one row. When the count query returned 1, intRet already holds 1 before the update
            ' runs.
            If fncExecuteNonQuery(strMsg) > 0 Then intRet = 1
        End If

        ' Both outcomes are logged with the slip number, register number and file name.
        If intRet = 1 Then
            strMsgLog = "○天気 書込成功。"
            strRECLOG = "    " & "伝票番号=" & gobjURTZ.mudtKey.intDENP.ToString & _
                            "    " & "レジ番号=" & gobjURTZ.mudtKey.intREGNO.ToString & _
                            "    " & "ﾌｧｲﾙ名=" & strFileForLog
        Else
            strMsgLog = "■天気 書込失敗。"
            strRECLOG = "    " & "伝票番号=" & gobjURTZ.mudtKey.intDENP.ToString & _
                            "    " & "レジ番号=" & gobjURTZ.mudtKey.intREGNO.ToString & _
                            "    " & "ﾌｧｲﾙ名=" & strFileForLog
        End If
        Write_Log("fncWeather", strMsgLog & strRECLOG)
        Return intRet
    End Function

    Private Function GetDayOfWeek(ByVal intYYYYMMDD As Int32) As String

        '****************************************************************
        '* {機能} YYYYMMDD値をYYYY/MM/DDに変換し、曜日変換(数値→文字)する
        '****************************************************************

        Dim dt As Date
        Dim intYOUBI As Integer
        Dim aYOUBI() As String

        Try
            ' The custom numeric pattern splits the eight digits 4-2-2 around slashes for CDate to
            ' parse. DayOfWeek runs from Sunday as 0 to Saturday as 6, matching the Sunday-first
            ' array below. Any value that does not parse as a date falls to the Catch and returns
            ' "".
            dt = CDate(intYYYYMMDD.ToString("0000/00/00"))
            intYOUBI = dt.DayOfWeek         '曜日1文字

            aYOUBI = New String() {"日", "月", "火", "水", "木", "金", "土"}

            Return aYOUBI(intYOUBI)         '曜日文字列

        Catch ex As Exception
            Return ""
        End Try

    End Function
End Module
