Imports CalraRia.modComPort

''' The serial layer of both programs, on pseudo-terminals.
Public Class ComPortTests
    Inherits WindowTest

    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test has its own port and reply fields.
    ''' </summary>
    Private ReadOnly objPort As New clsComPort()
    Private aReply() As Byte
    ''' <summary>
    ''' -1 marks that no Receive has been raised yet.
    ''' </summary>
    Private iReplyLen As Integer = -1
    Private strErr As String

    ''' A peer on /dev/ttyUSB<n> that prints the first bytes it gets in hex and answers strReply.
    Private Function startPeer(ByVal n As Integer, ByVal strReply As String) As Process
        ' The peer prints its first read in hex and then writes the given reply, so the test sees
        ' both directions.
        Dim objPeer As Process = startPython("-c ""import os,pty,signal,sys,tty; m,s=pty.openpty(); tty.setraw(s); os.symlink(os.ttyname(s),sys.argv[1]); " &
            "signal.signal(signal.SIGTERM,lambda *a:(os.remove(sys.argv[1]),os._exit(0))); print('ready',flush=True); " &
            "print(os.read(m,300).hex(),flush=True); os.write(m,bytes.fromhex(sys.argv[2])); signal.pause()"" /dev/ttyUSB" & n & " """ & strReply & """")
        AddHandler objPort.Receive, Sub(sender As Object, ByRef aBytes() As Byte, iLen As Integer)
                                        aReply = aBytes
                                        iReplyLen = iLen
                                    End Sub
        AddHandler objPort.Err, Sub(sender As Object, ByRef strMsg As String) strErr = strMsg
        Dim objEnt As New clsComEntry()
        objEnt.strPath = "/dev/ttyUSB" & n
        objEnt.iBaud = 38400
        objPort.doConnect(objEnt)
        Return objPeer
    End Function

    <Fact>
    Public Sub Talk_SendsOneFrameAndRaisesItsReply()
        Dim objPeer As Process = startPeer(80, "05260005082E")
        ' iLen 1 sends only the 8. The 99 is never read. The frame is 03 2C 08, and 03 xor 2C xor
        ' 08 = 27.
        objPort.Talk(&H2C, &H2D, New Byte() {8, 99}, 1, 1000)

        ' Length of what follows, type, data, XOR of them all.
        Assert.Equal("032c0827", objPeer.StandardOutput.ReadLine())
        ' The reply 05 26 00 05 08 2E checks out: 05 xor 26 xor 00 xor 05 xor 08 = 2E. Receive
        ' gets the four bytes from the type byte on.
        Assert.True(waitFor(Function() iReplyLen >= 0))
        Assert.Equal(4, iReplyLen)
        Assert.Equal(New Byte() {&H26, 0, 5, 8}, aReply.Take(4))
        objPort.doDisConnect()
    End Sub

    <Fact>
    Public Sub Talk_ReplyWithABadChecksumIsAnError()
        ' Checksum 00 instead of 2E. Err is raised and Receive is not.
        startPeer(81, "052600050800")
        objPort.Talk(&H25, &H26, Nothing, 0, 1000)

        Assert.True(waitFor(Function() strErr IsNot Nothing))
        Assert.Equal("チェックサムが一致しません", strErr)
        Assert.Equal(-1, iReplyLen)
        objPort.doDisConnect()
    End Sub

    <Fact>
    Public Sub Talk_WithoutAReplyTimesOutOnTheTicks()
        startPeer(82, "")
        objPort.Talk(&H25, &H26, Nothing, 0, 100)

        ' 100 - 66 leaves 34 ms, so nothing is raised yet. The next tick goes below zero and
        ' raises the timeout.
        objPort.handleTick(66)
        Assert.Null(strErr)
        objPort.handleTick(66)
        Assert.Equal("応答がありません(タイムアウト)", strErr)
        objPort.doDisConnect()
    End Sub

    <Fact>
    Public Sub ListAllComPorts_KeysDevicePathsByTheirNumber()
        startStick(79)
        startStick(100, "--ftdi RRS100")
        Dim lstPorts As Hashtable = objPort.listAllComPorts()

        Dim objEnt As clsComEntry = lstPorts("COM100")
        Assert.Equal("/dev/ttyUSB100", objEnt.strPath)
        Assert.Equal("RRS100", objEnt.strFtdiSerial)
        Assert.True(objEnt.bIsFtdiCtl)
        Assert.False(CType(lstPorts("COM79"), clsComEntry).bIsFtdiCtl)
        Dim lstNum As List(Of Integer) = objPort.getComNumList(lstPorts)
        ' The numbers are sorted as integers. Sorted as strings, "100" would come before "79".
        Assert.True(lstNum.IndexOf(79) < lstNum.IndexOf(100))
    End Sub
End Class
