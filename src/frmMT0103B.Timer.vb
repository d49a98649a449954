' Runs a timer-driven cycle for this form. Each tick can collect from handheld terminals, run POS
' collection and distribution, and launch an external program, then decides whether to shut down
' based on a quit time or the gblnASP flag. Settings come from Shift_JIS XML files loaded into
' mudtXmlIni and gudtMyIni. Distribution walks the register master table and exports pending
' SSYOHN, SMIXMT and STOKBI rows into each matching register's send file: rows are marked with
' PGMID, read, appended, and only the marked rows are deleted. mblnLoop is shared state: clearing
' it ends subMySleep waits and makes the next tick close the form.
Imports System.IO
Imports System.Xml.Serialization
Imports System.Text

Imports Microsoft.VisualBasic.FileIO
Imports System.Threading.Thread
Imports Microsoft.VisualBasic.Devices

Imports MT0103B.modMT0103
Partial Public Class frmMT0103B
    Inherits System.Windows.Forms.Form

#Region " 変数定義 "

#Region "定数定義"

#End Region

#End Region

#Region " Form Events "

#Region " Form_Closed "
    ''' <summary>
    ''' Outside ASP mode, the handheld log is rotated once it passes 700 KB, and a final handheld
    ''' pass runs with True. mblnLoop is then cleared so any subMySleep wait stops. The shared DB
    ''' object is shut down, its connection is closed, and the object is released.
    ''' </summary>
    Private Sub MT0103_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        Dim strBACKpath As String

        Dim strLogFile As String = gstrAPL_PATH & "\Handy\Handy.Log"
        strBACKpath = gstrAPL_PATH & "\Handy\Data_Bak\" & "Handy.Log"

        If gblnASP = False Then
            ' The limit is in kilobytes, so the log is moved to Data_Bak only when it is larger
            ' than 700 * 1024 = 716,800 bytes.
            subCheckSize_Move(strLogFile, strBACKpath, 700)
            subSyori_Handy(True)
        End If

        mblnLoop = False

        '共通関数を終了させる
        gobjCommDB.psb共通終了()

        gobjCommDB.mcnnMate.Close()
        gobjCommDB = Nothing

        If gblnASP = False Then Write_Log("FormClosed", "AppQuit  *******************")

    End Sub
#End Region

#Region " Form_Function "
    ''' <summary>
    ''' Returns -1 when the file is missing and -2 for any other read or parse failure. On success
    ''' no Return is reached, so the function yields the Integer default 0, which matches the
    ''' success code.
    ''' </summary>
    Private Function fncReadMyIni() As Integer

        '機能      INIファイル読込み
        '返り値    0:成功  0以外:失敗

        Dim strXmlFileName As String
        Dim ctlSerializer As XmlSerializer
        Dim objEncoding As Encoding

        strXmlFileName = Application.StartupPath & "\INI\MT0103_集配信.xml"
        objEncoding = Encoding.GetEncoding("Shift_JIS")
        ctlSerializer = New XmlSerializer(GetType(XmlData))

        Try

            Using sr As New System.IO.StreamReader(strXmlFileName, objEncoding)

                mudtXmlIni = CType(ctlSerializer.Deserialize(sr), XmlData)

            End Using

        Catch ex As System.IO.FileNotFoundException
            Return -1

        Catch ex As Exception
            Return -2

        End Try

    End Function

    ''' <summary>
    ''' Returns -1 when the file is missing and -2 on a read or parse failure. Returns -3 if any of
    ''' the fourteen width settings is not numeric. Otherwise it returns the sum of all fourteen
    ''' widths; for example, fourteen widths of "2" give 28.
    ''' </summary>
    Private Function fncReadHandyIni() As Integer

        '機能      INIファイル読込み

        Dim strXmlFileName As String
        Dim ctlSerializer As XmlSerializer
        Dim objEncoding As Encoding
        Dim intCnt As Integer

        strXmlFileName = Application.StartupPath & "\INI\Handy_B.xml"
        objEncoding = Encoding.GetEncoding("Shift_JIS")
        ctlSerializer = New XmlSerializer(GetType(HandyIni))
        intCnt = 0

        Try

            Using sr As New System.IO.StreamReader(strXmlFileName, objEncoding)

                gudtMyIni = CType(ctlSerializer.Deserialize(sr), HandyIni)

            End Using

        Catch ex As System.IO.FileNotFoundException
            Return -1

        Catch ex As Exception
            Return -2

        End Try

        'チェック
        If Not IsNumeric(gudtMyIni.Xml桁数_区分) Then Return -3
        If Not IsNumeric(gudtMyIni.Xml桁数_店番) Then Return -3
        If Not IsNumeric(gudtMyIni.Xml桁数_号機) Then Return -3
        If Not IsNumeric(gudtMyIni.Xml桁数_汎用) Then Return -3
        If Not IsNumeric(gudtMyIni.Xml桁数_JAN) Then Return -3
        If Not IsNumeric(gudtMyIni.Xml桁数_数量) Then Return -3
        If Not IsNumeric(gudtMyIni.Xml桁数_日付) Then Return -3
        If Not IsNumeric(gudtMyIni.Xml桁数_時刻) Then Return -3
        If Not IsNumeric(gudtMyIni.Xml桁数_担当) Then Return -3
        If Not IsNumeric(gudtMyIni.Xml桁数_仕入先) Then Return -3
        If Not IsNumeric(gudtMyIni.Xml桁数_帳合先) Then Return -3
        If Not IsNumeric(gudtMyIni.Xml桁数_原価) Then Return -3
        If Not IsNumeric(gudtMyIni.Xml桁数_売価) Then Return -3
        If Not IsNumeric(gudtMyIni.Xml桁数_部門FLG) Then Return -3

        ' CInt runs only after every IsNumeric check has passed. A fractional setting such as
        ' "3.6" passes the check and is rounded to 4 here.
        intCnt = intCnt + CInt(gudtMyIni.Xml桁数_区分)
        intCnt = intCnt + CInt(gudtMyIni.Xml桁数_店番)
        intCnt = intCnt + CInt(gudtMyIni.Xml桁数_号機)
        intCnt = intCnt + CInt(gudtMyIni.Xml桁数_汎用)
        intCnt = intCnt + CInt(gudtMyIni.Xml桁数_JAN)
        intCnt = intCnt + CInt(gudtMyIni.Xml桁数_数量)
        intCnt = intCnt + CInt(gudtMyIni.Xml桁数_日付)
        intCnt = intCnt + CInt(gudtMyIni.Xml桁数_時刻)
        intCnt = intCnt + CInt(gudtMyIni.Xml桁数_担当)
        intCnt = intCnt + CInt(gudtMyIni.Xml桁数_仕入先)
        intCnt = intCnt + CInt(gudtMyIni.Xml桁数_帳合先)
        intCnt = intCnt + CInt(gudtMyIni.Xml桁数_原価)
        intCnt = intCnt + CInt(gudtMyIni.Xml桁数_売価)
        intCnt = intCnt + CInt(gudtMyIni.Xml桁数_部門FLG)

        Return intCnt

    End Function
#End Region

#Region " Form_Control "

#Region " Form_Control "
    ''' <summary>
    ''' The Static flag blocks re-entry. Work inside a tick pumps messages through DoEvents and
    ''' subMySleep, so another Tick can fire before this one ends; that call returns at once.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        Static Syori_Active As Boolean = False

        Dim strQuitFile As String

        If Syori_Active = True Then Exit Sub

        Syori_Active = True

        ''Handy集信
        If Trim(mudtXmlIni.XmlRadioHandy) = "1" Then
            ' Handheld collection always uses the company number from the INI settings.
            gintNowKaisya = gintIni会社
            subSyori_Handy(False)
        End If

        If gblnASP = True Then
            ' In ASP mode, makes sure a per-company journal folder exists. For company 3 this is
            ' C:\Janal\Kaisya3.
            gstrDirJanal = "C:\Janal\Kaisya" & gintIni会社.ToString
            If My.Computer.FileSystem.DirectoryExists(gstrDirJanal) = False Then
                My.Computer.FileSystem.CreateDirectory(gstrDirJanal)
            End If
        End If

        ''POS集配信
        If Trim(mudtXmlIni.XmlPos) = "1" Then
            Syori_Pos()
        End If

        ''外部プログラム起動
        If gstr外部呼出プログラム <> "" Then
            sbProcess()
        End If

        lblCircle.ForeColor = Color.GreenYellow
        lblCircle.Refresh()
        ' Now formatted as yyyyMMddHHmm is a number whose digit order follows time, so a plain
        ' numeric comparison finds when the quit minute has passed. In ASP mode the form closes
        ' after a single tick.
        If glngQuitDateTime < CLng(Format(Now, "yyyyMMddHHmm")) Or gblnASP = True Then
            Timer1.Enabled = False

            mblnLoop = False '2015.02.17

            strQuitFile = gstrAPL_PATH & "\EndHostMsHT.exe"
            ' The two helper programs are launched only outside ASP mode and without waiting, so
            ' closing continues at once.
            If File.Exists(strQuitFile) = True And gblnASP = False Then Shell(strQuitFile, AppWinStyle.Hide, False)
            strQuitFile = gstrAPL_PATH & "\Backup.exe"
            If File.Exists(strQuitFile) = True And gblnASP = False Then Shell(strQuitFile, AppWinStyle.NormalFocus, False)

            Me.Close()
        End If

        ' Handles the case where a Shift+Quit click cleared mblnLoop while the timer was still
        ' running. The form closes here, at the end of a tick, rather than in the middle of work.
        If Timer1.Enabled = True And mblnLoop = False Then
            Timer1.Enabled = False
            Me.Close()
        End If

        Syori_Active = False

    End Sub
#End Region

#End Region

#End Region

#Region "外部呼出し処理"

    ''' <summary>
    ''' Holds the time of the last external launch. It starts at the DateTime default in year 1,
    ''' which sbProcess treats as "not yet set".
    ''' </summary>
    Dim mdtm呼出日時 As DateTime

    ''' <summary>
    ''' Launches gstr外部呼出プログラム only when it exists in the current directory and at least gdec呼出間隔
    ''' seconds have passed since the last launch. On the first call the year-1 value formats as
    ''' 00010101, which is below 20000101, so the time becomes Now and the first launch waits one
    ''' full interval. With an interval of 60 and a first tick at T, every tick before T+60 is
    ''' skipped; at T+60 the program runs and the timer restarts.
    ''' </summary>
    Private Sub sbProcess()

        Dim strBefor As String
        Dim strHohanFileResult As String = ""
        Dim strHohanFileName As String

        strBefor = My.Computer.FileSystem.CurrentDirectory

        strHohanFileName = Directory.GetCurrentDirectory & "\" & gstr外部呼出プログラム
        If System.IO.File.Exists(strHohanFileName) = False Then

        Else
            If CLng(Format(mdtm呼出日時, "yyyyMMdd")) < 20000101 Then
                mdtm呼出日時 = Now
            End If

            If Now < DateAdd(DateInterval.Second, Convert.ToInt32(gdec呼出間隔), mdtm呼出日時) Then

            Else

                mdtm呼出日時 = Now

                strHohanFileResult = strBefor & "\" & gstr外部呼出プログラム & ".Result"
                ' Reading the result file before the run moves any output left from an earlier run
                ' into the log and deletes it. This way the read after WaitForExit logs only this
                ' run's output.
                sbResultLog_Write(strHohanFileResult)
                Application.DoEvents()

                Dim oProcess As New Process
                oProcess.StartInfo.FileName = gstr外部呼出プログラム
                oProcess.Start()
                ' WaitForExit blocks the UI thread until the program ends, so the form does not
                ' repaint while it runs.
                oProcess.WaitForExit()
                oProcess.Dispose()

                sbResultLog_Write(strHohanFileResult)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Copies each Shift_JIS line of the .Result file into the log, tagged with the program name,
    ''' and then deletes the file. A missing file does nothing.
    ''' </summary>
    Private Sub sbResultLog_Write(ByVal strHohanFileResult As String)

        Dim objReader As System.IO.StreamReader
        Dim Record As String

        If System.IO.File.Exists(strHohanFileResult) = True Then
            objReader = New System.IO.StreamReader(strHohanFileResult, System.Text.Encoding.GetEncoding("Shift_JIS"))

            Do While objReader.Peek() >= 0

                Record = objReader.ReadLine()
                Write_Log(gstr外部呼出プログラム & ".Result ", Record)
            Loop
            objReader.Close()

            System.IO.File.Delete(strHohanFileResult)

        End If


    End Sub

#End Region


#Region "Common Procedure"

    ''' <summary>
    ''' Returns False instead of throwing when the rename fails. My.Computer.FileSystem.RenameFile
    ''' expects strReFileName to be a bare name, not a path.
    ''' </summary>
    Private Function fncReName(ByVal strFileName As String, ByVal strReFileName As String) As Boolean

        Try
            My.Computer.FileSystem.RenameFile(strFileName, strReFileName)
            Write_Log("fncReName", "○ReName Success   FileName = " & strFileName)
            fncReName = True
        Catch ex As Exception
            Write_Log("fncReName", "▲ReName Failure   FileName = " & strFileName)
            fncReName = False
        End Try

    End Function

    ''' <summary>
    ''' Waits up to intTimeOut milliseconds while keeping the form responsive through DoEvents. It
    ''' returns as soon as mblnLoop becomes False, and at once if it is already False.
    ''' </summary>
    Public Sub subMySleep(ByVal intTimeOut As Integer)

        Dim dtmEndTime As DateTime = Now.AddMilliseconds(intTimeOut)
        Do While mblnLoop
            Application.DoEvents()
            If Now >= dtmEndTime Then
                Exit Do
            End If
        Loop

    End Sub

    Private Sub btnQuit_Click _
        (ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles btnQuit.Click

        Dim blnShift As Boolean

        ' A plain click does nothing. Only Shift+click clears mblnLoop, and the timer tick then
        ' closes the form.
        blnShift = My.Computer.Keyboard.ShiftKeyDown

        If blnShift = True Then
            mblnLoop = False
        End If

    End Sub

    ''' <summary>
    ''' Deletes files directly in strDir, not in subfolders, whose creation time is more than two
    ''' months before now. A file created two months and one day ago is removed. A missing folder is
    ''' ignored.
    ''' </summary>
    Private Sub subDeleteOldFile(ByVal strDir As String)

        Dim aryFileName As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
        Dim fsiFileInfo As System.IO.FileInfo
        Dim dte作成年月日 As DateTime

        If Not My.Computer.FileSystem.DirectoryExists(strDir) Then Exit Sub

        aryFileName = My.Computer.FileSystem.GetFiles(strDir)

        For Each strFileName As String In aryFileName

            '送信済日時
            fsiFileInfo = My.Computer.FileSystem.GetFileInfo(strFileName)
            dte作成年月日 = fsiFileInfo.CreationTime

            If dte作成年月日.AddMonths(2) < Now Then
                My.Computer.FileSystem.DeleteFile(strFileName)
            End If

        Next

    End Sub

    Private Sub subCheckSize_Move(ByVal strFileName As String, ByVal strBackFile As String, ByVal lngMaxKbyte As Long)

        Dim lngByte As Long

        If My.Computer.FileSystem.FileExists(strFileName) Then

            lngByte = My.Computer.FileSystem.GetFileInfo(strFileName).Length
            If lngByte > lngMaxKbyte * 1024 Then

                ' The backup is overwritten each time, so only the most recent rotated log is
                ' kept.
                My.Computer.FileSystem.CopyFile(strFileName, strBackFile, True)
                My.Computer.FileSystem.DeleteFile(strFileName)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Opens the file in binary mode with a read/write lock and writes three fixed records, each
    ''' ending in CRLF.
    ''' </summary>
    Private Sub TestLock()

        Dim intFile As Integer = 1
        Dim strData As String
        Dim strFileName As String

        strFileName = gstrAPL_PATH & "\Handy\10.1.1.191\ShareTestUrisend.dat"

        FileOpen(intFile, strFileName, OpenMode.Binary, OpenAccess.Default, OpenShare.LockReadWrite)

        strData = "60000100300070001192305503200200000000000000000001+0005+0001200005080128444443+000003501419360030下の段          " & vbCrLf
        FilePut(intFile, strData)

        strData = "60000100300070002978488135621000000000000000000001+0001+0000250005080128444443+000003501419390030本の上の段      " & vbCrLf
        FilePut(intFile, strData)

        strData = "61000100300070001+00014500+000690+00012400+00012400+00000000080128141945444441+0000000000000000000000001        0" & vbCrLf
        FilePut(intFile, strData)

        FileClose(intFile)

    End Sub
#End Region

#Region " btnLog_Click "
    Private Sub btnLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLog.Click

        ' When XmlShow is "2" the size never changes. Otherwise a click toggles between detail and
        ' normal size, and the normal height depends on whether XmlShow is "3".
        If Trim(mudtXmlIni.XmlShow) <> "2" Then
            If Me.Width <> C_WIDTH_DETAIL Then
                Me.Width = C_WIDTH_DETAIL
                Me.Height = C_HEIGHT_DETAIL
            Else
                Me.Width = C_WIDTH_NORMAL
                If Trim(mudtXmlIni.XmlShow) = "3" Then
                    Me.Height = C_HEIGHT_NORMAL_3
                Else
                    Me.Height = C_HEIGHT_NORMAL
                End If
            End If

        End If

    End Sub
#End Region

#Region "配信処理"

    ''' <summary>
    ''' A register row qualifies when OPEN_SW and SEND_SW are both 0 and TANMATU is MATE. Each row
    ''' is compared with the previous qualifying row, so rows should be ordered by company and then
    ''' store; a company seen again later would be exported again. For example, with rows (K1,T1),
    ''' (K1,T1) and (K1,T2), the first row runs both blocks, the second runs neither, and the third
    ''' runs only the store block.
    ''' </summary>
    Private Sub Distribute(ByVal dtbRegMf As DataTable)

        Dim blnValid As Boolean
        Dim intTENPO As Integer
        Dim intKAISYA As Integer = 0
        Dim intTENPO_ORIGIN As Integer = 0
        Dim lstOtherKaisya As New List(Of Integer)
        Dim strDir As String = ""

        Try
            For Each rowReg As DataRow In dtbRegMf.Rows

                blnValid = CInt(rowReg.Item("OPEN_SW")) = 0 And _
                           CInt(rowReg.Item("SEND_SW")) = 0 And _
                           rowReg.Item("TANMATU").ToString.Trim.ToUpper = "MATE"

                '処理対象レジデータの判定
                If blnValid = True Then

                    gintNowKaisya = CInt(rowReg("KAISYA"))
                    intTENPO = CInt(rowReg("TENPO"))

                    With Me
                        .lblCircle.ForeColor = Color.Blue
                        .lblAccess1.Text = mudtXmlIni.XmlTenpoTitle
                        .lblTenpo.Text = rowReg("TENPO").ToString
                        .lblKaisya.Text = gintNowKaisya.ToString
                        .lblReg.Text = rowReg("CD").ToString
                        .pnlStatus.Refresh()
                    End With

                    strDir = GetRegDir(rowReg, mudtXmlIni.XmlFtpRoot)
                    If Not IO.Directory.Exists(strDir) Then
                        '無かったらディレクトリ作る
                        IO.Directory.CreateDirectory(strDir)
                    End If

                    '初回の会社
                    If Not intKAISYA = gintNowKaisya Then
                        ' Each company change is recorded here so that Make_EtcTable runs once for
                        ' that company after the loop.
                        lstOtherKaisya.Add(gintNowKaisya)

                        'ロックされない場合
                        If gintSyohnTenpoLock = Byte_定数.gbyte有効 Then
                            ' With the store lock enabled, product and mix data are exported once
                            ' per company under store 0. That data then goes to every qualifying
                            ' register of the company.
                            fncMake_SSYOHN(rowReg, dtbRegMf)
                            fncMake_MIXMT_TOKBI(rowReg, dtbRegMf, 0)
                        End If
                    End If

                    '初回の会社かつ店舗コード変わるとき（初回はすべてIF実行）
                    If Not intKAISYA = gintNowKaisya Or Not intTENPO_ORIGIN = intTENPO Then

                        'ロックされない場合
                        If Not gintSyohnTenpoLock = Byte_定数.gbyte有効 Then
                            fncMake_SSYOHN(rowReg, dtbRegMf)
                            fncMake_MIXMT_TOKBI(rowReg, dtbRegMf, 0)
                        End If

                        fncMake_MIXMT_TOKBI(rowReg, dtbRegMf, 1)
                        fncMake_PSEND(rowReg, dtbRegMf)

                    End If

                    intKAISYA = gintNowKaisya
                    intTENPO_ORIGIN = intTENPO

                End If

            Next

            '上記フェーズにてロック中テーブルのテンプレート作っていない会社の
            'ロックされないテーブルを作成する
            For Each intOtherKaisya As Integer In lstOtherKaisya
                Make_EtcTable(intOtherKaisya, dtbRegMf)
            Next

        Catch ex As Exception
            ' Any exception ends the whole pass, so the remaining rows and the Make_EtcTable calls
            ' are skipped until the next tick.
            Write_Log("Distribute", "★Error : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Builds the register folder path, adding a trailing backslash to the trimmed root when it
    ''' lacks one. For example, root D:\Ftp with KAISYA 1, TENPO 25 and CD 3 gives
    ''' D:\Ftp\KAISYA1\TEN00025\REG003\.
    ''' </summary>
    Private Function GetRegDir(ByVal row As DataRow, ByVal strPathRoot As String) _
    As String

        Dim strRtn As String
        Dim strTRT As String

        strTRT = Trim(strPathRoot)
        If Not strTRT(strTRT.Length - 1) = "\"c Then
            strTRT &= "\"
        End If

        strRtn = strTRT & "KAISYA" & row("KAISYA").ToString & _
                 "\TEN" & Format(row("TENPO"), "00000") & "\REG" & Format(row("CD"), "000") & "\"

        Return strRtn

    End Function

#Region " SubProcedure "

    ''' <summary>
    ''' Marks matching SSYOHN rows with PGMID 'MT0103'. If any rows were marked, it reads them,
    ''' converts NUM_01, appends them to every register's send file, and deletes only the marked
    ''' rows. The function returns True when nothing was marked. It returns False when the query
    ''' fails, an append is not completed, or the DELETE reports a negative count.
    ''' </summary>
    Private Function fncMake_SSYOHN(ByVal row As DataRow, ByVal dtbRegMf As DataTable) As Boolean

        '商品の送信
        Dim intKaisya As Integer = CInt(row("KAISYA"))
        Dim intTenpoZero As Integer = CInt(row("TENPO"))
        Dim strSQL As String = ""

        fncMake_SSYOHN = True

        Dim intRowCount As Integer

        intRowCount = 0

        Dim dtbTemp As New DataTable
        Dim udtSNAME As clsSNAME.mclsSNAME
        Dim intCnt As Integer

        ' With the store lock enabled, product rows are held under store 0, and store 0 also tells
        ' AppendAllRegDir to target every store of the company.
        If gintSyohnTenpoLock = Byte_定数.gbyte有効 Then intTenpoZero = 0

        strSQL = ""
        strSQL &= "UPDATE SSYOHN SET PGMID = 'MT0103'"
        strSQL &= "  WHERE KAISYA = " & intKaisya.ToString
        strSQL &= "  AND TENPO = " & intTenpoZero.ToString

        intRowCount = fncExecuteNonQuery(strSQL)

        '送信済みに更新
        If 0 < intRowCount Then

            lblCircle.ForeColor = Color.Red
            pnlStatus.Refresh()

            '件数分だけ
            strSQL = fncMakeSQL_SSYOHN(intKaisya, intTenpoZero)
            fncMake_SSYOHN = gobjTENPO.pfcSQL_DataTable_EXEC(strSQL, dtbTemp)

            If fncMake_SSYOHN = True AndAlso 0 < dtbTemp.Rows.Count Then

                'その他名称取得　NUM_01に部門見出しコードが入っているので、名称に変換する
                CheckTaxCode(dtbTemp)

                ' Only when gdtbConvertBumon has rows: each NUM_01 is looked up as a sub code
                ' under main code 75 for the current company. NUM_01 is replaced only when VALUE1
                ' is positive; otherwise the original code is kept.
                If gdtbConvertBumon.Rows.Count > 0 Then
                    For Each rowSSYOHN As DataRow In dtbTemp.Rows

                        udtSNAME = gobjSName
                        intCnt = 0
                        With udtSNAME
                            .mudtSNAME(intCnt).mintKAISYA = gintNowKaisya
                            .mudtSNAME(intCnt).mintMAIN = 75
                            .mudtSNAME(intCnt).mlngSUB = CInt(rowSSYOHN("NUM_01"))
                            If gobjSName.fncその他名_get Then
                                If .mudtSNAME(0).mdecVALUE1 > 0 Then
                                    rowSSYOHN("NUM_01") = gobjSName.mudtSNAME(0).mdecVALUE1
                                End If
                            End If
                        End With
                    Next
                End If

                fncMake_SSYOHN = AppendAllRegDir(intKaisya, dtbRegMf, dtbTemp, intTenpoZero)

                If fncMake_SSYOHN = True Then

                    strSQL = ""
                    strSQL &= " DELETE FROM SSYOHN"
                    strSQL &= "   WHERE KAISYA = " & intKaisya.ToString
                    strSQL &= "   AND TENPO = " & intTenpoZero.ToString
                    strSQL &= "   AND PGMID = 'MT0103'"

                    ' The delete runs only after every register file was written, so a failed
                    ' append leaves the marked rows in place for a later pass.
                    If 0 > fncExecuteNonQuery(strSQL) Then
                        fncMake_SSYOHN = False
                    End If

                End If

            End If

        End If

    End Function

    ''' <summary>
    ''' Parameter i selects the table: 0 is SMIXMT, which uses store 0 under the store lock, and 1
    ''' is STOKBI, which is always per store. The steps mirror fncMake_SSYOHN: mark, read, append to
    ''' the registers, then delete the marked rows.
    ''' </summary>
    Private Function fncMake_MIXMT_TOKBI(ByVal row As DataRow, _
                                         ByVal dtbRegMf As DataTable, ByVal i As Integer) As Boolean

        Dim intKaisya As Integer = CInt(row("KAISYA"))
        Dim intTenpoZero As Integer = CInt(row("TENPO"))
        Dim strSQL As String = ""

        fncMake_MIXMT_TOKBI = True

        Dim intRowCount As Integer
        intRowCount = 0

        Dim astrTANMATU(1) As String
        Dim strTANMATU As String

        astrTANMATU(0) = "SMIXMT"
        astrTANMATU(1) = "STOKBI"

        If gintSyohnTenpoLock = Byte_定数.gbyte有効 And i = 0 Then intTenpoZero = 0

        strSQL = ""
        strSQL &= "UPDATE " & astrTANMATU(i) & " SET PGMID = 'MT0103'"
        strSQL &= "  WHERE KAISYA = " & intKaisya.ToString
        strSQL &= "  AND TENPO = " & intTenpoZero.ToString

        intRowCount = fncExecuteNonQuery(strSQL)
        ' Zero or negative marked rows count as nothing to send and return True.
        If 0 >= intRowCount Then
            Return True
        End If

        lblCircle.ForeColor = Color.Red
        pnlStatus.Refresh()
        Dim dtbTemp As New DataTable

        strTANMATU = astrTANMATU(i)
        If strTANMATU = "SMIXMT" Then
            strSQL = fncMakeSQL_SMIXMT(intKaisya, intTenpoZero)
        ElseIf strTANMATU = "STOKBI" Then
            strSQL = fncMakeSQL_STOKBI(intKaisya, intTenpoZero)
        End If

        fncMake_MIXMT_TOKBI = gobjTENPO.pfcSQL_DataTable_EXEC(strSQL, dtbTemp)

        If fncMake_MIXMT_TOKBI = True AndAlso 0 < dtbTemp.Rows.Count Then
            '一旦各レジディレクトリに追記
            fncMake_MIXMT_TOKBI = AppendAllRegDir(intKaisya, dtbRegMf, dtbTemp, intTenpoZero)

            If fncMake_MIXMT_TOKBI = True Then
                strSQL = ""
                strSQL &= " DELETE FROM " & astrTANMATU(i)
                strSQL &= "   WHERE KAISYA = " & intKaisya.ToString
                strSQL &= "   AND TENPO = " & intTenpoZero.ToString
                strSQL &= "   AND PGMID = 'MT0103'"

                If 0 > fncExecuteNonQuery(strSQL) Then
                    fncMake_MIXMT_TOKBI = False
                End If

            End If
        End If

    End Function

    ''' <summary>
    ''' Appends dtbTemp to C_FILE_SEND in each qualifying register folder of the company. An
    ''' intTenpo of 0 matches every store. Paths whose first append fails are retried once after one
    ''' second. The function returns False only if a retry also fails; for example, if one of three
    ''' registers fails first and then succeeds on retry, it returns True.
    ''' </summary>
    Private Function AppendAllRegDir(ByVal intKaisya As Integer,
                                     ByVal dtbRegMf As DataTable,
                                     ByVal dtbTemp As DataTable,
                                     Optional ByVal intTenpo As Integer = 0) As Boolean

        Dim blnAppend As Boolean
        Dim strPath As String = ""
        Dim lstNext As New List(Of String)
        Dim blnNext As Boolean = True   'デフォルトtrue

        Dim strDir As String = ""

        For Each rowReg As DataRow In dtbRegMf.Rows

            blnAppend = CInt(rowReg.Item("OPEN_SW")) = 0 And _
                        CInt(rowReg.Item("SEND_SW")) = 0 And _
                        rowReg.Item("TANMATU").ToString.Trim.ToUpper = "MATE"

            If blnAppend = True _
            And CInt(rowReg.Item("KAISYA")) = intKaisya _
            And (intTenpo = 0 Or CInt(rowReg.Item("TENPO")) = intTenpo) Then


                strDir = GetRegDir(rowReg, mudtXmlIni.XmlFtpRoot)
                If Not IO.Directory.Exists(strDir) Then
                    '無かったらディレクトリ作る
                    IO.Directory.CreateDirectory(strDir)
                End If

                strPath = strDir & C_FILE_SEND
                If Not AppendCSV(strPath, dtbTemp) Then
                    '追記に失敗（例えばテキストがどこかでオープンされている状態）
                    '後でやる
                    lstNext.Add(strPath)
                End If

            End If

        Next

        ' The one-second pause runs on every call, even when no append failed, and it blocks the
        ' UI thread.
        Sleep(1000)

        For Each strNext As String In lstNext
            If Not AppendCSV(strNext, dtbTemp) Then
                '追記に失敗（例えばテキストがどこかでオープンされている状態）
                '送信データ作成失敗とする
                blnNext = False
            End If
        Next

        Return blnNext

    End Function
#End Region

#End Region

End Class
