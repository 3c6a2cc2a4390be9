<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.cmbComPort = New System.Windows.Forms.ComboBox()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.btnProgram = New System.Windows.Forms.Button()
        Me.timerState = New System.Windows.Forms.Timer(Me.components)
        Me.btnFileOpen = New System.Windows.Forms.Button()
        Me.pgrbWrite = New System.Windows.Forms.ProgressBar()
        Me.cbxSafeSerial = New System.Windows.Forms.CheckBox()
        Me.lblPortDesc = New System.Windows.Forms.Label()
        Me.txtTemp = New System.Windows.Forms.TextBox()
        Me.lblWarnFileOpen = New System.Windows.Forms.Label()
        Me.btnCheckWellabex = New System.Windows.Forms.Button()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.lblWellabexSerial = New System.Windows.Forms.Label()
        Me.btnReset = New System.Windows.Forms.Button()
        Me.pboxLogo = New System.Windows.Forms.PictureBox()
        CType(Me.pboxLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmbComPort
        '
        Me.cmbComPort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbComPort.FormattingEnabled = True
        Me.cmbComPort.Location = New System.Drawing.Point(21, 14)
        Me.cmbComPort.Name = "cmbComPort"
        Me.cmbComPort.Size = New System.Drawing.Size(239, 20)
        Me.cmbComPort.TabIndex = 1
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(21, 235)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(566, 69)
        Me.TextBox1.TabIndex = 3
        '
        'btnProgram
        '
        Me.btnProgram.Location = New System.Drawing.Point(458, 109)
        Me.btnProgram.Name = "btnProgram"
        Me.btnProgram.Size = New System.Drawing.Size(129, 34)
        Me.btnProgram.TabIndex = 4
        Me.btnProgram.Text = "(再)書き込み"
        Me.btnProgram.UseVisualStyleBackColor = True
        '
        'timerState
        '
        Me.timerState.Enabled = True
        Me.timerState.Interval = 33
        '
        'btnFileOpen
        '
        Me.btnFileOpen.AllowDrop = True
        Me.btnFileOpen.Location = New System.Drawing.Point(21, 62)
        Me.btnFileOpen.Name = "btnFileOpen"
        Me.btnFileOpen.Size = New System.Drawing.Size(566, 33)
        Me.btnFileOpen.TabIndex = 5
        Me.btnFileOpen.Text = "ソフトウェアを選択して書き込む(ファイルドロップ可能)"
        Me.btnFileOpen.UseVisualStyleBackColor = True
        '
        'pgrbWrite
        '
        Me.pgrbWrite.Location = New System.Drawing.Point(22, 94)
        Me.pgrbWrite.Name = "pgrbWrite"
        Me.pgrbWrite.Size = New System.Drawing.Size(564, 10)
        Me.pgrbWrite.TabIndex = 6
        '
        'cbxSafeSerial
        '
        Me.cbxSafeSerial.AutoSize = True
        Me.cbxSafeSerial.Location = New System.Drawing.Point(398, 16)
        Me.cbxSafeSerial.Name = "cbxSafeSerial"
        Me.cbxSafeSerial.Size = New System.Drawing.Size(189, 16)
        Me.cbxSafeSerial.TabIndex = 7
        Me.cbxSafeSerial.Text = "38400bpsで通信する(セーフモード)"
        Me.cbxSafeSerial.UseVisualStyleBackColor = True
        '
        'lblPortDesc
        '
        Me.lblPortDesc.AutoSize = True
        Me.lblPortDesc.Location = New System.Drawing.Point(30, 281)
        Me.lblPortDesc.Name = "lblPortDesc"
        Me.lblPortDesc.Size = New System.Drawing.Size(94, 12)
        Me.lblPortDesc.TabIndex = 8
        Me.lblPortDesc.Text = "COMポート未選択"
        Me.lblPortDesc.Visible = False
        '
        'txtTemp
        '
        Me.txtTemp.AllowDrop = True
        Me.txtTemp.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtTemp.Location = New System.Drawing.Point(-12, 0)
        Me.txtTemp.Multiline = True
        Me.txtTemp.Name = "txtTemp"
        Me.txtTemp.ReadOnly = True
        Me.txtTemp.Size = New System.Drawing.Size(636, 173)
        Me.txtTemp.TabIndex = 10
        Me.txtTemp.TabStop = False
        '
        'lblWarnFileOpen
        '
        Me.lblWarnFileOpen.AutoSize = True
        Me.lblWarnFileOpen.Location = New System.Drawing.Point(137, 119)
        Me.lblWarnFileOpen.Name = "lblWarnFileOpen"
        Me.lblWarnFileOpen.Size = New System.Drawing.Size(216, 12)
        Me.lblWarnFileOpen.TabIndex = 12
        Me.lblWarnFileOpen.Text = "！COM ポートとソフトウェアを選択してください"
        '
        'btnCheckWellabex
        '
        Me.btnCheckWellabex.Location = New System.Drawing.Point(266, 14)
        Me.btnCheckWellabex.Name = "btnCheckWellabex"
        Me.btnCheckWellabex.Size = New System.Drawing.Size(111, 20)
        Me.btnCheckWellabex.TabIndex = 13
        Me.btnCheckWellabex.Text = "接続再チェック"
        Me.btnCheckWellabex.UseVisualStyleBackColor = True
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(137, 136)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(37, 12)
        Me.lblStatus.TabIndex = 14
        Me.lblStatus.Text = "status"
        '
        'lblWellabexSerial
        '
        Me.lblWellabexSerial.AutoSize = True
        Me.lblWellabexSerial.Location = New System.Drawing.Point(20, 37)
        Me.lblWellabexSerial.Name = "lblWellabexSerial"
        Me.lblWellabexSerial.Size = New System.Drawing.Size(187, 12)
        Me.lblWellabexSerial.TabIndex = 15
        Me.lblWellabexSerial.Text = "WELLABEX-Lite シリアル番号：--- NA --- "
        '
        'btnReset
        '
        Me.btnReset.Location = New System.Drawing.Point(266, 37)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(111, 20)
        Me.btnReset.TabIndex = 16
        Me.btnReset.Text = "WELLABEX-Lite のリセット"
        Me.btnReset.UseVisualStyleBackColor = True
        Me.btnReset.Visible = False
        '
        'pboxLogo
        '
        Me.pboxLogo.BackColor = System.Drawing.Color.Transparent
        Me.pboxLogo.BackgroundImage = CType(resources.GetObject("pboxLogo.BackgroundImage"), System.Drawing.Image)
        Me.pboxLogo.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.pboxLogo.Location = New System.Drawing.Point(-3, 112)
        Me.pboxLogo.Name = "pboxLogo"
        Me.pboxLogo.Size = New System.Drawing.Size(134, 45)
        Me.pboxLogo.TabIndex = 17
        Me.pboxLogo.TabStop = False
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(608, 155)
        Me.Controls.Add(Me.pboxLogo)
        Me.Controls.Add(Me.btnReset)
        Me.Controls.Add(Me.lblWellabexSerial)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.btnCheckWellabex)
        Me.Controls.Add(Me.pgrbWrite)
        Me.Controls.Add(Me.btnProgram)
        Me.Controls.Add(Me.lblWarnFileOpen)
        Me.Controls.Add(Me.lblPortDesc)
        Me.Controls.Add(Me.cbxSafeSerial)
        Me.Controls.Add(Me.btnFileOpen)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.cmbComPort)
        Me.Controls.Add(Me.txtTemp)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMain"
        Me.Text = "WELLABEX-Lite プログラマ"
        CType(Me.pboxLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmbComPort As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents btnProgram As System.Windows.Forms.Button
    Friend WithEvents timerState As System.Windows.Forms.Timer
    Friend WithEvents btnFileOpen As System.Windows.Forms.Button
    Friend WithEvents pgrbWrite As System.Windows.Forms.ProgressBar
    Friend WithEvents cbxSafeSerial As System.Windows.Forms.CheckBox
    Friend WithEvents lblPortDesc As System.Windows.Forms.Label
    Friend WithEvents txtTemp As System.Windows.Forms.TextBox
    Friend WithEvents lblWarnFileOpen As System.Windows.Forms.Label
    Friend WithEvents btnCheckWellabex As System.Windows.Forms.Button
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents lblWellabexSerial As System.Windows.Forms.Label
    Friend WithEvents btnReset As System.Windows.Forms.Button

    Friend WithEvents pboxLogo As System.Windows.Forms.PictureBox

End Class
