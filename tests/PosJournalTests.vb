' 仕事 5・6：POS のジャーナル（*-JANAL.TXT → ジャーナルフォルダーの .JNL、レジの EOD）と集信完了（*-REN-HSEND.CSV → レジの SEND）
Public Class PosJournalTests

    ' レジのフォルダー <FtpRoot>/KAISYA1/TEN<nnnnn>/REG<nnn>
    Friend Shared Function RegDir(ByVal run As ProgramRun, ByVal intTenpo As Integer, ByVal intReg As Integer) As String
        ' Creates the folder, so callers can write files into it or read from it right away.
        Dim d As String = Path.Combine(run.FtpRoot, "KAISYA1", "TEN" & intTenpo.ToString("00000"), "REG" & intReg.ToString("000"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    ' ジャーナル 1 行：日付6 + 2桁 + 店5 + レジ3 + 時刻・連番11 + 2桁 + 本文
    Private Shared Function JanalLine(ByVal intNo As Integer, ByVal strText As String, Optional ByVal strReg As String = "001") As String
        ' The time and number together form an 11-digit field. JanalLine(1, …) gives "093000"
        ' followed by "00001", which is "09300000001".
        Return "261215" & "01" & "00001" & strReg & "093000" & intNo.ToString("00000") & "01" & strText
    End Function

    Private Shared Sub PutJanal(ByVal strDir As String, ByVal ParamArray strLines() As String)
        ' The file is written as .part and renamed when complete, so the -JANAL.TXT name never
        ' points at a half-written file.
        Dim f As String = Path.Combine(strDir, "261215.part")
        File.WriteAllText(f, String.Join(vbCrLf, strLines) & vbCrLf, ProgramRun.Sjis)
        File.Move(f, Path.Combine(strDir, "261215-JANAL.TXT"))
    End Sub

    <Fact>
    Public Sub Janal_AppendsLinesToJnl_SkipsDuplicates_SetsEod()
        Using run As New ProgramRun()
            Db.Exec("insert into REGMF (KAISYA, TENPO, CD, TANMATU) values (1, 1, 1, 'MATE')")
            Dim d As String = RegDir(run, 1, 1)
            ' The .JNL name is the date followed by company 1, store 00001 and register 001.
            Dim jnl As String = Path.Combine(run.JanalDir, "261215-K1T00001R001.JNL")
            Dim lines() As String = {JanalLine(1, "ITEM A  100"), JanalLine(2, "ITEM B  200"), JanalLine(3, "TOTAL   300")}
            PutJanal(d, lines)
            run.Start()
            ' An empty register folder means the journal was taken. EOD_CNT 1 shows the register's
            ' end of day was counted.
            Assert.True(run.WaitFor(Function() Directory.GetFiles(d).Length = 0 AndAlso CInt(Db.Scalar("select EOD_CNT from REGMF")) = 1), run.Log)
            Assert.Equal(3, File.ReadAllLines(jnl).Length)

            ' 同じジャーナルに 1 行（Shift_JIS の半角カナ）足して再送：既にある 3 行は足さない
            PutJanal(d, lines.Concat({JanalLine(4, "ｾｯｹﾝ    110")}).ToArray())
            Assert.True(run.WaitFor(Function() Directory.GetFiles(d).Length = 0), run.Log)
            Dim jnlLines() As String = File.ReadAllLines(jnl)
            Assert.Equal(4, jnlLines.Length)
            ' The 11-digit field "09300000001" is split by tabs into "09300000" and "001". The
            ' line is padded to 75 characters.
            Assert.Equal(("26121501" & vbTab & "00001" & vbTab & "001" & vbTab & "09300000" & vbTab & "001" & vbTab & "01" & vbTab & "ITEM A  100").PadRight(75), jnlLines(0))
            Assert.StartsWith("26121501" & vbTab & "00001" & vbTab & "001" & vbTab & "09300000" & vbTab & "004" & vbTab & "01" & vbTab & "ｾｯｹﾝ    110", jnlLines(3))
            ' 1 行 Shift_JIS で 75 バイト + CR LF（MakeIndex が件数を 77 バイトで割って求める）、書くのは UTF-8（BOM と半角カナ 1 字 3 バイト）
            Assert.Equal(3L + 4 * 77 + 4 * 2, New FileInfo(jnl).Length)
            Assert.True(File.GetAttributes(jnl).HasFlag(FileAttributes.ReadOnly))
            Dim r As DataRow = Db.Rows("select EOD, EOD_CNT, EODDATE from REGMF").Rows(0)
            Assert.Equal({0, 1, CInt(Today.ToString("yyyyMMdd"))}, {CInt(r("EOD")), CInt(r("EOD_CNT")), CInt(r("EODDATE"))})
        End Using
    End Sub

    ' 行き先の .JNL が読めないと、ジャーナルは消さずに ErrData へ（EOD 1）
    <Fact>
    Public Sub Janal_UnreadableTargetJnl_MovesTheJournalToErrData()
        Using run As New ProgramRun()
            Db.Exec("insert into REGMF (KAISYA, TENPO, CD, TANMATU) values (1, 1, 1, 'MATE')")
            Dim d As String = RegDir(run, 1, 1)
            Directory.CreateDirectory(run.JanalDir)
            ' The second journal line belongs to register 002. Its .JNL already exists and holds
            ' just "x".
            File.WriteAllText(Path.Combine(run.JanalDir, "261215-K1T00001R002.JNL"), "x" & vbCrLf)
            PutJanal(d, JanalLine(1, "ITEM A  100"), JanalLine(1, "ITEM B  200", "002"))
            run.Start()
            Assert.True(run.WaitFor(Function() CInt(Db.Scalar("select EOD_CNT from REGMF")) = 1), run.Log)
            Assert.Equal(1, CInt(Db.Scalar("select EOD from REGMF")))
            ' The journal is kept under ErrData, renamed with store, register and date.
            Assert.True(File.Exists(Path.Combine(run.FtpRoot, "KAISYA1", "ErrData", "T00001R001-261215-REN-JANAL.TXT")), run.Log)
        End Using
    End Sub

    <Fact>
    Public Sub SendComplete_SetsSendFromTheName_DeletesIt_InvalidNameStays()
        Using run As New ProgramRun()
            Db.Exec("insert into REGMF (KAISYA, TENPO, CD, TANMATU) values (1, 1, 1, 'MATE')")
            Dim d As String = RegDir(run, 1, 1)
            ' The name's leading 261215093000 should give SENDDATE 20261215 and SENDTIME 930. The
            ' second name has no date, so it should only be logged.
            Dim strDone As String = Path.Combine(d, "261215093000-REN-HSEND.CSV")
            Dim strBad As String = Path.Combine(d, "ABCDEF093000-REN-HSEND.CSV")
            File.WriteAllText(strDone, "")
            File.WriteAllText(strBad, "")
            run.Start()
            ' Waits both for the valid file to be deleted and for the log line about the bad name.
            Assert.True(run.WaitFor(Function() Not File.Exists(strDone) AndAlso run.Log.Contains("Not DateFileName ABCDEF093000-REN-HSEND.CSV")), run.Log)
            Dim r As DataRow = Db.Rows("select SENDDATE, SENDTIME, SEND, SEND_CNT from REGMF").Rows(0)
            Assert.Equal({20261215, 930, 0, 1}, {CInt(r("SENDDATE")), CInt(r("SENDTIME")), CInt(r("SEND")), CInt(r("SEND_CNT"))})
            ' The file with the bad name is left where it is.
            Assert.True(File.Exists(strBad))
        End Using
    End Sub
End Class
