''' <summary>
''' エラーデータ通知：ErrData フォルダーへ移したファイルを知らせる
''' </summary>
Public Class frmErrMsg
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Callers set gstrDir and gstrFile before Show, which copies them into the label.
    ''' </summary>
    Public gstrDir As String = ""
    Public gstrFile As String = ""

    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button

    Public Sub New()
        lblMsg = New System.Windows.Forms.Label()
        btnOK = New System.Windows.Forms.Button()
        ' The fixed bounds are laid out to fit the 484 by 140 client area set below.
        lblMsg.SetBounds(12, 12, 460, 80)
        btnOK.SetBounds(200, 100, 80, 28)
        btnOK.Text = "OK"
        Me.Text = "エラーデータ"
        Me.ClientSize = New System.Drawing.Size(484, 140)
        ' TopMost keeps the notice above other windows, including the main form.
        Me.TopMost = True
        Me.Controls.Add(lblMsg)
        Me.Controls.Add(btnOK)
    End Sub

    ''' <summary>
    ''' 呼出し元が最後に設定したフォルダー・ファイルを表示する（表示中でも書き換える）
    ''' </summary>
    Public Shadows Sub Show()
        lblMsg.Text = "取込めないデータがありました。" & vbCrLf & _
                      "フォルダー：" & gstrDir & vbCrLf & _
                      "ファイル　：" & gstrFile
        MyBase.Show()
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Closing a form shown with Show disposes it, so later notices need a new instance.
        Me.Close()
    End Sub
End Class
