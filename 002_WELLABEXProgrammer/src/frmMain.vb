' Main window of a serial flash programmer: the user picks a COM port and a firmware file, and the
' form drives the device through port open, optional baud change, serial-number read, flash
' identification and selection, erase and write. All progress runs through one state machine,
' appStateMachine, fed from three sources: GUI actions via appStateSendMsg, the timer's NEW_STATE
' or KICK message each tick, and clsProtocol's Notify and Err events marshalled to the UI thread.
' A state change only sets bStateNew, so each state's entry action runs on the following tick.
' Every exit, success or failure, is an exception caught at the bottom of the machine, which shows
' its message, returns to NULL and re-enables the controls.
Imports System.IO
Imports WELLABEX_Programmer.modProtocolFlash
Imports WELLABEX_Programmer.modComPort

Public Class frmMain

    '' 定数
    Private Const MAX_FIRMWARE_SIZE As Long = 163844
    Private Const TXT_LBL_SERIAL_BASE As String = "WELLABEX-Lite シリアル番号: "
    Private Const TXT_LBL_SERIAL_NA As String = "- 未検出 -"
    Private Const TXT_LBL_WRONG_FIRMWARE As String = "WELLABEX-Lite 用のファームウェアちゃいます"

    '' 列挙のアプリなにしとー
    Private Enum E_APP_STATE
        NULL = 0       ''' 待機中
        SET_BAUD       ''' ボーレート設定中
        READ_MAC       ''' WELLABEX-Liteに通信できているかと、シリアル番号読み出し中
        IDENTIFY_FLASH ''' フラッシュの種類を調べてる
        SELECT_FLASH   ''' フラッシュ読み書き用の設定中
        ERASE_FLASH    ''' フラッシュイレイス中
        FLASH_WRITE    ''' フラッシュ書き込み中
        FLASH_READ     ''' フラッシュベリファイ中
        FINISH         ''' フラッシュ処理終わったよ
    End Enum

    '' 構造体　その１
    Public Structure sProtocolInfo
        ''' <summary>
        ''' Message kind from the protocol or the GUI; the state machine switches on it within the
        ''' current state.
        ''' </summary>
        Dim eId As E_FLASH_PROTOCOL_MSG
        ''' <summary>
        ''' Numeric payload; in FLASH_WRITE a PROGRESS message puts it straight into the progress
        ''' bar.
        ''' </summary>
        Dim iParam As Integer
        ''' <summary>
        ''' Text payload; when not Nothing it is logged, and in READ_MAC it holds the serial-number
        ''' reply.
        ''' </summary>
        Dim strMsg As String    ''' 整数のほうがよいなぁ
        ''' <summary>
        ''' True only for messages built by the Err handler; outside SET_BAUD it aborts the run as a
        ''' communication failure.
        ''' </summary>
        Dim bErr As Boolean
    End Structure
    '' 関数定義　その１
    Public Delegate Sub subDelegProtocolInfo(sDat As sProtocolInfo)

    '' 変数
    Private WithEvents serObject As clsComPort
    ''' <summary>
    ''' Declared WithEvents so its Notify and Err events reach the handlers below; it is built over
    ''' serObject in the load handler, so both share one port.
    ''' </summary>
    Private WithEvents prtclObject As clsProtocol
    ''' <summary>
    ''' Port entries keyed by strings such as "COM5", rebuilt on every rescan; the selection handler
    ''' looks entries up by the combo text before the first blank.
    ''' </summary>
    Private lstComPorts As Hashtable
    ''' <summary>
    ''' Port numbers in the order they are listed in the combo box.
    ''' </summary>
    Private lstComPortsSortNum As List(Of Integer)
    ''' <summary>
    ''' Target of Me.Invoke in the protocol event handlers, so protocol events are processed on the
    ''' UI thread.
    ''' </summary>
    Private delegProtocolInfo As subDelegProtocolInfo

    ''' <summary>
    ''' Current state; only appStateNewState changes it, and while it is NULL the timer keeps the
    ''' port closed.
    ''' </summary>
    Private eState As E_APP_STATE
    ''' <summary>
    ''' Set when the state actually changes; the next tick clears it and sends NEW_STATE once
    ''' instead of KICK, so each state's entry action runs once per entry.
    ''' </summary>
    Private bStateNew As Boolean
    ''' <summary>
    ''' 1 means detect only, so the run stops after flash selection with a "connection OK" status; 0
    ''' means the full erase-and-write sequence.
    ''' </summary>
    Private iStateMachineNumber As Integer
    ''' <summary>
    ''' Entry of the selected port, or Nothing when the placeholder or no valid port is selected; a
    ''' START in NULL fails while it is Nothing.
    ''' </summary>
    Private serEnt As clsComEntry
    ''' <summary>
    ''' Result of the last header check; the timer hides the program button and progress bar while
    ''' it is False.
    ''' </summary>
    Private bFileFound As Boolean
    ''' <summary>
    ''' Controls disabled once the port opens and re-enabled whenever the machine falls back to
    ''' NULL.
    ''' </summary>
    Private lstControls As List(Of Control)

    ''' ドラッグイベント　処理の実体
    Private Sub process_DragEnter(sender As Object, e As DragEventArgs)
        ' Only file drops are accepted; any other data shows the no-drop cursor.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub
    ''' ドロップイベント　処理の実体
    Private Sub process_DragDrop(sender As Object, e As DragEventArgs)
        Dim strFiles As String()
        ' Only the first dropped path is used; any others are ignored.
        strFiles = e.Data.GetData(DataFormats.FileDrop, False)
        If File.Exists(strFiles(0)) Then
            ' A passing header stores the path in the button text, which is the path writeFlash
            ' later reads; a failing one overwrites it with a warning and leaves bFileFound False.
            If checkFirmHeader(strFiles(0)) Then
                btnFileOpen.Text = strFiles(0)
                ' When idle with a port selected, a valid drop starts a full programming run at
                ' once.
                If (eState = E_APP_STATE.NULL And (Not IsNothing(serEnt))) Then
                    iStateMachineNumber = 0
                    appStateSendMsg(E_FLASH_PROTOCOL_MSG.START)
                End If
            Else
                btnFileOpen.Text = TXT_LBL_WRONG_FIRMWARE
            End If
        End If
    End Sub

    ''' ドラッグイベント その１
    Private Sub btnFileOpen_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles btnFileOpen.DragDrop
        process_DragDrop(sender, e)
    End Sub
    ''' ドラッグイベント その２
    Private Sub btnFileOpen_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles btnFileOpen.DragEnter
        process_DragEnter(sender, e)
    End Sub
    ''' ドラッグイベント その３
    Private Sub txtTemp_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles txtTemp.DragEnter
        process_DragEnter(sender, e)
    End Sub
    ''' ドラッグイベント その４
    Private Sub txtTemp_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles txtTemp.DragDrop
        process_DragDrop(sender, e)
    End Sub

    ''' 初期化処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmMain_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        ' Order matters: the protocol object wraps this port object, and the delegate must exist
        ' before any protocol event is invoked.
        serObject = New clsComPort
        prtclObject = New clsProtocol(serObject)
        delegProtocolInfo = New subDelegProtocolInfo(AddressOf handleDelegProtocolInfo)

        Dim myAssembly As Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim myAssemblyName As System.Reflection.AssemblyName = myAssembly.GetName
        Me.Text = Me.Text + " (" + myAssemblyName.Version.ToString() + ")"

        eState = E_APP_STATE.NULL
        bStateNew = False
        iStateMachineNumber = 0
        cmbComPort.Focus()

        ' WELLABEX-Lite ステータス表示などの初期化
        lblStatus.Text = ""
        lblWellabexSerial.Text = TXT_LBL_SERIAL_BASE + TXT_LBL_SERIAL_NA

        lstControls = New List(Of Control)
        ' These controls are toggled as a group by enableControl during a run.
        lstControls.Add(btnProgram)
        lstControls.Add(cmbComPort)
        lstControls.Add(btnCheckWellabex)
        lstControls.Add(btnFileOpen)
        lstControls.Add(cbxSafeSerial)
        lstControls.Add(btnReset)

        ' Rescanning may auto-select a port with bIsFtdiCtl set, which fires the selection handler
        ' and starts a detect-only run during load.
        rescanSerPorts()    '' シリアルポートのスキャン

        ' WELLABEX-Liteフィルム書き込み用
        Dim prgArgs As String() = System.Environment.GetCommandLineArgs()
        ' The first command-line argument, if its header passes, is taken as the firmware file.
        If (prgArgs.Length > 1) Then
            If (checkFirmHeader(prgArgs(1))) Then
                btnFileOpen.Text = prgArgs(1)
            End If
        End If

    End Sub

    ''' COMポート選択状態が変わった
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmbComPort_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cmbComPort.SelectedIndexChanged

        ' COMポート選択ステータス表示初期化
        lblWellabexSerial.Text = TXT_LBL_SERIAL_BASE + TXT_LBL_SERIAL_NA

        ' Cleared first so that any early return leaves no port selected for a later START.
        serEnt = Nothing
        ' Index 0 is the placeholder entry and the last index is the rescan entry, as laid out by
        ' rescanSerPorts.
        If (IsNothing(lstComPorts) Or cmbComPort.SelectedIndex = 0) Then
            ' COMポート未選択の場合
            lblPortDesc.Text = "COMポートを選択してください"
            Return

        ElseIf (cmbComPort.SelectedIndex = cmbComPort.Items.Count - 1) Then
            '' リスキャンする
            rescanSerPorts()
            Return
        End If

        ' COMポート選択

        Dim strComPort As String = cmbComPort.Items(cmbComPort.SelectedIndex)
        ' Display text may carry " - description"; the key is the text up to the first blank, e.g.
        ' "COM5 - desc" gives InStr 5 and Mid(…, 1, 4) = "COM5".
        Dim idxBlank As Integer = InStr(strComPort, " ")
        If (idxBlank <> 0) Then
            strComPort = Mid(strComPort, 1, idxBlank - 1)
        End If

        Dim objent As clsComEntry = lstComPorts(strComPort)
        If (IsNothing(objent)) Then
            Return
        End If
        serEnt = objent

        TextBox1.Text = objent.strName + vbCrLf
        lblPortDesc.Text = ""
        ' Safe serial, which keeps 38400 baud, is set on each selection and turned off only for
        ' entries that report a strFtdiSerial.
        cbxSafeSerial.Checked = True

        ' Shown only for entries with bIsFtdiCtl set, the only case btnReset_Click acts on.
        btnReset.Visible = objent.bIsFtdiCtl
        If (Not IsNothing(objent.strFtdiSerial)) Then
            TextBox1.Text = TextBox1.Text + "FTDI Ser#: " + objent.strFtdiSerial + vbCrLf
            lblPortDesc.Text += "FTDI Ser#: " + objent.strFtdiSerial + vbCrLf
            cbxSafeSerial.Checked = False
        End If
        If (Not IsNothing(objent.strFtdiDesc)) Then
            TextBox1.Text = TextBox1.Text + "FTDI Desc: " + objent.strFtdiDesc + vbCrLf
            lblPortDesc.Text += "FTDI Desc: " + objent.strFtdiDesc + vbCrLf
        End If
        If (objent.bIsFtdiCtl) Then
            TextBox1.Text = TextBox1.Text + "Control PGM/RESET" + vbCrLf
            lblPortDesc.Text += "プログラムモード自動" & objent.strFtdiDesc & vbCrLf
        End If

        ' Selecting a port requests a detect-only run, which reads the serial number and
        ' identifies the flash but does not erase or write.
        iStateMachineNumber = 1
        ' WELLABEX-Liteに通信開始する
        If (eState = E_APP_STATE.NULL) Then
            appStateSendMsg(E_FLASH_PROTOCOL_MSG.START)
        End If
    End Sub

    ''' プロトコルの割りこみ処理
    ''' </summary>
    ''' <param name="sPrtclInfo"></param>
    ''' <remarks></remarks>
    Private Sub handleDelegProtocolInfo(sPrtclInfo As sProtocolInfo)
        '' handle by sender.
        If (Not IsNothing(sPrtclInfo.strMsg)) Then
            ' New lines are prepended, so the log shows newest first in the form "eId/iParam:msg".
            TextBox1.Text = sPrtclInfo.eId.ToString() + "/" + sPrtclInfo.iParam.ToString() + ":" & sPrtclInfo.strMsg + vbCrLf + TextBox1.Text
        End If
        ' Runs on the UI thread because it is reached through Me.Invoke.
        appStateMachine(sPrtclInfo)
    End Sub

    ''' 書き込みボタンが押された時
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnProgram_Click(sender As System.Object, e As System.EventArgs) Handles btnProgram.Click

        ' 書き込み状態を開始する
        If (eState = E_APP_STATE.NULL) Then
            ' 0 selects the full sequence; a click while a run is active is ignored.
            iStateMachineNumber = 0
            appStateSendMsg(E_FLASH_PROTOCOL_MSG.START)
        End If
    End Sub

    ''' <summary>
    ''' 定期処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub timerState_Tick(sender As System.Object, e As System.EventArgs) Handles timerState.Tick

        ' While idle the port is closed on every tick, so an idle form does not keep it open.
        If (eState = E_APP_STATE.NULL) Then
            If (serObject.isOpened) Then
                serObject.doDisConnect()
            End If
        End If
        prtclObject.handleTick(timerState.Interval)

        ' Delivers one NEW_STATE right after a transition and a KICK otherwise, so states can
        ' react both to entry and to later ticks.
        If (bStateNew) Then
            bStateNew = False
            appStateSendMsg(E_FLASH_PROTOCOL_MSG.NEW_STATE)
        Else
            appStateSendMsg(E_FLASH_PROTOCOL_MSG.KICK)
        End If

        '' controll visibility
        If (cmbComPort.SelectedIndex = 0 Or (Not bFileFound)) Then
            btnProgram.Visible = False
            pgrbWrite.Visible = False
            lblWarnFileOpen.Visible = True
        Else
            btnProgram.Visible = True
            pgrbWrite.Visible = True
            lblWarnFileOpen.Visible = False
        End If
        If (cmbComPort.SelectedIndex = 0) Then
            btnCheckWellabex.Visible = False
        Else
            btnCheckWellabex.Visible = True
        End If

    End Sub

    ''' プロトコル・ステートマシン：GUIからシリアル通信への割りこみ
    ''' </summary>
    ''' <param name="msg"></param>
    ''' <remarks></remarks>
    Private Sub appStateSendMsg(msg As E_FLASH_PROTOCOL_MSG)
        ' GUI messages carry no error flag, parameter or text, so they never take the error path.
        Dim sInfo As New sProtocolInfo
        sInfo.eId = msg
        appStateMachine(sInfo)
    End Sub
    ''' <summary>
    ''' プロトコル・ステートマシン：遷移のための宣言用
    ''' </summary>
    ''' <param name="stat"></param>
    ''' <remarks></remarks>
    Private Sub appStateNewState(stat As E_APP_STATE)
        ' Re-entering the current state does not raise bStateNew, so the entry action is not
        ' repeated.
        Dim bSame As Boolean = (eState = stat)
        eState = stat
        If (Not bSame) Then
            bStateNew = True
        End If
    End Sub
    ''' <summary>
    ''' プロトコル・ステートマシン本体
    ''' </summary>
    ''' <param name="sInfo"></param>
    ''' <remarks></remarks>
    Private Sub appStateMachine(ByRef sInfo As sProtocolInfo)
        Try
            '' if error in protocol, always goto finish from any states.
            If (sInfo.bErr) Then
                ' SET_BAUD is exempt because a failed baud change still continues below; in any
                ' other state an error ends the run with the generic failure status.
                If (eState <> E_APP_STATE.SET_BAUD) Then
                    TextBox1.Text = "WELLABEX not found!" + vbCrLf + TextBox1.Text
                    ' The empty message selects the generic "communication failed" status and pink
                    ' background in the catch.
                    Throw New Exception("")
                End If
            End If
            Select Case (eState)
                Case E_APP_STATE.NULL
                    If (sInfo.eId = E_FLASH_PROTOCOL_MSG.START) Then
                        txtTemp.BackColor = SystemColors.Control
                        ' A START with no port selected falls straight to the generic failure
                        ' path.
                        If (IsNothing(serEnt)) Then
                            Throw New Exception("")
                        End If
                        lblStatus.Text = "WELLABEX-Lite とシリアル通信中"
                        lblWellabexSerial.Text = TXT_LBL_SERIAL_BASE + TXT_LBL_SERIAL_NA
                        pgrbWrite.Value = 0
                        ' The port is closed first so that doConnect reopens it with the baud rate
                        ' set just below.
                        serObject.doDisConnect()
                        ' Entries with bIsFtdiCtl get resetLiteR with True before the port is
                        ' opened at the safe rate.
                        If (serEnt.bIsFtdiCtl) Then
                            serObject.resetLiteR(serEnt, True)
                        End If
                        Try
                            ''  set safe baud rate.
                            serEnt.iBaud = 38400    ' defualt 115.2kbps in UART mode on P-Pro01 board.
                            ' Exceptions from opening are discarded; success is judged only by
                            ' isOpened below.
                            serObject.doConnect(serEnt)
                        Catch ex As Exception

                        End Try
                        If (serObject.isOpened) Then
                            appStateNewState(E_APP_STATE.SET_BAUD)
                            ' Controls stay disabled until the catch handler returns the machine
                            ' to NULL.
                            enableControl(False)
                        Else
                            Throw New Exception("COMポートが開けません(他のアプリケーションが使用していないか確認)")
                        End If
                    End If

                Case E_APP_STATE.SET_BAUD
                    If (sInfo.eId = E_FLASH_PROTOCOL_MSG.NEW_STATE) Then
                        ''  change baudrate.
                        If Not cbxSafeSerial.Checked Then
                            prtclObject.changeBaud()
                        Else
                            appStateNewState(E_APP_STATE.READ_MAC)
                        End If
                    End If

                    ' set baud でややこしい制御。NULLをPROTOCOLへ持ち込むためSET_BAUDだけ異例。
                    If (sInfo.eId = E_FLASH_PROTOCOL_MSG.FINISHED Or sInfo.bErr) Then
                        ''  set baudrate to serial object here.
                        serObject.doChangeBaudRate(1000000)
                        appStateNewState(E_APP_STATE.READ_MAC)
                    End If

                Case E_APP_STATE.READ_MAC
                    Select Case sInfo.eId
                        Case E_FLASH_PROTOCOL_MSG.NEW_STATE
                            ' The reply arrives later as a FINISHED message whose strMsg holds the
                            ' device's answer.
                            prtclObject.readMac()
                        Case E_FLASH_PROTOCOL_MSG.FINISHED
                            ' An exact reply of "WELLABEX#-" means the device is not a WELLABEX-Lite.
                            If (sInfo.strMsg = "WELLABEX#-") Then
                                lblWellabexSerial.Text = "FAKE"
                                Throw New Exception("接続されているのは WELLABEX-Lite ではありません")
                            End If
                            ' The serial number is everything after the 9-character prefix, e.g.
                            ' "WELLABEX#1234" shows "1234".
                            If (Mid(sInfo.strMsg, 1, 9) = "WELLABEX#") Then
                                lblWellabexSerial.Text = TXT_LBL_SERIAL_BASE + Mid(sInfo.strMsg, 10)
                                appStateNewState(E_APP_STATE.IDENTIFY_FLASH)
                            Else
                                ' Any other reply ends the run with a retry prompt shown as
                                ' status.
                                Throw New Exception("TWEシリアル番号取得に失敗しました。再試行してください。")
                            End If
                    End Select

                Case E_APP_STATE.IDENTIFY_FLASH
                    ' Each flash step follows the same pattern: NEW_STATE sends the request to the
                    ' protocol object and its FINISHED notification advances to the next state.
                    Select Case (sInfo.eId)
                        Case E_FLASH_PROTOCOL_MSG.NEW_STATE
                            prtclObject.identifyFlash()
                        Case E_FLASH_PROTOCOL_MSG.FINISHED
                            appStateNewState(E_APP_STATE.SELECT_FLASH)
                    End Select

                Case E_APP_STATE.SELECT_FLASH
                    Select Case (sInfo.eId)
                        Case E_FLASH_PROTOCOL_MSG.NEW_STATE
                            prtclObject.selectFlash()
                        Case E_FLASH_PROTOCOL_MSG.FINISHED
                            ' A detect-only run reports success by throwing with a non-empty
                            ' message, which the catch shows as status before returning to NULL.
                            If (iStateMachineNumber = 1) Then
                                ''  Detect then finish.
                                TextBox1.Text = "WELLABEX connected!" & vbCrLf & TextBox1.Text
                                Throw New Exception("WELLABEX-Lite 接続OK")
                            Else
                                appStateNewState(E_APP_STATE.ERASE_FLASH)
                            End If
                    End Select

                Case E_APP_STATE.ERASE_FLASH
                    Select Case (sInfo.eId)
                        Case E_FLASH_PROTOCOL_MSG.NEW_STATE
                            prtclObject.eraseFlash()
                        Case E_FLASH_PROTOCOL_MSG.FINISHED
                            appStateNewState(E_APP_STATE.FLASH_WRITE)
                    End Select

                Case E_APP_STATE.FLASH_WRITE
                    Select Case (sInfo.eId)
                        Case E_FLASH_PROTOCOL_MSG.NEW_STATE
                            ' The firmware path is read from the button text, which holds a path
                            ' only after the header check passed.
                            prtclObject.writeFlash(btnFileOpen.Text)
                        Case E_FLASH_PROTOCOL_MSG.PROGRESS
                            ' A value outside the bar's range makes the setter throw, which the
                            ' catch reports as status and ends the run.
                            pgrbWrite.Value = sInfo.iParam
                        Case E_FLASH_PROTOCOL_MSG.FINISHED
                            appStateNewState(E_APP_STATE.FINISH)
                    End Select

                Case E_APP_STATE.FINISH
                    Select Case (sInfo.eId)
                        Case E_FLASH_PROTOCOL_MSG.NEW_STATE
                            ' Aqua marks success; the completion message is shown through the
                            ' catch like any other exit.
                            txtTemp.BackColor = Color.Aqua
                            Throw New Exception("書き込みが完了しました")
                        Case E_FLASH_PROTOCOL_MSG.KICK
                            Throw New Exception("")
                    End Select

                Case E_APP_STATE.FLASH_READ
                Case Else

            End Select
        Catch ex As Exception
            ' Non-empty messages are shown as they are, success texts included; only an empty one
            ' means a generic failure and colors the panel pink.
            If (ex.Message <> "") Then
                lblStatus.Text = ex.Message
            Else
                lblStatus.Text = "通信に失敗しました(WELLABEX-Liteの接続とプログラムモードを確認)"
                txtTemp.BackColor = Color.LightPink
            End If
            ' Returning to NULL sets bStateNew, but NULL ignores the following NEW_STATE, and the
            ' timer then closes the port.
            appStateNewState(E_APP_STATE.NULL)
            enableControl(True)
        End Try
    End Sub

    '''プロトコルで発生したエラーをここにメッセージング
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="iId"></param>
    ''' <param name="iParam"></param>
    ''' <param name="strMsg"></param>
    ''' <remarks></remarks>
    Private Sub prtclObject_Err(sender As System.Object, iId As Integer, iParam As Integer, strMsg As System.String) Handles prtclObject.Err
        ' 即時ではだめ？
        Dim sInfo As New sProtocolInfo
        ' Marking the message as an error routes it through the error check at the top of
        ' appStateMachine.
        sInfo.bErr = True
        sInfo.eId = iId
        sInfo.iParam = iParam
        sInfo.strMsg = strMsg
        ' Control.Invoke runs the delegate on the form's UI thread and waits for it, so protocol
        ' events never touch controls from another thread.
        Me.Invoke(delegProtocolInfo, sInfo)
    End Sub
    ''' プロトコルで発生したメッセージをここにメッセージング
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="iId"></param>
    ''' <param name="iParam"></param>
    ''' <param name="strMsg"></param>
    ''' <remarks></remarks>
    Private Sub prtclObject_Notify(sender As System.Object, iId As Integer, iParam As Integer, strMsg As System.String) Handles prtclObject.Notify
        Dim sInfo As New sProtocolInfo
        sInfo.bErr = False
        sInfo.eId = iId
        sInfo.iParam = iParam
        sInfo.strMsg = strMsg
        ' Same path as Err with bErr False; ordinary progress and completion notifications arrive
        ' here.
        Me.Invoke(delegProtocolInfo, sInfo)
    End Sub

    ''' <summary>
    ''' 書き込むファームウェア選択 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnFileOpen_Click(sender As System.Object, e As System.EventArgs) Handles btnFileOpen.Click

        Dim dlgOpen As New OpenFileDialog

        dlgOpen.InitialDirectory = "."
        dlgOpen.Filter = "バイナリファイル(*.bin)|*.bin|すべてのファイル(*.*)|*.*"
        ' The all-files filter is preselected; acceptance depends on the header check, not the
        ' extension.
        dlgOpen.FilterIndex = 2
        dlgOpen.Title = "開くファイルを選択してください"
        dlgOpen.RestoreDirectory = True
        dlgOpen.CheckFileExists = True
        dlgOpen.CheckPathExists = True

        If dlgOpen.ShowDialog() = DialogResult.OK Then
            If (checkFirmHeader(dlgOpen.FileName)) Then
                btnFileOpen.Text = dlgOpen.FileName
                ' As with a drop, a valid file picked while idle with a port selected starts the
                ' full run immediately.
                If (eState = E_APP_STATE.NULL And (Not IsNothing(serEnt))) Then
                    iStateMachineNumber = 0
                    appStateSendMsg(E_FLASH_PROTOCOL_MSG.START)
                End If
            Else
                btnFileOpen.Text = TXT_LBL_WRONG_FIRMWARE
            End If
        End If

    End Sub
    ''' <summary>
    ''' ファームウェアファイルのヘッダーを読んで整合を確認する 
    ''' </summary>
    ''' <param name="strFileName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function checkFirmHeader(ByRef strFileName As String) As Boolean
        ' bFileFound is reset up front, so any failure, including an unreadable file, leaves the
        ' programming controls hidden.
        checkFirmHeader = False
        bFileFound = False
        Dim abyHeader(4) As Byte
        Dim fs As FileStream = Nothing
        Try
            fs = New FileStream(strFileName, FileMode.Open, FileAccess.Read)

            Dim fileLen As Integer = fs.Length
            ' E.g. a 3-byte file, or one over MAX_FIRMWARE_SIZE, throws here and the function
            ' returns False.
            If (fileLen < 4 Or fileLen > MAX_FIRMWARE_SIZE) Then
                Throw New Exception
            End If

            fs.Read(abyHeader, 0, 4)
            ' The first four bytes must equal 4, 3, 0 and 8 in that order; a single mismatch
            ' rejects the file.
            Dim bAns As Boolean = True

            ''' WELLABEX-Lite: ヘッダーを読んで内容を確認する
            If (abyHeader(0) <> 4) Then
                bAns = False
            End If
            If (abyHeader(1) <> 3) Then
                bAns = False
            End If
            If (abyHeader(2) <> 0) Then '' must be zero 
                bAns = False
            End If
            If (abyHeader(3) <> 8) Then '' bit3 = WELLABEX-Lite, bit(0,1) = qutoad 
                bAns = False
            End If
            bFileFound = bAns
            checkFirmHeader = bFileFound
        Catch ex As Exception
            checkFirmHeader = False
        End Try

        ' The stream is closed after the Try so it is released on both success and failure; close
        ' errors are ignored.
        If Not IsNothing(fs) Then
            Try
                fs.Close()
            Catch ex As Exception
            End Try
        End If

    End Function

    ''' <summary>
    ''' 利用可能なCOMポートを再スキャンしてプルダウンにセットする 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub rescanSerPorts()
        ' Index of the first entry with bIsFtdiCtl set, or -1 when none; it is taken as
        ' Items.Count before the add, which is that entry's index afterwards, e.g. 3 when the
        ' placeholder and two ports precede it.
        Dim iLiteR As Integer = -1

        cmbComPort.Items.Clear()
        ' The table is replaced before the combo is refilled, so selection events fired below look
        ' up fresh entries.
        lstComPorts = serObject.listAllComPorts()
        lstComPortsSortNum = serObject.getComNumList(lstComPorts)

        ' Placeholder at index 0, ports in numeric order, rescan entry last; the selection handler
        ' relies on this layout.
        cmbComPort.Items.Add("-- COMポート --")

        For Each iNum As Integer In lstComPortsSortNum
            Dim objent As clsComEntry = lstComPorts.Item("COM" + iNum.ToString())
            If Not (IsNothing(objent)) Then
                Dim strBuff As String = objent.strName
                If (objent.bIsFtdiCtl) Then
                    If (iLiteR = -1) Then
                        iLiteR = cmbComPort.Items.Count
                    End If
                    strBuff = strBuff + " - " + objent.strFtdiDesc
                End If
                cmbComPort.Items.Add(strBuff)
            End If
        Next

        cmbComPort.Items.Add("COMポートの再スキャン")
        ' Selecting index 0 fires the selection handler and clears serEnt; a later auto-selection
        ' then starts a detect-only run on that port.
        cmbComPort.SelectedIndex = 0

        If (iLiteR <> -1) Then
            cmbComPort.SelectedIndex = iLiteR
        End If
    End Sub
    ''' <summary>
    ''' 書き込み用のGUIコントロールを有効／無効にセットする 
    ''' </summary>
    ''' <param name="bEnabled"></param>
    ''' <remarks></remarks>
    Private Sub enableControl(ByVal bEnabled As Object)

        Dim comp As Control
        For Each comp In lstControls
            ' bEnabled is declared as Object and is converted to Boolean on assignment.
            comp.Enabled = bEnabled
        Next

    End Sub

    ''' <summary>
    ''' 接続の再チェック
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnCheckWellabex_Click(sender As System.Object, e As System.EventArgs) Handles btnCheckWellabex.Click

        ' Going through index 0 and back forces SelectedIndexChanged even when the selection is
        ' unchanged, re-running detection, which only starts if the machine is idle.
        Dim idxSel As Integer = cmbComPort.SelectedIndex
        cmbComPort.SelectedIndex = 0
        cmbComPort.SelectedIndex = idxSel

    End Sub

    ''' <summary>
    ''' リセット用IF
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnReset_Click(sender As System.Object, e As System.EventArgs) Handles btnReset.Click
        ' Acts only for a selected entry with bIsFtdiCtl set; resetLiteR is called with False
        ' here, unlike the True passed before a run opens the port.
        If (Not IsNothing(serEnt) AndAlso serEnt.bIsFtdiCtl) Then
            If (Not serObject.resetLiteR(serEnt, False)) Then
                txtTemp.BackColor = Color.LightPink
                lblStatus.Text = "！リセット制御用にCOMポートを開けません"
            Else
                txtTemp.BackColor = SystemColors.Control
                lblStatus.Text = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' ページに飛ぶ
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub pboxLogo_Click(sender As System.Object, e As System.EventArgs) Handles pboxLogo.Click
        Process.Start("http://vendor-wireless.example/")
    End Sub


End Class
