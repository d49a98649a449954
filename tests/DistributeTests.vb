' 仕事 7：レジへのマスター配信（配信待ちの S* 表 → 各レジの HSEND.CSV・PSEND.CSV）
Imports System.Reflection

Public Class DistributeTests

    ''' <summary>
    ''' Returns an empty array when the file is absent, so a register that got nothing gives length
    ''' 0 instead of throwing. Lines are read with the ProgramRun.Sjis encoding.
    ''' </summary>
    Private Shared Function CsvLines(ByVal strDir As String, ByVal strName As String) As String()
        Dim f As String = Path.Combine(strDir, strName)
        Return If(File.Exists(f), File.ReadAllLines(f, ProgramRun.Sjis), New String() {})
    End Function

    ' HSEND.CSV の商品行（区分 1）の商品コード
    Private Shared Function ProductCodes(ByVal strDir As String) As String()
        ' Keeps only product lines (those starting with "1,") and takes the third comma field. For
        ' example, "1,0,4901234567890,0,5,..." yields "4901234567890".
        Return CsvLines(strDir, "HSEND.CSV").Where(Function(l) l.StartsWith("1,")).Select(Function(l) l.Split(","c)(2)).ToArray()
    End Function

    Private Shared Function Queued(ByVal strTable As String) As Long
        ' Counts every row still waiting in the named table. Distribution deletes rows as it sends
        ' them, so 0 means the queue is drained.
        Return CLng(Db.Scalar("select count(*) from " & strTable))
    End Function

    <Fact>
    Public Sub Distribute_WritesHsendAndPsendToEachOpenRegister_AndEmptiesTheQueues()
        Using run As New ProgramRun()
            ' Registers 1 and 2 have OPEN_SW 0 and register 3 has OPEN_SW 1. The test expects
            ' files for 1 and 2 only.
            Db.Exec("insert into REGMF (KAISYA, TENPO, CD, TANMATU, OPEN_SW) values (1, 1, 1, 'MATE', 0), (1, 1, 2, 'MATE', 0), (1, 1, 3, 'MATE', 1)")
            ' 部門 10 は変換表（その他名 75）で 5 になり、外税コード 9 は部門の消費税区分 3 になる
            Db.Exec("insert into BUMON (KAISYA, CD, URITAX, NM) values (1, 10, 3, 'B10')")
            Db.Exec("insert into SNAME (KAISYA, MAIN, SUB, VALUE1) values (1, 75, 10, 5)")
            ' The second product has department 20, which has no SNAME 75 row, and tax code 2.
            ' Both values are expected unchanged in its HSEND line.
            Db.Exec("insert into SSYOHN (KAISYA, TENPO, CD, BUMON, URITAX, UKIN, NM) values (1, 1, 4901234567890, 10, 9, 198.75, '緑茶'), (1, 1, 4901234567891, 20, 2, 300, 'B')")
            Db.Exec("insert into SBUMON (KAISYA, CD, URITAX, NM) values (1, 10, 1, 'B10')")
            ' Pattern 1 has keys 1 and 2 and pattern 2 has key 1, so PSEND has three key lines in
            ' two pattern blocks.
            Db.Exec("insert into SFSCKEY (KAISYA, TENPO, PATTERN, PAGE, KEY_NO, KEY_CD, BACKCOLOR) values (1, 1, 1, 1, 1, 11, 'RED'), (1, 1, 1, 1, 2, 12, 'BLUE'), (1, 1, 2, 1, 1, 21, '')")
            run.Start()
            ' Waits until all three queues are empty. run.Log is the failure message, so a timeout
            ' shows what the program logged.
            Assert.True(run.WaitFor(Function() Queued("SSYOHN") + Queued("SBUMON") + Queued("SFSCKEY") = 0), run.Log)

            For Each intReg As Integer In {1, 2}
                ' RegDir creates the folder, so reading an unsent file here gives an empty array
                ' rather than an error.
                Dim d As String = PosJournalTests.RegDir(run, 1, intReg)
                Dim hsend() As String = CsvLines(d, "HSEND.CSV")
                ' Two product lines (type 1) come first, then the one department line (type 2).
                Assert.Equal(3, hsend.Length)
                ' This shows the conversions: department 10 becomes 5, tax code 9 becomes 3, and
                ' the price 198.75 appears as 198.
                Assert.StartsWith("1,0,4901234567890,0,5,0,0,0,0,3,0,0,198,", hsend(0))
                Assert.Contains(",緑茶,", hsend(0))
                Assert.StartsWith("1,0,4901234567891,0,20,0,0,0,0,2,0,0,300,", hsend(1))
                ' The department line carries the SBUMON code 10 converted to 5, the same mapping
                ' as the product's department.
                Assert.StartsWith("2,0,5,0,", hsend(2))
                Dim psend() As String = CsvLines(d, "PSEND.CSV")
                ' The first character of each line is 0, 1, 1, 9 for pattern 1 and 0, 1, 9 for
                ' pattern 2.
                Assert.Equal("0,1,1,9,0,1,9", String.Join(",", psend.Select(Function(l) l.Substring(0, 1))))
                Assert.EndsWith(",2,000001", psend(0))
                ' The third line is key 2 of pattern 1: key code 12, colour BLUE.
                Assert.Equal("1,2,60,0,1,2,0,12,0,BLUE,,,", psend(2))
                Assert.StartsWith("9,3,60,", psend(3))
                Assert.EndsWith(",1,000002", psend(4))
            Next
            ' 閉じたレジ（OPEN_SW 1）には送らない
            Assert.False(File.Exists(Path.Combine(run.FtpRoot, "KAISYA1", "TEN00001", "REG003", "HSEND.CSV")))
        End Using
    End Sub

    ' 店舗ロック（その他名 999/40）あり：商品は店舗 0 の行を会社の全店へ。なし：店舗ごとの行をその店へ
    <Theory, InlineData(1), InlineData(0)>
    Public Sub Distribute_ProductsFollowTheStoreLock(ByVal intLock As Integer)
        Using run As New ProgramRun()
            ' The @p0 parameter gets intLock, so the same test runs with the store lock on (1) and
            ' off (0).
            Db.Exec("insert into SNAME (KAISYA, MAIN, SUB, VALUE1) values (1, 999, 40, @p0)", intLock)
            Db.Exec("insert into REGMF (KAISYA, TENPO, CD, TANMATU) values (1, 1, 1, 'MATE'), (1, 2, 1, 'MATE')")
            ' CD 100 is the store-0 row and CD 101 is store 1's own row. Each mode should send one
            ' of them and leave the other queued.
            Db.Exec("insert into SSYOHN (KAISYA, TENPO, CD, NM) values (1, 0, 100, 'ALL'), (1, 1, 101, 'T1')")
            ' 部門は会社の全店へ（会社ごとの表は最後に出るので、消えたら一巡終わり）
            Db.Exec("insert into SBUMON (KAISYA, CD, NM) values (1, 10, 'B10')")
            run.Start()
            Assert.True(run.WaitFor(Function() Queued("SBUMON") = 0), run.Log)
            Dim strStore1 As String = PosJournalTests.RegDir(run, 1, 1)
            Dim strStore2 As String = PosJournalTests.RegDir(run, 2, 1)
            If intLock = 1 Then
                ' With the lock on, row 100 goes to both stores and is deleted. Row 101 stays in
                ' SSYOHN.
                Assert.Equal({"100"}, ProductCodes(strStore1))
                Assert.Equal({"100"}, ProductCodes(strStore2))
                Assert.Equal("101", Db.Scalar("select CD from SSYOHN").ToString())
            Else
                ' With the lock off, 101 goes only to store 1 and store 2 gets no product lines.
                ' Row 100 stays queued.
                Assert.Equal({"101"}, ProductCodes(strStore1))
                Assert.Empty(ProductCodes(strStore2))
                Assert.Equal("100", Db.Scalar("select CD from SSYOHN").ToString())
            End If
            ' In both modes, store 2 receives exactly one department line.
            Assert.Single(CsvLines(strStore2, "HSEND.CSV").Where(Function(l) l.StartsWith("2,")))
        End Using
    End Sub

    ' 他から開かれて書けない HSEND.CSV があれば行は配信待ちのまま残り、次の回で出る（Mono は別プロセスの共有ロックを見ないので同じプロセスで開く）
    <Fact>
    Public Sub Distribute_HsendHeldOpen_KeepsRowsQueuedForALaterPass()
        Using run As New ProgramRun()
            Db.Exec("insert into REGMF (KAISYA, TENPO, CD, TANMATU) values (1, 1, 1, 'MATE')")
            Db.Exec("insert into SSYOHN (KAISYA, TENPO, CD, NM) values (1, 1, 100, 'A')")
            ' These globals are set by hand because Distribute runs in-process here without the
            ' program's normal start-up. fncInitDB returns "" on success.
            glstBoxLog = New Windows.Forms.ListBox
            gstrIniLOG_PATH = run.LogDir
            gintIni会社 = 1
            gobjCommDB.Xml初期設定.Xmlオラクル = Db.ConnectionString
            Assert.Equal("", fncInitDB())
            Using frm As New frmMT0103B()
                ' The private mudtXmlIni field is set by reflection to point the FTP root at the
                ' test folder. TenpoTitle is left empty.
                GetType(frmMT0103B).GetField("mudtXmlIni", BindingFlags.NonPublic Or BindingFlags.Instance) _
                    .SetValue(frm, New frmMT0103B.XmlData With {.XmlFtpRoot = run.FtpRoot, .XmlTenpoTitle = ""})
                ' Calls the private Distribute method with the REGMF rows as its DataTable
                ' argument. It is wrapped in an Action so it can run twice.
                Dim distribute As Action = Sub() GetType(frmMT0103B).GetMethod("Distribute", BindingFlags.NonPublic Or BindingFlags.Instance) _
                    .Invoke(frm, {Db.Rows("select * from REGMF")})
                Dim hsend As String = Path.Combine(PosJournalTests.RegDir(run, 1, 1), "HSEND.CSV")
                ' FileMode.Create truncates HSEND.CSV to 0 bytes, and FileShare.None keeps
                ' Distribute from opening it while the handle is held.
                Using held As New FileStream(hsend, FileMode.Create, FileAccess.ReadWrite, FileShare.None)
                    distribute()
                End Using
                ' The empty file shows nothing was written. PGMID MT0103 on the row shows it was
                ' marked but kept in the queue.
                Assert.Equal(0L, New FileInfo(hsend).Length)
                Assert.Equal("MT0103", Db.Scalar("select PGMID from SSYOHN where CD = 100"))
                ' The handle is now released, so this second pass writes product 100 and deletes
                ' the queued row.
                distribute()
                Assert.Equal({"100"}, ProductCodes(Path.GetDirectoryName(hsend)))
                Assert.Equal(0L, Queued("SSYOHN"))
            End Using
        End Using
    End Sub
End Class
