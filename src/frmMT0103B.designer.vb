Partial Class frmMT0103B
    Inherits System.Windows.Forms.Form

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle25 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        DataGridViewCellStyle6 = New System.Windows.Forms.DataGridViewCellStyle()
        DataGridViewCellStyle7 = New System.Windows.Forms.DataGridViewCellStyle()
        DataGridViewCellStyle8 = New System.Windows.Forms.DataGridViewCellStyle()
        DataGridViewCellStyle9 = New System.Windows.Forms.DataGridViewCellStyle()
        DataGridViewCellStyle13 = New System.Windows.Forms.DataGridViewCellStyle()
        DataGridViewCellStyle14 = New System.Windows.Forms.DataGridViewCellStyle()
        DataGridViewCellStyle15 = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.lblCircle = New System.Windows.Forms.Label()
        Me.btnQuit = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lbl正常件数 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.lblResultMsg = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lbl対象件数 = New System.Windows.Forms.Label()
        Me.lbl書込失敗件数 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.lbl内容不正件数 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.lblDataKeta = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblTenpo = New System.Windows.Forms.Label()
        Me.lblAccess1 = New System.Windows.Forms.Label()
        Me.lblReg = New System.Windows.Forms.Label()
        Me.lblAccess2 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.lblUriResult = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.lblDenp = New System.Windows.Forms.Label()
        Me.lblUriFile = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.lblRegNo = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.lstLog = New System.Windows.Forms.ListBox()
        Me.btnLog = New System.Windows.Forms.Button()
        Me.dgvRegMf = New System.Windows.Forms.DataGridView()
        Me.KAISYA = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TENPO = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CD = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.RECVDATE = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.RECVTIME = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.RECV = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.RECV_CNT = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.EODDATE = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.EODTIME = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.EOD = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.EOD_CNT = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SENDDATE = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SENDTIME = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SEND = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SEND_CNT = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.lblErrOK = New System.Windows.Forms.Label()
        Me.pnlStatus = New System.Windows.Forms.Panel()
        Me.lblKaisya = New System.Windows.Forms.Label()
        Me.lblAccessK = New System.Windows.Forms.Label()
        Me.lblQuitGuid = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        CType(Me.dgvRegMf, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlStatus.SuspendLayout()
        Me.SuspendLayout()
        '
        'Timer1
        '
        Me.Timer1.Interval = 2000
        '
        'lblCircle
        '
        Me.lblCircle.AutoSize = True
        Me.lblCircle.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblCircle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblCircle.Location = New System.Drawing.Point(4, 6)
        Me.lblCircle.Name = "lblCircle"
        Me.lblCircle.Size = New System.Drawing.Size(20, 13)
        Me.lblCircle.TabIndex = 11
        Me.lblCircle.Text = "●"
        '
        'btnQuit
        '
        Me.btnQuit.Location = New System.Drawing.Point(306, 0)
        Me.btnQuit.Name = "btnQuit"
        Me.btnQuit.Size = New System.Drawing.Size(42, 24)
        Me.btnQuit.TabIndex = 12
        Me.btnQuit.TabStop = False
        Me.btnQuit.Text = "終了"
        Me.btnQuit.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.lbl正常件数)
        Me.Panel1.Controls.Add(Me.Label7)
        Me.Panel1.Controls.Add(Me.lblResultMsg)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.lbl対象件数)
        Me.Panel1.Controls.Add(Me.lbl書込失敗件数)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.lbl内容不正件数)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Location = New System.Drawing.Point(624, 244)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(324, 160)
        Me.Panel1.TabIndex = 14
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label3.Location = New System.Drawing.Point(116, 80)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(102, 15)
        Me.Label3.TabIndex = 21
        Me.Label3.Text = "正常更新 件数"
        Me.Label3.Visible = False
        '
        'lbl正常件数
        '
        Me.lbl正常件数.BackColor = System.Drawing.Color.White
        Me.lbl正常件数.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl正常件数.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl正常件数.Location = New System.Drawing.Point(232, 76)
        Me.lbl正常件数.Name = "lbl正常件数"
        Me.lbl正常件数.Size = New System.Drawing.Size(76, 20)
        Me.lbl正常件数.TabIndex = 20
        Me.lbl正常件数.Text = "1234"
        Me.lbl正常件数.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lbl正常件数.Visible = False
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label7.Location = New System.Drawing.Point(4, 84)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(62, 15)
        Me.Label7.TabIndex = 19
        Me.Label7.Text = "メッセージ"
        '
        'lblResultMsg
        '
        Me.lblResultMsg.BackColor = System.Drawing.Color.White
        Me.lblResultMsg.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblResultMsg.ForeColor = System.Drawing.Color.Blue
        Me.lblResultMsg.Location = New System.Drawing.Point(8, 104)
        Me.lblResultMsg.Name = "lblResultMsg"
        Me.lblResultMsg.Size = New System.Drawing.Size(300, 48)
        Me.lblResultMsg.TabIndex = 18
        Me.lblResultMsg.Text = "受信データをデータベースへ取込み中 ・・・"
        Me.lblResultMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label2.Location = New System.Drawing.Point(156, 8)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(67, 15)
        Me.Label2.TabIndex = 17
        Me.Label2.Text = "対象件数"
        '
        'lbl対象件数
        '
        Me.lbl対象件数.BackColor = System.Drawing.Color.White
        Me.lbl対象件数.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl対象件数.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl対象件数.Location = New System.Drawing.Point(232, 4)
        Me.lbl対象件数.Name = "lbl対象件数"
        Me.lbl対象件数.Size = New System.Drawing.Size(76, 20)
        Me.lbl対象件数.TabIndex = 16
        Me.lbl対象件数.Text = "1234"
        Me.lbl対象件数.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lbl書込失敗件数
        '
        Me.lbl書込失敗件数.BackColor = System.Drawing.Color.White
        Me.lbl書込失敗件数.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl書込失敗件数.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl書込失敗件数.Location = New System.Drawing.Point(232, 52)
        Me.lbl書込失敗件数.Name = "lbl書込失敗件数"
        Me.lbl書込失敗件数.Size = New System.Drawing.Size(76, 20)
        Me.lbl書込失敗件数.TabIndex = 15
        Me.lbl書込失敗件数.Text = "1234"
        Me.lbl書込失敗件数.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label5.Location = New System.Drawing.Point(116, 56)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(102, 15)
        Me.Label5.TabIndex = 14
        Me.Label5.Text = "書込失敗 件数"
        '
        'lbl内容不正件数
        '
        Me.lbl内容不正件数.BackColor = System.Drawing.Color.White
        Me.lbl内容不正件数.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl内容不正件数.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl内容不正件数.Location = New System.Drawing.Point(232, 28)
        Me.lbl内容不正件数.Name = "lbl内容不正件数"
        Me.lbl内容不正件数.Size = New System.Drawing.Size(76, 20)
        Me.lbl内容不正件数.TabIndex = 13
        Me.lbl内容不正件数.Text = "1234"
        Me.lbl内容不正件数.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label4.Location = New System.Drawing.Point(116, 32)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(102, 15)
        Me.Label4.TabIndex = 12
        Me.Label4.Text = "内容不正 件数"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label6.Location = New System.Drawing.Point(628, 228)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(214, 13)
        Me.Label6.TabIndex = 15
        Me.Label6.Text = "ハンディー収集データ(HT.dat) 実行結果"
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Enabled = False
        Me.ProgressBar1.Location = New System.Drawing.Point(628, 408)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(316, 16)
        Me.ProgressBar1.TabIndex = 1000
        Me.ProgressBar1.Visible = False
        '
        'lblDataKeta
        '
        Me.lblDataKeta.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblDataKeta.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.lblDataKeta.Location = New System.Drawing.Point(784, 206)
        Me.lblDataKeta.Name = "lblDataKeta"
        Me.lblDataKeta.Size = New System.Drawing.Size(86, 18)
        Me.lblDataKeta.TabIndex = 1002
        Me.lblDataKeta.Text = "59桁モード"
        Me.lblDataKeta.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.Location = New System.Drawing.Point(628, 208)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(150, 13)
        Me.Label1.TabIndex = 1001
        Me.Label1.Text = "HT.dat データフォーマット："
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblTenpo
        '
        Me.lblTenpo.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblTenpo.ForeColor = System.Drawing.Color.Blue
        Me.lblTenpo.Location = New System.Drawing.Point(172, 6)
        Me.lblTenpo.Name = "lblTenpo"
        Me.lblTenpo.Size = New System.Drawing.Size(44, 16)
        Me.lblTenpo.TabIndex = 1004
        Me.lblTenpo.Text = "1"
        Me.lblTenpo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblAccess1
        '
        Me.lblAccess1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblAccess1.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblAccess1.ForeColor = System.Drawing.Color.Black
        Me.lblAccess1.Location = New System.Drawing.Point(126, 4)
        Me.lblAccess1.Name = "lblAccess1"
        Me.lblAccess1.Size = New System.Drawing.Size(94, 20)
        Me.lblAccess1.TabIndex = 1005
        Me.lblAccess1.Text = "店舗"
        Me.lblAccess1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblReg
        '
        Me.lblReg.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblReg.ForeColor = System.Drawing.Color.Blue
        Me.lblReg.Location = New System.Drawing.Point(258, 6)
        Me.lblReg.Name = "lblReg"
        Me.lblReg.Size = New System.Drawing.Size(40, 16)
        Me.lblReg.TabIndex = 1006
        Me.lblReg.Text = "1"
        Me.lblReg.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblAccess2
        '
        Me.lblAccess2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblAccess2.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblAccess2.ForeColor = System.Drawing.Color.Black
        Me.lblAccess2.Location = New System.Drawing.Point(222, 4)
        Me.lblAccess2.Name = "lblAccess2"
        Me.lblAccess2.Size = New System.Drawing.Size(80, 20)
        Me.lblAccess2.TabIndex = 1007
        Me.lblAccess2.Text = "レジ"
        Me.lblAccess2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label8.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label8.Location = New System.Drawing.Point(628, 4)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(120, 13)
        Me.Label8.TabIndex = 1009
        Me.Label8.Text = "売上データ 実行結果"
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel2.Controls.Add(Me.Label11)
        Me.Panel2.Controls.Add(Me.lblUriResult)
        Me.Panel2.Controls.Add(Me.Label13)
        Me.Panel2.Controls.Add(Me.lblDenp)
        Me.Panel2.Controls.Add(Me.lblUriFile)
        Me.Panel2.Controls.Add(Me.Label16)
        Me.Panel2.Controls.Add(Me.lblRegNo)
        Me.Panel2.Controls.Add(Me.Label18)
        Me.Panel2.Location = New System.Drawing.Point(624, 20)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(324, 176)
        Me.Panel2.TabIndex = 1008
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label11.Location = New System.Drawing.Point(4, 92)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(62, 15)
        Me.Label11.TabIndex = 19
        Me.Label11.Text = "メッセージ"
        '
        'lblUriResult
        '
        Me.lblUriResult.BackColor = System.Drawing.Color.White
        Me.lblUriResult.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblUriResult.ForeColor = System.Drawing.Color.Blue
        Me.lblUriResult.Location = New System.Drawing.Point(8, 112)
        Me.lblUriResult.Name = "lblUriResult"
        Me.lblUriResult.Size = New System.Drawing.Size(300, 56)
        Me.lblUriResult.TabIndex = 18
        Me.lblUriResult.Text = "受信データをデータベースへ取込み中 ・・・"
        Me.lblUriResult.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label13.Location = New System.Drawing.Point(64, 8)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(67, 15)
        Me.Label13.TabIndex = 17
        Me.Label13.Text = "伝票番号"
        '
        'lblDenp
        '
        Me.lblDenp.BackColor = System.Drawing.Color.White
        Me.lblDenp.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDenp.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblDenp.Location = New System.Drawing.Point(140, 4)
        Me.lblDenp.Name = "lblDenp"
        Me.lblDenp.Size = New System.Drawing.Size(76, 20)
        Me.lblDenp.TabIndex = 16
        Me.lblDenp.Text = "1234"
        Me.lblDenp.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblUriFile
        '
        Me.lblUriFile.BackColor = System.Drawing.Color.White
        Me.lblUriFile.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblUriFile.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblUriFile.Location = New System.Drawing.Point(140, 52)
        Me.lblUriFile.Name = "lblUriFile"
        Me.lblUriFile.Size = New System.Drawing.Size(168, 52)
        Me.lblUriFile.TabIndex = 15
        Me.lblUriFile.Text = "1234"
        Me.lblUriFile.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label16.Location = New System.Drawing.Point(24, C_HEIGHT_NORMAL_3)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(64, 15)
        Me.Label16.TabIndex = 14
        Me.Label16.Text = "ファイル名"
        '
        'lblRegNo
        '
        Me.lblRegNo.BackColor = System.Drawing.Color.White
        Me.lblRegNo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblRegNo.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblRegNo.Location = New System.Drawing.Point(140, 28)
        Me.lblRegNo.Name = "lblRegNo"
        Me.lblRegNo.Size = New System.Drawing.Size(76, 20)
        Me.lblRegNo.TabIndex = 13
        Me.lblRegNo.Text = "1234"
        Me.lblRegNo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label18.Location = New System.Drawing.Point(24, 32)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(112, 15)
        Me.Label18.TabIndex = 12
        Me.Label18.Text = "レジ（ﾊﾝﾃﾞｨｰ）No"
        '
        'lstLog
        '
        Me.lstLog.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lstLog.FormattingEnabled = True
        Me.lstLog.HorizontalScrollbar = True
        Me.lstLog.ItemHeight = 12
        Me.lstLog.Location = New System.Drawing.Point(0, 280)
        Me.lstLog.Name = "lstLog"
        Me.lstLog.ScrollAlwaysVisible = True
        Me.lstLog.Size = New System.Drawing.Size(612, 232)
        Me.lstLog.TabIndex = 1010
        '
        'btnLog
        '
        Me.btnLog.Location = New System.Drawing.Point(28, 4)
        Me.btnLog.Name = "btnLog"
        Me.btnLog.Size = New System.Drawing.Size(40, 20)
        Me.btnLog.TabIndex = 1011
        Me.btnLog.TabStop = False
        Me.btnLog.Text = "履歴"
        Me.btnLog.UseVisualStyleBackColor = True
        '
        'dgvRegMf
        '
        Me.dgvRegMf.AllowUserToAddRows = False
        Me.dgvRegMf.AllowUserToDeleteRows = False
        Me.dgvRegMf.AllowUserToResizeRows = False
        DataGridViewCellStyle25.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle25.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle25.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle25.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle25.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle25.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle25.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvRegMf.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle25
        Me.dgvRegMf.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvRegMf.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.KAISYA, Me.TENPO, Me.CD, Me.RECVDATE, Me.RECVTIME, Me.RECV, Me.RECV_CNT, Me.EODDATE, Me.EODTIME, Me.EOD, Me.EOD_CNT, Me.SENDDATE, Me.SENDTIME, Me.SEND, Me.SEND_CNT})
        Me.dgvRegMf.Location = New System.Drawing.Point(0, 28)
        Me.dgvRegMf.Name = "dgvRegMf"
        Me.dgvRegMf.ReadOnly = True
        Me.dgvRegMf.RowHeadersVisible = False
        Me.dgvRegMf.RowTemplate.DefaultCellStyle.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.dgvRegMf.RowTemplate.Height = 21
        Me.dgvRegMf.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvRegMf.Size = New System.Drawing.Size(612, 244)
        Me.dgvRegMf.TabIndex = 1012
        '
        'KAISYA
        '
        Me.KAISYA.DataPropertyName = "KAISYA"
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.KAISYA.DefaultCellStyle = DataGridViewCellStyle10
        Me.KAISYA.HeaderText = "会社"
        Me.KAISYA.Name = "KAISYA"
        Me.KAISYA.ReadOnly = True
        Me.KAISYA.Width = 40
        '
        'TENPO
        '
        Me.TENPO.DataPropertyName = "TENPO"
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.TENPO.DefaultCellStyle = DataGridViewCellStyle11
        Me.TENPO.HeaderText = "店舗"
        Me.TENPO.Name = "TENPO"
        Me.TENPO.ReadOnly = True
        Me.TENPO.Width = 40
        '
        'CD
        '
        Me.CD.DataPropertyName = "CD"
        DataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.CD.DefaultCellStyle = DataGridViewCellStyle12
        Me.CD.HeaderText = "レジ"
        Me.CD.Name = "CD"
        Me.CD.ReadOnly = True
        Me.CD.Width = C_HEIGHT_NORMAL
        '
        'RECVDATE
        '
        Me.RECVDATE.DataPropertyName = "RECVDATE"
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.Format = "0000/00/00"
        DataGridViewCellStyle1.NullValue = Nothing
        Me.RECVDATE.DefaultCellStyle = DataGridViewCellStyle1
        Me.RECVDATE.HeaderText = "売上日付"
        Me.RECVDATE.Name = "RECVDATE"
        Me.RECVDATE.ReadOnly = True
        '
        'RECVTIME
        '
        Me.RECVTIME.DataPropertyName = "RECVTIME"
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle2.Format = "00:00"
        DataGridViewCellStyle2.NullValue = Nothing
        Me.RECVTIME.DefaultCellStyle = DataGridViewCellStyle2
        Me.RECVTIME.HeaderText = "売上時刻"
        Me.RECVTIME.Name = "RECVTIME"
        Me.RECVTIME.ReadOnly = True
        Me.RECVTIME.Width = 80
        '
        'RECV
        '
        Me.RECV.DataPropertyName = "RECV"
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.RECV.DefaultCellStyle = DataGridViewCellStyle3
        Me.RECV.HeaderText = "売上ｴﾗｰ"
        Me.RECV.Name = "RECV"
        Me.RECV.ReadOnly = True
        Me.RECV.Width = C_HEIGHT_NORMAL_3
        '
        'RECV_CNT
        '
        Me.RECV_CNT.DataPropertyName = "RECV_CNT"
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.RECV_CNT.DefaultCellStyle = DataGridViewCellStyle4
        Me.RECV_CNT.HeaderText = "明細件数"
        Me.RECV_CNT.Name = "RECV_CNT"
        Me.RECV_CNT.ReadOnly = True
        Me.RECV_CNT.Width = C_HEIGHT_NORMAL_3
        '
        'EODDATE
        '
        Me.EODDATE.DataPropertyName = "EODDATE"
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle5.Format = "0000/00/00"
        Me.EODDATE.DefaultCellStyle = DataGridViewCellStyle5
        Me.EODDATE.HeaderText = "EOD日付"
        Me.EODDATE.Name = "EODDATE"
        Me.EODDATE.ReadOnly = True
        '
        'EODTIME
        '
        Me.EODTIME.DataPropertyName = "EODTIME"
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle6.Format = "00:00"
        Me.EODTIME.DefaultCellStyle = DataGridViewCellStyle6
        Me.EODTIME.HeaderText = "EOD時刻"
        Me.EODTIME.Name = "EODTIME"
        Me.EODTIME.ReadOnly = True
        Me.EODTIME.Width = 80
        '
        'EOD
        '
        Me.EOD.DataPropertyName = "EOD"
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.EOD.DefaultCellStyle = DataGridViewCellStyle7
        Me.EOD.HeaderText = "EODｴﾗｰ"
        Me.EOD.Name = "EOD"
        Me.EOD.ReadOnly = True
        Me.EOD.Width = C_HEIGHT_NORMAL
        '
        'EOD_CNT
        '
        Me.EOD_CNT.DataPropertyName = "EOD_CNT"
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.EOD_CNT.DefaultCellStyle = DataGridViewCellStyle8
        Me.EOD_CNT.HeaderText = "EOD件数"
        Me.EOD_CNT.Name = "EOD_CNT"
        Me.EOD_CNT.ReadOnly = True
        Me.EOD_CNT.Width = C_HEIGHT_NORMAL_3
        '
        'SENDDATE
        '
        Me.SENDDATE.DataPropertyName = "SENDDATE"
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle9.Format = "0000/00/00"
        DataGridViewCellStyle9.NullValue = Nothing
        Me.SENDDATE.DefaultCellStyle = DataGridViewCellStyle9
        Me.SENDDATE.HeaderText = "送信日時"
        Me.SENDDATE.Name = "SENDDATE"
        Me.SENDDATE.ReadOnly = True
        '
        'SENDTIME
        '
        Me.SENDTIME.DataPropertyName = "SENDTIME"
        DataGridViewCellStyle13.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle13.Format = "00:00"
        DataGridViewCellStyle13.NullValue = Nothing
        Me.SENDTIME.DefaultCellStyle = DataGridViewCellStyle13
        Me.SENDTIME.HeaderText = "送信時刻"
        Me.SENDTIME.Name = "SENDTIME"
        Me.SENDTIME.ReadOnly = True
        Me.SENDTIME.Width = 80
        '
        'SEND
        '
        Me.SEND.DataPropertyName = "SEND"
        DataGridViewCellStyle14.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.SEND.DefaultCellStyle = DataGridViewCellStyle14
        Me.SEND.HeaderText = "送信ｽﾃｰﾀｽ"
        Me.SEND.Name = "SEND"
        Me.SEND.ReadOnly = True
        Me.SEND.Width = C_HEIGHT_NORMAL_3
        '
        'SEND_CNT
        '
        Me.SEND_CNT.DataPropertyName = "SEND_CNT"
        DataGridViewCellStyle15.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.SEND_CNT.DefaultCellStyle = DataGridViewCellStyle15
        Me.SEND_CNT.HeaderText = "送信件数"
        Me.SEND_CNT.Name = "SEND_CNT"
        Me.SEND_CNT.ReadOnly = True
        Me.SEND_CNT.Width = C_HEIGHT_NORMAL_3
        '
        'lblErrOK
        '
        Me.lblErrOK.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblErrOK.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.lblErrOK.Location = New System.Drawing.Point(880, 208)
        Me.lblErrOK.Name = "lblErrOK"
        Me.lblErrOK.Size = New System.Drawing.Size(40, 18)
        Me.lblErrOK.TabIndex = 1013
        Me.lblErrOK.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlStatus
        '
        Me.pnlStatus.Controls.Add(Me.lblKaisya)
        Me.pnlStatus.Controls.Add(Me.lblAccessK)
        Me.pnlStatus.Controls.Add(Me.lblTenpo)
        Me.pnlStatus.Controls.Add(Me.lblReg)
        Me.pnlStatus.Controls.Add(Me.lblAccess2)
        Me.pnlStatus.Controls.Add(Me.btnLog)
        Me.pnlStatus.Controls.Add(Me.lblAccess1)
        Me.pnlStatus.Controls.Add(Me.lblCircle)
        Me.pnlStatus.Location = New System.Drawing.Point(0, 0)
        Me.pnlStatus.Name = "pnlStatus"
        Me.pnlStatus.Size = New System.Drawing.Size(306, 28)
        Me.pnlStatus.TabIndex = 1014
        '
        'lblKaisya
        '
        Me.lblKaisya.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblKaisya.ForeColor = System.Drawing.Color.Blue
        Me.lblKaisya.Location = New System.Drawing.Point(76, 6)
        Me.lblKaisya.Name = "lblKaisya"
        Me.lblKaisya.Size = New System.Drawing.Size(44, 16)
        Me.lblKaisya.TabIndex = 1016
        Me.lblKaisya.Text = "1"
        Me.lblKaisya.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblAccessK
        '
        Me.lblAccessK.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblAccessK.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblAccessK.ForeColor = System.Drawing.Color.Black
        Me.lblAccessK.Location = New System.Drawing.Point(28, 4)
        Me.lblAccessK.Name = "lblAccessK"
        Me.lblAccessK.Size = New System.Drawing.Size(94, 20)
        Me.lblAccessK.TabIndex = 1015
        Me.lblAccessK.Text = "会社"
        Me.lblAccessK.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblQuitGuid
        '
        Me.lblQuitGuid.AutoSize = True
        Me.lblQuitGuid.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblQuitGuid.Location = New System.Drawing.Point(348, 8)
        Me.lblQuitGuid.Name = "lblQuitGuid"
        Me.lblQuitGuid.Size = New System.Drawing.Size(131, 12)
        Me.lblQuitGuid.TabIndex = 1015
        Me.lblQuitGuid.Text = "( Shiftキー押下　+ 終了 )"
        '
        'frmMT0103B
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(954, 516)
        Me.Controls.Add(Me.lblQuitGuid)
        Me.Controls.Add(Me.btnQuit)
        Me.Controls.Add(Me.pnlStatus)
        Me.Controls.Add(Me.lblErrOK)
        Me.Controls.Add(Me.dgvRegMf)
        Me.Controls.Add(Me.lstLog)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.lblDataKeta)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.Name = "frmMT0103B"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Form1"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        CType(Me.dgvRegMf, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlStatus.ResumeLayout(False)
        Me.pnlStatus.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
