' Distributes master tables from the head-office database to per-register CSV files, and loads
' handheld terminal data back into the database. For each master table, the company's rows (and
' the store's rows, for PSEND) are first stamped with PGMID 'MT0103'. They are then extracted,
' adjusted and appended to the register files, and the stamped rows are deleted only after the
' append succeeds. PSEND files use header, data and trailer lines, and a new header starts
' whenever PATTERN changes. The handheld path calls AppendHTall, subInitBefore, fncToDBfromHT
' (which ends with subCheckInsert) and subDispResult in that order, and these share the form's
' counters and work tables.
Imports clsKMF
Imports clsREGMF
Imports clsSETMF
Imports clsTAXMF
Imports clsSIIRE
Imports clsSYSTM
Imports clsHINBAN
Imports clsSNAME
Imports clsTENPO
Imports clsSYOHN
Imports clsSYOHN_H
Imports clsMAKER
Imports clsBUMON

Partial Public Class frmMT0103B
    Inherits System.Windows.Forms.Form

    '*********************************************************************************
    '機能     : CSV追記書込み
    '
    '返り     : True=正常終了 False=異常終了
    '
    '機能説明 : 
    '
    '引数     : strFileName - (INP)ファイル名
    '                dtbTemp - (INP)DataTable
    '
    '備考     : 
    '*********************************************************************************
    Private Function AppendCSV(ByVal strFileName As String, ByVal dtbTemp As DataTable) As Boolean
        Dim strLine As String = ""
        Dim intColumns As Integer = dtbTemp.Columns.Count
        Try
            ' FileMode.Append creates the file when absent and writes after existing content.
            ' FileShare.None makes a concurrent open of the same file fail; that failure lands in
            ' the Catch and the method returns False.
            Dim objFS As System.IO.Stream = _
                System.IO.File.Open(strFileName, _
                                    IO.FileMode.Append, _
                                    IO.FileAccess.Write, _
                                    IO.FileShare.None)
            ' Disposing the writer at End Using also closes objFS. Encoding.Default writes in the
            ' system's ANSI code page.
            Using objSW As New System.IO.StreamWriter(objFS, System.Text.Encoding.Default)
                objSW.AutoFlush = True
                For Each MyDataRow As DataRow In dtbTemp.Rows
                    strLine = ""
                    For j As Integer = 0 To (intColumns - 1)
                        ' Every value, the last included, is followed by a comma, so a row a, b, c
                        ' is written as "a,b,c,". Values are neither quoted nor escaped.
                        strLine = strLine & MyDataRow(j).ToString & ","
                    Next j
                    objSW.WriteLine(strLine)
                Next
            End Using
            Write_Log("AppendCSV", "○Append Success " & strFileName)
        Catch ex As Exception
            Write_Log("AppendCSV", "■Append Failure " & strFileName & "  " & ex.Message)
            Return False
        End Try

        Return True
    End Function

    '*********************************************************************************
    '機能     : その他名テーブル編集処理
    '
    '返り     : 
    '
    '機能説明 : 
    '
    '引数     : intKaisya - (INP)会社コード
    '           dtbRegMf - (INP)レジマスターデータテーブル 
    '
    '備考     : 
    '*********************************************************************************
    Private Sub Make_EtcTable(ByVal intKaisya As Integer, _
                              ByVal dtbRegMf As DataTable)

        Dim blnResult As Boolean
        Dim strSQL As String = ""
        Dim strTableName As String = ""
        Dim intUpdateCount As Integer = 0
        Dim intExCount As Integer = 0
        Dim dtblTemp As DataTable

        ' Each table is handled on its own in this order, and a table with no rows for the company
        ' is skipped.
        Dim sTables() As String = {"SBUMON", "STANTO", "SSNAME", "SKMF", "SBUNRI"}

        Try
            '***その他名テーブル
            For i As Integer = 0 To sTables.Length - 1
                strSQL = ""
                ' Stamping first fixes which rows the DELETE further down removes: only rows
                ' carrying PGMID 'MT0103' for this company at that moment are deleted.
                strSQL &= "UPDATE " & sTables(i) & " SET PGMID = 'MT0103'"
                strSQL &= " WHERE KAISYA = " & intKaisya.ToString
                intUpdateCount = fncExecuteNonQuery(strSQL)
                ' Zero or negative updated rows means there is nothing to distribute for this
                ' table.
                If intUpdateCount <= 0 Then
                    Continue For
                End If
                ' Refresh forces an immediate repaint, because this loop runs on the UI thread
                ' without yielding.
                lblCircle.ForeColor = Color.Red
                pnlStatus.Refresh()
                dtblTemp = New DataTable
                Select Case sTables(i)      '抽出用SELECT文作成
                    Case "SBUMON"
                        strSQL = fncMakeSQL_SBUMON(intKaisya)       '部門マスター
                    Case "STANTO"
                        strSQL = fncMakeSQL_STANTO(intKaisya)       '担当者マスター
                    Case "SSNAME"
                        strSQL = fncMakeSQL_SSNAME(intKaisya)       'その他名マスター
                    Case "SKMF"
                        strSQL = fncMakeSQL_SKMF(intKaisya)         '工区マスター
                    Case "SBUNRI"
                        strSQL = fncMakeSQL_SBUNRI(intKaisya)       '部門管理マスター
                End Select
                '抽出
                blnResult = gobjTENPO.pfcSQL_DataTable_EXEC(strSQL, dtblTemp)
                ' A failed query or an empty result leaves the stamped rows undeleted, so a later
                ' run stamps and extracts them again.
                If Not blnResult OrElse dtblTemp.Rows.Count <= 0 Then
                    Continue For
                End If
                ' The department conversion runs only when gdtbConvertBumon has rows. Each CD_01
                ' is looked up as the sub code under main code 75 for company gintNowKaisya, and
                ' is replaced by VALUE1 only when the lookup succeeds with a positive value. For
                ' example, CD_01 12 with VALUE1 305 becomes 305; otherwise the code is kept.
                If 0 < gdtbConvertBumon.Rows.Count Then
                    If "SBUMON" = sTables(i) Then
                        For Each dr As DataRow In dtblTemp.Rows
                            With gobjSName.mudtSNAME(0)
                                .mintKAISYA = gintNowKaisya
                                .mintMAIN = 75
                                .mlngSUB = dr("CD_01")
                                If gobjSName.fncその他名_get = True _
                                   AndAlso 0 < gobjSName.mudtSNAME(0).mdecVALUE1 Then
                                    dr("CD_01") = gobjSName.mudtSNAME(0).mdecVALUE1
                                End If
                            End With
                        Next
                    End If
                End If
                ' Hyphens are removed before the blank check, so a short name consisting only of
                ' "-" becomes empty and is then filled with the hyphen-free full name from CHR_07.
                If "SKMF" = sTables(i) Then
                    For Each dr As DataRow In dtblTemp.Rows
                        dr("CHR_02") = Replace(dr.Item("CHR_02").ToString, "-", "")
                        dr("CHR_07") = Replace(dr.Item("CHR_07").ToString, "-", "")
                        '短縮名称がない場合は正式名を補完
                        If Trim(dr.Item("CHR_02").ToString) = "" Then
                            dr("CHR_02") = dr("CHR_07")
                        End If
                    Next
                End If
                ' The source rows are deleted only after AppendAllRegDir reports success, so a
                ' failed distribution keeps them for another attempt.
                blnResult = AppendAllRegDir(intKaisya, dtbRegMf, dtblTemp, 0)
                If blnResult Then
                    strSQL = ""
                    strSQL &= " DELETE FROM " & sTables(i)
                    strSQL &= "   WHERE KAISYA = " & intKaisya.ToString
                    strSQL &= "     AND PGMID = 'MT0103'"
                    If 0 > fncExecuteNonQuery(strSQL) Then
                        Continue For
                    End If
                End If

            Next i

        Catch ex As Exception
            ' An exception ends the whole loop, so the tables after the failing one are not
            ' processed in this run.
            Write_Log("Make_EtcTable", "★Error : " & ex.Message)
        End Try

    End Sub
    '*********************************************************************************
    '機能     : 部門外税処理 外税コード9を部門の消費税区分へ
    '
    '返り     : 
    '
    '機能説明 : 
    '
    '引数     : dtbTemp - (I/O)データテーブル
    '
    '備考     : 
    '*********************************************************************************
    Private Sub CheckTaxCode(ByRef dtbTemp As DataTable)

        Dim strLine As String = ""
        Dim intColumns As Integer

        intColumns = dtbTemp.Columns.Count

        '部門マスター読込み
        gobjBumon.mudtBUMON = New clsBUMON.mclsBUMON.Data(0) {}

        ' Only rows whose NUM_06 equals Byte_SIRTAX.省略 change. NUM_01 is used as the department
        ' code, and when that department is found its URITAX replaces NUM_06; when it is not
        ' found, NUM_06 keeps its value.
        For Each dr As DataRow In dtbTemp.Rows
            ' NUM_06 must be non-null and numeric, because CInt throws otherwise and nothing in
            ' this method catches it.
            If Byte_SIRTAX.省略 = CInt(dr.Item("NUM_06")) Then   '外税コードだったら
                gobjBumon.mudtBUMON(0).mintKAISYA = gintNowKaisya
                gobjBumon.mudtBUMON(0).mintCD = dr.Item("NUM_01")
                If gobjBumon.fnc部門_get = True Then
                    dr.Item("NUM_06") = gobjBumon.mudtBUMON(0).mintURITAX      '消費税区分
                End If
            End If
        Next 'dr

    End Sub
    '*********************************************************************************
    '機能     : PSEND作成
    '
    '返り     : 
    '
    '機能説明 : 
    '
    '引数     :
    '
    '備考     : 
    '*********************************************************************************
    Private Function fncMake_PSEND(ByVal row As DataRow, ByVal dtbRegMf As DataTable) As Boolean

        Dim intKaisya As Integer
        Dim intTenpo As Integer
        Dim strSQL As String = ""
        Dim blnResult As Boolean = True
        Dim intUpdateCount As Integer = 0
        Dim dtblTemp As DataTable

        Dim blnPattern As Boolean

        Dim sTables() As String = {"SPOSPARA", "STNDER", "SPRISET", "SAD", "SPKEY", "SFSCKEY"}

        ' Both company and store come from row and must convert to Integer before the Try block is
        ' reached.
        intKaisya = CInt(row("KAISYA"))
        intTenpo = CInt(row("TENPO"))

        blnPattern = False
        Try
            '***PSENDテーブル作成
            For i As Integer = 0 To sTables.Length - 1
                strSQL = ""
                strSQL &= " SELECT "
                strSQL &= "       1"
                strSQL &= " FROM  TAB "
                strSQL &= " WHERE TNAME = '" & sTables(i) & "'"
                ' A table not listed in the TAB catalog view is skipped, so the list may name
                ' tables that a given database lacks.
                If fncExecuteRead(strSQL) < 1 Then
                    Continue For
                End If
                strSQL = ""
                ' Rows are stamped per company and store, so the later DELETE removes only this
                ' store's stamped rows.
                strSQL &= "UPDATE " & sTables(i) & " SET PGMID = 'MT0103'"
                strSQL &= "  WHERE KAISYA = " & intKaisya.ToString
                strSQL &= "  AND TENPO = " & intTenpo.ToString
                intUpdateCount = fncExecuteNonQuery(strSQL)
                If intUpdateCount <= 0 Then
                    Continue For
                End If
                lblCircle.ForeColor = Color.Red
                pnlStatus.Refresh()
                dtblTemp = New DataTable

                ' Only SFSCKEY builds its own SELECT here; the other cases only set blnPattern and
                ' leave strSQL as it stands.
                Select Case sTables(i)      '抽出用SELECT文作成
                    Case "SPOSPARA"     'ポス設定マスター
                        blnPattern = False
                    Case "STNDER"       '定義マスター
                        blnPattern = False
                    Case "SPRISET"      '標準価格設定マスター 
                        blnPattern = False
                    Case "SAD"          '担当者作成権限マスター
                        blnPattern = False
                    Case "SPKEY"        'メンドコード決済連動制御マスター
                        ' When blnPattern is True, the PSEND header count is taken from RECCNT of
                        ' the first row rather than from the row count.
                        blnPattern = True
                    Case "SFSCKEY"      'メンドコード決済連動設定マスター
                        strSQL = fncMakeSQL_SFSCKEY(intKaisya, intTenpo)
                        blnPattern = True
                End Select
                '抽出
                blnResult = gobjTENPO.pfcSQL_DataTable_EXEC(strSQL, dtblTemp)
                If Not blnResult OrElse dtblTemp.Rows.Count <= 0 Then
                    Continue For
                End If
                blnResult = AppendAllRegDirPSEND(intKaisya, dtbRegMf, dtblTemp, blnPattern, intTenpo)
                If blnResult Then
                    strSQL = ""
                    strSQL &= " DELETE FROM " & sTables(i)
                    strSQL &= "   WHERE KAISYA = " & intKaisya.ToString
                    strSQL &= "   AND TENPO = " & intTenpo.ToString
                    strSQL &= "   AND PGMID = 'MT0103'"
                    ' A failed DELETE makes the result False, but the loop still moves on to the
                    ' next table.
                    If 0 > fncExecuteNonQuery(strSQL) Then
                        blnResult = False
                    End If
                End If
            Next 'i

        Catch ex As Exception
            Write_Log("fncMake_PSEND", "★Error : " & ex.Message)
            Return False
        End Try
        ' blnResult is overwritten for each table that reaches extraction, so the returned value
        ' reflects the last such table. For example, a failure on SPRISET followed by success on
        ' SAD returns True. An exception returns False.
        Return blnResult
    End Function
    '*********************************************************************************
    '機能     : 全レジディレクトリへPSEND追記書込み
    '
    '返り     : True=正常終了 False=異常終了
    '
    '機能説明 : 
    '
    '引数     : intKaisya - (INP)会社コード
    '           dtbRegMf - (INP)レジマスターデータテーブル
    '           dtbTemp - (INP)書込みデータテーブル
    '           blnPattern - (INP)パターン別
    '           intTenpo - (INP)店舗コード
    '
    '備考     : 
    '*********************************************************************************
    Private Function AppendAllRegDirPSEND(ByVal intKaisya As Integer, _
                                          ByVal dtbRegMf As DataTable, _
                                          ByVal dtbTemp As DataTable, _
                                          ByVal blnPattern As Boolean, _
                                          Optional ByVal intTenpo As Integer = 0) As Boolean

        Dim strFileName As String = ""
        Dim strPath As String = ""
        ' Collects the files whose first append failed, for the single retry pass further down.
        Dim listDir As List(Of String) = New List(Of String)    '追記失敗ディレクトリを追加
        Dim blnResult As Boolean = True
        Dim bln追加対象 As Boolean

        For Each dr As DataRow In dtbRegMf.Rows
            ' A register qualifies only when OPEN_SW and SEND_SW are both 0 and TANMATU equals
            ' MATE, ignoring case and surrounding spaces. And evaluates all three parts, so a null
            ' switch throws here even for other terminal types.
            bln追加対象 = CInt(dr("OPEN_SW")) = 0 And CInt(dr("SEND_SW")) = 0 And dr("TANMATU").ToString.Trim.ToUpper = "MATE"

            '挿入処理
            If bln追加対象 And CInt(dr("KAISYA")) = intKaisya And CInt(dr("TENPO")) = intTenpo Then
                ' The file name is joined directly onto this path, so the separator must come from
                ' GetRegDir or from C_FILE_PSEND.
                strPath = GetRegDir(dr, mudtXmlIni.XmlFtpRoot)
                'ディレクトリ無ければ作成
                If Not System.IO.Directory.Exists(strPath) Then
                    System.IO.Directory.CreateDirectory(strPath)
                End If

                strFileName = strPath & C_FILE_PSEND
                If Not AppendCSVPSEND(strFileName, dtbTemp, blnPattern) Then
                    listDir.Add(strFileName)
                End If
            End If

        Next dr  'dtbRegMf.rows

        '追記失敗分処理
        System.Threading.Thread.Sleep(1000)
        ' Each failed file gets exactly one retry after a one-second pause, and the pause occurs
        ' even when nothing failed. Any retry failure makes the result False, while files that
        ' succeeded keep their data.
        For Each strRetryFile As String In listDir
            If Not AppendCSVPSEND(strRetryFile, dtbTemp, blnPattern) Then
                blnResult = False
            End If
        Next

        Return blnResult
    End Function
    ''' <summary>
    ''' The table must have at least one row and KUBN and PATTERN columns, because Rows(0) is read
    ''' unconditionally; an empty table throws and returns False. RECCNT is needed when blnPattern
    ''' is True or when PATTERN changes.
    ''' </summary>
    Private Function AppendCSVPSEND(ByVal strFileName As String, ByVal dtbTemp As DataTable, ByVal blnPattern As Boolean) As Boolean

        Dim intSeqCount As Integer = 0
        Dim intColumns As Integer = dtbTemp.Columns.Count
        Dim intRowPattern As Integer
        Dim intPattern As Integer
        Dim intCount As Integer
        ' The header line has nine fields: type 0, sequence, KUBN, date and time twice, count, and
        ' pattern.
        Dim strPsendArray(8) As String    'Pヘッダ行
        Dim str9ArrayPSEND(4) As String     '9行
        ' The array is sized to the source column count; positions 0 and 1 are filled with the
        ' record type and the sequence instead of source values.
        Dim strPsendDataArray(intColumns - 1) As String   'Pデータ行
        Dim strKubn As String = ""
        Dim strChikuDate As String = ""
        Dim strChikuTime As String = ""

        Try
            Dim objFS As System.IO.Stream = _
                System.IO.File.Open(strFileName, _
                                    IO.FileMode.Append, _
                                    IO.FileAccess.Write, _
                                    IO.FileShare.None)
            Using objSW As New System.IO.StreamWriter(objFS, System.Text.Encoding.Default)
                objSW.AutoFlush = True

                '先頭データ行より取得
                strKubn = dtbTemp.Rows(0).Item("KUBN").ToString
                ' Date is written as yyyyMMdd and time as HHmmss; both are refreshed whenever a
                ' new block begins.
                strChikuDate = Format(Date.Today, "yyyyMMdd")
                strChikuTime = Format(Date.Now, "HHmmss")
                If blnPattern Then      'パターン別
                    intCount = dtbTemp.Rows(0).Item("RECCNT")           'データ件数
                Else
                    intCount = dtbTemp.Rows.Count     'データ件数
                End If

                'Pヘッダ行作成
                strPsendArray(0) = "0"
                strPsendArray(1) = intSeqCount.ToString
                strPsendArray(2) = strKubn
                strPsendArray(3) = strChikuDate
                strPsendArray(4) = strChikuTime
                strPsendArray(5) = strChikuDate
                strPsendArray(6) = strChikuTime
                strPsendArray(7) = intCount.ToString
                ' Format "00000#" pads to six digits, so pattern 12 becomes 000012. PATTERN must
                ' convert to Integer.
                strPsendArray(8) = CInt(dtbTemp.Rows(0).Item("PATTERN")).ToString("00000#")
                objSW.WriteLine(String.Join(",", strPsendArray))

                '1行目データ行のパターンをセット
                intPattern = dtbTemp.Rows(0).Item("PATTERN")
                For Each MyDataRow As DataRow In dtbTemp.Rows
                    intRowPattern = MyDataRow.Item("PATTERN")
                    ' A pattern change closes the current block. For example, patterns 1, 1, 2
                    ' give header seq 0, data 1, data 2, trailer 3, then header seq 0, data 1, and
                    ' the final trailer 2.
                    If intPattern <> intRowPattern Then
                        intSeqCount += 1        'シーケンシャル番号
                        '9行書き込み
                        str9ArrayPSEND(0) = "9"
                        str9ArrayPSEND(1) = intSeqCount.ToString
                        str9ArrayPSEND(2) = strKubn
                        str9ArrayPSEND(3) = strChikuDate
                        str9ArrayPSEND(4) = strChikuTime
                        objSW.WriteLine(String.Join(",", str9ArrayPSEND))

                        ' The sequence restarts at 0 for the new header, so each block numbers its
                        ' data lines from 1.
                        intSeqCount = 0
                        strChikuDate = Format(Date.Today, "yyyyMMdd")
                        strChikuTime = Format(Date.Now, "HHmmss")

                        'Pヘッダ行作成
                        strPsendArray(0) = "0"
                        strPsendArray(1) = intSeqCount.ToString
                        strPsendArray(2) = strKubn
                        strPsendArray(3) = strChikuDate
                        strPsendArray(4) = strChikuTime
                        strPsendArray(5) = strChikuDate
                        strPsendArray(6) = strChikuTime
                        ' A header after a pattern change always takes its count from RECCNT,
                        ' whatever blnPattern is.
                        strPsendArray(7) = MyDataRow("RECCNT").ToString
                        strPsendArray(8) = intRowPattern.ToString("00000#")
                        objSW.WriteLine(String.Join(",", strPsendArray))

                    End If

                    strPsendDataArray(0) = "1"   'データ行の場合
                    intSeqCount += 1
                    strPsendDataArray(1) = intSeqCount.ToString

                    ' Source columns 0 and 1 are not written, because their places carry the type
                    ' 1 and the running sequence.
                    For j As Integer = 2 To (intColumns - 1)
                        strPsendDataArray(j) = MyDataRow(j).ToString
                    Next j
                    objSW.WriteLine(String.Join(",", strPsendDataArray))
                    strPsendDataArray = New String(intColumns - 1) {}

                    intPattern = intRowPattern
                Next

                '終端データ行
                intSeqCount += 1        'シーケンシャル番号
                '9行
                str9ArrayPSEND(0) = "9"
                ' The closing trailer's sequence is one past the last data line of the final
                ' block.
                str9ArrayPSEND(1) = intSeqCount.ToString
                str9ArrayPSEND(2) = strKubn
                str9ArrayPSEND(3) = strChikuDate
                str9ArrayPSEND(4) = strChikuTime
                objSW.WriteLine(String.Join(",", str9ArrayPSEND))

            End Using
            Write_Log("AppendCSVPSEND", "○Append Success " & strFileName)

        Catch ex As Exception
            Write_Log("AppendCSVPSEND", "■Append Failure " & strFileName & "  " & ex.Message)
            Return False
        End Try

        Return True
    End Function

    '*********************************************************************************
    '機能     : HTALL→新フォーマットdat変換処理
    '
    '返り     :
    '
    '機能説明 : 
    '
    '引数     : 
    '           
    '
    '備考     : 
    '*********************************************************************************
    Private Sub Syori_HTdat(ByVal strSocFile As String)
        Dim strHT親子 As String = ""    'Htall.datの所在 '

        Dim strErrMsg As String = ""
        Dim strNewDat As String      '新フォーマットファイルパス
        Dim intHT件数 As Integer

        ' AppendHTall's result is used only as a gate: a negative value stops processing.
        intHT件数 = AppendHTall(strSocFile)

        strNewDat = Application.StartupPath & "\Handy\HtALL.dat"
        ' When the converted file is missing or AppendHTall failed, nothing is initialised and no
        ' result is shown.
        If Not My.Computer.FileSystem.FileExists(strNewDat) Or intHT件数 < 0 Then
            Exit Sub
        End If

        ' Counters and work tables must be reset before fncToDBfromHT, which accumulates into
        ' them.
        subInitBefore()
        ' Stores today's date as an eight-digit integer in yyyyMMdd form.
        gintPC処理日 = CInt(Format(Today, "yyyyMMdd"))
        Write_Log("Syori_HTdat", "送信処理 開始　処理日=" & gintPC処理日.ToString)

        '新フォーマットdat(HtAll.dat)を本部DBへ送信
        strErrMsg = fncToDBfromHT(strNewDat)
        ' The error branch skips subReMakeToNewFormat, while subDispResult below runs on both
        ' branches to restore the cursor and show the counts.
        If strErrMsg <> "" Then      '開始年月繰上げ不要の為、データテーブル反映せず
            Write_Log("Syori_HTdat", "■ " & strErrMsg)
        Else
            Call subReMakeToNewFormat(False, strNewDat)
        End If

        '結果表示
        subDispResult()

    End Sub
    '*********************************************************************************
    '機能     : 送信処理前初期化
    '
    '返り     : なし
    '
    '機能説明 : 画面表示項目、ワーク変数の初期化他
    '
    '引数     : なし
    '
    '備考     : 
    '*********************************************************************************
    Private Sub subInitBefore()

        lbl対象件数.Text = ""
        lbl正常件数.Text = ""
        lbl内容不正件数.Text = ""
        lbl書込失敗件数.Text = ""
        ' The blue in-progress message stays until subDispResult replaces it.
        lblResultMsg.Text = "データを本部データベースへ送信中 ・・・"
        lblResultMsg.ForeColor = System.Drawing.Color.Blue
        lblResultMsg.Refresh()
        Me.Cursor = Cursors.WaitCursor

        ' These counters are read later by fncToDBfromHT, subCheckInsert and subDispResult.
        mlngRecCount = 0
        mint対象件数 = 0
        mint正常件数 = 0
        mint内容不正件数 = 0
        mint仕入Count = 0
        mint返品Count = 0
        mint棚卸行番号 = 0
        mint移動出行番号 = 0
        gint書込失敗件数 = 0

        ProgressBar1.Value = 0

        ' Clearing the work tables keeps slips from a previous run from being inserted again.
        subClearT()         'Tテーブルの初期化
        subClear仕入()      '仕入伝票ワークテーブルの初期化
        subClear仕入Mate2() '仕入伝票ワークテーブルMate2用の初期化
        subClear返品()      '返品伝票ワークテーブルの初期化
        subClear棚卸()      '棚卸伝票ワークテーブルの初期化
        subClear移動()      '移動伝票ワークテーブルの初期化
        subClear廃棄()      '廃棄伝票ワークテーブルの初期化

        'テーブル取得
        subMF_Index_Get_その他名(gdtbCOLOR, 8, Nothing)
        subMF_Index_Get_Tenpo(Nothing)

    End Sub


    '*********************************************************************************
    '機能     : 結果表示
    '
    '返り     : 
    '
    '機能説明 : 
    '
    '引数     : 
    '
    '備考     : 
    '*********************************************************************************
    Private Sub subDispResult()

        Dim strMsg1 As String = ""
        Dim strMsg2 As String = "正常"
        Dim strMsgLog As String = ""

        lbl対象件数.Text = mint対象件数.ToString
        lbl内容不正件数.Text = mint内容不正件数.ToString
        lbl書込失敗件数.Text = gint書込失敗件数.ToString
        ' Restores the cursor that subInitBefore set to WaitCursor.
        Me.Cursor = Cursors.Default
        ' Invalid-content and write-failure messages can both appear, separated by a blank line.
        ' The success text replaces them only when both counts are zero.
        If 0 < mint内容不正件数 Then
            strMsg1 = "不正なデータがありました。\Handy\HtErr.datで確認して下さい。" & vbCrLf
            lblResultMsg.ForeColor = System.Drawing.Color.Red
        End If
        If 0 < gint書込失敗件数 Then
            strMsg1 = strMsg1 & vbCrLf & "データの送信に失敗したものがあります。 "
            lblResultMsg.ForeColor = System.Drawing.Color.Red
        End If
        If 0 = mint内容不正件数 And 0 = gint書込失敗件数 Then
            strMsg1 = "本部データベースへの送信を正常に終了しました。"
            lblResultMsg.ForeColor = System.Drawing.Color.Green
        End If
        Write_Log("DispResult", "送信処理 終了" & "    対象件数=" & mint対象件数.ToString & "    不正件数=" & mint内容不正件数.ToString _
                  & "    書込失敗件数=" & gint書込失敗件数.ToString)

        lblResultMsg.Text = strMsg1
        lblResultMsg.Refresh()

    End Sub
    '*********************************************************************************
    '機能     : HTステーキドットデータを本部DBへデータ移送
    '
    '返り     : エラーメッセージ（正常時は空文字）
    '
    '機能説明 : 関係するテーブルの各データ1行分が、配列(合計)単位となるよう調整する
    '　　　　　　　　  HTステーキドットデータをDBへ移送し、テーブルへ展開する
    '*********************************************************************************
    Private Function fncToDBfromHT(ByVal strFileName As String) As String

        Dim strHtData() As String = New String(13) {}
        Dim intLenEnd As Integer
        Dim intRet As Integer
        Dim lngRecNum As Long
        Dim strRecBuf As String
        Dim strErrMsg As String = ""

        ' Each record is gintDataKeta + 3 characters long.
        intLenEnd = gintDataKeta + 3
        strErrMsg = ""

        gintFileNum = FreeFile()
        ' Random mode with record length intLenEnd makes each FileGet read one fixed-length
        ' record. The file is opened ReadWrite, and fncReWriteFlg_B_E is given the record number.
        FileOpen(gintFileNum, strFileName, OpenMode.Random, OpenAccess.ReadWrite, , intLenEnd)

        ' Integer division drops a trailing partial record. For example, length 50 and 1030 bytes
        ' give 20 records, and the last 30 bytes are never read.
        mlngRecCount = LOF(gintFileNum) \ intLenEnd

        ProgressBar1.Maximum = mlngRecCount + 1
        ProgressBar1.Visible = True

        For lngRecNum = 1 To mlngRecCount Step 1     ' １ レコード読み込み 

            ' Pre-filling with spaces gives the buffer the fixed length that FileGet reads when
            ' StringIsFixedLength is True.
            strRecBuf = Space(intLenEnd)
            FileGet(gintFileNum, strRecBuf, lngRecNum, True)
            glngNowRecNum = lngRecNum

            Select Case strRecBuf.Substring(0, 1)        'フラグ（1単語目）
                ' Only A and B records are counted, converted into the 14-field array, checked,
                ' written and then flag-rewritten.
                Case "A", "B"
                    mint対象件数 += 1
                    subToArrayHtFormat(strRecBuf, strHtData)
                    subCheckDbInsert(strHtData)
                    intRet = fncSet_WriteData(strHtData)
                    ' A nonzero return stops the loop, and the non-empty message makes Syori_HTdat
                    ' skip subReMakeToNewFormat.
                    If 0 <> fncReWriteFlg_B_E(lngRecNum, fncMake1Line(strHtData), intRet) Then
                        strErrMsg = "ﾌﾗｸﾞ桁の更新失敗、処理を中止します。"
                        Write_Log("ToDBfromHT", strErrMsg & " Ret=" & intRet.ToString)
                        Exit For
                    End If
                ' C and E records are skipped without being counted.
                Case "C", "E"
                ' Any other leading character, a blank record included, is counted as a target,
                ' stops the loop and returns the error text.
                Case Else
                    mint対象件数 += 1
                    strErrMsg = "不正な受信データです、処理を中止します。"
                    Write_Log("ToDBfromHT", strErrMsg & " Line=" & strRecBuf)
                    Exit For
            End Select
            ' The bar moves only on every tenth record, so the last partial group is not shown.
            If lngRecNum Mod 10 = 0 Then    '10ﾚｺｰﾄﾞ毎に進捗状況表示更新（速度満足の為）
                ProgressBar1.Value = lngRecNum
                ProgressBar1.Refresh()  'プログレスバー更新
            End If
        Next    '１ レコード読み込み 

        ' subCheckInsert runs even after an abort, so slips accumulated before the stopping record
        ' are still inserted.
        subCheckInsert()

        FileClose(gintFileNum)        '送信バッチファイルClose

        Return strErrMsg

    End Function
    '*********************************************************************************
    '機能     : １伝票登録分チェック・伝票登録処理
    '
    '返り     : なし
    '
    '機能説明 : １伝票登録分チェック・伝票登録処理
    '
    '引数     : なし
    '
    '備考     : 
    '*********************************************************************************
    Private Sub subCheckInsert()

        Dim blnRet As Boolean
        Dim strMsg1 As String = ""

        ' Each pending slip type is inserted once and its counter is zeroed. Purchase and return
        ' use the Mate1 routine only when gintIniMATE is 1; any other value uses the Mate2
        ' routine.
        If 0 < mint仕入Count Then
            If gintIniMATE = 1 Then 'Mate1
                blnRet = fnc仕入_1伝票_Insert()
            Else 'Mate2
                blnRet = fnc仕入Mate2_1伝票_Insert()
            End If
            mint仕入Count = 0
        End If
        If 0 < mint返品Count Then
            If gintIniMATE = 1 Then 'Mate1
                blnRet = fnc返品_1伝票_Insert()
            Else 'Mate2
                blnRet = fnc返品Mate2_1伝票_Insert()
            End If
            mint返品Count = 0
        End If
        If 0 < mint棚卸行番号 Then
            blnRet = fnc棚卸_1伝票_Insert()
            mint棚卸行番号 = 0
        End If
        If 0 < mint移動出行番号 Then
            blnRet = fnc移動_1伝票_Insert()
            mint移動出行番号 = 0
        End If
        If 0 < mint廃棄行番号 Then
            blnRet = fnc廃棄_1伝票_Insert()
            mint廃棄行番号 = 0
        End If
    End Sub

End Class
