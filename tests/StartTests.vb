' 仕事 1：起動（設定、DB、システム・その他名称マスター、画面タイトル、フォルダー、ポーリング）
Public Class StartTests

    <Fact>
    Public Sub Start_OpensWindowWritesAppStartAndCreatesHandyFolders()
        Using run As New ProgramRun()
            ' The wait succeeds only once the log has "AppStart" and a Data_Bak folder exists
            ' directly under HandyDir, so startup has finished creating the handy folders before
            ' the process is kept running through polling.
            run.Start()
            Assert.True(run.WaitFor(Function() run.Log.Contains("AppStart") AndAlso Directory.Exists(Path.Combine(run.HandyDir, "Data_Bak"))), run.Log)
            ' ポーリングが回っても落ちない
            Threading.Thread.Sleep(5000)
            Assert.False(run.Process.HasExited)
            Assert.DoesNotContain("★Error", run.Log)
        End Using
    End Sub

    <Fact>
    Public Sub InitDB_UnreachableDatabase_ReturnsItsMessage()
        ' Port 1 on the loopback address gives a connection that fails, and fncInitDB is expected
        ' to return the message text as its result instead of throwing.
        gobjCommDB.Xml初期設定.Xmlオラクル = "Host=127.0.0.1;Port=1;Username=mate;Password=mate;Database=" & Db.Name
        Assert.Equal("データベースに接続できませんでした。強制終了いたします。", fncInitDB())
    End Sub
End Class
