' 仕事 2：端末の仕入（21～23）・返品（50/53）が仕入伝票（見出し・明細・セット構成・合計）になる（Mate1、Mate2 発注・商品マスター）
Public Class PurchaseTests

    Private Const JAN1 As Long = 4900000000011L   ' 外税の商品（部門 10）
    Private Const JAN2 As Long = 4900000000028L   ' 税区分 9 → 部門 20 の内税
    Private Const JAN3 As Long = 4900000000035L   ' 税区分 9 → 部門 30（未登録）

    ' 区分2 店番4 号機3 汎用（伝票）8 JAN13 数量5 日付6 時刻6 担当6 仕入先5 帳合先5 原価11 売価11 部門FLG1
    Private Shared Function Rec(ByVal strKbn As String, ByVal intDenp As Integer, ByVal lngJan As Long, ByVal intKosu As Integer, _
                                ByVal intSiire As Integer, Optional ByVal intGenka As Integer = 0, Optional ByVal intBaika As Integer = 0) As String
        Return strKbn & "0001" & "001" & intDenp.ToString("D8") & lngJan.ToString("D13") & intKosu.ToString("D5") & Today.ToString("yyMMdd") & _
               "120000" & "000007" & intSiire.ToString("D5") & intSiire.ToString("D5") & intGenka.ToString("D11") & intBaika.ToString("D11") & "0"
    End Function

    ' 店舗 1、仕入先 100（消費税計算 1）、部門 10（外税）・20（内税）、税率 10％、商品 JAN1・JAN2・JAN3
    Private Shared Sub Seed()
        Db.Exec("insert into TENPO (KAISYA, CD, NM) values (1, 1, '本店')")
        Db.Exec("insert into SIIRE (KAISYA, CD, NM, TAXKUBN, HAHOU) values (1, 100, '問屋', 1, 2)")
        Db.Exec("insert into BUMON (KAISYA, CD, NM, TAXNO, SIRTAX) values (1, 10, '食品', 1, 0), (1, 20, '酒', 1, 1)")
        Db.Exec("insert into TAXMF (KAISYA, CD, RITU1) values (1, 1, 10)")
        Db.Exec("insert into SYOHN (KAISYA, TENPO, CD, NM, BUMON, SIRTAX, DKIN, DKINS, UKIN, UKINS, GENKA, MAKER, HINBAN) values " & _
                "(1, 1, @p0, '米', 10, 0, 100, 110, 150, 165, 100, 7, 'AB-1'), (1, 1, @p1, '酒', 20, 9, 0, 0, 0, 0, 0, 0, ''), " & _
                "(1, 1, @p2, '謎', 30, 9, 0, 0, 0, 0, 0, 0, '')", JAN1, JAN2, JAN3)
        Db.Exec("insert into HINBAN (KAISYA, MAKER, HINBAN, NM) values (1, 7, 'AB-1', '品番の名')")
    End Sub

    Private Shared Function Slips() As DataTable
        Return Db.Rows("select * from SITZT order by KUBN, DENP")
    End Function

    Private Shared Function Lines(ByVal intKubn As Integer, ByVal intDenp As Integer) As DataTable
        Return Db.Rows("select * from SITZM where KUBN = @p0 and DENP = @p1 order by GYO, BGYO", intKubn, intDenp)
    End Function

    ' 処理の済んだ HtALL.dat（Data_Bak）の各レコードのフラグ
    Private Shared Function Flags(ByVal run As ProgramRun) As String
        Dim f As String = Path.Combine(run.HandyDir, "Data_Bak", "HtALL.dat")
        If Not File.Exists(f) Then Return ""
        Return String.Concat(File.ReadAllText(f).Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(l) l.Substring(0, 1)))
    End Function

    Private Shared Sub RunFile(ByVal run As ProgramRun, ByVal ParamArray strLines() As String)
        run.Start()
        run.PutHandyFile("192.168.1.10", "0001HT.dat", strLines)
        Assert.True(run.WaitFor(Function() run.Log.Contains("送信処理 終了")), run.Log)
    End Sub

    <Fact>
    Public Sub Mate1_PurchaseOfTwoLinesAndReturn_BecomeTwoSlipsWithTax()
        Using run As New ProgramRun()
            Seed()
            RunFile(run, Rec("21", 101, JAN1, 3, 100), Rec("21", 101, JAN2, 2, 100, 220, 330), Rec("50", 201, JAN1, 1, 100))
            Dim t As DataTable = Slips()
            ' 仕入：外税 3×100 と 内税 2×220（税抜 200）。消費税は外税対象 300 の 10％
            Assert.Equal({1, 101, 1, 100, 5D, 700D, 740D, 300D, 400D, 30D, 2}, _
                         {t.Rows(0)("KUBN"), t.Rows(0)("DENP"), t.Rows(0)("TENPO"), t.Rows(0)("SIIRE"), t.Rows(0)("TKOSU"), t.Rows(0)("TDKEI"), _
                          t.Rows(0)("TDKEIN"), t.Rows(0)("SZEI_TAISYO_D"), t.Rows(0)("UZEI_TAISYO_D"), t.Rows(0)("TAXKIN"), t.Rows(0)("GYO")})
            Assert.Equal(CInt(Today.ToString("yyyyMMdd")), t.Rows(0)("DDATE"))
            Dim m As DataTable = Lines(1, 101)
            Assert.Equal({JAN1, 0, 300D, 330D, 450D}, {m.Rows(0)("JAN"), m.Rows(0)("TAXKUBN"), m.Rows(0)("DKEI"), m.Rows(0)("DKEIS"), m.Rows(0)("UKEI")})
            Assert.Equal({JAN2, 1, 200D, 220D, 440D, 300D}, {m.Rows(1)("JAN"), m.Rows(1)("TAXKUBN"), m.Rows(1)("DKIN"), m.Rows(1)("DKINS"), m.Rows(1)("DKEIN"), m.Rows(1)("UKIN")})
            ' 返品：区分 2
            Assert.Equal({2, 201, 1D, 100D, 10D}, {t.Rows(1)("KUBN"), t.Rows(1)("DENP"), t.Rows(1)("TKOSU"), t.Rows(1)("TDKEI"), t.Rows(1)("TAXKIN")})
            Assert.Equal(1, Lines(2, 201).Rows.Count)
            Assert.Equal("CCC", Flags(run))
        End Using
    End Sub

    <Fact>
    Public Sub Refused_UnknownSupplierOrDepartment_GoToHtErrWithReason()
        Using run As New ProgramRun()
            Seed()
            RunFile(run, Rec("21", 101, JAN1, 1, 999), Rec("21", 102, JAN3, 1, 100), Rec("50", 201, JAN1, 1, 998))
            Dim err() As String = File.ReadAllLines(Path.Combine(run.HandyDir, "HtErr.dat"))
            Assert.Equal(3, err.Length)
            Assert.Contains("／仕入先未登録", err(0))
            Assert.Contains("／部門未登録", err(1))
            Assert.Contains("／返品先未登録", err(2))
            Assert.Equal("EEE", Flags(run))
            Assert.Equal(0L, Db.Scalar("select count(*) from SITZT"))
        End Using
    End Sub

    <Fact>
    Public Sub Mate2_PurchaseFoundInOrderMaster_TakesOrderLineAndCountsItReceived()
        Using run As New ProgramRun()
            Seed()
            ' 発注 554 は仕入済み、発注 555 行 1 は 10 個のうち 4 個仕入済み。JAN2 の発注は無い
            Db.Exec("insert into HACYT (KAISYA, S_DATE, TENPO, KUBN, SIIRE, DENP) values (1, 20240101, 1, 1, 100, 554), (1, 20240105, 1, 1, 100, 555)")
            Db.Exec("insert into HACYM (KAISYA, S_DATE, TENPO, KUBN, SIIRE, DENP, GYO, JAN, KOSU, SIKOSU, BUMON, TAXKUBN, DKIN, DKINS, UKIN, UKINS, NDATE) " & _
                    "values (1, 20240101, 1, 1, 100, 554, 1, @p0, 5, 5, 10, 0, 80, 88, 150, 165, 20240103), " & _
                    "(1, 20240105, 1, 1, 100, 555, 1, @p0, 10, 4, 10, 0, 90, 99, 150, 165, 20240110)", JAN1)
            run.Mate = "2"
            RunFile(run, Rec("21", 301, JAN1, 6, 100), Rec("21", 301, JAN2, 1, 100), Rec("50", 302, JAN1, 1, 100))
            Assert.Contains("／発注未登録 又は 仕入完了", File.ReadAllText(Path.Combine(run.HandyDir, "HtErr.dat")))
            Assert.Equal("CEC", Flags(run))
            Dim m As DataRow = Lines(1, 301).Rows(0)
            Assert.Equal({555, 1, 20240105, 6, CInt(Today.ToString("yyyyMMdd")), 540D, 20240110}, _
                         {m("HDENP"), m("HGYO"), m("HSDATE"), m("HSIKOSU"), m("HSIENDDATE"), m("DKEI"), m("NDATE")})
            Assert.Equal(10D, CDec(Db.Scalar("select SIKOSU from HACYM where DENP = 555")))
            Assert.Equal(54D, CDec(Slips().Rows(0)("TAXKIN")))
            ' 返品（Mate2）は商品マスターの原価 GENKA
            Assert.Equal({2, 100D, 165D}, {Slips().Rows(1)("KUBN"), Lines(2, 302).Rows(0)("DKEI"), Lines(2, 302).Rows(0)("UKEIS")})
        End Using
    End Sub

    <Fact>
    Public Sub Mate2_ProductMaster_NewSlipNumberClosesPreviousSlip()
        Using run As New ProgramRun()
            Seed()
            Db.Exec("insert into SNAME (KAISYA, MAIN, SUB, VALUE1) values (1, 999, 95, 1)")
            run.Mate = "2"
            RunFile(run, Rec("21", 401, JAN1, 2, 100), Rec("22", 401, JAN2, 1, 100, 220, 330), Rec("23", 402, JAN1, 1, 100))
            Assert.Equal({1, 401, 2, 11, 402, 1}, {Slips().Rows(0)("KUBN"), Slips().Rows(0)("DENP"), Slips().Rows(0)("GYO"), _
                                                   Slips().Rows(1)("KUBN"), Slips().Rows(1)("DENP"), Slips().Rows(1)("GYO")})
            Dim m As DataRow = Lines(1, 401).Rows(0)
            Assert.Equal({JAN1, "AB-1", "品番の名", 1, 200D}, {m("JAN"), m("HINBAN"), m("NAME"), m("HINBAN_FLAG"), m("DKEI")})
            Assert.Equal(0L, Db.Scalar("select count(*) from SITZM where HDENP <> 0"))
        End Using
    End Sub
End Class
