Namespace My

    ' アプリケーション フレームワークの開始：メイン フォームは frmMT0103B
    Partial Friend Class MyApplication

        ''' <summary>
        ''' The framework calls this at startup to choose which form opens first.
        ''' </summary>
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.MT0103B.frmMT0103B
        End Sub
    End Class
End Namespace
