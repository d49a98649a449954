' 仕事 2：ハンディの *HT.dat（棚卸 10/11、売価変更 30、不正レコード、フラグ B/C/E、結果表示）
Public Class HandyTests

    Private Const IP As String = "192.168.1.10"
    Private Const JAN_A As Long = 4900000000011
    Private Const JAN_SET As Long = 4900000000028

    ' 店舗 1、部門 10（税 10%）、単品 A と、構成 2 品のセット品
    Private Shared Sub SeedMasters()
        Db.Exec("insert into TENPO (KAISYA, CD, NM) values (1, 1, '本店')")
        Db.Exec("insert into BUMON (KAISYA, CD, NM, TAXNO) values (1, 10, '雑貨', 1)")
        Db.Exec("insert into TAXMF (KAISYA, CD, RITU1) values (1, 1, 10)")
        Db.Exec("insert into SYOHN (KAISYA, TENPO, CD, NM, BUMON, DKIN, UKIN, SETKUB) values " & _
                "(1, 1, @p0, '単品Ａ', 10, 100, 200, 0), (1, 1, @p1, 'セット', 10, 300, 500, 1), " & _
                "(1, 1, 4900000000035, '構成１', 10, 50, 80, 0), (1, 1, 4900000000042, '構成２', 10, 70, 90, 0)", JAN_A, JAN_SET)
        Db.Exec("insert into SETMF (KAISYA, TENPO, CD, GYO, JAN, KOSU, DKIN, UKIN) values " & _
                "(1, 1, @p0, 1, 4900000000035, 2, 50, 80), (1, 1, @p0, 2, 4900000000042, 1, 70, 90)", JAN_SET)
    End Sub

    <Fact>
    Public Sub HtDat_StocktakeAndPriceChange_BecomeSlipBaihenAndFlags()
        Using run As New ProgramRun()
            SeedMasters()
            run.Start()
            ' The three records are a stocktake of A with quantity 5 and terminal price 250, a
            ' stocktake of the set with quantity 3, and a price change of A to 180.
            run.PutHandyFile(IP, "0001HT.dat", HtRec("10", 1, 1, "00000001", JAN_A, 5, intBaika:=250), HtRec("10", 1, 1, "00000001", JAN_SET, 3), HtRec("30", 1, 1, "00000001", JAN_A, 0, intBaika:=180))
            Assert.True(run.WaitFor(Function() run.Log.Contains("送信処理 終了")), run.Log)
            ' The log's summary line reports 3 records, 0 invalid and 0 write failures.
            Assert.True(run.Log.Contains("対象件数=3    不正件数=0    書込失敗件数=0"), run.Log)

            Dim dtbT As DataTable = Db.Rows("select * from TNATZT")
            Assert.Equal(1, dtbT.Rows.Count)
            ' All three stocktake lines fit one slip, so there is one header with slip number 1
            ' and person 7.
            Assert.Equal(1, CInt(dtbT.Rows(0)("denp")))
            Assert.Equal(7L, CLng(dtbT.Rows(0)("tanto")))
            Dim dtbM As DataTable = Db.Rows("select jan, gyo, bgyo, kosu, dkei, ukeis, mkubn from TNATZM order by gyo, bgyo")
            ' The four detail rows are A, the set, and the set's two components.
            Assert.Equal(4, dtbM.Rows.Count)
            Assert.Equal(JAN_A, CLng(dtbM.Rows(0)("jan")))
            ' The cost total uses the master cost: 100 × 5 = 500.
            Assert.Equal(500D, CDec(dtbM.Rows(0)("dkei")))
            Assert.Equal(1375D, CDec(dtbM.Rows(0)("ukeis")))      ' 端末の売価 250 の税込 275 × 5
            ' The set row carries mkubn 1.
            Assert.Equal(1, CInt(dtbM.Rows(1)("mkubn")))
            Assert.Equal(6D, CDec(dtbM.Rows(2)("kosu")))          ' 構成１：2 × 3
            ' Component rows take the set's gyo and are told apart by bgyo.
            Assert.Equal(CInt(dtbM.Rows(1)("gyo")), CInt(dtbM.Rows(3)("gyo")))

            ' 売価変更は１行、固定長のまま（先頭から記録で BOM なし、CR LF）
            Assert.Equal(ProgramRun.Sjis.GetBytes(HtRec("30", 1, 1, "00000001", JAN_A, 0, intBaika:=180) & vbCrLf), File.ReadAllBytes(Path.Combine(run.HandyDir, "HtBaihen.dat")))
            Assert.Equal("CCC", run.Flags())
            Assert.False(File.Exists(Path.Combine(run.HandyDir, "HtErr.dat")))
            ' The handled file is moved to Data_Bak inside the terminal's IP folder.
            Assert.True(File.Exists(Path.Combine(run.HandyDir, IP, "Data_Bak", "0001HT.dat")))
        End Using
    End Sub

    ' 不正レコード：HtErr.dat に理由、フラグ E（エラーOK モードでは売価変更は未登録でも残る）。棚卸の未登録商品は TNAERR 付きで明細に残る
    <Theory>
    <InlineData("0", "EEEEC", 0)>
    <InlineData("1", "CCEEC", 2)>
    Public Sub HtDat_BadRecords_GoToHtErrWithReason(ByVal strErrOK As String, ByVal strFlags As String, ByVal intBaihen As Integer)
        Using run As New ProgramRun() With {.ErrOK = strErrOK}
            SeedMasters()
            run.Start()
            ' Replaces the 5 characters at offset 30 with "00A05", giving a quantity field that is
            ' not numeric.
            Dim strBadQty As String = HtRec("10", 1, 1, "00000001", JAN_A, 5).Remove(30, 5).Insert(30, "00A05")
            ' The five bad records are: a price change for an unknown JAN, a price change for
            ' store 9, kind 99, the bad quantity, and a stocktake of an unknown JAN.
            run.PutHandyFile(IP, "0002HT.dat", HtRec("30", 1, 1, "00000001", 4900000000998, 0, intBaika:=100), HtRec("30", 9, 1, "00000001", JAN_A, 0, intBaika:=100), _
                             HtRec("99", 1, 1, "00000001", JAN_A, 1), strBadQty, HtRec("10", 1, 1, "00000001", 4900000000998, 4))
            Assert.True(run.WaitFor(Function() run.Log.Contains("送信処理 終了")), run.Log)
            Assert.True(run.Log.Contains("対象件数=5    不正件数=5    書込失敗件数=0"), run.Log)
            ' The last record is C in both modes. With ErrOK 1, the two price changes are also C
            ' and both land in HtBaihen.dat.
            Assert.Equal(strFlags, run.Flags())

            Dim strErr As String() = File.ReadAllLines(Path.Combine(run.HandyDir, "HtErr.dat"), ProgramRun.Sjis)
            Assert.Equal(5, strErr.Length)
            Assert.Contains("　／商品未登録,本店", strErr(0))
            ' The error line starts with the record's kind and the store field as sent ("0009").
            Assert.StartsWith("30,0009,", strErr(1))
            Assert.Contains("　／店舗未登録0009", strErr(1))
            Assert.Contains("　／不正区分 = 99,本店", strErr(2))
            Assert.Contains("数量が数値でない 00A05", strErr(3))
            Assert.Contains("　／商品未登録", strErr(4))

            Assert.Equal(1L, CLng(Db.Scalar("select count(*) from TNATZM where JAN = 4900000000998 and TNAERR = 1")))
            Dim f As String = Path.Combine(run.HandyDir, "HtBaihen.dat")
            Assert.Equal(intBaihen, If(File.Exists(f), File.ReadAllLines(f).Length, 0))
        End Using
    End Sub

    ' 棚卸伝票は SYSTM.TADENGYO 行で分かれ、号機が変わると閉じる
    <Fact>
    Public Sub HtDat_Stocktake_SplitsAtLineLimitAndOnTerminalChange()
        Using run As New ProgramRun()
            SeedMasters()
            ' TADENGYO 2 allows two lines per stocktake slip.
            Db.Exec("update SYSTM set TADENGYO = 2")
            run.Start()
            ' The third HtRec argument is the terminal (HTNO). Kinds 10 and 11 fill slip 1/1, the
            ' third line opens 1/2, and terminal 2 starts its own slip 2/1.
            run.PutHandyFile(IP, "0003HT.dat", HtRec("10", 1, 1, "00000001", JAN_A, 1), HtRec("11", 1, 1, "00000001", JAN_A, 2), HtRec("10", 1, 1, "00000001", JAN_A, 3), HtRec("10", 1, 2, "00000001", JAN_A, 4))
            Assert.True(run.WaitFor(Function() run.Log.Contains("送信処理 終了")), run.Log)
            ' Uses PostgreSQL string_agg and :: casts to list quantities per slip in line order.
            Dim dtb As DataTable = Db.Rows("select t.HTNO, t.DENP, string_agg(m.KOSU::int::text, ',' order by m.GYO) as k " & _
                                           "from TNATZT t join TNATZM m using (KAISYA, TENPO, HTNO, DENP, KUBN) group by t.HTNO, t.DENP order by 1, 2")
            Assert.Equal({"1/1:1,2", "1/2:3", "2/1:4"}, dtb.Rows.Cast(Of DataRow).Select(Function(r) r("htno").ToString & "/" & r("denp").ToString & ":" & r("k").ToString).ToArray())
            Assert.Equal("CCCC", run.Flags())
        End Using
    End Sub

    ' 端末のフォルダーが 65 を超えても順に読む（どのフォルダーの番でも同じ棚卸ファイル）
    <Fact>
    Public Sub HtDat_MoreThan65TerminalFolders_AreStillRead()
        Using run As New ProgramRun()
            SeedMasters()
            ' 66 terminal folders each get a file with the same name. They are placed before Start
            ' so all are present on the first pass.
            For i As Integer = 1 To 66
                run.PutHandyFile("10.0.0." & i, "0004HT.dat", HtRec("10", 1, 1, "00000001", JAN_A, 1))
            Next
            run.Start()
            Assert.True(run.WaitFor(Function() run.Log.Contains("送信処理 終了")), run.Log)
            ' Only checks that some stocktake lines were written, not how many.
            Assert.NotEqual(0L, CLng(Db.Scalar("select count(*) from TNATZM")))
        End Using
    End Sub

End Class
