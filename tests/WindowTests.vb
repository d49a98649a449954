' 仕事 8・9：外部プログラム、画面（履歴ボタン・Shift＋終了・閉じるボタン）、終了時刻、引数での１回実行、古いファイルの掃除
Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' Integration tests that start the program through ProgramRun, seed the database with Db.Exec, and
''' then check its log, its files, its globals and its window. The window tests drive the program's
''' X window through XWindows. XWindows walks the X window tree to find windows by title prefix,
''' reads their size and sends synthetic button, key and client-message events. Each test puts
''' ProgramRun, and XWindows where used, in Using, so both are disposed even when an assertion
''' fails. Files and rows are put in place before Start so the program finds them when it runs.
''' </summary>
Public Class WindowTests

    ' カレントフォルダーの外部プログラム（実行できるシェルスクリプト）と、それが書く <名前>.Result（Shift_JIS）
    Private Shared Sub PutProgram(ByVal run As ProgramRun, ByVal strName As String, ByVal ParamArray strResult() As String)
        File.WriteAllText(Path.Combine(run.Dir, "result.txt"), String.Join(vbCrLf, strResult) & vbCrLf, Encoding.GetEncoding("Shift_JIS"))
        File.WriteAllText(Path.Combine(run.Dir, strName), "#!/bin/sh" & vbLf & "echo x >> runs.txt" & vbLf & "cp result.txt " & strName & ".Result" & vbLf)
        ' WaitForExit makes sure the executable bit is set before the program that launches the
        ' script starts.
        Process.Start("chmod", "+x """ & Path.Combine(run.Dir, strName) & """").WaitForExit()
    End Sub

    <Fact>
    Public Sub ExternalProgram_RunsAtItsIntervalAndLogsItsResultLines()
        Using run As New ProgramRun()
            run.RadioHandy = "0"
            PutProgram(run, "ext.sh", "外部 OK", "2行目")
            Db.Exec("insert into SNAME (KAISYA, MAIN, SUB, NM2, VALUE1, VALUE2) values (1, 999, 173, 'ext.sh', 1, 1)")
            run.Start()
            Dim runs As String = Path.Combine(run.Dir, "runs.txt")
            Assert.True(run.WaitFor(Function() File.Exists(runs) AndAlso File.ReadAllLines(runs).Length >= 2, 30), run.Log)
            ' The .Result file disappearing shows the program read and removed it. Its lines then
            ' appear in the log after the file name.
            Assert.True(run.WaitFor(Function() Not File.Exists(Path.Combine(run.Dir, "ext.sh.Result"))))
            Assert.Contains("ext.sh.Result     外部 OK", run.Log)
            Assert.Contains("ext.sh.Result     2行目", run.Log)
        End Using
    End Sub

    ' 起動時の規則：SNAME(999,173) の不足はその文言で止まる、間隔 0 は 10 秒、S_TIME は今日か明日の終了時刻
    <Fact>
    Public Sub InitDB_ExternalProgramSettingsAndStopTime()
        Using run As New ProgramRun()
            ' Points the program's connection setting at the test database and picks company 1, so
            ' fncInitDB reads the rows inserted here.
            gobjCommDB.Xml初期設定.Xmlオラクル = Db.ConnectionString
            gintIni会社 = 1
            Db.Exec("insert into SNAME (KAISYA, MAIN, SUB, NM2, VALUE1, VALUE2) values (1, 999, 173, '', 1, 0)")
            ' fncInitDB returns an empty string on success and the stop message otherwise. The
            ' test updates the row and calls it again, so one run steps through each failing
            ' setting.
            Assert.Equal("SNAME（999,173）　Value1=1　の場合は　NM2　は必須です。強制終了します。", fncInitDB())
            Db.Exec("update SNAME set NM2 = 'nothere.exe' where MAIN = 999 and SUB = 173")
            Assert.Equal("SNAME（999,173）　NM2(nothere.exe)が存在しません。強制終了します。", fncInitDB())
            ' テストのカレントフォルダーにある MT0103B.exe なら起動できる
            Db.Exec("update SNAME set NM2 = 'MT0103B.exe' where MAIN = 999 and SUB = 173")
            Db.Exec("update SYSTM set S_TIME = 2400")
            Assert.Equal("", fncInitDB())
            Assert.Equal("MT0103B.exe", gstr外部呼出プログラム)
            ' A VALUE2 of 0 is asserted to give an interval of 10.
            Assert.Equal(10D, gdec呼出間隔)
            ' glngQuitDateTime is the date as yyyyMMdd times 10000 plus the time. For today's date
            ' D, S_TIME 2400 gives D*10000+2400 on the same day. S_TIME 0, checked below, gives
            ' the next day's date times 10000.
            Assert.Equal(CLng(Today.ToString("yyyyMMdd")) * 10000 + 2400, glngQuitDateTime)
            Db.Exec("update SYSTM set S_TIME = 0")
            Assert.Equal("", fncInitDB())
            Assert.Equal(CLng(Today.AddDays(1).ToString("yyyyMMdd")) * 10000, glngQuitDateTime)
        End Using
    End Sub

    ' 画面：履歴で小さい⇔詳細の大きさ、閉じるボタンと Shift なしの終了では閉じず、Shift＋終了でパスの後に閉じる
    <Fact>
    Public Sub Window_LogButtonCloseBoxAndShiftQuit()
        Using run As New ProgramRun(), x As New XWindows()
            run.Start()
            Dim frm As IntPtr = IntPtr.Zero
            ' The wait needs both the main window and the quit button, so the clicks below hit
            ' windows that already exist.
            Assert.True(run.WaitFor(Function()
                                        frm = x.Find("集配信 ＆ 無線ﾊﾝﾃﾞｨｰ")
                                        Return frm <> IntPtr.Zero AndAlso x.Find("終了") <> IntPtr.Zero
                                    End Function), run.Log)
            ' This is the compact size before any click; each 履歴 click toggles between the compact
            ' and the detailed size.
            Assert.Equal("490x50", x.Size(frm))
            x.Click(x.Find("履歴"))
            Assert.True(run.WaitFor(Function() x.Size(frm) = "620x540", 10), x.Size(frm))
            x.Click(x.Find("履歴"))
            Assert.True(run.WaitFor(Function() x.Size(frm) = "490x50", 10), x.Size(frm))
            x.CloseBox(frm)
            x.Click(x.Find("終了"))
            ' Five seconds gives the program time to exit if the close box or the plain quit click
            ' had closed it. HasExited still being False proves neither did.
            Threading.Thread.Sleep(5000)
            Assert.False(run.Process.HasExited)
            x.ShiftClick(x.Find("終了"))
            ' Only the Shift variant closes the program, and the log must then hold AppQuit.
            Assert.True(run.Process.WaitForExit(15000))
            Assert.Contains("AppQuit", run.Log)
        End Using
    End Sub

    ' 引数ありの起動は FtpRoot を C:\Mate\LocalUser\<引数> にして１回だけ回って閉じる（ドライブ名が通らないので POS は切る）
    <Fact>
    Public Sub SinglePass_WithArgument_RunsOnePassAndCloses()
        Using run As New ProgramRun()
            run.Pos = "0"
            Db.Exec("insert into TENPO (KAISYA, CD, NM) values (1, 1, '本店')")
            Db.Exec("insert into SYOHN (KAISYA, TENPO, CD, NM) values (1, 1, 4900000000011, '単品')")
            run.PutHandyFile("10.0.0.1", "01HT.dat", HtRec("10", 1, 1, "00000001", 4900000000011, 4))
            ' With an argument the program makes one pass and exits by itself, so WaitForExit
            ' succeeds without any click.
            run.Start("store1")
            Assert.True(run.Process.WaitForExit(30000), run.Log)
            ' The handy file moving to Data_Bak and a KOSU of 4 in TNATZM show the pass read the
            ' record. No AppStart line shows it skipped the normal start logging.
            Assert.True(File.Exists(Path.Combine(run.HandyDir, "10.0.0.1", "Data_Bak", "01HT.dat")), run.Log)
            Assert.Equal(4D, CDec(Db.Scalar("select KOSU from TNATZM where JAN = 4900000000011")))
            Assert.DoesNotContain("AppStart", run.Log)
        End Using
    End Sub

    ' 掃除：30 日より古いログ（起動時）、１か月より古いレジのバックアップ（最初のレジ読込後）、
    ' ２か月より古いハンディーのバックアップと 700 KB を超えた Handy.Log（終了時）
    <Fact>
    Public Sub CleanUp_OldLogsBackupsAndBigHandyLog()
        Using run As New ProgramRun(), x As New XWindows()
            ' Log names carry their date, and 31 and 29 days back sit on either side of the 30-day
            ' limit.
            Dim oldLog As String = Path.Combine(run.LogDir, Today.AddDays(-31).ToString("yyyyMMdd") & "_MT0103B.LOG")
            Dim newLog As String = Path.Combine(run.LogDir, Today.AddDays(-29).ToString("yyyyMMdd") & "_MT0103B.LOG")
            Dim regBack As String = Path.Combine(run.FtpRoot, "KAISYA1", "TEN00001", "REG001", "BackUP")
            Dim htBack As String = Path.Combine(run.HandyDir, "10.0.0.1", "Data_Bak")
            Directory.CreateDirectory(regBack)
            Directory.CreateDirectory(htBack)
            For Each f As String In {oldLog, newLog, Path.Combine(regBack, "old-SEND.CSV"), Path.Combine(regBack, "new-SEND.CSV"), Path.Combine(htBack, "old.dat"), Path.Combine(htBack, "new.dat")}
                File.WriteAllText(f, "x")
            Next
            ' Mono は作成日時を更新日時から取る
            File.SetLastWriteTime(Path.Combine(regBack, "old-SEND.CSV"), Now.AddMonths(-1).AddDays(-1))
            File.SetLastWriteTime(Path.Combine(regBack, "new-SEND.CSV"), Now.AddMonths(-1).AddDays(1))
            ' Each backup pair is set one day past and one day short of its limit, so it straddles
            ' the boundary. The limit is one month for register backups and two months for handy
            ' backups.
            File.SetLastWriteTime(Path.Combine(htBack, "old.dat"), Now.AddMonths(-2).AddDays(-1))
            File.SetLastWriteTime(Path.Combine(htBack, "new.dat"), Now.AddMonths(-2).AddDays(1))
            ' New Byte(700*1024) takes an upper bound, not a length, so the file is 700*1024+1
            ' bytes, one byte over 700 KB.
            File.WriteAllBytes(Path.Combine(run.HandyDir, "Handy.Log"), New Byte(700 * 1024) {})
            ' The REGMF row gives the program a register to read, which triggers the register
            ' backup cleanup.
            Db.Exec("insert into REGMF (KAISYA, TENPO, CD, OPEN_SW, TANMATU) values (1, 1, 1, 0, 'MATE')")
            run.Start()
            ' Once old-SEND.CSV is gone, the startup log cleanup has run. The handy backup cleanup
            ' waits for exit, so old.dat must still exist.
            Assert.True(run.WaitFor(Function() Not File.Exists(Path.Combine(regBack, "old-SEND.CSV"))), run.Log)
            Assert.False(File.Exists(oldLog))
            Assert.True(File.Exists(newLog))
            Assert.True(File.Exists(Path.Combine(regBack, "new-SEND.CSV")))
            Assert.True(File.Exists(Path.Combine(htBack, "old.dat")))
            x.ShiftClick(x.Find("終了"))
            Assert.True(run.Process.WaitForExit(15000), run.Log)
            Assert.False(File.Exists(Path.Combine(htBack, "old.dat")))
            Assert.True(File.Exists(Path.Combine(htBack, "new.dat")))
            ' At exit Handy.Log is moved rather than deleted: it leaves HandyDir and reappears in
            ' HandyDir/Data_Bak with the same length.
            Assert.False(File.Exists(Path.Combine(run.HandyDir, "Handy.Log")))
            Assert.Equal(700 * 1024 + 1, New FileInfo(Path.Combine(run.HandyDir, "Data_Bak", "Handy.Log")).Length)
        End Using
    End Sub
End Class

' Xvfb 上のプログラムの窓を名前で探し、窓へ X のイベント（クリック、Shift、閉じるボタン）を送る
Public Class XWindows
    Implements IDisposable

    Private Declare Function XOpenDisplay Lib "libX11.so.6" (ByVal name As IntPtr) As IntPtr
    Private Declare Function XDefaultRootWindow Lib "libX11.so.6" (ByVal d As IntPtr) As IntPtr
    Private Declare Function XQueryTree Lib "libX11.so.6" (ByVal d As IntPtr, ByVal w As IntPtr, ByRef root As IntPtr, ByRef parent As IntPtr, ByRef children As IntPtr, ByRef n As Integer) As Integer
    Private Declare Function XFetchName Lib "libX11.so.6" (ByVal d As IntPtr, ByVal w As IntPtr, ByRef name As IntPtr) As Integer
    Private Declare Function XGetGeometry Lib "libX11.so.6" (ByVal d As IntPtr, ByVal w As IntPtr, ByRef root As IntPtr, ByRef x As Integer, ByRef y As Integer, ByRef width As Integer, ByRef height As Integer, ByRef border As Integer, ByRef depth As Integer) As Integer
    Private Declare Function XSendEvent Lib "libX11.so.6" (ByVal d As IntPtr, ByVal w As IntPtr, ByVal propagate As Integer, ByVal mask As IntPtr, ByVal ev As IntPtr) As Integer
    Private Declare Function XInternAtom Lib "libX11.so.6" (ByVal d As IntPtr, ByVal name As String, ByVal onlyIfExists As Integer) As IntPtr
    Private Declare Function XKeysymToKeycode Lib "libX11.so.6" (ByVal d As IntPtr, ByVal keysym As IntPtr) As Byte
    Private Declare Function XFree Lib "libX11.so.6" (ByVal p As IntPtr) As Integer
    Private Declare Function XFlush Lib "libX11.so.6" (ByVal d As IntPtr) As Integer
    Private Declare Function XCloseDisplay Lib "libX11.so.6" (ByVal d As IntPtr) As Integer

    ''' <summary>
    ''' One display connection, opened with a null name, is shared by every call and closed in
    ''' Dispose.
    ''' </summary>
    Private ReadOnly mDisplay As IntPtr = XOpenDisplay(IntPtr.Zero)

    ' 名前がその文字で始まる窓（なければ 0）
    Public Function Find(ByVal strName As String, Optional ByVal w As IntPtr = Nothing) As IntPtr
        ' A default of Nothing arrives as IntPtr.Zero, so a top-level call starts at the root
        ' window.
        If w = IntPtr.Zero Then w = XDefaultRootWindow(mDisplay)
        Dim p As IntPtr
        If XFetchName(mDisplay, w, p) <> 0 AndAlso p <> IntPtr.Zero Then
            Dim b As New List(Of Byte)
            ' XFetchName returns a NUL-terminated C string. It is copied byte by byte and decoded
            ' as UTF-8, so Japanese titles compare correctly.
            Do While Marshal.ReadByte(p, b.Count) <> 0
                b.Add(Marshal.ReadByte(p, b.Count))
            Loop
            XFree(p)
            If Encoding.UTF8.GetString(b.ToArray()).StartsWith(strName) Then Return w
        End If
        ' The search is depth-first: a window's own name is checked before its children's, and the
        ' first match in that order is returned.
        For Each c As IntPtr In Children(w)
            Dim r As IntPtr = Find(strName, c)
            If r <> IntPtr.Zero Then Return r
        Next
        Return IntPtr.Zero
    End Function

    ''' <summary>
    ''' Lists the direct children through XQueryTree, reading the returned array pointer by pointer
    ''' before freeing it. On failure, or with no children, the list is empty.
    ''' </summary>
    Private Function Children(ByVal w As IntPtr) As List(Of IntPtr)
        Dim root, parent, p As IntPtr, n As Integer
        Dim lst As New List(Of IntPtr)
        If XQueryTree(mDisplay, w, root, parent, p, n) <> 0 AndAlso p <> IntPtr.Zero Then
            For i As Integer = 0 To n - 1
                lst.Add(Marshal.ReadIntPtr(p, i * IntPtr.Size))
            Next
            XFree(p)
        End If
        Return lst
    End Function

    ''' <summary>
    ''' Returns width and height as "WxH", for example "490x50". The XGetGeometry result is ignored,
    ''' so a failed call gives "0x0".
    ''' </summary>
    Public Function Size(ByVal w As IntPtr) As String
        Dim root As IntPtr, x, y, width, height, border, depth As Integer
        XGetGeometry(mDisplay, w, root, x, y, width, height, border, depth)
        Return width & "x" & height
    End Function

    ' XEvent（192 バイト）を作って送る。64 ビットの配置：type 0、window 32、以降は種類ごと
    Private Sub Send(ByVal w As IntPtr, ByVal intType As Integer, ByVal ParamArray offsetValues() As Long)
        ' Zero-fills 192 bytes, writes the type and window, then applies offsetValues in triples
        ' of offset, value and width. A width of 8 writes an Int64 and anything else an Int32. For
        ' example, 64, 5, 4 writes the 32-bit value 5 at offset 64.
        Dim ev As IntPtr = Marshal.AllocHGlobal(192)
        For i As Integer = 0 To 191
            Marshal.WriteByte(ev, i, 0)
        Next
        Marshal.WriteInt32(ev, 0, intType)
        Marshal.WriteInt64(ev, 32, w.ToInt64())
        For i As Integer = 0 To offsetValues.Length - 1 Step 3
            If offsetValues(i + 2) = 8 Then Marshal.WriteInt64(ev, CInt(offsetValues(i)), offsetValues(i + 1)) Else Marshal.WriteInt32(ev, CInt(offsetValues(i)), CInt(offsetValues(i + 1)))
        Next
        ' Propagate 0 with an empty event mask delivers the event straight to w.
        XSendEvent(mDisplay, w, 0, IntPtr.Zero, ev)
        XFlush(mDisplay)
        Marshal.FreeHGlobal(ev)
    End Sub

    ' ボタンの窓の中の窓（クライアント）で左ボタンを押して離す（x 64・y 68・same_screen 88・button 84）
    Public Sub Click(ByVal w As IntPtr)
        ' Clicks the first child, so w must have at least one child or the indexing throws. Type 4
        ' is ButtonPress and 5 is ButtonRelease at (5,5); the release also sets the state at
        ' offset 80 to Button1Mask (&H100).
        Dim c As IntPtr = Children(w)(0)
        Send(c, 4, 64, 5, 4, 68, 5, 4, 84, 1, 4, 88, 1, 4)
        Send(c, 5, 64, 5, 4, 68, 5, 4, 84, 1, 4, 88, 1, 4, 80, &H100, 4)
    End Sub

    ' 左 Shift を押したまま（keycode 84・same_screen 88）クリックする
    Public Sub ShiftClick(ByVal w As IntPtr)
        ' Sends a KeyPress (type 2) for the keycode of the Shift_L keysym &HFFE1, with no key
        ' release, and then the click.
        Send(Children(w)(0), 2, 84, XKeysymToKeycode(mDisplay, New IntPtr(&HFFE1)), 4, 88, 1, 4)
        Click(w)
    End Sub

    ' 窓の閉じるボタン：WM_PROTOCOLS の WM_DELETE_WINDOW（message_type 40・format 48・data 56）
    Public Sub CloseBox(ByVal w As IntPtr)
        ' Type 33 is ClientMessage. Format 32 marks the data as 32-bit items, and the first item
        ' carries the WM_DELETE_WINDOW atom, as when the close box is pressed.
        Send(w, 33, 40, XInternAtom(mDisplay, "WM_PROTOCOLS", 0).ToInt64(), 8, 48, 32, 4, 56, XInternAtom(mDisplay, "WM_DELETE_WINDOW", 0).ToInt64(), 8)
    End Sub

    ''' <summary>
    ''' Closes the shared connection, after which no other method can be used.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        XCloseDisplay(mDisplay)
    End Sub
End Class
