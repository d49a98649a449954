' Handles the form's startup and shutdown. Load reads the settings files and stops the program
' with End when any required setting is invalid. It also switches to automatic mode when a
' command-line argument is given, lays out the window for the configured show mode, creates the
' Handy working folders and prunes logs older than 30 days. Shown then opens the database. On
' failure it clears mblnLoop and closes the form; on success it deletes backups and starts Timer1.
' FormClosing cancels every close while mblnLoop is True, so mblnLoop must be cleared before any
' intended close.
Imports System.Data.OracleClient
Imports clsCommDB

Partial Public Class frmMT0103B
    Inherits System.Windows.Forms.Form

#Region "クラス変数"
    ''' <summary>
    ''' Close guard checked by FormClosing; while it stays True the form cannot be closed by the
    ''' user.
    ''' </summary>
    Dim mblnLoop As Boolean = True

    Dim mint対象件数 As Integer = 0
    Dim mint正常件数 As Integer = 0
    Dim mint内容不正件数 As Integer = 0
    Dim mint仕入Count As Integer = 0
    Dim mint返品Count As Integer = 0
    Dim mint棚卸行番号 As Integer = 0
    Dim mint移動出行番号 As Integer = 0
    Dim mint廃棄行番号 As Integer = 0
    Dim mint前回仕入伝票 As Integer = 0
    Dim mint前回返品伝票 As Integer = 0
    Dim mlngRecCount As Long = 0
    Dim mintN As Integer = 0
    Dim mblnFirst As Boolean = True

#End Region


    Public Sub New()
        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        Timer1.Enabled = False
        ' The timer stays off until Shown has initialised the database; it then fires every 2
        ' seconds.
        Timer1.Interval = 2000
    End Sub

#Region "Form_Load"
    ' ***************************************************************************
    ' メソッド名　：Form_Loadイベント
    ' 機能説明　：ファンクション処理開始
    ' 
    ' 返し値　　：
    ' 備考　　　：
    ' ***************************************************************************
    Private Sub MT0103_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strErrMsg As String = ""

        'バージョンをセット
        gstrVER = "Ver " & Me.ProductVersion

        'ログの出力先を指定
        glstBoxLog = lstLog

        'セットアップ処理
        If fncStartMain() = False Then
            End
        End If

        '----------------------------------
        'INI(MT0103_集配信.xml)ファイルの読込み
        '----------------------------------
        If fncReadMyIni() <> 0 Then
            ' End stops the process at once, so FormClosing and its mblnLoop guard are not
            ' involved on these startup failures.
            strErrMsg = "設定ファイル(MT0103_集配信.Xml)の取得に失敗しました。" & vbCrLf & _
                        "        集配信 の起動を中止します。"
            MessageBox.Show(strErrMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Write_Log("ReadMyIni", "■ReadMyXml Failure   :" & strErrMsg)
            End
        End If

        'コマンドライン引数があれば自動実行とする
        If Command() <> "" Then
            gblnASP = True
            ' The argument is appended to a fixed root and overrides XmlFtpRoot, so an argument
            ' "ABC" gives C:\Mate\LocalUser\ABC, and the FtpRoot existence check below tests that
            ' path.
            mudtXmlIni.XmlFtpRoot = "C:\Mate\LocalUser\" & Command()
            btnLog.Visible = False
        Else
            Write_Log("Load", "AppStart *******************")
            lblAccessK.Visible = False
            lblKaisya.Visible = False
        End If

        'HandyIni(Handy_B.XML)ファイルの読込み
        gintDataKeta = fncReadHandyIni()
        ' A negative result from fncReadHandyIni signals a read or content failure; it only stops
        ' startup when the radio handy option is "1".
        If Trim(mudtXmlIni.XmlRadioHandy) = "1" AndAlso gintDataKeta < 0 Then
            strErrMsg = "設定ファイル Handy_B.xmlが無いか、又は 設定内容が不正です。" & vbCrLf & _
                        "        集配信 の起動を中止します。"
            MessageBox.Show(strErrMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End
        End If

        ' The FtpRoot folder is required only when the POS option is "1".
        If Trim(mudtXmlIni.XmlPos) = "1" AndAlso Not System.IO.Directory.Exists(Trim(mudtXmlIni.XmlFtpRoot)) Then
            strErrMsg = "設定ﾌｧｲﾙ(MT0103_集配信.Xml)の FtpRootのﾃﾞｨﾚｸﾄﾘｰが存在しません。" & vbCrLf & _
                        "FtpRoot = " & mudtXmlIni.XmlFtpRoot & vbCrLf & _
                        "        集配信 の起動を中止します。"
            MessageBox.Show(strErrMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End
        End If

        'START処理
        With Me
            ' "0" hides the form, "1" and "3" set fixed sizes ("3" also starts minimised and
            ' resizable), and any other value keeps the designer layout.
            Select Case Trim(mudtXmlIni.XmlShow)
                Case "0"
                    .Visible = False
                Case "1"
                    .TopMost = False
                    .Width = C_WIDTH_NORMAL
                    .Height = C_HEIGHT_NORMAL
                Case "3"
                    .WindowState = FormWindowState.Minimized
                    .FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
                    .MinimizeBox = True
                    .TopMost = False
                    .Width = C_WIDTH_NORMAL
                    .Height = C_HEIGHT_NORMAL_3
                Case Else
            End Select


            .lblKaisya.Text = ""
            .lblTenpo.Text = ""
            .lblReg.Text = ""

            .lblAccess1.Text = mudtXmlIni.XmlTenpoTitle

            ' The caption depends on which of POS and radio handy are enabled. In handy-only mode
            ' the second access column is hidden, and in show mode "1" the form and Quit button
            ' shrink or shift by its width.
            If Trim(mudtXmlIni.XmlPos) = "1" And Trim(mudtXmlIni.XmlRadioHandy) = "1" Then
                .Text = "集配信 ＆ 無線ﾊﾝﾃﾞｨｰ " & gstrVER
            ElseIf Trim(mudtXmlIni.XmlPos) = "1" Then
                .Text = "集配信 " & gstrVER
            ElseIf Trim(mudtXmlIni.XmlRadioHandy) = "1" Then
                If Trim(mudtXmlIni.XmlShow) = "1" Then
                    .Width -= lblAccess2.Width
                    .btnQuit.Left -= lblAccess2.Width
                End If
                .Text = "無線ﾊﾝﾃﾞｨｰ " & gstrVER
                .lblAccess1.Text = "ＩＰ"
                .lblAccess2.Visible = False
                .lblReg.Visible = False
            End If

            .Left = 0

        End With

        '前処理
        Dim WorkDir As String
        Dim bakDir As String

        ' Handy is created before its Data_Bak subfolder; existing folders are left as they are.
        WorkDir = gstrAPL_PATH & "\Handy"
        If Not System.IO.Directory.Exists(WorkDir) Then
            System.IO.Directory.CreateDirectory(WorkDir)
        End If

        bakDir = gstrAPL_PATH & "\Handy\Data_Bak"
        If Not System.IO.Directory.Exists(bakDir) Then
            System.IO.Directory.CreateDirectory(bakDir)
        End If

        'ラベルクリア
        With Me
            .lbl対象件数.Text = ""
            .lbl正常件数.Text = ""
            .lbl内容不正件数.Text = ""
            .lbl書込失敗件数.Text = ""
            .lblResultMsg.Text = ""

            .lblResultMsg.ForeColor = System.Drawing.Color.Blue
            .lblDenp.Text = ""
            .lblRegNo.Text = ""
            .lblUriFile.Text = ""
            .lblUriResult.Text = ""

            .lblDataKeta.Text = gintDataKeta.ToString & "桁モード"

            ' Any value other than "0" turns on gblnErrOK and marks it with the "●" label.
            If gudtMyIni.XmlErrOK <> "0" Then
                gblnErrOK = True
                lblErrOK.Text = "●"
            End If

        End With
        Dim pstrPath As String = gstrIniLOG_PATH
        Dim pstrName As String = "*_" & My.Application.Info.AssemblyName & ".LOG"
        Dim ldtmToday As Date = Today
        Dim ldtmDays30 As Date = ldtmToday.AddDays(-30)
        ' Formatting the date as yyyyMMdd gives an eight-digit integer, so file dates compare in
        ' date order as plain numbers.
        Dim lintDays30 As Integer = CInt(ldtmDays30.ToString("yyyyMMdd"))
        DeleteOldyyyyMMddFile(pstrPath, pstrName, lintDays30)
    End Sub
#End Region
    Private Sub MT0103_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Dim strErrMsg As String = ""

        ' Showing the form makes it visible, so show mode "0" hides it again here.
        If Trim(mudtXmlIni.XmlShow) = "0" Then
            Me.Visible = False
        End If
        Me.Refresh()

        ' An empty string means the database initialised; any other text is the error to show.
        strErrMsg = fncInitDB()
        If strErrMsg <> "" Then
            MessageBox.Show(strErrMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' The flag must be cleared before Close, otherwise FormClosing would cancel the close
            ' and the form would stay open without a database.
            mblnLoop = False
            Close()

            Exit Sub
        End If

        DeleteBackUpFile()

        lblCircle.ForeColor = Color.GreenYellow
        ' Timer1 is enabled only here, after a successful database start.
        Timer1.Enabled = True
    End Sub

    Private Sub frmMT0103_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Only paths that first set mblnLoop to False can let the form close.
        If mblnLoop = True Then
            e.Cancel = True
            Exit Sub
        End If
    End Sub

End Class
