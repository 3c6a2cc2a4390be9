' Main window for a serial-connected radio module: the user picks a COM port, received packets are
' listed and decoded, and an outgoing IO command is built from the form's controls. Load creates
' serObject, then rescanSerPorts fills cmbComPort, and choosing a port there stores its entry in
' serEnt and connects at 115200 baud. serObject's DataComplete event is passed to the UI thread
' through delegData, and each packet is inserted at the top of lstIncomingData, where selecting it
' decodes command 0x81 readings into labels, check boxes and track bars. Any change to the DO
' check boxes, output bars or destination id rebuilds the command in _datPrsIoTx, which btnIoTx
' later sends.
Imports System.Collections
Imports CalraRia.modComPort


Public Class frmMain

    ''' <summary>
    ''' Signature used with Control.Invoke so a received packet reaches handleDelegData on the
    ''' form's own thread.
    ''' </summary>
    Delegate Sub subDelegData(ByVal sDat As IWellabexDataPresentation)

    ''' <summary>
    ''' Keyed by port name such as "COM3"; rescanSerPorts looks entries up as "COM" &amp; number,
    ''' and the selection handler looks them up by the item text before its first blank.
    ''' </summary>
    Dim lstComPorts As Hashtable                    'ComPort一覧（名前,clsComEntry)
    ''' <summary>
    ''' Port numbers in the order given by getComNumList; this order decides the order of the combo
    ''' box items.
    ''' </summary>
    Dim lstComPortsSortNum As List(Of Integer)      'ComPort一覧(番号のみソート済み）
    Dim delegData As subDelegData

    ''' <summary>
    ''' Cleared at the start of every selection change and set only once a listed port is found, so
    ''' doConnect and the reset button see Nothing while no port is chosen.
    ''' </summary>
    Dim serEnt As clsComEntry                       'デフォルトのTWELite用のComPort
    Private WithEvents serObject As clsComPort
    Dim lstControls As List(Of Control)            'ComEnable状態を書き換えるUIコンポーネント

    ''' <summary>
    ''' Stays False until Load has finished; updateIOCmd returns at once while it is False, so
    ''' control events raised while the form is being built make no command.
    ''' </summary>
    Dim _bLoad As Boolean = False

    ''' <summary>
    ''' Last command built by updateIOCmd and the only thing btnIoTx sends; it is Nothing until a
    ''' build succeeds.
    ''' </summary>
    Dim _datPrsIoTx As IWellabexDataPresentation


    Private Sub frmMain_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' serObject must exist before rescanSerPorts, which lists ports through it and sets
        ' SelectedIndex, and that fires the selection handler, which calls doDisConnect.
        serObject = New clsComPort()
        delegData = New subDelegData(AddressOf handleDelegData)

        ' バージョン情報 
        Dim myAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim myAssemblyName As System.Reflection.AssemblyName = myAssembly.GetName()
        Me.Text = Me.Text & " (" & myAssemblyName.Version.ToString() & ")"

        Me.cmbComPort.Focus()

        lstControls = New List(Of Control)
        lstControls.Add(cmbComPort)
        ' Can already open a port during Load, because rescanning selects the first controllable
        ' port when there is one.
        rescanSerPorts()

        _bLoad = True
    End Sub

    ''' <summary>
    ''' Combo layout: index 0 is the placeholder, the last index rescans, and every index between is
    ''' a port whose text starts with its name.
    ''' </summary>
    Private Sub cmbComPort_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbComPort.SelectedIndexChanged
        Dim strComPort As String
        Dim idxBlank As Integer
        Dim objent As clsComEntry

        Me.TextBox1.Text = "COMポート未選択"
        serEnt = Nothing

        If (IsNothing(lstComPorts) Or Me.cmbComPort.SelectedIndex = 0) Then
            'COMポートの指定なし
            serObject.doDisConnect()
            Return
        End If

        If (Me.cmbComPort.SelectedIndex = Me.cmbComPort.Items.Count - 1) Then
            'COMポートの再スキャン
            serObject.doDisConnect()
            rescanSerPorts()
            Return
        End If

        ' For "COM3 - desc" InStr finds the blank at 5 and Mid keeps "COM3"; a text with no blank
        ' is used whole.
        strComPort = Me.cmbComPort.Items(Me.cmbComPort.SelectedIndex)
        idxBlank = InStr(strComPort, " ")
        If (idxBlank <> 0) Then
            strComPort = Mid(strComPort, 1, idxBlank - 1)
        End If
        ' A Hashtable returns Nothing for a missing key, so an unknown name leaves serEnt Nothing
        ' and the "not selected" text in place.
        objent = lstComPorts.Item(strComPort)
        If (IsNothing(objent)) Then
            Return
        End If

        serEnt = objent
        Me.TextBox1.Text = objent.strName & "に接続しています" & vbCrLf
        If (Not IsNothing(objent.strFtdiSerial)) Then Me.TextBox1.Text = Me.TextBox1.Text & "FTDI Ser#: " & objent.strFtdiSerial & vbCrLf
        If (Not IsNothing(objent.strFtdiDesc)) Then Me.TextBox1.Text = Me.TextBox1.Text & "FTDI Desc: " & objent.strFtdiDesc & vbCrLf
        If (objent.bIsFtdiCtl) Then Me.TextBox1.Text = Me.TextBox1.Text & "Control PGM/RESET" & vbCrLf
        Me.doConnect()
    End Sub

    '''serEntに記述されたComPort情報を使って接続を開始する
    Private Sub doConnect()
        ' Precondition: serEnt must be set by the selection handler first.
        If (IsNothing(serEnt)) Then
            Throw New Exception("")
        End If

        'シリアルデバイスを閉じて再度開く
        serObject.doDisConnect()
        Try
            ' The rate is written into the shared entry on every connect, so a later reconnect
            ' from the reset button uses it as well.
            serEnt.iBaud = 115200 'デフォルトボーレートはTWELiteのもの
            serObject.doConnect(serEnt)
        Catch ex As Exception
            MsgBox("COMポートに接続できません")
        End Try
    End Sub

    '''Comポート関連の処理を行ってコンボボックスを作り直す
    Private Sub rescanSerPorts()
        Dim preDefSel As Integer = -1
        Me.cmbComPort.Items.Clear()
        ' Rebuilt on every rescan, so an entry from an earlier scan is never used for a new item.
        lstComPorts = serObject.listAllComPorts()
        lstComPortsSortNum = serObject.getComNumList(lstComPorts)

        Me.cmbComPort.Items.Add("-- COMポート --")

        For Each numComPort As Integer In lstComPortsSortNum
            Dim strItem As String
            Dim objent As clsComEntry
            objent = lstComPorts.Item("COM" & numComPort.ToString())
            If (IsNothing(objent)) Then
                Continue For
            End If

            strItem = objent.strName
            ' The first controllable port becomes the default; Items.Count before the Add is the
            ' index the item will get, e.g. placeholder plus COM1 gives 2 for the next item.
            If (objent.bIsFtdiCtl) Then
                'FTDIで制御可能なTWELiteの場合
                If (preDefSel = -1) Then
                    preDefSel = Me.cmbComPort.Items.Count
                End If
                strItem = strItem & " - " & objent.strFtdiDesc
            End If

            Me.cmbComPort.Items.Add(strItem)
        Next

        Me.cmbComPort.Items.Add("COMポートの再スキャン")
        ' Each assignment raises SelectedIndexChanged: index 0 disconnects, and a following
        ' preDefSel connects that port.
        Me.cmbComPort.SelectedIndex = 0
        If (preDefSel <> -1) Then
            Me.cmbComPort.SelectedIndex = preDefSel
        End If
    End Sub

    '''入力制御を有効化/無効化する
    Private Sub enableControl(ByVal bEnabled As Object)
        'comboBox/button全体を操作（TextBoxは動かないようにする）
        For Each comp As Control In Me.lstControls
            comp.Enabled = bEnabled
        Next
    End Sub

    Private Sub pboxLogo_Click(sender As System.Object, e As System.EventArgs) Handles pboxLogo.Click
        System.Diagnostics.Process.Start("http://vendor.example/")
    End Sub

    Private Sub handleDelegData(ByVal sDat As IWellabexDataPresentation)
        updateWithComingData(sDat)
    End Sub

    ''' <summary>
    ''' Invoke runs the handler on the form's thread and waits for it, so the list and labels are
    ''' only changed from that thread.
    ''' </summary>
    Private Sub serObject_DataComplete(sender As Object, ByRef objDatPres As IWellabexDataPresentation) Handles serObject.DataComplete
        Me.Invoke(delegData, objDatPres)
    End Sub

    Private Sub btnTrial_Click(sender As System.Object, e As System.EventArgs)
    End Sub

    '''来たデータを特殊応答も含めて画面に出す
    Private Sub updateWithComingData(ByRef sDat As IWellabexDataPresentation)
        ' Packets with no format object are dropped and never reach the list.
        If (IsNothing(sDat)) Then
            Return
        End If

        If (IsNothing(sDat.objFormat)) Then
            Return
        End If

        ' The newest packet goes on top and is selected. Mono keeps index 0 selected across the
        ' Insert and raises no SelectedIndexChanged, so the labels are filled here as well.
        Me.lstIncomingData.Items.Insert(0, sDat)
        Me.lstIncomingData.SelectedIndex = 0
        lstIncomingData_SelectedIndexChanged(Me.lstIncomingData, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Only format type 1 with command 0x81 is shown; other packets stay listed but leave the
    ''' display as it was, and a failing cast inside the Try is swallowed.
    ''' </summary>
    Private Sub lstIncomingData_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles lstIncomingData.SelectedIndexChanged
        Dim objDat As Object = Me.lstIncomingData.Items(Me.lstIncomingData.SelectedIndex)
        Try
            Dim objDatPres As IWellabexDataPresentation = objDat
            If (objDatPres.objFormat.byFormatType = 1) Then
                Dim objDatFmtSimp As clsDataFormatSimple = objDatPres.objFormat
                If (objDatFmtSimp.byCmd = &H81) Then
                    Dim objSensPay As clsDataPayloadIO_0x81 = objDatFmtSimp.objPayload

                    lblRecvDate.Text = objDatPres.timeGot.ToString()
                    ' Byte 120 shows as "ID: 120(0x78)".
                    lblRcvID.Text = "ID: " & objDatFmtSimp.byDstAddr.ToString() & "(0x" & Hex(objDatFmtSimp.byDstAddr) & ")"
                    lblRecvAddr.Text = "Addr: 0x" & Hex(objSensPay.iAddrSender)
                    lblRecvLQI.Text = "LQI(0-255): " & objSensPay.byLQI.ToString()
                    lblRecvVolt.Text = "Volt: " & objSensPay.iVolt.ToString() & "[mV]"

                    ' Bit n of iBtnUsedMask enables DIn+1, e.g. mask 0x5 enables DI1 and DI3;
                    ' Checked is written only for enabled boxes, so disabled ones keep their old
                    ' state.
                    cbDI1.Enabled = ((objSensPay.iBtnUsedMask And &H1) = &H1)
                    cbDI2.Enabled = ((objSensPay.iBtnUsedMask And &H2) = &H2)
                    cbDI3.Enabled = ((objSensPay.iBtnUsedMask And &H4) = &H4)
                    cbDI4.Enabled = ((objSensPay.iBtnUsedMask And &H8) = &H8)

                    If (cbDI1.Enabled) Then cbDI1.Checked = ((objSensPay.iBtnMask And &H1) = &H1)
                    If (cbDI2.Enabled) Then cbDI2.Checked = ((objSensPay.iBtnMask And &H2) = &H2)
                    If (cbDI3.Enabled) Then cbDI3.Checked = ((objSensPay.iBtnMask And &H4) = &H4)
                    If (cbDI4.Enabled) Then cbDI4.Checked = ((objSensPay.iBtnMask And &H8) = &H8)

                    ' A reading of 0xFFFF marks an unused channel. Its track bar is greyed and
                    ' keeps its last value. The track bars only reach 2000, so a larger reading
                    ' puts its bar at the top; its label shows the reading.
                    tbAD1.Enabled = objSensPay(0) <> &HFFFF
                    tbAD2.Enabled = objSensPay(1) <> &HFFFF
                    tbAD3.Enabled = objSensPay(2) <> &HFFFF
                    tbAD4.Enabled = objSensPay(3) <> &HFFFF

                    If (tbAD1.Enabled) Then
                        tbAD1.Value = Math.Min(objSensPay(0), tbAD1.Maximum)
                        lblAD1.Text = objSensPay(0).ToString()
                    End If
                    If (tbAD2.Enabled) Then
                        tbAD2.Value = Math.Min(objSensPay(1), tbAD2.Maximum)
                        lblAD2.Text = objSensPay(1).ToString()
                    End If
                    If (tbAD3.Enabled) Then
                        tbAD3.Value = Math.Min(objSensPay(2), tbAD3.Maximum)
                        lblAD3.Text = objSensPay(2).ToString()
                    End If
                    If (tbAD4.Enabled) Then
                        tbAD4.Value = Math.Min(objSensPay(3), tbAD4.Maximum)
                        lblAD4.Text = objSensPay(3).ToString()
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Selecting the placeholder raises SelectedIndexChanged, which disconnects the port.
    ''' </summary>
    Private Sub serObject_Err(sender As Object, ByRef strMsg As String) Handles serObject.Err
        MsgBox(strMsg)
        Me.cmbComPort.SelectedIndex = 0
    End Sub

    '''Trackbar変更時
    Private Sub handleTbChange(ByRef tb As TrackBar, ByRef lbl As Label)
        If (tb.Value > 100 And tb.Value <= 110) Then
            lbl.Text = "100"
        ElseIf (tb.Value > 110) Then
            lbl.Text = "未設定"
        Else
            lbl.Text = CStr(tb.Value)
        End If
    End Sub

    Private Sub updateIOCmd()
        Dim arrPwm(3) As UInt16
        If (Not _bLoad) Then
            Return
        End If

        Try
            Dim val, msk As UInt16

            ' msk has a bit for each DO box not left Indeterminate and val has a bit for each
            ' Checked one; DO1 checked, DO2 unchecked and the rest indeterminate give msk 3 and
            ' val 1.
            msk = 0
            If (Me.cbDO1.CheckState <> CheckState.Indeterminate) Then msk += 1
            If (Me.cbDO2.CheckState <> CheckState.Indeterminate) Then msk += 2
            If (Me.cbDO3.CheckState <> CheckState.Indeterminate) Then msk += 4
            If (Me.cbDO4.CheckState <> CheckState.Indeterminate) Then msk += 8

            val = 0
            If (Me.cbDO1.CheckState = CheckState.Checked) Then val += 1
            If (Me.cbDO2.CheckState = CheckState.Checked) Then val += 2
            If (Me.cbDO3.CheckState = CheckState.Checked) Then val += 4
            If (Me.cbDO4.CheckState = CheckState.Checked) Then val += 8

            arrPwm(0) = Me.tbOut1.Value
            arrPwm(1) = Me.tbOut2.Value
            arrPwm(2) = Me.tbOut3.Value
            arrPwm(3) = Me.tbOut4.Value
            ' Above 110 becomes 0xFFFF, 100–110 becomes 0x400, and lower values scale to 0x400 per
            ' 100; e.g. 50 gives 512 and 33 gives 337.92, rounded to 338 on the UInt16 conversion.
            For idxPwm As Integer = 0 To 3
                If (arrPwm(idxPwm) > 110) Then
                    arrPwm(idxPwm) = &HFFFF
                ElseIf (arrPwm(idxPwm) >= 100 And arrPwm(idxPwm) <= 110) Then
                    arrPwm(idxPwm) = &H400
                Else
                    arrPwm(idxPwm) = arrPwm(idxPwm) * &H400 / 100.0
                End If
            Next

            Dim objPay As New clsDataPayloadIO_0x80(val, msk, arrPwm)
            Dim byWhom As Byte = Me.tbDstId.Value
            ' Same snapping as tbDstId_Scroll: any id above 100 is sent as 120.
            If (byWhom > 100) Then
                byWhom = 120
            End If
            Dim objCmd As New clsDataFormatSimple(byWhom, objPay)

            '相互変換をしてみたりする
            Me._datPrsIoTx = New clsDataPresentationAscii(objCmd)
            ' The text shown is the same byte array btnIoTx later sends.
            Me.txtIOCmd.Text = System.Text.Encoding.ASCII.GetString(Me._datPrsIoTx.toByteArray())
        Catch ex As Exception

        End Try
    End Sub

    Private Sub tbOut1_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbOut1.Scroll
        ' Each output bar updates its own label first, then rebuilds the command from all four
        ' bars.
        handleTbChange(tbOut1, lblOut1)
        Me.updateIOCmd()
    End Sub

    Private Sub tbOut2_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbOut2.Scroll
        handleTbChange(tbOut2, lblOut2)
        Me.updateIOCmd()
    End Sub

    Private Sub tbOut3_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbOut3.Scroll
        handleTbChange(tbOut3, lblOut3)
        Me.updateIOCmd()
    End Sub

    Private Sub tbOut4_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbOut4.Scroll
        handleTbChange(tbOut4, lblOut4)
        Me.updateIOCmd()
    End Sub

    Private Sub tbDstId_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbDstId.Scroll
        Dim dNudVal As Integer = Me.tbDstId.Value
        ' Values 101 and up snap to 120. Setting numDstId raises its ValueChanged handler when the
        ' value changes, so the command can be rebuilt twice.
        If (dNudVal > 100) Then
            dNudVal = 120
        End If
        Me.tbDstId.Value = dNudVal
        Me.numDstId.Value = dNudVal
        Me.updateIOCmd()
    End Sub

    Private Sub numDstId_ValueChanged(sender As System.Object, e As System.EventArgs) Handles numDstId.ValueChanged
        Dim dNewValue As Integer = System.Convert.ToInt32(Me.numDstId.Value)
        Dim dTbvalue As Integer = Me.tbDstId.Value

        ' Up to 100 the bar follows the box. Above 100, a value higher than the bar jumps both to
        ' 120 and a lower one drops both to 100, e.g. 101 after 100 gives 120 and 119 after 120
        ' gives 100; the nested event this raises finds the values matching and changes nothing
        ' more.
        If (dNewValue <= 100) Then
            Me.tbDstId.Value = dNewValue
        ElseIf (dNewValue <> dTbvalue) Then
            If (dNewValue > dTbvalue) Then
                Me.numDstId.Value = 120
                Me.tbDstId.Value = 120
            Else
                Me.numDstId.Value = 100
                Me.tbDstId.Value = 100
            End If
        End If

        Me.updateIOCmd()
    End Sub


    ''' <summary>
    ''' CheckStateChanged also reports moves into and out of Indeterminate, which change msk.
    ''' </summary>
    Private Sub cbDO1_CheckStateChanged(sender As System.Object, e As System.EventArgs) Handles cbDO1.CheckStateChanged
        updateIOCmd()
    End Sub

    Private Sub cbDO2_CheckStateChanged(sender As System.Object, e As System.EventArgs) Handles cbDO2.CheckStateChanged
        updateIOCmd()
    End Sub

    Private Sub cbDO3_CheckStateChanged(sender As System.Object, e As System.EventArgs) Handles cbDO3.CheckStateChanged
        updateIOCmd()
    End Sub

    Private Sub cbDO4_CheckStateChanged(sender As System.Object, e As System.EventArgs) Handles cbDO4.CheckStateChanged
        updateIOCmd()
    End Sub

    Private Sub btnIoTx_Click(sender As System.Object, e As System.EventArgs) Handles btnIoTx.Click
        Try
            ' With no command built yet, or when sending fails, the exception ends in the message
            ' box.
            Dim bytesCmd() As Byte = Me._datPrsIoTx.toByteArray()
            Me.serObject.sendBytes(bytesCmd)
        Catch ex As Exception
            MsgBox("IO TX ERROR")
        End Try
    End Sub

    Private Sub btnResetLiteR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnResetLiteR.Click
        Try
            ' The port is closed before the reset and reopened after it. If no port is chosen,
            ' serEnt is Nothing and nothing is said; a failing reset or reopen is shown as a
            ' failing port.
            If (Me.serEnt.bIsFtdiCtl) Then
                Me.serObject.doDisConnect()
                Me.serObject.resetLiteR(serEnt, False)
                Me.serObject.doConnect(serEnt)
            Else
                MsgBox("RenmeRioStick ちゃいますよ")
            End If
        Catch ex As Exception
            ' serObject_Err also returns the combo box to the placeholder, which closes the port.
            If (Not IsNothing(serEnt)) Then serObject_Err(Me, ex.Message)
        End Try
    End Sub
End Class
