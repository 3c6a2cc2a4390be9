Imports System.Drawing
Imports WELLABEX_Programmer

''' The programmer's jobs through its window, with the stick stand-ins on pseudo-terminals.
Public Class ProgrammerTests
    Inherits WindowTest

    ''' <summary>
    ''' These are the exact texts the form shows, compared as whole strings, so any change to the
    ''' form's wording breaks these tests.
    ''' </summary>
    Private Const STICK As String = " - RenmeRioStick (stand-in)"
    Private Const CHECK_OK As String = "WELLABEX-Lite 接続OK"
    Private Const WRITE_OK As String = "書き込みが完了しました"
    Private Const NO_ANSWER As String = "通信に失敗しました(WELLABEX-Liteの接続とプログラムモードを確認)"
    Private Const WRONG_FIRMWARE As String = "WELLABEX-Lite 用のファームウェアちゃいます"

    Private ReadOnly strFlash As String = Path.GetTempFileName()

    ''' A firmware file: a WELLABEX-Lite header (or the one given) and iLen bytes of data.
    Private Shared Function firmware(ByVal iLen As Integer, Optional ByVal aHeader() As Byte = Nothing) As String
        ' An upper bound of iLen + 3 gives iLen + 4 bytes: the 4-byte header followed by the data.
        ' For example, firmware(300) is a 304-byte file.
        Dim aFile(iLen + 3) As Byte
        Array.Copy(If(aHeader, New Byte() {4, 3, 0, 8}), aFile, 4)
        ' Seeding with the length makes two files of the same length identical, so a failure can
        ' be repeated with the same bytes.
        Dim objRandom As New Random(iLen)
        For i As Integer = 4 To aFile.Length - 1
            aFile(i) = objRandom.Next(256)
        Next
        Dim strPath As String = Path.GetTempFileName()
        File.WriteAllBytes(strPath, aFile)
        Return strPath
    End Function

    ''' The stand-in's flash holds the file less its header, and is erased after it.
    Private Sub assertFlashHolds(ByVal strFirmware As String)
        Dim aFile() As Byte = File.ReadAllBytes(strFirmware)
        Dim aFlash() As Byte = File.ReadAllBytes(strFlash)
        ' For a 304-byte file, flash bytes 0 to 299 must equal file bytes 4 to 303, because the
        ' header is never written.
        Assert.Equal(aFile.Skip(4), aFlash.Take(aFile.Length - 4))
        ' Every flash byte after the data must be 0xFF. This shows that erasing reached past the
        ' firmware and that no stale bytes remain.
        Assert.All(aFlash.Skip(aFile.Length - 4), Sub(by) Assert.Equal(CByte(&HFF), by))
    End Sub

    Private Shared Sub drop(ByVal ctl As Control, ByVal strPath As String)
        Dim objData As New DataObject(DataFormats.FileDrop, New String() {strPath})
        ' The drop is offered with both the allowed and the current effect set to Copy and carries
        ' a single path, which matches a one-file drag from a file manager.
        raise(ctl, "OnDragDrop", New DragEventArgs(objData, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
    End Sub

    Private Function showChecked() As frmMain
        Dim frm As frmMain = show(Of frmMain)()
        ' The status text is only compared against CHECK_OK. Any other final text makes waitFor
        ' give up and the test fail.
        Assert.True(waitFor(Function() frm.lblStatus.Text = CHECK_OK))
        Return frm
    End Function

    <Fact>
    Public Sub Start_ChecksTheFirstStickAtOnce()
        startStick(60, "--mode prog")
        startStick(62, "--ftdi RRS62")
        startStick(61, "--ftdi RRS61 --serial 1234567")
        Dim frm As frmMain = showChecked()

        Assert.EndsWith(" (" & GetType(frmMain).Assembly.GetName().Version.ToString() & ")", frm.Text)
        Dim lstItems As List(Of String) = frm.cmbComPort.Items.Cast(Of String)().ToList()
        Assert.Equal("-- COMポート --", lstItems.First())
        Assert.Equal("COMポートの再スキャン", lstItems.Last())
        Assert.Contains("COM60", lstItems)
        Assert.Contains("COM62" & STICK, lstItems)
        Assert.Equal("COM61" & STICK, frm.cmbComPort.SelectedItem)
        Assert.Equal("WELLABEX-Lite シリアル番号: 1234567", frm.lblWellabexSerial.Text)
    End Sub

    <Fact>
    Public Sub Start_PreselectsTheFirmwareOfItsCommandLine()
        Dim strFirm As String = firmware(300)
        ' Runs the built programmer as a separate process with a firmware path as its only
        ' argument, so the command-line path is used instead of any in-process form.
        Dim objProgram As Process = Process.Start("mono", Path.Combine(strStubs, "..", "002_WELLABEXProgrammer", "src", "bin", "Debug", "net48", "WELLABEXProgrammer.exe") & " " & strFirm)
        Try
            ' Mono names each control's X window after its text.
            Assert.True(waitFor(Function()
                                    ' The name is anchored at both ends, so the search only
                                    ' succeeds when a window's title is exactly the firmware path.
                                    ' The lambda is retried for up to 15000 ms.
                                    Dim objSearch As Process = Process.Start("xdotool", "search --name ^" & strFirm & "$")
                                    objSearch.WaitForExit()
                                    Return objSearch.ExitCode = 0
                                End Function, 15000))
        Finally
            ' Killing the process in Finally stops the programmer from outliving a failed or
            ' timed-out wait.
            objProgram.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub Check_OnChoosingAPlainAdapterUsesSafeMode()
        startStick(64, "--ftdi RRS64")
        startStick(65, "--mode prog --serial 2ABCDEF")
        Dim frm As frmMain = showChecked()

        ' COM65 was started without --ftdi. Selecting it must tick safe serial by itself and then
        ' check the module without a baud change.
        frm.cmbComPort.SelectedItem = "COM65"
        Assert.True(frm.cbxSafeSerial.Checked)
        Assert.True(waitFor(Function() frm.lblStatus.Text = CHECK_OK))
        Assert.Equal("WELLABEX-Lite シリアル番号: 2ABCDEF", frm.lblWellabexSerial.Text)
        Assert.DoesNotContain("Change Baud", frm.TextBox1.Text)
    End Sub

    <Fact>
    Public Sub Check_ReportsNoAnswerAForeignModuleAndAPortThatWillNotOpen()
        startStick(66)
        startStick(67, "--mode prog --mac 0011223344556677")
        Dim objGone As Process = startStick(68)
        Dim frm As frmMain = show(Of frmMain)()
        stopStick(objGone)

        frm.cmbComPort.SelectedItem = "COM66"
        Assert.True(waitFor(Function() frm.lblStatus.Text = NO_ANSWER))
        Assert.Equal(Color.LightPink, frm.txtTemp.BackColor)

        frm.cmbComPort.SelectedItem = "COM67"
        Assert.True(waitFor(Function() frm.lblStatus.Text = "接続されているのは WELLABEX-Lite ではありません"))
        Assert.Equal("FAKE", frm.lblWellabexSerial.Text)

        frm.cmbComPort.SelectedItem = "COM68"
        ' There is no waitFor here, so the open failure must already show by the time the
        ' selection change returns.
        Assert.Equal("COMポートが開けません(他のアプリケーションが使用していないか確認)", frm.lblStatus.Text)
    End Sub

    <Fact>
    Public Sub Check_AnUnansweredBaudChangeGoesOn()
        startStick(69, "--ftdi RRS69 --no-baud")
        Dim frm As frmMain = showChecked()
        Assert.Contains("ERR_TIMEOUT", frm.TextBox1.Text)
    End Sub

    <Fact>
    Public Sub CheckAgain_ReadsTheModuleNowOnThePort()
        Dim objFirst As Process = startStick(70, "--ftdi RRS70 --serial 1111111")
        Dim frm As frmMain = showChecked()
        stopStick(objFirst)
        startStick(70, "--ftdi RRS70 --serial 2222222")

        frm.btnCheckWellabex.PerformClick()
        Assert.True(waitFor(Function() frm.lblWellabexSerial.Text = "WELLABEX-Lite シリアル番号: 2222222"))
        Assert.True(waitFor(Function() frm.lblStatus.Text = CHECK_OK))
    End Sub

    <Fact>
    Public Sub ChooseFile_RejectsAWrongHeaderAndWritesARightOne()
        startStick(71, "--ftdi RRS71 --flash " & strFlash)
        Dim frm As frmMain = showChecked()
        ' This header differs from the default only in its last byte, which is enough to reject
        ' the file.
        Dim strWrong As String = firmware(300, New Byte() {4, 3, 0, 9})
        Dim strRight As String = firmware(300)
        ' The timer reads strChoice when it fires, so strChoice is set before each click that
        ' opens the dialog.
        Dim strChoice As String = Nothing
        ' Mono's file dialog is a form whose owner is the dialog: type the name and press Open.
        Dim tm As New Windows.Forms.Timer()
        tm.Interval = 50
        AddHandler tm.Tick, Sub()
                                For Each f As Form In Application.OpenForms
                                    ' The dialog's form keeps the dialog in a private field named
                                    ' owner. Forms without that field give Nothing through ?. and
                                    ' are skipped.
                                    Dim objOwner As Object = f.GetType().GetField("owner", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(f)
                                    If (TypeOf objOwner Is OpenFileDialog) Then
                                        Dim fields As Func(Of String, Object) = Function(n) GetType(FileDialog).GetField(n, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(objOwner)
                                        ' The file name is typed into the dialog's private name
                                        ' box, and its Open button is clicked. This completes the
                                        ' dialog without any user.
                                        CType(fields("fileNameComboBox"), ComboBox).Text = strChoice
                                        CType(fields("openSaveButton"), Button).PerformClick()
                                        Exit For
                                    End If
                                Next
                            End Sub
        tm.Start()

        strChoice = strWrong
        ' The rejection is asserted right after the click, so the choice is handled before
        ' PerformClick returns.
        frm.btnFileOpen.PerformClick()
        Assert.Equal(WRONG_FIRMWARE, frm.btnFileOpen.Text)

        strChoice = strRight
        frm.btnFileOpen.PerformClick()
        ' The timer is stopped before the write is awaited, so it cannot type into any dialog
        ' opened later.
        tm.Stop()
        Assert.Equal(strRight, frm.btnFileOpen.Text)
        Assert.True(waitFor(Function() frm.lblStatus.Text = WRITE_OK))
        assertFlashHolds(strRight)
    End Sub

    <Fact>
    Public Sub DropFile_RejectsAWrongHeaderAndWritesARightOne()
        startStick(72, "--ftdi RRS72 --flash " & strFlash)
        Dim frm As frmMain = showChecked()
        ' The event starts with Effect None. Entering with a file drop must set it to Copy.
        Dim e As New DragEventArgs(New DataObject(DataFormats.FileDrop, New String() {"x"}), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.None)
        raise(frm.txtTemp, "OnDragEnter", e)
        Assert.Equal(DragDropEffects.Copy, e.Effect)
        ' This event starts with Effect Copy. Text data must reset it to None, so a non-file drag
        ' is refused.
        e = New DragEventArgs(New DataObject(DataFormats.Text, "x"), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy)
        raise(frm.btnFileOpen, "OnDragEnter", e)
        Assert.Equal(DragDropEffects.None, e.Effect)

        ' Only the third header byte differs from the default.
        drop(frm.txtTemp, firmware(300, New Byte() {4, 3, 1, 8}))
        Assert.Equal(WRONG_FIRMWARE, frm.btnFileOpen.Text)

        Dim strRight As String = firmware(300)
        drop(frm.btnFileOpen, strRight)
        Assert.True(waitFor(Function() frm.lblStatus.Text = WRITE_OK))
        assertFlashHolds(strRight)
    End Sub

    <Fact>
    Public Sub Write_ErasesAndWritesInBlocksWithProgress()
        ' A flash that holds zeros must be erased past the end of the firmware.
        File.WriteAllBytes(strFlash, New Byte(160 * 1024 - 1) {})
        ' The zero-filled flash is 160 × 1024 = 163840 bytes, the largest data size
        ' FirmHeader_SizeBounds accepts, so erasing must cover all of it.
        startStick(73, "--ftdi RRS73 --flash " & strFlash)
        Dim frm As frmMain = showChecked()
        Dim strFirm As String = firmware(1000)
        ' With the placeholder item selected, the drop below only loads the file and does not
        ' write. The write is started later by btnProgram.
        frm.cmbComPort.SelectedIndex = 0
        drop(frm.txtTemp, strFirm)
        ' Choosing the stick again runs a fresh check, which must finish before Program is
        ' pressed.
        frm.cmbComPort.SelectedItem = "COM73" & STICK
        Assert.True(waitFor(Function() frm.lblStatus.Text = CHECK_OK))

        frm.btnProgram.PerformClick()
        Assert.True(waitFor(Function() frm.lblStatus.Text = WRITE_OK))
        Assert.Equal(Color.Aqua, frm.txtTemp.BackColor)
        ' The bar must end at 100 and the box turn Aqua once the write completes.
        Assert.Equal(100, frm.pgrbWrite.Value)
        assertFlashHolds(strFirm)
    End Sub

    <Fact>
    Public Sub Write_OfAFileShorterThanABlockFails()
        startStick(74, "--ftdi RRS74")
        Dim frm As frmMain = showChecked()
        ' 100 data bytes are fewer than the 128-byte block sent in ProtocolTests. The test expects
        ' the no-answer status and a log line naming the file open.
        drop(frm.btnFileOpen, firmware(100))
        Assert.True(waitFor(Function() frm.lblStatus.Text = NO_ANSWER))
        Assert.Contains("Flash Write (file open)", frm.TextBox1.Text)
    End Sub

    <Fact>
    Public Sub SafeMode_KeepsTheWholeRunAt38400()
        startStick(75, "--ftdi RRS75 --flash " & strFlash)
        Dim frm As frmMain = showChecked()
        Assert.Contains("Change Baud", frm.TextBox1.Text)
        ' The normal check logs a baud change. Safe mode is ticked afterwards, and the log is
        ' cleared so that only the write's own lines are checked.
        frm.cbxSafeSerial.Checked = True
        frm.TextBox1.Text = ""

        Dim strFirm As String = firmware(500)
        drop(frm.btnFileOpen, strFirm)
        Assert.True(waitFor(Function() frm.lblStatus.Text = WRITE_OK))
        Assert.DoesNotContain("Change Baud", frm.TextBox1.Text)
        assertFlashHolds(strFirm)
    End Sub

    <Fact>
    Public Sub Reset_StartsTheModuleInApplicationMode()
        startStick(76, "--ftdi RRS76")
        Dim frm As frmMain = showChecked()

        frm.btnReset.PerformClick()
        ' There is no waitFor here, so the status must already be empty when the click returns.
        Assert.Equal("", frm.lblStatus.Text)
        ' Only in application mode does the module report on its port.
        Dim objPort As New modComPort.clsComPort()
        Dim objReport As IWellabexDataPresentation = Nothing
        AddHandler objPort.DataComplete, Sub(sender As Object, ByRef objDat As IWellabexDataPresentation) objReport = objDat
        Dim objEnt As New modComPort.clsComEntry()
        objEnt.strPath = "/dev/ttyUSB76"
        objEnt.iBaud = 115200
        objPort.doConnect(objEnt)
        ' The test only passes once a frame arrives that parses into a format.
        Assert.True(waitFor(Function() objReport IsNot Nothing AndAlso objReport.objFormat IsNot Nothing))
        objPort.doDisConnect()
    End Sub

    <Fact>
    Public Sub Reset_OfAStickThatCannotBeOpenedSaysSo()
        Dim objStick As Process = startStick(77, "--ftdi RRS77")
        Dim frm As frmMain = showChecked()
        stopStick(objStick)

        frm.btnReset.PerformClick()
        Assert.Equal("！リセット制御用にCOMポートを開けません", frm.lblStatus.Text)
        Assert.Equal(Color.LightPink, frm.txtTemp.BackColor)
    End Sub

    <Fact>
    Public Sub Buttons_ShowForAPortWithAFirmware()
        startStick(78, "--mode prog")
        Dim frm As frmMain = show(Of frmMain)()
        drop(frm.txtTemp, firmware(300))
        ' pump gives the form time to update visibility before it is read.
        pump(100)
        Assert.False(frm.btnProgram.Visible)
        Assert.False(frm.btnCheckWellabex.Visible)
        Assert.True(frm.lblWarnFileOpen.Visible)

        frm.cmbComPort.SelectedItem = "COM78"
        Assert.True(waitFor(Function() frm.lblStatus.Text = CHECK_OK))
        pump(100)
        Assert.True(frm.btnProgram.Visible)
        Assert.True(frm.pgrbWrite.Visible)
        Assert.True(frm.btnCheckWellabex.Visible)
        Assert.False(frm.lblWarnFileOpen.Visible)
        Assert.False(frm.btnReset.Visible)

        ' A wrong first header byte must hide Program again, even though the port has already been
        ' checked.
        drop(frm.txtTemp, firmware(300, New Byte() {0, 3, 0, 8}))
        pump(100)
        Assert.False(frm.btnProgram.Visible)
    End Sub

    <Fact>
    Public Sub FirmHeader_SizeBounds()
        Dim frm As frmMain = show(Of frmMain)()
        ' 163840 data bytes in a 163844-byte file are accepted, while one byte more is rejected.
        Dim strMax As String = firmware(163840)
        drop(frm.txtTemp, strMax)
        Assert.Equal(strMax, frm.btnFileOpen.Text)
        drop(frm.txtTemp, firmware(163841))
        Assert.Equal(WRONG_FIRMWARE, frm.btnFileOpen.Text)
        ' A file holding only the header, with zero data bytes, is accepted. A 3-byte file shorter
        ' than the header is rejected.
        Dim strHeaderOnly As String = firmware(0)
        drop(frm.txtTemp, strHeaderOnly)
        Assert.Equal(strHeaderOnly, frm.btnFileOpen.Text)
        Dim strShort As String = Path.GetTempFileName()
        File.WriteAllBytes(strShort, New Byte() {4, 3, 0})
        drop(frm.txtTemp, strShort)
        Assert.Equal(WRONG_FIRMWARE, frm.btnFileOpen.Text)
    End Sub
End Class
