' テストの支え：ビルドしたプログラムを一時フォルダーへ写して設定を書き、mono で本当に起動する。
' DB はテスト用（MT0103B_TEST_DB、既定 mt0103b_test）を毎回作り直す。
Imports System.Text
Imports Npgsql

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class ProgramRun
    Implements IDisposable

    Public Shared ReadOnly Root As String = FindRoot()
    ' プログラムの既定の文字コード（LC_ALL=ja_JP.SJIS で Shift_JIS、日本語 Windows の ANSI と同じ）
    Public Shared ReadOnly Sjis As Encoding = Encoding.GetEncoding("Shift_JIS")
    Public ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "mt0103b-" & Guid.NewGuid().ToString("N").Substring(0, 8))
    Public ReadOnly FtpRoot As String = Path.Combine(Dir, "FtpRoot")
    Public ReadOnly LogDir As String = Path.Combine(Dir, "Log")
    Public ReadOnly JanalDir As String = Path.Combine(Dir, "Janal")
    Public ReadOnly HandyDir As String = Path.Combine(Dir, "Handy")
    ' MT0103_集配信.xml と共通設定・Handy_B.xml の値
    Public Pos As String = "1"
    Public RadioHandy As String = "1"
    Public Mate As String = "1"
    Public ErrOK As String = "0"
    Public Process As Process

    Public Sub New()
        CopyDir(Path.Combine(Root, "src", "bin", "Debug", "net48"), Dir)
        Directory.CreateDirectory(FtpRoot)
        Directory.CreateDirectory(LogDir)
        Db.Reset()
        Db.Exec("update SYSTM set JANALDIR = @p0", JanalDir)
    End Sub

    Private Shared Function FindRoot() As String
        Dim d As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(d, "stubs", "db", "start-db.sh"))
            d = Path.GetDirectoryName(d.TrimEnd("/"c))
        Loop
        Return d
    End Function

    Private Shared Sub CopyDir(ByVal strFrom As String, ByVal strTo As String)
        Directory.CreateDirectory(strTo)
        For Each f As String In Directory.GetFiles(strFrom)
            File.Copy(f, Path.Combine(strTo, Path.GetFileName(f)), True)
        Next
        For Each d As String In Directory.GetDirectories(strFrom)
            CopyDir(d, Path.Combine(strTo, Path.GetFileName(d)))
        Next
    End Sub

    Public Sub WriteSettings()
        Dim ini As String = Path.Combine(Dir, "INI")
        File.WriteAllText(Path.Combine(ini, "MT0103_集配信.xml"), _
            "<?xml version=""1.0"" encoding=""Shift_JIS""?><XmlData><XmlRadioHandy>" & RadioHandy & "</XmlRadioHandy><XmlPos>" & Pos & _
            "</XmlPos><XmlFtpRoot>" & FtpRoot & "</XmlFtpRoot><XmlKaisya>1</XmlKaisya><XmlShow>1</XmlShow><XmlTenpoTitle>店舗</XmlTenpoTitle></XmlData>", Sjis)
        Dim strHandy As String = File.ReadAllText(Path.Combine(ini, "Handy_B.xml"), Sjis)
        File.WriteAllText(Path.Combine(ini, "Handy_B.xml"), System.Text.RegularExpressions.Regex.Replace(strHandy, "<XmlErrOK>.*?</XmlErrOK>", "<XmlErrOK>" & ErrOK & "</XmlErrOK>"), Sjis)
        File.WriteAllText(Path.Combine(ini, "共通設定.xml"), _
            "<?xml version=""1.0"" encoding=""utf-8""?><XmlIni><Xml会社>1</Xml会社><Xml店舗>1</Xml店舗><Xml端末>1</Xml端末>" & _
            "<Xmlオラクル>" & Db.ConnectionString & "</Xmlオラクル><XmlLOG_PATH>" & LogDir & "</XmlLOG_PATH><XmlLOG>1</XmlLOG><XmlMATE>" & Mate & "</XmlMATE></XmlIni>")
    End Sub

    ' 設定を書いて mono で起動する（MONO_IOMAP=all で \ の道筋が通る）
    Public Sub Start(Optional ByVal strArgs As String = "")
        WriteSettings()
        Dim psi As New ProcessStartInfo("mono", "MT0103B.exe " & strArgs) With {.WorkingDirectory = Dir, .UseShellExecute = False}
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        psi.EnvironmentVariables("LC_ALL") = "ja_JP.SJIS"
        Process = Process.Start(psi)
    End Sub

    ' 条件が成り立つまで待つ（既定 40 秒）
    Public Function WaitFor(ByVal cond As Func(Of Boolean), Optional ByVal intSeconds As Integer = 40) As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Do While sw.Elapsed.TotalSeconds < intSeconds
            Try
                If cond() Then Return True
            Catch ex As IOException
            End Try
            Threading.Thread.Sleep(300)
        Loop
        Return False
    End Function

    ' 今日のプログラムのログ
    Public ReadOnly Property Log As String
        Get
            Dim f As String = Path.Combine(LogDir, Today.ToString("yyyyMMdd_") & "MT0103B.LOG")
            Return If(File.Exists(f), File.ReadAllText(f, Sjis), "")
        End Get
    End Property

    ' 処理の済んだ HtALL.dat（Handy\Data_Bak）の各レコードのフラグ
    Public Function Flags() As String
        Dim f As String = Path.Combine(HandyDir, "Data_Bak", "HtALL.dat")
        If Not File.Exists(f) Then Return ""
        Return String.Concat(File.ReadAllText(f, Sjis).Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(l) l.Substring(0, 1)))
    End Function

    ' 端末のファイルを Handy\<IP>\ に置く（CR LF、Shift_JIS）
    Public Sub PutHandyFile(ByVal strIP As String, ByVal strName As String, ByVal ParamArray strLines() As String)
        Dim d As String = Path.Combine(HandyDir, strIP)
        Directory.CreateDirectory(d)
        File.WriteAllText(Path.Combine(d, strName & ".tmp"), String.Join(vbCrLf, strLines) & vbCrLf, Sjis)
        File.Move(Path.Combine(d, strName & ".tmp"), Path.Combine(d, strName))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Process IsNot Nothing AndAlso Not Process.HasExited Then
            Process.Kill()
            Process.WaitForExit(5000)
        End If
        Try
            Directory.Delete(Dir, True)
        Catch ex As IOException
        End Try
    End Sub
End Class

' ハンディの１レコード：Handy_B.xml の 86 桁（区分2 店番4 号機3 汎用8 JAN13 数量5 日付6 時刻6 担当6 仕入先5 帳合先5 原価11 売価11 部門FLG1）、
' 日付は今日、担当 7、仕入先は帳合先にも
Public Module Handy
    Public Function HtRec(ByVal strKbn As String, ByVal intTenpo As Integer, ByVal intHtno As Integer, ByVal strHanyo As String, ByVal lngJan As Long, ByVal intKosu As Integer, _
                          Optional ByVal intSiire As Integer = 0, Optional ByVal intGenka As Integer = 0, Optional ByVal intBaika As Integer = 0) As String
        Return strKbn & intTenpo.ToString("D4") & intHtno.ToString("D3") & strHanyo & lngJan.ToString("D13") & intKosu.ToString("D5") & Today.ToString("yyMMdd") & _
               "120000" & "000007" & intSiire.ToString("D5") & intSiire.ToString("D5") & intGenka.ToString("D11") & intBaika.ToString("D11") & "0"
    End Function
End Module

' テスト用 DB への直接の読み書き（値は @p0, @p1 …）
Public Module Db
    Public ReadOnly Name As String = If(Environment.GetEnvironmentVariable("MT0103B_TEST_DB"), "mt0103b_test")
    Public ReadOnly ConnectionString As String = "Host=127.0.0.1;Port=5432;Username=mate;Password=mate;Database=" & Name
    Private mblnCreated As Boolean = False

    ' 表を空にして作り直す（DB が無ければ start-db.sh で作る）
    Public Sub Reset()
        If Not mblnCreated Then
            Dim p As Process = Process.Start(New ProcessStartInfo("bash", """" & Path.Combine(ProgramRun.Root, "stubs", "db", "start-db.sh") & """ " & Name) With {.UseShellExecute = False})
            p.WaitForExit()
            mblnCreated = True
        End If
        Exec("drop schema public cascade; create schema public")
        Dim files As New List(Of String) From {Path.Combine(ProgramRun.Root, "stubs", "db", "oracle_compat.sql")}
        files.AddRange(Directory.GetFiles(Path.Combine(ProgramRun.Root, "src", "DB"), "*.sql").OrderBy(Function(f) f, StringComparer.Ordinal))
        For Each f As String In files
            Exec(File.ReadAllText(f))
        Next
    End Sub

    Private Function Command(ByVal cnn As NpgsqlConnection, ByVal strSQL As String, ByVal values() As Object) As NpgsqlCommand
        Dim cmd As New NpgsqlCommand(strSQL, cnn)
        For i As Integer = 0 To values.Length - 1
            cmd.Parameters.AddWithValue("p" & i, values(i))
        Next
        Return cmd
    End Function

    Public Function Exec(ByVal strSQL As String, ByVal ParamArray values() As Object) As Integer
        Using cnn As New NpgsqlConnection(ConnectionString)
            cnn.Open()
            Return Command(cnn, strSQL, values).ExecuteNonQuery()
        End Using
    End Function

    Public Function Rows(ByVal strSQL As String, ByVal ParamArray values() As Object) As DataTable
        Using cnn As New NpgsqlConnection(ConnectionString)
            cnn.Open()
            Dim dtb As New DataTable
            dtb.Load(Command(cnn, strSQL, values).ExecuteReader())
            Return dtb
        End Using
    End Function

    Public Function Scalar(ByVal strSQL As String, ByVal ParamArray values() As Object) As Object
        Using cnn As New NpgsqlConnection(ConnectionString)
            cnn.Open()
            Return Command(cnn, strSQL, values).ExecuteScalar()
        End Using
    End Function
End Module
