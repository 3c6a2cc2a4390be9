Imports CalraRia

''' CalraRia's jobs through its window, with the stick stand-ins on pseudo-terminals.
Public Class CalraRiaTests
    Inherits WindowTest

    ''' <summary>
    ''' Stick entries in the port list are the port name followed by this suffix, built from the
    ''' FTDI description.
    ''' </summary>
    Private Const STICK As String = " - RenmeRioStick (stand-in)"

    Private Shared Function portItems(ByVal frm As frmMain) As List(Of String)
        Return frm.cmbComPort.Items.Cast(Of String)().ToList()
    End Function

    Private Shared Sub slide(ByVal tb As TrackBar, ByVal iValue As Integer)
        tb.Value = iValue
        raise(tb, "OnScroll", EventArgs.Empty)
    End Sub

    <Fact>
    Public Sub Start_ListsEveryPortAndOpensTheFirstStick()
        ' COM42 starts before COM41, but the list is ordered by port number, so COM41 still comes
        ' first.
        startStick(40)
        startStick(42, "--ftdi RRS42")
        startStick(41, "--ftdi RRS41")
        Dim frm As frmMain = show(Of frmMain)()

        ' The window title ends with the assembly version in parentheses.
        Assert.EndsWith(" (" & GetType(frmMain).Assembly.GetName().Version.ToString() & ")", frm.Text)
        Dim lstItems As List(Of String) = portItems(frm)
        Assert.Equal("-- COMポート --", lstItems.First())
        Assert.Equal("COMポートの再スキャン", lstItems.Last())
        Assert.Contains("COM40", lstItems)
        Assert.Contains("COM42" & STICK, lstItems)
        ' Of the two stick ports, the lower-numbered one is chosen and opened at start, not the
        ' one that started first.
        Assert.Equal("COM41" & STICK, frm.cmbComPort.SelectedItem)
        ' Reports arrive on the serial reader thread, so waitFor keeps running the window's
        ' messages until the first one is listed.
        Assert.True(waitFor(Function() frm.lstIncomingData.Items.Count > 0))
        ' The expected addresses end in the port number in hex: 41 is 0x29, and later 44 is 0x2C
        ' and 50 is 0x32.
        Assert.Equal("Addr: 0x81000029", frm.lblRecvAddr.Text)
    End Sub

    <Fact>
    Public Sub ChoosePort_OpensItAndTheFirstEntryClosesIt()
        startStick(43, "--ftdi RRS43")
        startStick(44)
        Dim frm As frmMain = show(Of frmMain)()

        ' Choosing an entry opens the port at once, so the status text can be checked without
        ' waiting. A plain adapter gets no FTDI lines.
        frm.cmbComPort.SelectedItem = "COM44"
        Assert.Equal("COM44に接続しています" & vbCrLf, frm.TextBox1.Text)
        Assert.True(waitFor(Function() frm.lblRecvAddr.Text = "Addr: 0x8100002C"))

        frm.cmbComPort.SelectedItem = "COM43" & STICK
        ' A stick entry adds its FTDI serial, its description and the PGM/RESET line, taken from
        ' the entry that listAllComPorts filled in.
        Assert.Equal("COM43に接続しています" & vbCrLf & "FTDI Ser#: RRS43" & vbCrLf & "FTDI Desc: RenmeRioStick (stand-in)" & vbCrLf & "Control PGM/RESET" & vbCrLf, frm.TextBox1.Text)
        Assert.True(waitFor(Function() frm.lblRecvAddr.Text = "Addr: 0x8100002B"))

        frm.cmbComPort.SelectedIndex = 0
        Assert.Equal("COMポート未選択", frm.TextBox1.Text)
        Dim iCount As Integer = frm.lstIncomingData.Items.Count
        ' An unchanged count after 1.5 s of pumping shows that no report is listed once the port
        ' is closed.
        pump(1500)
        Assert.Equal(iCount, frm.lstIncomingData.Items.Count)
    End Sub

    <Fact>
    Public Sub ChoosePort_ThatCannotOpen_SaysSo()
        Dim objGone As Process = startStick(46)
        startStick(47)
        Dim frm As frmMain = show(Of frmMain)()
        ' COM46 was listed when the window started but is gone by the time it is chosen, so
        ' opening it fails.
        stopStick(objGone)

        Assert.Equal("COMポートに接続できません", answerMsgBox(Sub() frm.cmbComPort.SelectedItem = "COM46"))
    End Sub

    <Fact>
    Public Sub Rescan_FindsANewStickAndOpensIt()
        startStick(48)
        Dim frm As frmMain = show(Of frmMain)()
        ' Only a plain adapter is present at start, so no port is opened and the first entry stays
        ' selected.
        Assert.Equal(0, frm.cmbComPort.SelectedIndex)
        startStick(49, "--ftdi RRS49")

        ' The last entry is the rescan. Choosing it lists the ports again and opens the stick that
        ' appeared since.
        frm.cmbComPort.SelectedIndex = frm.cmbComPort.Items.Count - 1
        Assert.Contains("COM48", portItems(frm))
        Assert.Equal("COM49" & STICK, frm.cmbComPort.SelectedItem)
        Assert.True(waitFor(Function() frm.lstIncomingData.Items.Count > 0))
    End Sub

    <Fact>
    Public Sub Reports_GoOnTopAndTheChosenOneIsShown()
        startStick(50, "--ftdi RRS50")
        Dim frm As frmMain = show(Of frmMain)()
        Assert.True(waitFor(Function() frm.lstIncomingData.Items.Count >= 2))

        ' The newest report is inserted at index 0, above the older one, and becomes the selected
        ' item.
        Dim objNew As IWellabexDataPresentation = frm.lstIncomingData.Items(0)
        Dim objOld As IWellabexDataPresentation = frm.lstIncomingData.Items(1)
        Assert.True(objNew.timeGot > objOld.timeGot)
        Assert.Equal(0, frm.lstIncomingData.SelectedIndex)
        Assert.Equal(objNew.timeGot.ToString(), frm.lblRecvDate.Text)
        Assert.Equal("ID: 1(0x1)", frm.lblRcvID.Text)
        Assert.Equal("Addr: 0x81000032", frm.lblRecvAddr.Text)
        Assert.Equal("LQI(0-255): 150", frm.lblRecvLQI.Text)
        Assert.Equal("Volt: 3300[mV]", frm.lblRecvVolt.Text)
        ' No output has been set yet, so the child uses none of its inputs.
        Assert.False(frm.cbDI1.Enabled)
        Assert.False(frm.tbAD4.Enabled)

        ' Selecting an older item shows that item's own time in the labels.
        frm.lstIncomingData.SelectedIndex = 1
        Assert.Equal(objOld.timeGot.ToString(), frm.lblRecvDate.Text)
    End Sub

    <Fact>
    Public Sub Compose_OutputsSlidersAndIdGiveTheCommandLine()
        Dim frm As frmMain = show(Of frmMain)()
        frm.cbDO1.CheckState = CheckState.Checked
        frm.cbDO2.CheckState = CheckState.Unchecked
        ' Only the value and the OnScroll call are given, as a user's drag would give them.
        slide(frm.Controls.Find("tbOut1", True)(0), 33)
        slide(frm.tbOut2, 110)
        slide(frm.tbOut3, 111)
        ' Destination 5 becomes the first byte 05. With the rest of the expected line, the bytes
        ' sum to 1245, 1245 mod 256 = 221, and 256 - 221 = 35 gives the trailing checksum 23.
        frm.numDstId.Value = 5

        Assert.Equal("33", frm.lblOut1.Text)
        ' Positions past 100 are not percents: 110 reads as a full 100, and 111 as unset.
        Assert.Equal("100", frm.lblOut2.Text)
        Assert.Equal("未設定", frm.lblOut3.Text)
        ' DO state 1, mask 3; PWM 33 % = 338 (0x152), 110 = 0x400, 111 and 130 unset.
        Assert.Equal(":058001010301520400FFFFFFFF23" & vbCrLf, frm.txtIOCmd.Text)
    End Sub

    <Fact>
    Public Sub Compose_DestinationSkipsIds101To119()
        Dim frm As frmMain = show(Of frmMain)()
        frm.numDstId.Value = 100
        ' Stepping up from 100 to 101 jumps to 120, which is 0x78 as the line's first byte.
        frm.numDstId.Value = 101
        Assert.Equal(120, frm.tbDstId.Value)
        Assert.Equal(120D, frm.numDstId.Value)
        Assert.StartsWith(":78", frm.txtIOCmd.Text)

        ' Stepping down to 119 jumps back to 100, which is 0x64.
        frm.numDstId.Value = 119
        Assert.Equal(100, frm.tbDstId.Value)
        Assert.Equal(100D, frm.numDstId.Value)
        Assert.StartsWith(":64", frm.txtIOCmd.Text)

        ' A slider position inside the gap is moved out of it too, here upward from 100.
        slide(frm.tbDstId, 105)
        Assert.Equal(120, frm.tbDstId.Value)
        Assert.Equal(120D, frm.numDstId.Value)
        Assert.StartsWith(":78", frm.txtIOCmd.Text)
    End Sub

    <Fact>
    Public Sub Send_TheChildShowsTheCommandInItsNextReport()
        startStick(51, "--ftdi RRS51")
        Dim frm As frmMain = show(Of frmMain)()
        Assert.True(waitFor(Function() frm.lstIncomingData.Items.Count > 0))
        frm.cbDO1.CheckState = CheckState.Checked
        frm.cbDO2.CheckState = CheckState.Unchecked
        slide(frm.Controls.Find("tbOut1", True)(0), 50)
        slide(frm.tbOut2, 100)

        ' Only DO1 and DO2 are set. The next report shows exactly those two inputs in use, and PWM
        ' 50 and 100 read back as AD 1000 and 2000 mV.
        frm.btnIoTx.PerformClick()
        Assert.True(waitFor(Function() frm.cbDI1.Enabled))
        Assert.True(frm.cbDI1.Checked)
        Assert.True(frm.cbDI2.Enabled)
        Assert.False(frm.cbDI2.Checked)
        Assert.False(frm.cbDI3.Enabled)
        Assert.Equal("1000", frm.lblAD1.Text)
        Assert.Equal("2000", frm.lblAD2.Text)
        Assert.False(frm.tbAD3.Enabled)
    End Sub

    <Fact>
    Public Sub Send_WithoutAPort_SaysSo()
        Dim frm As frmMain = show(Of frmMain)()
        frm.cbDO1.CheckState = CheckState.Checked
        ' With no port open, sending opens a message box instead.
        Assert.Equal("IO TX ERROR", answerMsgBox(Sub() frm.btnIoTx.PerformClick()))
    End Sub

    <Fact>
    Public Sub Reset_RestartsTheStickAndReopensThePort()
        startStick(52, "--ftdi RRS52")
        Dim frm As frmMain = show(Of frmMain)()
        frm.cbDO1.CheckState = CheckState.Checked
        frm.btnIoTx.PerformClick()
        Assert.True(waitFor(Function() frm.cbDI1.Enabled))

        ' The stick is restarted through its CBUS lines, and its later reports must arrive on the
        ' port that is opened again.
        frm.btnResetLiteR.PerformClick()
        ' The restarted child has no output set, and its reports come in on the reopened port.
        Assert.True(waitFor(Function() Not frm.cbDI1.Enabled))
    End Sub

    <Fact>
    Public Sub Reset_OfAPlainAdapter_SaysSo()
        startStick(53)
        Dim frm As frmMain = show(Of frmMain)()
        frm.cmbComPort.SelectedItem = "COM53"
        ' A port without FTDI PGM/RESET control refuses the reset.
        Assert.Equal("RenmeRioStick ちゃいますよ", answerMsgBox(Sub() frm.btnResetLiteR.PerformClick()))
    End Sub

    <Fact>
    Public Sub FailingPort_ShowsItsMessageAndReturnsToNoPort()
        Dim objStick As Process = startStick(54, "--ftdi RRS54")
        Dim frm As frmMain = show(Of frmMain)()
        Assert.True(waitFor(Function() frm.lstIncomingData.Items.Count > 0))

        ' Killing the peer ends the port. The reader's error message is shown, and the window
        ' falls back to the first entry.
        Assert.Equal("COMポートが切断されました", answerMsgBox(Sub() stopStick(objStick)))
        Assert.Equal(0, frm.cmbComPort.SelectedIndex)
        Assert.Equal("COMポート未選択", frm.TextBox1.Text)
    End Sub
End Class
