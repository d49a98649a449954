' Polls each register's incoming FTP folder for POS sales CSVs and journal text files, loads them,
' and records each outcome in the register master. Syori_Pos reads REGMF. For every register with
' OPEN_SW 0 and terminal MATE it calls Syori_PosUriage and then Check_SendCompete. Syori_PosUriage
' passes each file to Syori_Janal, which appends journal lines through AppendJanal into per-store
' log files, and sends sales CSVs to ToUritzFromPos, then to the BackUP or ErrData folder.
' AppendJanal depends on MakeIndex filling the shared array mlngKey, sorted, for the current
' target file before it checks any line against it. Every result ends in UpdateRegMaster, which
' flags only the REGMF columns of one mode before saving.
Option Strict Off
Option Explicit On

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
Imports clsSYOHN_H
Imports clsSIIRE
Imports clsSETMF
Imports clsTAXMF
Imports clsSYSTM
Imports clsHINBAN
Imports clsSNAME
Imports clsKMF
Imports clsMAKER
Imports cls共通処理
Imports System.IO
Imports System.Text
Imports System.Threading

Partial Public Class frmMT0103B
    Inherits System.Windows.Forms.Form

#Region "売上関係"
#Region "HT売上関係"

    ''' <summary>
    ''' Handles one HT receive folder: only the first file matching strFileType is processed per
    ''' call, so further matches wait for later calls.
    ''' </summary>
    Private Sub Syori_RcvFile(ByVal strDir As String, ByVal strFileType As String)
        Dim intFind As Integer
        Dim iFiles As Collections.ObjectModel.ReadOnlyCollection(Of String)
        Dim Splits() As String

        ' The text after the last dot of the folder path becomes the store label; a path with no
        ' dot shows the whole path.
        Splits = strDir.Split(".")
        iFiles = My.Computer.FileSystem.GetFiles( _
            strDir, FileIO.SearchOption.SearchTopLevelOnly, _
            strFileType)

        With Me
            .lblCircle.ForeColor = Color.Red
            .lblAccess1.Text = "ＩＰ"
            .lblTenpo.Text = Splits(Splits.Length - 1)
            .pnlStatus.Refresh()
        End With

        If 0 < iFiles.Count Then
            ' The pattern is upper-cased before matching, so a lower-case pattern such as
            ' "*ht.dat" takes the same branch; unknown patterns do nothing.
            Select Case strFileType.ToUpper
                Case "*URISEND.DAT", "*URI.DAT"
                    Syori_UriageHT(iFiles.Item(0))
                Case "*HT.DAT"
                    ' When gintIniMATE is 2, the colour, size and season tables are refreshed
                    ' before the HT data is read.
                    If gintIniMATE = 2 Then
                        intFind = 8
                        subMF_Index_Get_その他名(gdtbCOLOR, intFind)
                        intFind = 6
                        subMF_Index_Get_その他名(gdtbSIZE, intFind)
                        intFind = 3
                        subMF_Index_Get_その他名(gdtb季節, intFind)
                    End If
                    Syori_HTdat(iFiles.Item(0))
                Case Else

            End Select
        End If


    End Sub

#End Region

#Region "POS売上関係"
#Region "ジャーナル処理"
    ''' <summary>
    ''' ジャーナル処理
    ''' </summary>
    ''' <param name="strFileFullName"></param>
    ''' <param name="row"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Syori_Janal(ByVal strFileFullName As String, ByVal row As DataRow) As Boolean
        ' Returns True whenever the file is recognised as a journal, even if the append fails, and
        ' False for other names or on an exception; Syori_PosUriage ignores the result. IndexOf
        ' must be greater than 0, so the suffix needs at least one character in front of it.
        Dim strJanalFileName As String
        Dim strFindFileName As String
        Dim blnFind As Boolean
        Dim fi As FileInfo

        Try
            strFindFileName = ""
            blnFind = False
            fi = My.Computer.FileSystem.GetFileInfo(strFileFullName)
            strJanalFileName = fi.Name.ToUpper
            ' A file already carrying the -REN- name is processed as is. A fresh "X-JANAL.TXT" is
            ' first renamed to "X-REN-JANAL.TXT" and is processed only if fncReName reports
            ' success.
            If 0 < strJanalFileName.IndexOf("-REN-JANAL.TXT") Then
                strFindFileName = strJanalFileName
                blnFind = True
            End If
            If blnFind = False AndAlso 0 < strJanalFileName.IndexOf("-JANAL.TXT") Then
                strFindFileName = strJanalFileName.Replace("-JANAL.TXT", "-REN-JANAL.TXT")
                blnFind = fncReName(strFileFullName, strFindFileName)
            End If
            If blnFind Then
                lblUriResult.Text = "Find File = " & strFindFileName
                lblUriResult.Refresh()
                lblCircle.ForeColor = Color.Red
                pnlStatus.Refresh()
                ' On success the renamed source is deleted and EOD is recorded with status 0. On
                ' failure the file moves to ErrData with status 1. In both cases the count is 1,
                ' not the number of lines.
                If AppendJanal(fi.DirectoryName & "\" & strFindFileName, gstrDirJanal, row.Item("KAISYA").ToString()) Then
                    File.Delete(fi.DirectoryName & "\" & strFindFileName)
                    UpdateRegMaster("EOD", row, 0, 1)
                Else
                    Call subToErrDir(row, strFindFileName)
                    UpdateRegMaster("EOD", row, 1, 1)
                End If
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Write_Log("Syori_Janal", "★Error : " & ex.Message & "  " & "File=" & strFileFullName)
            Return False
        End Try

    End Function
#End Region

#Region "ジャーナルファイルをログディレクトリに追加する"
    ''' <summary>
    ''' ジャーナルファイルにHEADを追加してログディレクトリに移動
    ''' </summary>
    ''' <param name="strSocFile"></param>
    ''' <param name="strDirJanal"></param>
    ''' <param name="strKaisya"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function AppendJanal(ByVal strSocFile As String, ByVal strDirJanal As String _
                                                            , ByVal strKaisya As String) As Boolean
        '--- 2011/02/25 Append処理の効率と、定時接続中でのジャーナルファイル参照時に不整合に
        '--- よるエラーを防ぐため、全面的に変更↑
        Dim strData As String = ""
        ' Each source line picks its own target log file from fixed positions, so consecutive
        ' lines for the same register share one open writer. Target logs are kept read-only
        ' between runs: MakeIndex clears the flag, and the flag is set again whenever a writer is
        ' closed.
        Dim strFileName As String = ""
        Dim strTime As String = ""
        Dim strPreFile As String = ""               '一つ前のファイル名
        Dim sw As StreamWriter = Nothing
        Dim blnRtn As Boolean = False
        Dim intFileCount As Integer = 0
        Dim myFileStream As System.IO.FileStream = Nothing

        ' A trailing backslash is ensured so the file name can be concatenated directly.
        If strDirJanal.Chars(strDirJanal.Length - 1) <> "\"c Then
            strDirJanal &= "\"
        End If

        Try

#Region "ジャーナルログを読み込む"
            'ジャーナルログを読み込む
            Using myStreamReader As New StreamReader(strSocFile, Encoding.Default)

                Do While myStreamReader.EndOfStream = False
                    strData = myStreamReader.ReadLine   '1行読み込む
                    ' Target name = chars 0-5, "-K", company, "T", chars 8-12, "R", chars 13-15,
                    ' ".JNL". For example, with company 1, store "00012" and register "003" the
                    ' name ends "-K1T00012R003.JNL". A line shorter than 16 characters throws here
                    ' and fails the whole file.
                    strFileName = strDirJanal & strData.Substring(0, 6) & "-K" & strKaisya & "T" & strData.Substring(8, 5) & "R" & strData.Substring(13, 3) & ".JNL"

                    ' A change of target closes the previous writer and marks that file read-only
                    ' before MakeIndex loads the keys of the new one.
                    If strPreFile <> strFileName Then       '一つ前と違うファイルの場合
                        If sw IsNot Nothing Then        'すでに出力していた場合
                            sw.Close()
                            sw = Nothing
                            If myFileStream IsNot Nothing Then
                                myFileStream.Close()
                                myFileStream = Nothing
                            End If
                            '追加すべきファイルを変更
                            '読み込み専用ファイルにする
                            File.SetAttributes(strPreFile, File.GetAttributes(strPreFile) Or FileAttributes.ReadOnly)
                        End If

                        ' A non-zero result stops the source file, which is reported as failed.
                        If 0 <> MakeIndex(strFileName) Then
                            '排他中等々で開くことが出来ない場合
                            Return False
                        End If
                        ' Append mode with FileShare.Read lets other readers open the log while
                        ' lines are being added.
                        myFileStream = New FileStream(strFileName, FileMode.Append, FileAccess.Write, FileShare.Read)
                        sw = New StreamWriter(myFileStream, Encoding.UTF8)
                        sw.NewLine = vbCrLf     '1行 = 75バイト + CR LF（C_RecSize_JANAL）

                    End If
                    strPreFile = strFileName
                    ' The duplicate key is chars 6-7 followed by chars 16-26 of the raw line: 13
                    ' digits, converted to Long.
                    strTime = strData.Substring(6, 2) & strData.Substring(16, 11)
                    ' BinarySearch returns a non-negative index only when the key exists; this
                    ' relies on MakeIndex having sorted mlngKey. Only keys that were already in
                    ' the target before this call are in the array, so lines written earlier in
                    ' the same call are not checked against.
                    If 0 <= Array.BinarySearch(Of Long)(mlngKey, CType(strTime, Long)) Then
                        '追加すべきデータが既にログに存在していた場合は追加しない
                    Else
                        sw.WriteLine(AddTab(strData))
                        ' intFileCount counts only the lines actually written, so it is the count
                        ' shown in the success log.
                        intFileCount = intFileCount + 1
                    End If

                Loop

            End Using
#End Region
            ' Reached only when every line was read. Any exception, such as a short line, logs a
            ' failure and returns False, and the lines already appended stay in the target.
            blnRtn = True
            Write_Log("AppendJanal", "○Append Success " & strSocFile & " 件数 = " & intFileCount.ToString)

        Catch ex As Exception
            Write_Log("AppendJanal", "■Append Failure " & strSocFile & "  " & ex.Message)

        Finally
            ' Closes the last writer and restores read-only on the last target; if no line was
            ' ever written, nothing is touched.
            If sw IsNot Nothing Then
                sw.Close()
                sw = Nothing
                If myFileStream IsNot Nothing Then
                    myFileStream.Close()
                    myFileStream = Nothing
                End If
                '読み込み専用ファイルにする
                File.SetAttributes(strFileName, File.GetAttributes(strFileName) Or FileAttributes.ReadOnly)
            End If
        End Try
        Return blnRtn
    End Function

    ''' <summary>
    ''' 既にジャーナルバックアップフォルダに存在しているデータのインデックスを作成
    ''' </summary>
    ''' <param name="strFileName">作成するファイル名</param>
    ''' <returns>0:正常　それ以外：異常終了</returns>
    ''' <remarks></remarks>
    Private Function MakeIndex(ByVal strFileName As String) As Integer
        ' Returns 0 when the file is absent or was indexed, and -2 when reading failed; a non-zero
        ' result makes AppendJanal stop the whole source file.
        Dim strDataIn As String
        Dim intCount As Integer = 0
        Dim intRtn As Integer = 0
        Dim intMax As Integer

        Dim lngFileSize As Long

        Dim strAddTime As String = ""
        '2011/02/25 Appendの高速化のため、↓追加
        'ファイルのサイズから最大数を求めてから処理

        If Not File.Exists(strFileName) Then
            ' An empty array means BinarySearch never finds a match, so every line is written to a
            ' new log.
            ReDim mlngKey(-1)
            Return 0
        End If
        '読み込み専用を解除
        File.SetAttributes(strFileName, File.GetAttributes(strFileName) And Not FileAttributes.ReadOnly)
        lngFileSize = My.Computer.FileSystem.GetFileInfo(strFileName).Length
        ' The slot count is the file size integer-divided by C_RecSize_JANAL, so a file of exactly
        ' three records gets three slots. More lines than slots throws and returns -2, and unused
        ' slots keep 0.
        intMax = lngFileSize \ C_RecSize_JANAL
        ReDim mlngKey(0 To intMax - 1)
        Try

            'ジャーナルログを読み込む
            Using myFileStream As New FileStream(strFileName, FileMode.Open, FileAccess.Read, FileShare.Read)
                Using myStreamReader As New StreamReader(myFileStream, Encoding.UTF8)

                    '2011/02/25 Append処理の効率と、定時接続中でのジャーナルファイル参照時に不整合に
                    '              よるエラーを防ぐため、全面的に変更↓

                    Do While myStreamReader.EndOfStream = False
                        strDataIn = myStreamReader.ReadLine   '1行読み込む
                        ' In a stored line, positions 6-7, 19-26 and 28-30 hold raw chars 6-7,
                        ' 16-23 and 24-26, because AddTab inserted tabs at 8, 14, 18 and 27. The
                        ' key therefore equals the one AppendJanal builds from the raw line.
                        strAddTime = strDataIn.Substring(6, 2) & strDataIn.Substring(19, 8) & strDataIn.Substring(28, 3)
                        mlngKey(intCount) = CType(strAddTime, Long)
                        intCount = intCount + 1
                    Loop
                End Using
            End Using


            ' Sorting is required for the BinarySearch in AppendJanal.
            Array.Sort(Of Long)(mlngKey)
        Catch ex As Exception
            intRtn = -2
            Write_Log("MakeIndex", "■MakeIndex Failure " & strFileName & "  " & ex.Message)
        End Try

        Return intRtn
    End Function
#End Region

#Region "ジャーナルファイルにTABを追加する"
    ''' <summary>
    ''' ジャーナルファイルにTABを追加
    ''' </summary>
    ''' <param name="strSoc"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function AddTab(ByVal strSoc As String) As String
        ' Raw fields at chars 0-7, 8-12, 13-15, 16-23, 24-26, 27-28 and the rest are joined with
        ' six tabs. The input must be at least 29 characters, otherwise Substring throws. The
        ' result is then fitted to 75 Shift_JIS bytes, so a 40-character ASCII line becomes 46
        ' characters padded with spaces.
        Dim strRtnData As String
        Dim strData(12) As String

        strData(0) = strSoc.Substring(0, 8)
        strData(1) = ControlChars.Tab
        strData(2) = strSoc.Substring(8, 5)

        strData(3) = ControlChars.Tab
        strData(4) = strSoc.Substring(13, 3)
        strData(5) = ControlChars.Tab
        strData(6) = strSoc.Substring(16, 8)

        strData(7) = ControlChars.Tab
        strData(8) = strSoc.Substring(24, 3)

        strData(9) = ControlChars.Tab
        strData(10) = strSoc.Substring(27, 2)

        strData(11) = ControlChars.Tab
        strData(12) = strSoc.Substring(29, strSoc.Length - 29)

        strRtnData = String.Concat(strData)

        Return GetFixedByteSize(strRtnData, 75)

    End Function
#End Region

#Region "指定長さになるようにバイトサイズを変換し、指定長に足りない場合にスペースを追加する"
    ''' <summary>
    ''' 指定長さになるようにバイトサイズを変換し、指定長に足りない場合にスペースを追加する
    ''' 文字化け(？)した場合の対応含む
    ''' </summary>
    ''' <param name="strSorce">変換される文字列</param>
    ''' <param name="intWidth">指定長</param>
    ''' <returns>変換後の文字列</returns>
    ''' <remarks></remarks>
    Public Function GetFixedByteSize(ByVal strSorce As String, ByVal intWidth As Integer) As String

        Dim enc As Encoding
        Dim bytes() As Byte
        Dim str As String

        ' The string is padded to intWidth characters, which is at least intWidth bytes, then cut
        ' back to exactly intWidth bytes.
        enc = Encoding.GetEncoding("Shift_JIS")
        bytes = enc.GetBytes(strSorce.PadRight(intWidth))
        str = enc.GetString(bytes, 0, intWidth)
        ' A trailing "・" is treated as a double-byte character split by the cut. The text is
        ' decoded from one byte fewer and padded with a space, so a two-byte character at bytes
        ' 74-75 of a 75-byte field gives 74 bytes plus one space.
        If str.EndsWith("・") = True Then
            str = enc.GetString(bytes, 0, intWidth - 1)
            If enc.GetByteCount(str) < intWidth Then
                str &= " "
            End If
        End If
        Return str
    End Function
#End Region

#Region "POS集計処理"
    ''' <summary>
    ''' POS集計処理
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Syori_Pos()
        ' NVL turns NULL columns into 0 or a space, so the CInt and ToString calls on each row
        ' below do not meet DBNull.
        Dim SQL As String = ""

        SQL += " select "
        SQL += "  NVL(KAISYA       ,0 ) AS KAISYA"
        SQL += " ,NVL(TENPO        ,0 ) AS TENPO"
        SQL += " ,NVL(CD           ,0 ) AS CD"
        SQL += " ,NVL(NM         ,' ' ) AS NM"
        SQL += " ,NVL(OPEN_SW    ,0   ) AS OPEN_SW"
        SQL += " ,NVL(PC_IP      ,' ' ) AS PC_IP"
        SQL += " ,NVL(TANMATU    ,' ' ) AS TANMATU"
        SQL += " ,NVL(RECVDATE   ,0   ) AS RECVDATE"
        SQL += " ,NVL(RECVTIME   ,0   ) AS RECVTIME"
        SQL += " ,NVL(RECV       ,0   ) AS RECV"
        SQL += " ,NVL(RECV_CNT   ,0   ) AS RECV_CNT"
        SQL += " ,NVL(EODDATE    ,0   ) AS EODDATE"
        SQL += " ,NVL(EODTIME    ,0   ) AS EODTIME"
        SQL += " ,NVL(EOD        ,0   ) AS EOD"
        SQL += " ,NVL(EOD_CNT    ,0   ) AS EOD_CNT"
        SQL += " ,NVL(SEND_SW    ,0   ) AS SEND_SW"
        SQL += " ,NVL(SENDDATE   ,0   ) AS SENDDATE"
        SQL += " ,NVL(SENDTIME   ,0   ) AS SENDTIME"
        SQL += " ,NVL(SEND       ,0   ) AS SEND"
        SQL += " ,NVL(SEND_CNT   ,0   ) AS SEND_CNT"
        SQL += " from REGMF "

        ' An XmlKaisya of "0" reads every company; any other value filters by gintIni会社.
        If mudtXmlIni.XmlKaisya <> "0" Then
            SQL += " where KAISYA = " & gintIni会社.ToString()
        End If
        SQL += " order by KAISYA, TENPO, CD "
        If gobjRegMF.fncSQL_DataTable_EXEC(SQL) = True Then
            dgvRegMf.DataSource = gobjRegMF.mDBTable
            dgvRegMf.Refresh()
            ' Old backups are purged only while mblnFirst is set, and the flag is cleared so later
            ' polls skip the purge.
            If mblnFirst Then
                mblnFirst = False
                Call DeleteBackUpFile()
            End If
            Call GetConvertBumon(gdtbConvertBumon)
            Call Distribute(gobjRegMF.mDBTable)

            For Each row As DataRow In gobjRegMF.mDBTable.Rows
                ' DeleteBackUpFile uses the same OPEN_SW and MATE filter, so only polled registers
                ' have their backups purged.
                If CInt(row("OPEN_SW")) = 0 And row("TANMATU").ToString.Trim.ToUpper = "MATE" Then
                    gintNowKaisya = CInt(row("KAISYA"))
                    With Me
                        .lblCircle.ForeColor = Color.Blue
                        .lblAccess1.Text = mudtXmlIni.XmlTenpoTitle
                        .lblTenpo.Text = row("TENPO").ToString()
                        .lblKaisya.Text = gintNowKaisya.ToString()
                        .lblReg.Text = row("CD").ToString()
                        .pnlStatus.Refresh()
                    End With
                    '個別処理
                    Call Syori_PosUriage(row)
                    '集信完了ファイルの確認
                    Call Check_SendCompete(row)
                End If
            Next
        Else
            Write_Log("Syori_Pos", "■RegMf Read Failure ")
        End If

    End Sub
#End Region

#Region "POS売上処理"
    ''' <summary>
    ''' POS売上処理
    ''' </summary>
    ''' <param name="row"></param>
    ''' <remarks></remarks>
    Private Sub Syori_PosUriage(ByVal row As DataRow)
        ' Takes the file list once and, for each file, first offers it to Syori_Janal, then checks
        ' the sales-file suffixes in this order: -REN-SEND, -SEND-TEN (renamed), -REN-RECV,
        ' -RECV-TEN (renamed). An exception ends the loop, leaving the remaining files for the
        ' next poll.
        Dim RET As Integer
        Dim strRegDir As String
        Dim intSendCount As Integer = 0
        Dim fi As FileInfo
        Dim strPOS As String

        Dim blnFind As Boolean
        Dim strFindFileName As String
        ' Paths below append file names directly to this result, and subToBackUp appends
        ' "BackUP\".
        strRegDir = GetRegDir(row, mudtXmlIni.XmlFtpRoot)
        strFindFileName = ""
        blnFind = False
        Try
            ' A register with no folder has nothing to process.
            If Not Directory.Exists(strRegDir) Then
                Exit Sub
            End If

            For Each fileS As String In My.Computer.FileSystem.GetFiles(strRegDir)
                fi = My.Computer.FileSystem.GetFileInfo(fileS)
                strPOS = fi.Name.ToUpper
                blnFind = False
                'ジャーナルファイルを集計
                Syori_Janal(fileS, row)
                If 0 < strPOS.IndexOf("-REN-SEND.CSV") Then
                    strFindFileName = strPOS
                    blnFind = True
                End If
                If blnFind = False AndAlso 0 < strPOS.IndexOf("-SEND-TEN.CSV") Then
                    strFindFileName = strPOS.Replace("-SEND-TEN.CSV", "-REN-SEND.CSV")
                    blnFind = fncReName(fileS, strFindFileName)
                End If
                If blnFind = False AndAlso 0 < strPOS.IndexOf("-REN-RECV.CSV") Then
                    strFindFileName = strPOS
                    blnFind = True
                End If
                If blnFind = False AndAlso 0 < strPOS.IndexOf("-RECV-TEN.CSV") Then
                    strFindFileName = strPOS.Replace("-RECV-TEN.CSV", "-REN-RECV.CSV")
                    blnFind = fncReName(fileS, strFindFileName)
                End If
                If blnFind Then
                    lblUriResult.Text = "Find File = " & strFindFileName
                    lblUriResult.Refresh()
                    lblCircle.ForeColor = Color.Red
                    pnlStatus.Refresh()
                    '売上ファイル処理
                    '1秒間隔で3回までリトライする
                    For intRetry As Integer = 1 To 3
                        ' Up to three attempts: 0 (success) and 1 stop at once, and any other code
                        ' sleeps one second and retries, including after the third attempt.
                        RET = ToUritzFromPos(strRegDir & strFindFileName, intSendCount)

                        If RET = 0 Or RET = 1 Then
                            Exit For
                        Else
                            Thread.Sleep(1000)
                        End If
                    Next

                    ' Only 0 keeps the file as a backup; 1 or a code still failing after three
                    ' tries sends it to ErrData.
                    If RET = 0 Then
                        'BackUp フォルダへファイル移動処理＆ｒｃｖフォルダ側削除
                        Call subToBackUp(strRegDir, strFindFileName)
                    Else
                        '異常時エラーフォルダに移動及びmsgboxの表示
                        Call subToErrDir(row, strFindFileName)
                    End If
                    ' RECV is written with the last return code whatever the outcome.
                    Call UpdateRegMaster("RECV", row, RET, intSendCount)
                End If
            Next
        Catch ex As Exception
            Write_Log("Syori_PosUriage", "★Error : " & ex.Message)
        End Try

    End Sub
#End Region

#Region "POS集信完了フラグを調査"
    ''' <summary>
    ''' POSCAISYU完了のフラグをチェックして有る場合レジマスターを更新する
    ''' </summary>
    ''' <param name="row"></param>
    ''' <remarks></remarks>
    Private Sub Check_SendCompete(ByVal row As DataRow)

        ' A file named "YYMMDDhhmmss-REN-HSEND.CSV" marks a completed collection. Files whose
        ' first 12 characters fail fncCheckDateType are left in place and checked again on every
        ' poll.
        Dim strDir As String
        Dim blnFind As Boolean
        Dim fi As FileInfo
        Dim strDateTime As String
        Try

            strDir = GetRegDir(row, mudtXmlIni.XmlFtpRoot)
            If Not Directory.Exists(strDir) Then
                Exit Sub
            End If


            For Each fileS As String In My.Computer.FileSystem.GetFiles( _
         strDir, FileIO.SearchOption.SearchTopLevelOnly, _
         "*-REN-HSEND.CSV")
                fi = My.Computer.FileSystem.GetFileInfo(fileS)
                blnFind = fncCheckDateType(fi.Name)
                If blnFind Then
                    With Me
                        .lblCircle.ForeColor = Color.Red
                        .lblAccess1.Text = mudtXmlIni.XmlTenpoTitle
                        .lblTenpo.Text = row("TENPO").ToString()
                        .lblReg.Text = row("CD").ToString()
                        .lblCircle.Refresh()
                    End With

                    '集信完了日付取得
                    strDateTime = "20" & fi.Name.Substring(0, 12)
                    '集信完了している
                    Call UpdateRegMaster("SEND", row, 0, 1, strDateTime)
                    Write_Log("SendCompete", "○Success from PosFtpGet" & fileS)
                    ' The marker is deleted only after the update call, so a failed update is
                    ' logged but the marker is still removed.
                    My.Computer.FileSystem.DeleteFile(fileS)
                End If
            Next

        Catch ex As Exception
            Write_Log("Check_SendCompete", "★Error : " & ex.Message)
        End Try
    End Sub
#End Region

#Region "売上処理結果をRegMasterに更新する"
    ''' <summary>
    ''' 売上処理結果をRegMasterに更新する
    ''' </summary>
    ''' <param name="strMode"></param>
    ''' <param name="row"></param>
    ''' <param name="intErr"></param>
    ''' <param name="intCount"></param>
    ''' <remarks></remarks>
    Private Sub UpdateRegMaster(ByVal strMode As String, ByVal row As DataRow _
                                                , ByVal intErr As Integer, ByVal intCount As Integer _
                                                , Optional ByVal strDateTime As String = "")
        ' Builds a single REGMF record keyed by company, store and register, and turns on only the
        ' column flags of the chosen mode so that fncレジ集配信_変更 changes just those. An unknown mode
        ' sets no column flags but still calls the update.
        Dim intKey As Integer

        Dim intArrayAll As Integer
        Try
            ' Every flag is cleared first, so no flag left over from a previous call leaks into
            ' this update.
            intArrayAll = gobjRegMF.mbln有効.Length - 1
            For intKey = 0 To intArrayAll
                gobjRegMF.mbln有効(intKey) = False
            Next

            ReDim gobjRegMF.mudtREGMF(0)
            With gobjRegMF
                intKey = 0
                .mudtREGMF(intKey).mintKAISYA = CType(row("KAISYA"), Integer)
                .mudtREGMF(intKey).mintTENPO = CType(row("TENPO"), Integer)
                .mudtREGMF(intKey).mintCD = CType(row("CD"), Integer)
                .mudtREGMF(intKey).mintTNMTNO = gintIni端末
                .mudtREGMF(intKey).mstrPGMID = gstrPGMID
                Select Case strMode
                    Case "RECV"
                        .mudtREGMF(intKey).mintRECVDATE = CInt(Format(Now(), "yyyyMMdd"))
                        ' "HHmm" converted with CInt drops leading zeros, so 09:30 is stored as
                        ' 930.
                        .mudtREGMF(intKey).mintRECVTIME = CInt(Format(Now(), "HHmm"))
                        .mudtREGMF(intKey).mintRECV = intErr
                        .mudtREGMF(intKey).mintRECV_CNT = intCount
                        gobjRegMF.mbln有効(9) = True    'RECVDATE
                        gobjRegMF.mbln有効(10) = True   'RECVTIME
                        gobjRegMF.mbln有効(11) = True   'RECV
                        gobjRegMF.mbln有効(12) = True   'RECV_CNT
                    Case "EOD"
                        .mudtREGMF(intKey).mintEODDATE = CInt(Format(Now(), "yyyyMMdd"))
                        .mudtREGMF(intKey).mintEODTIME = CInt(Format(Now(), "HHmm"))
                        .mudtREGMF(intKey).mintEOD = intErr
                        .mudtREGMF(intKey).mintEOD_CNT = intCount
                        gobjRegMF.mbln有効(13) = True   'EODDATE
                        gobjRegMF.mbln有効(14) = True   'EODTIME
                        gobjRegMF.mbln有効(15) = True   'EOD
                        gobjRegMF.mbln有効(16) = True   'EOD_CNT

                    Case "SEND"
                        ' SEND mode needs at least 12 characters in strDateTime; the default ""
                        ' throws here, and the error is logged.
                        .mudtREGMF(intKey).mintSENDDATE = CInt(strDateTime.Substring(0, 8))
                        .mudtREGMF(intKey).mintSENDTIME = CInt(strDateTime.Substring(8, 4))
                        .mudtREGMF(intKey).mintSEND = intErr
                        .mudtREGMF(intKey).mintSEND_CNT = intCount
                        gobjRegMF.mbln有効(19) = True
                        gobjRegMF.mbln有効(20) = True
                        gobjRegMF.mbln有効(21) = True
                        gobjRegMF.mbln有効(22) = True
                End Select
            End With

            If gobjRegMF.fncレジ集配信_変更() = False Then
                Write_Log("UpdateRegMaster", "■RegMf Update Failure  " & strMode)
            End If
        Catch ex As Exception
            Write_Log("UpdateRegMaster", "★Error : " & ex.Message)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' True only when the first 6 characters form a valid date after "20" and the format
    ''' "00/00/00", and the next 6 form a valid time with "00:00:00", such as 103000 giving
    ''' 10:30:00. Non-digits or a name shorter than 12 characters throw, are logged, and return
    ''' False.
    ''' </summary>
    Private Function fncCheckDateType(ByVal strFileName As String) As Boolean
        fncCheckDateType = False
        Try
            Dim intDate As Integer
            Dim intTime As Integer
            intDate = CInt(strFileName.Substring(0, 6))
            intTime = CInt(strFileName.Substring(6, 6))
            If IsDate("20" & Format(intDate, "00/00/00")) = True Then
                If IsDate(Format(intTime, "00:00:00")) = True Then
                    fncCheckDateType = True
                End If
            End If
        Catch ex As Exception
            Write_Log("fncCheckDateType", "■Not DateFileName " & strFileName)
        End Try
    End Function

    ''' <summary>
    ''' 一ヶ月以上経過したファイルを削除します
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DeleteBackUpFile()
        ' For each polled register, deletes files in BackUP whose creation time is more than one
        ' month old. A file created on the 10th at 09:00 goes on the first run after 09:00 on the
        ' 10th of the next month.
        Dim BaseDir As String
        Dim row As DataRow
        For Each row In gobjRegMF.mDBTable.Rows
            If CInt(row("OPEN_SW")) = 0 And row("TANMATU").ToString.Trim.ToUpper = "MATE" Then
                BaseDir = GetRegDir(row, mudtXmlIni.XmlFtpRoot) & "BackUP\"
                If Not Directory.Exists(BaseDir) Then
                    Continue For
                End If
                Dim fi As FileInfo

                For Each file1 As String In My.Computer.FileSystem.GetFiles(BaseDir)
                    fi = My.Computer.FileSystem.GetFileInfo(file1)
                    Dim d As New System.DateTime
                    d = fi.CreationTime
                    If d.AddMonths(1) < Now Then
                        My.Computer.FileSystem.DeleteFile(file1)
                    End If
                Next
            End If
        Next
    End Sub
#End Region

#Region "レジDir(BackUP)へのファイル移動（送信済みへ）"
    ''' <summary>
    ''' レジDir(BackUP)へのファイル移動（送信済みへ）とｒｃｖフォルダ側のファイル削除
    ''' </summary>
    ''' <param name="strRecvDir"></param>
    ''' <param name="strFileName"></param>
    ''' <remarks></remarks>
    Private Sub subToBackUp(ByVal strRecvDir As String, ByVal strFileName As String)
        ' Every CSV whose first six characters match is appended to the same "<prefix>-SEND.CSV",
        ' so one backup file collects many receipts, and its creation time is the one
        ' DeleteBackUpFile later checks.
        Dim strBackDir As String
        Dim strRecvImport As String
        Dim strBackFileName As String
        Dim strBackPath As String
        ' DeleteBackUpFile clears this same folder.
        strBackDir = strRecvDir & "BackUP\"
        '送信済みフォルダがない場合は作成
        If Not Directory.Exists(strBackDir) Then
            ' Creating the folder is outside the Try, so a failure here propagates to the caller's
            ' handler.
            Directory.CreateDirectory(strBackDir)
        End If

        Try
            'BackUpフォルダへのAPENDに変更
            strBackFileName = strFileName.Substring(0, 6)
            strRecvImport = strRecvDir & strFileName
            strBackPath = strBackDir & strBackFileName & "-SEND.CSV"
            Using sr As StreamReader = New StreamReader(strRecvImport, System.Text.Encoding.Default)
                ' Both sides use Encoding.Default, so the text keeps the system code page.
                Using sw As StreamWriter = New StreamWriter(strBackPath, True, System.Text.Encoding.Default)
                    Do Until sr.EndOfStream = True
                        sw.WriteLine(sr.ReadLine)
                    Loop
                End Using
            End Using
            ' The original is deleted only after every line was copied; on failure it stays, and
            ' any lines already appended remain in the backup.
            My.Computer.FileSystem.DeleteFile(strRecvDir & strFileName)
        Catch ex As Exception
            Write_Log("subToBackUp", "■Failure  BackUpﾌｫﾙﾀﾞｰへのAppend " & strFileName)
        End Try

    End Sub
#End Region

#Region "レジDir(Err)へのファイル移動"
    ''' <summary>
    ''' レジDirの中にあるファイルをErrDataフォルダに移動する
    ''' </summary>
    ''' <param name="row"></param>
    ''' <param name="strFileName"></param>
    ''' <remarks></remarks>
    Private Sub subToErrDir(ByVal row As DataRow, ByVal strFileName As String)
        ' Moves the file to "<FtpRoot>\KAISYA<company>\ErrData\T<store>R<register>-<name>",
        ' replacing any file of that name, and shows the error form. Store 12 and register 3 give
        ' the prefix "T00012R003-".
        Dim strRegDir As String
        Dim strErrDataDir As String
        Dim strErrDataFile As String
        Dim strFtpRoot As String

        Dim frm As frmErrMsg
        Try
            strRegDir = GetRegDir(row, mudtXmlIni.XmlFtpRoot)
            strFtpRoot = Trim(mudtXmlIni.XmlFtpRoot)
            strErrDataDir = ""
            ' An empty XmlFtpRoot throws here, and the move is logged as failed.
            If strFtpRoot.Chars(strFtpRoot.Length - 1) <> "\"c Then
                strFtpRoot &= "\"
            End If

            strErrDataDir = strFtpRoot & "KAISYA" & row("KAISYA").ToString() & "\ErrData\"
            If Not Directory.Exists(strErrDataDir) Then
                Directory.CreateDirectory(strErrDataDir)
            End If

            strErrDataFile = strErrDataDir & "T" & Format(row("TENPO"), "00000") & "R" & Format(row("CD"), "000") & "-" & strFileName
            My.Computer.FileSystem.MoveFile(strRegDir & strFileName, strErrDataFile, True)

            ' The folder and the bare file name are set on the default frmErrMsg instance, the
            ' same instance that Show displays; clearing frm only drops the local reference.
            frm = frmErrMsg
            frm.gstrDir = strErrDataDir
            ' Removing the folder prefix leaves just "T...R...-name" for the form.
            frm.gstrFile = Replace(strErrDataFile, strErrDataDir, "")
            frm = Nothing
            frmErrMsg.Show()
        Catch ex As Exception
            Write_Log("subToErrDir", "■Failure  ErrDataﾌｫﾙﾀﾞｰへの移動 " & strFileName)
        End Try

    End Sub
#End Region

#End Region


End Class
