' 仕事 2（発注 20）：ハンディーの発注レコードが fnc発注処理 → clsHACF で発注ファイル HACF の行になる
Public Class HacfTests

    ''' <summary>
    ''' Supplier 501 has HAHOU 2 and department 10 has GRUP 3; these are the values asserted as
    ''' HAHOU and BUNRI. Product 4900000000035 names supplier 999, which has no SIIRE row.
    ''' </summary>
    Private Shared Sub Seed()
        Db.Exec("insert into TENPO (KAISYA, CD, NM) values (1, 1, '本店')")
        Db.Exec("insert into BUMON (KAISYA, CD, NM, GRUP) values (1, 10, '食品', 3)")
        Db.Exec("insert into SIIRE (KAISYA, CD, NM, HAHOU) values (1, 501, '山田商事', 2)")
        ' 税区分 1：原価・売価は商品マスターのまま／税区分 2：ハンディーの原価・売価がそのまま税込にも
        Db.Exec("insert into SYOHN (KAISYA, TENPO, CD, NM, BUMON, SIIRE, SIRTAX, DKIN, DKINS, UKIN, UKINS) values " & _
                "(1, 1, 4900000000011, '緑茶', 10, 501, 1, 100, 108, 150, 162), " & _
                "(1, 1, 4900000000028, '麦茶', 10, 501, 2, 90, 90, 130, 130), " & _
                "(1, 1, 4900000000035, '番茶', 10, 999, 1, 70, 77, 100, 110)")
    End Sub

    ''' <summary>
    ''' Returns "" when HtErr.dat does not exist, so the Contains checks in WaitFor just keep
    ''' polling.
    ''' </summary>
    Private Shared Function HtErr(ByVal run As ProgramRun) As String
        Dim f As String = Path.Combine(run.HandyDir, "HtErr.dat")
        Return If(File.Exists(f), File.ReadAllText(f, ProgramRun.Sjis), "")
    End Function

    <Fact>
    Public Sub HtDat_OrdersBecomeOrderLines_UnknownSupplierToHtErr()
        Using run As New ProgramRun()
            Seed()
            run.Start()
            ' The handy file is dropped only after the program has created Data_Bak.
            Assert.True(run.WaitFor(Function() Directory.Exists(Path.Combine(run.HandyDir, "Data_Bak"))), run.Log)
            ' Record 1 uses the master prices, since its tax class is 1. Record 2 (tax class 2)
            ' carries 150 and 298, which go into both the pre-tax and tax-included columns. Record
            ' 3 has the unknown supplier.
            run.PutHandyFile("192.168.0.11", "001HT.dat", HtRec("20", 1, 1, "00250415", 4900000000011, 12), HtRec("20", 1, 1, "00250415", 4900000000028, 5, 0, 150, 298), HtRec("20", 1, 1, "00250415", 4900000000035, 3))
            ' The condition needs three HACF rows, including the cancelled one, plus the HtErr
            ' line. Both are required before the assertions run.
            Assert.True(run.WaitFor(Function() Db.Scalar("select count(*) from HACF") = 3 AndAlso HtErr(run).Contains("／仕入先未登録")), run.Log & HtErr(run))

            Dim dt As DataTable = Db.Rows("select * from HACF where ERFLAG = 0 order by JAN")
            Assert.Equal(2, dt.Rows.Count)
            Dim r1 As DataRow = dt.Rows(0), r2 As DataRow = dt.Rows(1)
            For Each r As DataRow In dt.Rows
                Assert.Equal(501, CInt(r("SIIRE")))
                Assert.Equal("山田商事", r("SIIRENM"))
                ' The record's date field "00250415" is stored as NDATE 20250415. HDATE is the day
                ' of processing.
                Assert.Equal(20250415, CInt(r("NDATE")))
                Assert.Equal(CInt(Today.ToString("yyyyMMdd")), CInt(r("HDATE")))
                Assert.Equal(1, CInt(r("TENPO")))
                Assert.Equal(7L, CLng(r("TANTO")))
                Assert.Equal(2, CInt(r("HAHOU")))
                Assert.Equal(3, CInt(r("BUNRI")))
            Next
            ' For tax class 1, master values are copied as is: DKIN 100, DKINS 108, UKIN 150,
            ' UKINS 162, with quantity 12.
            Assert.Equal({4900000000011D, 12D, 100D, 108D, 150D, 162D}, {CDec(r1("JAN")), r1("KOSU"), r1("DKIN"), r1("DKINS"), r1("UKIN"), r1("UKINS")})
            Assert.Equal({4900000000028D, 5D, 150D, 150D, 298D, 298D}, {CDec(r2("JAN")), r2("KOSU"), r2("DKIN"), r2("DKINS"), r2("UKIN"), r2("UKINS")})
            ' 仕入先未登録の発注は取消（ERFLAG 1）の行になり、HtErr.dat に残る
            Assert.Equal(999, CInt(Db.Scalar("select SIIRE from HACF where ERFLAG = 1")))
            Assert.Contains("4900000000035", HtErr(run).Split({vbCrLf}, StringSplitOptions.None).Single(Function(l) l.Contains("／仕入先未登録")))
            ' 記録のフラグは C（控えの HtALL.dat）
            Dim strBak As String = Path.Combine(run.HandyDir, "Data_Bak", "HtALL.dat")
            Assert.True(run.WaitFor(Function() File.Exists(strBak)), run.Log)
            ' All three records are flagged C, including the unknown-supplier one, because it was
            ' still written as an ERFLAG 1 row.
            Assert.Equal("CCC", run.Flags())
        End Using
    End Sub

    <Fact>
    Public Sub HtDat_Mate2_RefusesOrders()
        Using run As New ProgramRun()
            Seed()
            ' With Mate "2", order records (kind 20) are refused. Nothing reaches HACF, the record
            ' is flagged E, and HtErr gets a "／発注データ" line.
            run.Mate = "2"
            run.Start()
            Assert.True(run.WaitFor(Function() Directory.Exists(Path.Combine(run.HandyDir, "Data_Bak"))), run.Log)
            run.PutHandyFile("192.168.0.11", "001HT.dat", HtRec("20", 1, 1, "00250415", 4900000000011, 12))
            Dim strBak As String = Path.Combine(run.HandyDir, "Data_Bak", "HtALL.dat")
            Assert.True(run.WaitFor(Function() File.Exists(strBak) AndAlso HtErr(run).Contains("／発注データ")), run.Log & HtErr(run))
            Assert.Equal(0L, CLng(Db.Scalar("select count(*) from HACF")))
            Assert.Equal("E", run.Flags())
        End Using
    End Sub

    ' fnc発注処理 を直に（0 = 送信済み）：86 桁なら仕入先はレコードから、発注外仕入先・発注日相違は取消行、
    ' 数量 0 は書かずに送信済み、書けなければ 5 秒おいて書き直す。フラグ C は上の起動のテストで見る
    <Fact>
    Public Sub Fnc発注処理_SupplierChecksZeroQuantityAndRetry()
        ' No ProgramRun here: the database is reset and fnc発注処理 is called in-process. This is why
        ' the globals below are set by hand.
        Db.Reset()
        Seed()
        ' Supplier 502 has HAKUBN 1. When it is named in the record it produces "発注外仕入先".
        Db.Exec("insert into SIIRE (KAISYA, CD, NM, HAKUBN) values (1, 502, '発注外', 1)")
        ' HATDATE 1 on the order master for 4900000000028 is checked against gintPC処理日 20250410,
        ' giving "発注日相違".
        Db.Exec("insert into SYOHN_H (KAISYA, TENPO, CD, HATDATE) values (1, 1, 4900000000028, 1)")
        Dim strLog As String = Path.Combine(Path.GetTempPath(), "hacf-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(strLog)
        gobjCommDB.Xml初期設定.Xmlオラクル = Db.ConnectionString
        gintIni会社 = 1
        Assert.Equal("", fncInitDB())
        gstrIniLOG_PATH = strLog : glstBoxLog = New System.Windows.Forms.ListBox
        gintPC処理日 = 20250410 : gint書込失敗件数 = 0
        ' With a record length of 86, the supplier is taken from the record's own field (index 9,
        ' e.g. "00502") before the product's supplier. It is reset to 0 in Finally.
        gintDataKeta = 86
        Dim call1 = Function(lngJAN As Long, intKosu As Integer, strSiire As String, ByRef strErr As String) As Integer
                        ' This is the record split into its 14 fields: kind 20, date "00250415",
                        ' the 13-digit JAN, a 5-digit quantity, and the supplier at index 9.
                        Dim f() As String = {"20", "0001", "001", "00250415", lngJAN.ToString("0000000000000"), intKosu.ToString("00000"), "250410", "101500", "00007", strSiire, "00000", "0000000", "0000000", "0"}
                        ' A one-element array keyed by company 1, store 1 and the JAN is filled by
                        ' fnc商品_get. That row is passed as the product.
                        gobjSYOHN.mudtSYOHN = New clsSYOHN.mclsSYOHN.Data(0) {}
                        gobjSYOHN.mudtSYOHN(0).mintKAISYA = 1 : gobjSYOHN.mudtSYOHN(0).mintTENPO = 1 : gobjSYOHN.mudtSYOHN(0).mlngCD = lngJAN
                        Assert.True(gobjSYOHN.fnc商品_get())
                        strErr = ""
                        Return fnc発注処理(f, gobjSYOHN.mudtSYOHN(0), strErr)
                    End Function
        Try
            Dim strErr As String = ""
            ' 1：レコードの仕入先 502（発注外）が商品の 999 より先
            Assert.Equal(0, call1(4900000000035, 4, "00502", strErr))
            Assert.Equal("　／発注外仕入先", strErr)
            ' 2：発注商品マスターの発注日相違
            Assert.Equal(0, call1(4900000000028, 6, "00000", strErr))
            Assert.Equal("　／発注日相違", strErr)
            ' Both refused orders are in HACF with ERFLAG 1: supplier 502 with quantity 4, and the
            ' product's own supplier 501 with quantity 6.
            Assert.Equal({"502,1,4", "501,1,6"}, Db.Rows("select SIIRE, ERFLAG, KOSU from HACF order by KOSU").Rows.Cast(Of DataRow).Select(Function(r) r(0) & "," & r(1) & "," & CInt(r(2))).ToArray())
            ' 3：数量 0 は書かない
            Assert.Equal(0, call1(4900000000011, 0, "00000", strErr))
            Assert.Equal(2L, CLng(Db.Scalar("select count(*) from HACF")))
            ' 4：表が無い間は書けず、戻ったあとの書き直しで１行
            Db.Exec("alter table HACF rename to HACF_X")
            Dim t As Threading.Tasks.Task = Threading.Tasks.Task.Run(Sub()
                                                                          Threading.Thread.Sleep(2000)
                                                                          Db.Exec("alter table HACF_X rename to HACF")
                                                                      End Sub)
            Dim sw As Stopwatch = Stopwatch.StartNew()
            Assert.Equal(0, call1(4900000000011, 9, "00000", strErr))
            Assert.InRange(sw.Elapsed.TotalSeconds, 4.5, 9)
            t.Wait()
            Assert.Equal(1L, CLng(Db.Scalar("select count(*) from HACF where KOSU = 9 and ERFLAG = 0")))
            ' The failure counter stays 0 because the retry succeeded.
            Assert.Equal(0, gint書込失敗件数)
        Finally
            ' Restores the record length so tests that follow are not affected.
            gintDataKeta = 0
            Directory.Delete(strLog, True)
        End Try
    End Sub
End Class
