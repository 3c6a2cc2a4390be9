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
        Me.timerState = New System.Windows.Forms.Timer(Me.components)
        Me.pboxLogo = New System.Windows.Forms.PictureBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cbDI4 = New System.Windows.Forms.CheckBox()
        Me.cbDI3 = New System.Windows.Forms.CheckBox()
        Me.cbDI2 = New System.Windows.Forms.CheckBox()
        Me.cbDI1 = New System.Windows.Forms.CheckBox()
        Me.lblRecvVolt = New System.Windows.Forms.Label()
        Me.lblRecvAddr = New System.Windows.Forms.Label()
        Me.lblRecvLQI = New System.Windows.Forms.Label()
        Me.lblRecvDate = New System.Windows.Forms.Label()
        Me.lblRcvID = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.lblAD4 = New System.Windows.Forms.Label()
        Me.lblAD3 = New System.Windows.Forms.Label()
        Me.lblAD2 = New System.Windows.Forms.Label()
        Me.lblAD1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tbAD4 = New System.Windows.Forms.TrackBar()
        Me.tbAD3 = New System.Windows.Forms.TrackBar()
        Me.tbAD2 = New System.Windows.Forms.TrackBar()
        Me.tbAD1 = New System.Windows.Forms.TrackBar()
        Me.lstIncomingData = New System.Windows.Forms.ListBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.btnResetLiteR = New System.Windows.Forms.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.numDstId = New System.Windows.Forms.NumericUpDown()
        Me.btnIoTx = New System.Windows.Forms.Button()
        Me.lblDstId = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.tbDstId = New System.Windows.Forms.TrackBar()
        Me.txtIOCmd = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.cbDO4 = New System.Windows.Forms.CheckBox()
        Me.cbDO3 = New System.Windows.Forms.CheckBox()
        Me.cbDO2 = New System.Windows.Forms.CheckBox()
        Me.cbDO1 = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lblOut4 = New System.Windows.Forms.Label()
        Me.lblOut3 = New System.Windows.Forms.Label()
        Me.lblOut2 = New System.Windows.Forms.Label()
        Me.lblOut1 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.tbOut4 = New System.Windows.Forms.TrackBar()
        Me.tbOut3 = New System.Windows.Forms.TrackBar()
        Me.tbOut2 = New System.Windows.Forms.TrackBar()
        Me.tbOut1 = New System.Windows.Forms.TrackBar()
        CType(Me.pboxLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.tbAD4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbAD3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbAD2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbAD1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        CType(Me.numDstId, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbDstId, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbOut4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbOut3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbOut2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbOut1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmbComPort
        '
        Me.cmbComPort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbComPort.FormattingEnabled = True
        Me.cmbComPort.Location = New System.Drawing.Point(20, 18)
        Me.cmbComPort.Name = "cmbComPort"
        Me.cmbComPort.Size = New System.Drawing.Size(224, 20)
        Me.cmbComPort.TabIndex = 1
        '
        'TextBox1
        '
        Me.TextBox1.BackColor = System.Drawing.SystemColors.Control
        Me.TextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox1.Enabled = False
        Me.TextBox1.Location = New System.Drawing.Point(250, 18)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(377, 45)
        Me.TextBox1.TabIndex = 3
        '
        'timerState
        '
        Me.timerState.Enabled = True
        Me.timerState.Interval = 33
        '
        'pboxLogo
        '
        Me.pboxLogo.BackColor = System.Drawing.Color.Transparent
        Me.pboxLogo.BackgroundImage = CType(resources.GetObject("pboxLogo.BackgroundImage"), System.Drawing.Image)
        Me.pboxLogo.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.pboxLogo.Location = New System.Drawing.Point(12, 12)
        Me.pboxLogo.Name = "pboxLogo"
        Me.pboxLogo.Size = New System.Drawing.Size(134, 45)
        Me.pboxLogo.TabIndex = 17
        Me.pboxLogo.TabStop = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cbDI4)
        Me.GroupBox1.Controls.Add(Me.cbDI3)
        Me.GroupBox1.Controls.Add(Me.cbDI2)
        Me.GroupBox1.Controls.Add(Me.cbDI1)
        Me.GroupBox1.Controls.Add(Me.lblRecvVolt)
        Me.GroupBox1.Controls.Add(Me.lblRecvAddr)
        Me.GroupBox1.Controls.Add(Me.lblRecvLQI)
        Me.GroupBox1.Controls.Add(Me.lblRecvDate)
        Me.GroupBox1.Controls.Add(Me.lblRcvID)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.Label10)
        Me.GroupBox1.Controls.Add(Me.lblAD4)
        Me.GroupBox1.Controls.Add(Me.lblAD3)
        Me.GroupBox1.Controls.Add(Me.lblAD2)
        Me.GroupBox1.Controls.Add(Me.lblAD1)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.tbAD4)
        Me.GroupBox1.Controls.Add(Me.tbAD3)
        Me.GroupBox1.Controls.Add(Me.tbAD2)
        Me.GroupBox1.Controls.Add(Me.tbAD1)
        Me.GroupBox1.Controls.Add(Me.lstIncomingData)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 356)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(930, 308)
        Me.GroupBox1.TabIndex = 21
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "IO受信(無線で報告される相手先のIO状態のモニタ)"
        '
        'cbDI4
        '
        Me.cbDI4.AutoSize = True
        Me.cbDI4.Checked = True
        Me.cbDI4.CheckState = System.Windows.Forms.CheckState.Indeterminate
        Me.cbDI4.Location = New System.Drawing.Point(22, 226)
        Me.cbDI4.Name = "cbDI4"
        Me.cbDI4.Size = New System.Drawing.Size(41, 16)
        Me.cbDI4.TabIndex = 67
        Me.cbDI4.Text = "DI4"
        Me.cbDI4.ThreeState = True
        Me.cbDI4.UseVisualStyleBackColor = True
        '
        'cbDI3
        '
        Me.cbDI3.AutoSize = True
        Me.cbDI3.Checked = True
        Me.cbDI3.CheckState = System.Windows.Forms.CheckState.Indeterminate
        Me.cbDI3.Location = New System.Drawing.Point(22, 196)
        Me.cbDI3.Name = "cbDI3"
        Me.cbDI3.Size = New System.Drawing.Size(41, 16)
        Me.cbDI3.TabIndex = 66
        Me.cbDI3.Text = "DI3"
        Me.cbDI3.ThreeState = True
        Me.cbDI3.UseVisualStyleBackColor = True
        '
        'cbDI2
        '
        Me.cbDI2.AutoSize = True
        Me.cbDI2.Checked = True
        Me.cbDI2.CheckState = System.Windows.Forms.CheckState.Indeterminate
        Me.cbDI2.Location = New System.Drawing.Point(22, 165)
        Me.cbDI2.Name = "cbDI2"
        Me.cbDI2.Size = New System.Drawing.Size(41, 16)
        Me.cbDI2.TabIndex = 65
        Me.cbDI2.Text = "DI2"
        Me.cbDI2.ThreeState = True
        Me.cbDI2.UseVisualStyleBackColor = True
        '
        'cbDI1
        '
        Me.cbDI1.AutoSize = True
        Me.cbDI1.Checked = True
        Me.cbDI1.CheckState = System.Windows.Forms.CheckState.Indeterminate
        Me.cbDI1.Location = New System.Drawing.Point(22, 136)
        Me.cbDI1.Name = "cbDI1"
        Me.cbDI1.Size = New System.Drawing.Size(41, 16)
        Me.cbDI1.TabIndex = 64
        Me.cbDI1.Text = "DI1"
        Me.cbDI1.ThreeState = True
        Me.cbDI1.UseVisualStyleBackColor = True
        '
        'lblRecvVolt
        '
        Me.lblRecvVolt.AutoSize = True
        Me.lblRecvVolt.Location = New System.Drawing.Point(139, 76)
        Me.lblRecvVolt.Name = "lblRecvVolt"
        Me.lblRecvVolt.Size = New System.Drawing.Size(32, 12)
        Me.lblRecvVolt.TabIndex = 46
        Me.lblRecvVolt.Text = "Volt: "
        '
        'lblRecvAddr
        '
        Me.lblRecvAddr.AutoSize = True
        Me.lblRecvAddr.Location = New System.Drawing.Point(139, 54)
        Me.lblRecvAddr.Name = "lblRecvAddr"
        Me.lblRecvAddr.Size = New System.Drawing.Size(35, 12)
        Me.lblRecvAddr.TabIndex = 45
        Me.lblRecvAddr.Text = "Addr: "
        '
        'lblRecvLQI
        '
        Me.lblRecvLQI.AutoSize = True
        Me.lblRecvLQI.Location = New System.Drawing.Point(33, 76)
        Me.lblRecvLQI.Name = "lblRecvLQI"
        Me.lblRecvLQI.Size = New System.Drawing.Size(28, 12)
        Me.lblRecvLQI.TabIndex = 44
        Me.lblRecvLQI.Text = "LQI: "
        '
        'lblRecvDate
        '
        Me.lblRecvDate.AutoSize = True
        Me.lblRecvDate.Location = New System.Drawing.Point(33, 33)
        Me.lblRecvDate.Name = "lblRecvDate"
        Me.lblRecvDate.Size = New System.Drawing.Size(35, 12)
        Me.lblRecvDate.TabIndex = 43
        Me.lblRecvDate.Text = "Date: "
        '
        'lblRcvID
        '
        Me.lblRcvID.AutoSize = True
        Me.lblRcvID.Location = New System.Drawing.Point(33, 54)
        Me.lblRcvID.Name = "lblRcvID"
        Me.lblRcvID.Size = New System.Drawing.Size(22, 12)
        Me.lblRcvID.TabIndex = 42
        Me.lblRcvID.Text = "ID: "
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(119, 266)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(27, 12)
        Me.Label7.TabIndex = 41
        Me.Label7.Text = "AD4"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(119, 222)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(27, 12)
        Me.Label8.TabIndex = 40
        Me.Label8.Text = "AD3"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(119, 178)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(27, 12)
        Me.Label9.TabIndex = 39
        Me.Label9.Text = "AD2"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(119, 134)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(27, 12)
        Me.Label10.TabIndex = 38
        Me.Label10.Text = "AD1"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblAD4
        '
        Me.lblAD4.AutoSize = True
        Me.lblAD4.Location = New System.Drawing.Point(351, 265)
        Me.lblAD4.Name = "lblAD4"
        Me.lblAD4.Size = New System.Drawing.Size(11, 12)
        Me.lblAD4.TabIndex = 37
        Me.lblAD4.Text = "0"
        Me.lblAD4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblAD3
        '
        Me.lblAD3.AutoSize = True
        Me.lblAD3.Location = New System.Drawing.Point(351, 222)
        Me.lblAD3.Name = "lblAD3"
        Me.lblAD3.Size = New System.Drawing.Size(11, 12)
        Me.lblAD3.TabIndex = 36
        Me.lblAD3.Text = "0"
        Me.lblAD3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblAD2
        '
        Me.lblAD2.AutoSize = True
        Me.lblAD2.Location = New System.Drawing.Point(351, 179)
        Me.lblAD2.Name = "lblAD2"
        Me.lblAD2.Size = New System.Drawing.Size(11, 12)
        Me.lblAD2.TabIndex = 35
        Me.lblAD2.Text = "0"
        Me.lblAD2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblAD1
        '
        Me.lblAD1.AutoSize = True
        Me.lblAD1.Location = New System.Drawing.Point(351, 136)
        Me.lblAD1.Name = "lblAD1"
        Me.lblAD1.Size = New System.Drawing.Size(11, 12)
        Me.lblAD1.TabIndex = 34
        Me.lblAD1.Text = "0"
        Me.lblAD1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(144, 105)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(11, 12)
        Me.Label2.TabIndex = 33
        Me.Label2.Text = "0"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(312, 105)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(54, 12)
        Me.Label1.TabIndex = 32
        Me.Label1.Text = "2000[mV]"
        '
        'tbAD4
        '
        Me.tbAD4.Location = New System.Drawing.Point(141, 253)
        Me.tbAD4.Maximum = 2000
        Me.tbAD4.Name = "tbAD4"
        Me.tbAD4.Size = New System.Drawing.Size(212, 45)
        Me.tbAD4.SmallChange = 10
        Me.tbAD4.TabIndex = 31
        Me.tbAD4.TickFrequency = 100
        Me.tbAD4.TickStyle = System.Windows.Forms.TickStyle.TopLeft
        Me.tbAD4.Value = 2000
        '
        'tbAD3
        '
        Me.tbAD3.Location = New System.Drawing.Point(141, 208)
        Me.tbAD3.Maximum = 2000
        Me.tbAD3.Name = "tbAD3"
        Me.tbAD3.Size = New System.Drawing.Size(212, 45)
        Me.tbAD3.SmallChange = 10
        Me.tbAD3.TabIndex = 30
        Me.tbAD3.TickFrequency = 100
        Me.tbAD3.TickStyle = System.Windows.Forms.TickStyle.TopLeft
        Me.tbAD3.Value = 2000
        '
        'tbAD2
        '
        Me.tbAD2.Location = New System.Drawing.Point(141, 163)
        Me.tbAD2.Maximum = 2000
        Me.tbAD2.Name = "tbAD2"
        Me.tbAD2.Size = New System.Drawing.Size(212, 45)
        Me.tbAD2.SmallChange = 10
        Me.tbAD2.TabIndex = 29
        Me.tbAD2.TickFrequency = 100
        Me.tbAD2.TickStyle = System.Windows.Forms.TickStyle.TopLeft
        Me.tbAD2.Value = 2000
        '
        'tbAD1
        '
        Me.tbAD1.Location = New System.Drawing.Point(141, 118)
        Me.tbAD1.Maximum = 2000
        Me.tbAD1.Name = "tbAD1"
        Me.tbAD1.Size = New System.Drawing.Size(212, 45)
        Me.tbAD1.SmallChange = 10
        Me.tbAD1.TabIndex = 28
        Me.tbAD1.TickFrequency = 100
        Me.tbAD1.TickStyle = System.Windows.Forms.TickStyle.TopLeft
        Me.tbAD1.Value = 2000
        '
        'lstIncomingData
        '
        Me.lstIncomingData.FormattingEnabled = True
        Me.lstIncomingData.ItemHeight = 12
        Me.lstIncomingData.Location = New System.Drawing.Point(399, 22)
        Me.lstIncomingData.Name = "lstIncomingData"
        Me.lstIncomingData.Size = New System.Drawing.Size(514, 268)
        Me.lstIncomingData.TabIndex = 22
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.btnResetLiteR)
        Me.GroupBox2.Controls.Add(Me.cmbComPort)
        Me.GroupBox2.Controls.Add(Me.TextBox1)
        Me.GroupBox2.Location = New System.Drawing.Point(292, 12)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(633, 67)
        Me.GroupBox2.TabIndex = 22
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "COMポート"
        '
        'btnResetLiteR
        '
        Me.btnResetLiteR.Location = New System.Drawing.Point(476, 40)
        Me.btnResetLiteR.Name = "btnResetLiteR"
        Me.btnResetLiteR.Size = New System.Drawing.Size(149, 21)
        Me.btnResetLiteR.TabIndex = 4
        Me.btnResetLiteR.Text = "RenmeRioStick のリセット"
        Me.btnResetLiteR.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.numDstId)
        Me.GroupBox3.Controls.Add(Me.btnIoTx)
        Me.GroupBox3.Controls.Add(Me.lblDstId)
        Me.GroupBox3.Controls.Add(Me.Label14)
        Me.GroupBox3.Controls.Add(Me.Label12)
        Me.GroupBox3.Controls.Add(Me.tbDstId)
        Me.GroupBox3.Controls.Add(Me.txtIOCmd)
        Me.GroupBox3.Controls.Add(Me.Label11)
        Me.GroupBox3.Controls.Add(Me.Label13)
        Me.GroupBox3.Controls.Add(Me.cbDO4)
        Me.GroupBox3.Controls.Add(Me.cbDO3)
        Me.GroupBox3.Controls.Add(Me.cbDO2)
        Me.GroupBox3.Controls.Add(Me.cbDO1)
        Me.GroupBox3.Controls.Add(Me.Label3)
        Me.GroupBox3.Controls.Add(Me.Label4)
        Me.GroupBox3.Controls.Add(Me.Label5)
        Me.GroupBox3.Controls.Add(Me.Label6)
        Me.GroupBox3.Controls.Add(Me.lblOut4)
        Me.GroupBox3.Controls.Add(Me.lblOut3)
        Me.GroupBox3.Controls.Add(Me.lblOut2)
        Me.GroupBox3.Controls.Add(Me.lblOut1)
        Me.GroupBox3.Controls.Add(Me.Label15)
        Me.GroupBox3.Controls.Add(Me.Label16)
        Me.GroupBox3.Controls.Add(Me.tbOut4)
        Me.GroupBox3.Controls.Add(Me.tbOut3)
        Me.GroupBox3.Controls.Add(Me.tbOut2)
        Me.GroupBox3.Controls.Add(Me.tbOut1)
        Me.GroupBox3.Location = New System.Drawing.Point(12, 94)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(930, 256)
        Me.GroupBox3.TabIndex = 23
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "IO送信(無線で相手のIO状態を変更)"
        '
        'numDstId
        '
        Me.numDstId.Location = New System.Drawing.Point(572, 80)
        Me.numDstId.Maximum = New Decimal(New Integer() {120, 0, 0, 0})
        Me.numDstId.Name = "numDstId"
        Me.numDstId.Size = New System.Drawing.Size(60, 19)
        Me.numDstId.TabIndex = 73
        '
        'btnIoTx
        '
        Me.btnIoTx.Location = New System.Drawing.Point(756, 189)
        Me.btnIoTx.Name = "btnIoTx"
        Me.btnIoTx.Size = New System.Drawing.Size(132, 27)
        Me.btnIoTx.TabIndex = 72
        Me.btnIoTx.Text = "コマンド送信"
        Me.btnIoTx.UseVisualStyleBackColor = True
        '
        'lblDstId
        '
        Me.lblDstId.AutoSize = True
        Me.lblDstId.Location = New System.Drawing.Point(538, 82)
        Me.lblDstId.Name = "lblDstId"
        Me.lblDstId.Size = New System.Drawing.Size(18, 12)
        Me.lblDstId.TabIndex = 71
        Me.lblDstId.Text = "ID:"
        Me.lblDstId.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(677, 82)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(153, 12)
        Me.Label14.TabIndex = 70
        Me.Label14.Text = "1-100: 特定子機 120: 全子機"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(520, 63)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(41, 12)
        Me.Label12.TabIndex = 69
        Me.Label12.Text = "送信先"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbDstId
        '
        Me.tbDstId.Location = New System.Drawing.Point(562, 49)
        Me.tbDstId.Maximum = 120
        Me.tbDstId.Name = "tbDstId"
        Me.tbDstId.Size = New System.Drawing.Size(291, 45)
        Me.tbDstId.TabIndex = 68
        Me.tbDstId.TickFrequency = 10
        Me.tbDstId.TickStyle = System.Windows.Forms.TickStyle.TopLeft
        Me.tbDstId.Value = 120
        Me.numDstId.Value = New Decimal(New Integer() {120, 0, 0, 0})
        '
        'txtIOCmd
        '
        Me.txtIOCmd.BackColor = System.Drawing.SystemColors.Control
        Me.txtIOCmd.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtIOCmd.Location = New System.Drawing.Point(522, 157)
        Me.txtIOCmd.Multiline = True
        Me.txtIOCmd.Name = "txtIOCmd"
        Me.txtIOCmd.Size = New System.Drawing.Size(377, 45)
        Me.txtIOCmd.TabIndex = 67
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(17, 189)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(119, 12)
        Me.Label11.TabIndex = 65
        Me.Label11.Text = "中間状態は未設定です"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(404, 51)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(41, 12)
        Me.Label13.TabIndex = 64
        Me.Label13.Text = "未設定"
        '
        'cbDO4
        '
        Me.cbDO4.AutoSize = True
        Me.cbDO4.Checked = True
        Me.cbDO4.CheckState = System.Windows.Forms.CheckState.Indeterminate
        Me.cbDO4.Location = New System.Drawing.Point(19, 156)
        Me.cbDO4.Name = "cbDO4"
        Me.cbDO4.Size = New System.Drawing.Size(46, 16)
        Me.cbDO4.TabIndex = 63
        Me.cbDO4.Text = "DO4"
        Me.cbDO4.ThreeState = True
        Me.cbDO4.UseVisualStyleBackColor = True
        '
        'cbDO3
        '
        Me.cbDO3.AutoSize = True
        Me.cbDO3.Checked = True
        Me.cbDO3.CheckState = System.Windows.Forms.CheckState.Indeterminate
        Me.cbDO3.Location = New System.Drawing.Point(19, 126)
        Me.cbDO3.Name = "cbDO3"
        Me.cbDO3.Size = New System.Drawing.Size(46, 16)
        Me.cbDO3.TabIndex = 62
        Me.cbDO3.Text = "DO3"
        Me.cbDO3.ThreeState = True
        Me.cbDO3.UseVisualStyleBackColor = True
        '
        'cbDO2
        '
        Me.cbDO2.AutoSize = True
        Me.cbDO2.Checked = True
        Me.cbDO2.CheckState = System.Windows.Forms.CheckState.Indeterminate
        Me.cbDO2.Location = New System.Drawing.Point(19, 95)
        Me.cbDO2.Name = "cbDO2"
        Me.cbDO2.Size = New System.Drawing.Size(46, 16)
        Me.cbDO2.TabIndex = 61
        Me.cbDO2.Text = "DO2"
        Me.cbDO2.ThreeState = True
        Me.cbDO2.UseVisualStyleBackColor = True
        '
        'cbDO1
        '
        Me.cbDO1.AutoSize = True
        Me.cbDO1.Checked = True
        Me.cbDO1.CheckState = System.Windows.Forms.CheckState.Indeterminate
        Me.cbDO1.Location = New System.Drawing.Point(19, 66)
        Me.cbDO1.Name = "cbDO1"
        Me.cbDO1.Size = New System.Drawing.Size(46, 16)
        Me.cbDO1.TabIndex = 60
        Me.cbDO1.Text = "DO1"
        Me.cbDO1.ThreeState = True
        Me.cbDO1.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(178, 214)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(36, 12)
        Me.Label3.TabIndex = 59
        Me.Label3.Text = "PWM4"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(178, 170)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(36, 12)
        Me.Label4.TabIndex = 58
        Me.Label4.Text = "PWM3"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(178, 126)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(36, 12)
        Me.Label5.TabIndex = 57
        Me.Label5.Text = "PWM2"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(178, 82)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(36, 12)
        Me.Label6.TabIndex = 56
        Me.Label6.Text = "PWM1"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblOut4
        '
        Me.lblOut4.AutoSize = True
        Me.lblOut4.Location = New System.Drawing.Point(422, 213)
        Me.lblOut4.Name = "lblOut4"
        Me.lblOut4.Size = New System.Drawing.Size(41, 12)
        Me.lblOut4.TabIndex = 55
        Me.lblOut4.Text = "未設定"
        Me.lblOut4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblOut3
        '
        Me.lblOut3.AutoSize = True
        Me.lblOut3.Location = New System.Drawing.Point(422, 170)
        Me.lblOut3.Name = "lblOut3"
        Me.lblOut3.Size = New System.Drawing.Size(41, 12)
        Me.lblOut3.TabIndex = 54
        Me.lblOut3.Text = "未設定"
        Me.lblOut3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblOut2
        '
        Me.lblOut2.AutoSize = True
        Me.lblOut2.Location = New System.Drawing.Point(422, 127)
        Me.lblOut2.Name = "lblOut2"
        Me.lblOut2.Size = New System.Drawing.Size(41, 12)
        Me.lblOut2.TabIndex = 53
        Me.lblOut2.Text = "未設定"
        Me.lblOut2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblOut1
        '
        Me.lblOut1.AutoSize = True
        Me.lblOut1.Location = New System.Drawing.Point(422, 84)
        Me.lblOut1.Name = "lblOut1"
        Me.lblOut1.Size = New System.Drawing.Size(41, 12)
        Me.lblOut1.TabIndex = 52
        Me.lblOut1.Text = "未設定"
        Me.lblOut1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(215, 53)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(11, 12)
        Me.Label15.TabIndex = 51
        Me.Label15.Text = "0"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(357, 51)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(29, 12)
        Me.Label16.TabIndex = 50
        Me.Label16.Text = "100%"
        '
        'tbOut4
        '
        Me.tbOut4.Location = New System.Drawing.Point(212, 201)
        Me.tbOut4.Maximum = 130
        Me.tbOut4.Name = "tbOut4"
        Me.tbOut4.Size = New System.Drawing.Size(212, 45)
        Me.tbOut4.TabIndex = 49
        Me.tbOut4.TickFrequency = 10
        Me.tbOut4.TickStyle = System.Windows.Forms.TickStyle.TopLeft
        Me.tbOut4.Value = 130
        '
        'tbOut3
        '
        Me.tbOut3.Location = New System.Drawing.Point(212, 156)
        Me.tbOut3.Maximum = 130
        Me.tbOut3.Name = "tbOut3"
        Me.tbOut3.Size = New System.Drawing.Size(212, 45)
        Me.tbOut3.TabIndex = 48
        Me.tbOut3.TickFrequency = 10
        Me.tbOut3.TickStyle = System.Windows.Forms.TickStyle.TopLeft
        Me.tbOut3.Value = 130
        '
        'tbOut2
        '
        Me.tbOut2.Location = New System.Drawing.Point(212, 111)
        Me.tbOut2.Maximum = 130
        Me.tbOut2.Name = "tbOut2"
        Me.tbOut2.Size = New System.Drawing.Size(212, 45)
        Me.tbOut2.TabIndex = 47
        Me.tbOut2.TickFrequency = 10
        Me.tbOut2.TickStyle = System.Windows.Forms.TickStyle.TopLeft
        Me.tbOut2.Value = 130
        '
        'tbOut1
        '
        Me.tbOut1.Location = New System.Drawing.Point(212, 66)
        Me.tbOut1.Maximum = 130
        Me.tbOut1.Name = "tbOut1"
        Me.tbOut1.Size = New System.Drawing.Size(212, 45)
        Me.tbOut1.TabIndex = 46
        Me.tbOut1.TickFrequency = 10
        Me.tbOut1.TickStyle = System.Windows.Forms.TickStyle.TopLeft
        Me.tbOut1.Value = 130
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(954, 676)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.pboxLogo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMain"
        Me.Text = "RenmeRioStick 標準アプリケーション"
        CType(Me.pboxLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.tbAD4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbAD3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbAD2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbAD1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        CType(Me.numDstId, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbDstId, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbOut4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbOut3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbOut2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbOut1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmbComPort As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents timerState As System.Windows.Forms.Timer
    Friend WithEvents pboxLogo As System.Windows.Forms.PictureBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lstIncomingData As System.Windows.Forms.ListBox
    Friend WithEvents lblRecvAddr As System.Windows.Forms.Label
    Friend WithEvents lblRecvLQI As System.Windows.Forms.Label
    Friend WithEvents lblRecvDate As System.Windows.Forms.Label
    Friend WithEvents lblRcvID As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents lblAD4 As System.Windows.Forms.Label
    Friend WithEvents lblAD3 As System.Windows.Forms.Label
    Friend WithEvents lblAD2 As System.Windows.Forms.Label
    Friend WithEvents lblAD1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tbAD4 As System.Windows.Forms.TrackBar
    Friend WithEvents tbAD3 As System.Windows.Forms.TrackBar
    Friend WithEvents tbAD2 As System.Windows.Forms.TrackBar
    Private WithEvents tbAD1 As System.Windows.Forms.TrackBar
    Friend WithEvents lblRecvVolt As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents cbDO1 As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents lblOut4 As System.Windows.Forms.Label
    Friend WithEvents lblOut3 As System.Windows.Forms.Label
    Friend WithEvents lblOut2 As System.Windows.Forms.Label
    Friend WithEvents lblOut1 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents tbOut4 As System.Windows.Forms.TrackBar
    Friend WithEvents tbOut3 As System.Windows.Forms.TrackBar
    Friend WithEvents tbOut2 As System.Windows.Forms.TrackBar
    Private WithEvents tbOut1 As System.Windows.Forms.TrackBar
    Friend WithEvents cbDO4 As System.Windows.Forms.CheckBox
    Friend WithEvents cbDO3 As System.Windows.Forms.CheckBox
    Friend WithEvents cbDO2 As System.Windows.Forms.CheckBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents tbDstId As System.Windows.Forms.TrackBar
    Friend WithEvents txtIOCmd As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents lblDstId As System.Windows.Forms.Label
    Friend WithEvents btnIoTx As System.Windows.Forms.Button
    Friend WithEvents cbDI4 As System.Windows.Forms.CheckBox
    Friend WithEvents cbDI3 As System.Windows.Forms.CheckBox
    Friend WithEvents cbDI2 As System.Windows.Forms.CheckBox
    Friend WithEvents cbDI1 As System.Windows.Forms.CheckBox
    Friend WithEvents btnResetLiteR As System.Windows.Forms.Button
    Friend WithEvents numDstId As System.Windows.Forms.NumericUpDown

End Class
