' 仕事 2 の一部：ハンディの移動（区分 40/41）と廃棄（91）を移動伝票 IDOTZT / IDOTZM へ
Public Class IdotTests

    Private Const IP As String = "192.168.0.21"

    Private Shared Sub SeedMasters()
        ' Store 2 and store 3 are the transfer targets. Store 9 has no row.
        Db.Exec("insert into TENPO (KAISYA, CD, NM) values (1, 1, '本店'), (1, 2, '駅前店'), (1, 3, '港店')")
        For Each lngJan As Long In {4900000000011, 4900000000028, 4900000000035}
            ' Names come from the JAN mod 100: 4900000000011 gives 商品11. Costs are 100/110 and
            ' prices 150/165, tax excluded/included.
            Db.Exec("insert into SYOHN (KAISYA, TENPO, CD, NM, BUMON, SIRTAX, DKIN, DKINS, UKIN, UKINS) values (1, 1, @p0, @p1, 10, 0, 100, 110, 150, 165)", lngJan, "商品" & (lngJan Mod 100).ToString())
        Next
        ' Store 2 has products 11 and 28 only. Store 3 has no products.
        Db.Exec("insert into SYOHN (KAISYA, TENPO, CD, NM) values (1, 2, 4900000000011, '商品11'), (1, 2, 4900000000028, '商品28')")
    End Sub

    ' 送信処理が終わるまで待ち、処理済みの HtALL.dat の各レコードのフラグを返す
    Private Shared Function RunFlags(ByVal run As ProgramRun) As String
        Assert.True(run.WaitFor(Function() run.Log.Contains("送信処理 終了")), run.Log)
        Return run.Flags()
    End Function

    <Fact>
    Public Sub HtFile_TransferAndDisposal_BecomeTwoSlipsWithTheirLines()
        Using run As New ProgramRun()
            SeedMasters()
            run.Start()
            ' The date field "00010002" holds the from and to stores, 1 to 2. "00010003" sends to
            ' store 3, and kind 91 is a disposal with no store pair.
            run.PutHandyFile(IP, "0001HT.dat", _
                HtRec("40", 1, 1, "00010002", 4900000000011, 3), _
                HtRec("40", 1, 1, "00010002", 4900000000028, 2), _
                HtRec("40", 1, 1, "00010003", 4900000000035, 1), _
                HtRec("91", 1, 1, "00000000", 4900000000035, 1))
            Assert.Equal("CCCC", RunFlags(run))

            Dim dtbT As DataTable = Db.Rows("select KUBN, TENPO, ATEN, DENP, DDATE, TANTO from IDOTZT order by DENP")
            ' 店の組（汎用）が変わると新しい伝票：1→2 と 1→3、廃棄
            Assert.Equal(3, dtbT.Rows.Count)
            ' KUBN is 1 for a transfer and 11 for the disposal slip. Slips are numbered 1 to 3 in
            ' record order.
            Assert.Equal({1, 1, 2, 1, CInt(Today.ToString("yyyyMMdd"))}, {dtbT.Rows(0)("KUBN"), dtbT.Rows(0)("TENPO"), dtbT.Rows(0)("ATEN"), dtbT.Rows(0)("DENP"), dtbT.Rows(0)("DDATE")}.Cast(Of Integer)())
            Assert.Equal(7L, dtbT.Rows(0)("TANTO"))
            Assert.Equal({1, 1, 3, 2}, {dtbT.Rows(1)("KUBN"), dtbT.Rows(1)("TENPO"), dtbT.Rows(1)("ATEN"), dtbT.Rows(1)("DENP")}.Cast(Of Integer)())
            Assert.Equal({11, 1, 1, 3}, {dtbT.Rows(2)("KUBN"), dtbT.Rows(2)("TENPO"), dtbT.Rows(2)("ATEN"), dtbT.Rows(2)("DENP")}.Cast(Of Integer)())

            Dim dtbM As DataTable = Db.Rows("select DENP, LINE, JAN, KOSU, DKEI, UKEIS, NAME, JAN_IN_FLAG from IDOTZM order by DENP, LINE")
            ' 店 3 に無い 35 は JAN_IN_FLAG 2
            Assert.Equal({"1:1:4900000000011:3:300:495:商品11:0", "1:2:4900000000028:2:200:330:商品28:0", "2:1:4900000000035:1:100:165:商品35:2", _
                          "3:1:4900000000035:1:100:165:商品35:0"}, _
                         dtbM.Rows.Cast(Of DataRow)().Select(Function(r) String.Join(":", r.ItemArray.Select(Function(o) If(TypeOf o Is Decimal, CDec(o).ToString("0"), o.ToString())))))
        End Using
    End Sub

    <Fact>
    Public Sub HtFile_TransferToUnknownOrSameStore_IsRefusedWithItsReason()
        Using run As New ProgramRun()
            SeedMasters()
            run.Start()
            run.PutHandyFile(IP, "0002HT.dat", _
                HtRec("40", 1, 1, "00010009", 4900000000011, 1), _
                HtRec("41", 1, 1, "00010001", 4900000000028, 1))
            Dim strErr As String = Path.Combine(run.HandyDir, "HtErr.dat")
            Assert.Equal("EE", RunFlags(run))
            Dim strText As String = File.ReadAllText(strErr, ProgramRun.Sjis)
            Assert.Contains("入庫店舗 未登録 0009", strText)
            Assert.Contains("移動店舗番号 同一", strText)
            ' Neither refused record creates a slip header or a line.
            Assert.Equal(0L, Db.Scalar("select count(*) from IDOTZT"))
            Assert.Equal(0L, Db.Scalar("select count(*) from IDOTZM"))
        End Using
    End Sub

    <Fact>
    Public Sub HtFile_Transfer_SplitsAtTheLineLimitAndExplodesSets()
        Using run As New ProgramRun()
            SeedMasters()
            ' IDDENGYO 2 caps each transfer slip at two lines.
            Db.Exec("update SYSTM set IDDENGYO = 2")
            ' 35 はセット（構成 11 が 2 個、28 が 1 個）、入庫店 2 に無い
            Db.Exec("update SYOHN set SETKUB = 1 where TENPO = 1 and CD = 4900000000035")
            Db.Exec("insert into SETMF (KAISYA, TENPO, CD, GYO, JAN, KOSU, DKIN, UKIN) values (1, 1, 4900000000035, 1, 4900000000011, 2, 40, 60), (1, 1, 4900000000035, 2, 4900000000028, 1, 20, 30)")
            run.Start()
            run.PutHandyFile(IP, "0003HT.dat", _
                HtRec("40", 1, 1, "00010002", 4900000000011, 1), _
                HtRec("40", 1, 1, "00010002", 4900000000035, 3), _
                HtRec("40", 1, 1, "00010002", 4900000000028, 4))
            Assert.Equal("CCC", RunFlags(run))

            Assert.Equal(2L, Db.Scalar("select count(*) from IDOTZT"))
            Dim dtbM As DataTable = Db.Rows("select DENP, LINE, BGYO, JAN, KOSU, UKEI, MKUBN, JAN_IN_FLAG from IDOTZM order by DENP, LINE, BGYO")
            Assert.Equal({"1:1:0:4900000000011:1:150:0:0", "1:2:0:4900000000035:3:450:1:2", "1:2:1:4900000000011:6:360:0:0", "1:2:2:4900000000028:3:90:0:0", _
                          "2:1:0:4900000000028:4:600:0:0"}, _
                         dtbM.Rows.Cast(Of DataRow)().Select(Function(r) String.Join(":", r.ItemArray.Select(Function(o) If(TypeOf o Is Decimal, CDec(o).ToString("0"), o.ToString())))))
        End Using
    End Sub
End Class
