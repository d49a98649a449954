' テストの支え：ビルドしたプログラムを一時フォルダーへ写して設定を書き、mono で本当に起動する。
' DB はテスト用（MT0103B_TEST_DB、既定 mt0103b_test）を毎回作り直す。
Imports System.Text
Imports Npgsql

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class ProgramRun
    Implements IDisposable

    Public Shared ReadOnly Root As String = FindRoot()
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
        Dim sjis As Encoding = Encoding.GetEncoding("Shift_JIS")
        Dim ini As String = Path.Combine(Dir, "INI")
        File.WriteAllText(Path.Combine(ini, "MT0103_集配信.xml"), _
            "<?xml version=""1.0"" encoding=""Shift_JIS""?><XmlData><XmlRadioHandy>" & RadioHandy & "</XmlRadioHandy><XmlPos>" & Pos & _
            "</XmlPos><XmlFtpRoot>" & FtpRoot & "</XmlFtpRoot><XmlKaisya>1</XmlKaisya><XmlShow>1</XmlShow><XmlTenpoTitle>店舗</XmlTenpoTitle></XmlData>", sjis)
        Dim strHandy As String = File.ReadAllText(Path.Combine(ini, "Handy_B.xml"), sjis)
        File.WriteAllText(Path.Combine(ini, "Handy_B.xml"), System.Text.RegularExpressions.Regex.Replace(strHandy, "<XmlErrOK>.*?</XmlErrOK>", "<XmlErrOK>" & ErrOK & "</XmlErrOK>"), sjis)
        File.WriteAllText(Path.Combine(ini, "共通設定.xml"), _
            "<?xml version=""1.0"" encoding=""utf-8""?><XmlIni><Xml会社>1</Xml会社><Xml店舗>1</Xml店舗><Xml端末>1</Xml端末>" & _
            "<Xmlオラクル>" & Db.ConnectionString & "</Xmlオラクル><XmlLOG_PATH>" & LogDir & "</XmlLOG_PATH><XmlLOG>1</XmlLOG><XmlMATE>" & Mate & "</XmlMATE></XmlIni>")
    End Sub

    ' 設定を書いて mono で起動する（MONO_IOMAP=all で \ の道筋が通る）
    Public Sub Start(Optional ByVal strArgs As String = "")
        WriteSettings()
        Dim psi As New ProcessStartInfo("mono", "MT0103B.exe " & strArgs) With {.WorkingDirectory = Dir, .UseShellExecute = False}
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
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
            Return If(File.Exists(f), File.ReadAllText(f), "")
        End Get
    End Property

    ' 端末のファイルを Handy\<IP>\ に置く（CR LF、Shift_JIS）
    Public Sub PutHandyFile(ByVal strIP As String, ByVal strName As String, ByVal ParamArray strLines() As String)
        Dim d As String = Path.Combine(HandyDir, strIP)
        Directory.CreateDirectory(d)
        File.WriteAllText(Path.Combine(d, strName & ".tmp"), String.Join(vbCrLf, strLines) & vbCrLf, Encoding.GetEncoding("Shift_JIS"))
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
