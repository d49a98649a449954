' 仕事 3：ハンディの売上ファイル（*UriSend.dat / *Uri.dat、1 行 113 バイト）から売上伝票（URTZT・URTZM）
Imports System.Text

Public Class UriageHTTests

    ''' <summary>
    ''' The handy file is placed under a subfolder of HandyDir named by this address, and its backup
    ''' appears under that same subfolder's Data_Bak.
    ''' </summary>
    Private Const IP As String = "10.1.1.7"
    Private Const JAN_A As Long = 4901234567894        ' 単品 110 円
    Private Const JAN_SET As Long = 4901234567900      ' セット：構成 C1×1、C2×2
    Private Const JAN_NEW As Long = 4909999999991      ' マスターに無い商品

    ' 明細 60：店 1・レジ 3・伝票 intDenp・単品番号 intGyo・JAN・部門 1・数量・金額（税込、プロパー）・担当 7・名前
    Private Shared Function Meisai(ByVal intDenp As Integer, ByVal intGyo As Integer, ByVal lngJan As Long, ByVal intKosu As Integer, ByVal intKin As Integer, ByVal strName As String) As String
        ' The fields are fixed width, so every number is zero-padded. For example, a quantity of 2
        ' becomes "+0002" and an amount of 220 becomes "+00000220". The line number is written
        ' twice, as four and then three digits, and the name goes last.
        Return Pad("600001003" & intDenp.ToString("0000") & intGyo.ToString("0000") & lngJan.ToString("0000000000000") & New String("0"c, 13) & _
                   intGyo.ToString("000") & "0001" & intKosu.ToString("+0000") & intKin.ToString("+00000000") & "05" & "250110" & "00007" & "0" & _
                   "+00000000" & "000000" & "000" & "0" & strName)
    End Function

    ' 最終の合計 61：小計 intKin、カード番号 lngCCD
    Private Shared Function Goukei(ByVal intDenp As Integer, ByVal intKin As Integer, ByVal lngCCD As Long) As String
        Return Pad("610001003" & intDenp.ToString("0000") & "0001" & "+00000000" & "+001000" & intKin.ToString("+00000000") & intKin.ToString("+00000000") & _
                   "+00000000" & "250110" & "101500" & "00007" & "0" & "+00000000" & lngCCD.ToString("0000000000000") & "000" & "1")
    End Function

    ' Shift_JIS で 113 バイトになるまで空白を足す
    Private Shared Function Pad(ByVal str As String) As String
        ' Japanese names take two bytes each in Shift_JIS, so the padding is counted in bytes
        ' rather than characters. Input already longer than 113 bytes would give a negative count.
        Return str & New String(" "c, 113 - Encoding.GetEncoding("Shift_JIS").GetByteCount(str))
    End Function

    ''' <summary>
    ''' Both tests seed one department with tax rate 10, three single items, and a set item whose
    ''' two components are the other two items, in quantities 1 and 2.
    ''' </summary>
    Private Shared Sub SeedMasters()
        Db.Exec("insert into BUMON (KAISYA, CD, NM, KANA, TAXNO, URITAX, GENKARITU) values (1, 1, '食品', 'ｼｮｸﾋﾝ', 1, 1, 60)")
        Db.Exec("insert into TAXMF (KAISYA, CD, RITU1) values (1, 1, 10)")
        Db.Exec("insert into SYOHN (KAISYA, TENPO, CD, NM, BUMON, UKIN, UKINS, SETKUB) values " & _
                "(1, 1, @p0, 'りんご', 1, 100, 110, 0), (1, 1, @p1, '詰合せ', 1, 300, 330, 1), (1, 1, 4901234567917, 'みかん', 1, 100, 110, 0), (1, 1, 4901234567924, 'なし', 1, 100, 110, 0)", JAN_A, JAN_SET)
        Db.Exec("insert into SETMF (KAISYA, TENPO, CD, GYO, JAN, KOSU, UKIN, UKINS) values (1, 1, @p0, 1, 4901234567917, 1, 100, 110), (1, 1, @p0, 2, 4901234567924, 2, 100, 110)", JAN_SET)
    End Sub

    Private Shared Function Count(ByVal strSQL As String, ByVal ParamArray values() As Object) As Long
        ' Db.Scalar's result is converted to Long, so this helper suits count(*) queries.
        Return CLng(Db.Scalar(strSQL, values))
    End Function

    <Fact>
    Public Sub HandySales_TwoSlipsWithSetAndCard_StoredOnceThenAlreadyExists()
        Using run As New ProgramRun()
            SeedMasters()
            Dim strLines() As String = {
                Meisai(1, 1, JAN_A, 2, 220, "りんご"), Meisai(1, 2, JAN_SET, 1, 330, "詰合せ"), Goukei(1, 550, 0),
                Meisai(2, 1, JAN_A, 1, 110, "りんご"), Meisai(2, 2, JAN_NEW, 1, 200, "新商品"), Goukei(2, 310, 1234)}
            run.Start()
            run.PutHandyFile(IP, "T01UriSend.dat", strLines)
            Dim strBak As String = Path.Combine(run.HandyDir, IP, "Data_Bak", "T01UriSend.dat")
            ' The test waits for both the backup file and slip 2's rows, so the assertions don't
            ' run while processing is still under way.
            Assert.True(run.WaitFor(Function() File.Exists(strBak) AndAlso Count("select count(*) from URTZT where DENP = 2") = 2), run.Log)

            ' 伝票 1：明細 2 行とセットの構成 2 行（親の行 2、構成の行 1・2、数量 1・2）、合計行は最終と '0'
            Assert.Equal(2L, Count("select count(*) from URTZM where DENP = 1 and BGYO = 0"))
            Dim dtb As DataTable = Db.Rows("select BGYO, JAN, KOSU from URTZM where DENP = 1 and LINE = 2 and BGYO > 0 order by BGYO")
            Assert.Equal(2, dtb.Rows.Count)
            Assert.Equal(4901234567917L, CLng(dtb.Rows(0)("JAN")))
            ' The second component's quantity of 2 comes from its SETMF KOSU of 2 times the one
            ' set sold.
            Assert.Equal(2D, CDec(dtb.Rows(1)("KOSU")))
            Assert.Equal(330D, CDec(Db.Scalar("select URKES from URTZM where DENP = 1 and LINE = 2 and BGYO = 0")))
            ' Rows come back in GYO order, and the row at index 1 holds the slip's item count and
            ' sales amount.
            dtb = Db.Rows("select DKUBN, DATA2, DATA3, TENPO, REGNO, S_DATE, KYAKU from URTZT where DENP = 1 order by GYO")
            Assert.Equal(2, dtb.Rows.Count)
            Assert.Equal(3D, CDec(dtb.Rows(1)("DATA2")))             ' 点数
            Assert.Equal(550D, CDec(dtb.Rows(1)("DATA3")))           ' 売上
            Assert.Equal({1, 3, 20250110}, {CInt(dtb.Rows(1)("TENPO")), CInt(dtb.Rows(1)("REGNO")), CInt(dtb.Rows(1)("S_DATE"))})
            Assert.Equal(0L, CLng(dtb.Rows(1)("KYAKU")))

            ' 伝票 2：知らないカードは仮の顧客になり、知らない商品は部門から作られてレジへの送信待ちに
            Assert.Equal(2L, Count("select count(*) from URTZM where DENP = 2"))
            Assert.Equal(1234L, CLng(Db.Scalar("select KYAKU from URTZT where DENP = 2 and GYO = 0")))
            ' An unknown card creates a KMF row with CD and CCD both set to the card number.
            Assert.Equal("？？？？？？？？？？", Db.Scalar("select NM from KMF where KAISYA = 1 and CD = 1234 and CCD = 1234"))
            ' The new product takes its department's name, not the name sent on the line.
            Assert.Equal("食品", Db.Scalar("select NM from SYOHN where TENPO = 1 and CD = @p0", JAN_NEW))
            Assert.Equal(1L, Count("select count(*) from SSYOHN where TENPO = 1 and CD = @p0", JAN_NEW))
            ' Splitting on the message gives one piece more than there are occurrences, so one
            ' success is logged per slip.
            Assert.Equal(2, Split(run.Log, "○売上 書込成功。").Length - 1)

            ' 同じファイルをもう一度：何も増えず「既に存在」
            run.PutHandyFile(IP, "T01UriSend.dat", strLines)
            Assert.True(run.WaitFor(Function() Split(run.Log, "▲売上 既に存在。").Length - 1 = 2), run.Log)
            ' The totals are unchanged: 2 URTZT rows per slip, and 4+2 URTZM rows (slip 1's two
            ' lines plus two components, and slip 2's two lines).
            Assert.Equal(4L, Count("select count(*) from URTZT"))
            Assert.Equal(6L, Count("select count(*) from URTZM"))
            Assert.Equal(1L, Count("select count(*) from KMF"))
        End Using
    End Sub

    <Fact>
    Public Sub HandySales_WrongLengthSkipped_NoCreateWhen999_43_PriceUpdateWhen999_29()
        Using run As New ProgramRun()
            SeedMasters()
            Db.Exec("insert into SNAME (KAISYA, MAIN, SUB, VALUE1) values (1, 999, 43, 1), (1, 999, 29, 1)")
            run.Start()
            ' The first 90 characters of a detail line are all ASCII, so the cut line is 90 bytes,
            ' which matches the length in the logged message.
            run.PutHandyFile(IP, "T02Uri.dat", Meisai(3, 1, JAN_A, 1, 120, "りんご").Substring(0, 90),
                             Meisai(3, 1, JAN_A, 1, 120, "りんご"), Meisai(3, 2, JAN_NEW, 1, 200, ""), Goukei(3, 320, 0))
            Assert.True(run.WaitFor(Function() File.Exists(Path.Combine(run.HandyDir, IP, "Data_Bak", "T02Uri.dat")) AndAlso run.Log.Contains("○売上 書込成功。")), run.Log)

            ' Only the malformed line is skipped; the rest of the file is still stored as slip 3.
            Assert.Contains("■異常売上ﾃﾞｰﾀ。１行の桁数が不正、  桁数=90", run.Log)
            Assert.Equal(2L, Count("select count(*) from URTZM where DENP = 3"))
            ' 999/43 VALUE1=1：作らない（明細は商品の情報なしで残る）
            Assert.Equal(0L, Count("select count(*) from SYOHN where CD = @p0", JAN_NEW))
            ' With 999/43 set, nothing is queued for the register either.
            Assert.Equal(0L, Count("select count(*) from SSYOHN"))
            ' 999/29 VALUE1=1：売った値段を商品の売価にする
            Assert.Equal(120D, CDec(Db.Scalar("select UKINS from SYOHN where TENPO = 1 and CD = @p0", JAN_A)))
        End Using
    End Sub
End Class
