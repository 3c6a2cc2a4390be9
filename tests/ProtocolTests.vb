Imports WELLABEX_Programmer
Imports WELLABEX_Programmer.modComPort

''' The programmer's protocol workers, on a port that records their frames.
Public Class ProtocolTests

    ''' <summary>
    ''' Stands in for the serial link. It keeps each frame the protocol sends, and replies are
    ''' pushed in by the test through reply.
    ''' </summary>
    Private Class RecordingPort
        Implements IComPort
        Public ReadOnly lstTalks As New List(Of Byte())
        Public Event Err(ByVal sender As Object, ByRef strMsg As String) Implements IComPort.Err
        Public Event Receive(ByVal sender As Object, ByRef aBytes() As Byte, ByVal iLen As Integer) Implements IComPort.Receive

        Public Sub Talk(ByVal byCmd As Byte, ByVal byReply As Byte, ByVal aData() As Byte, ByVal iLen As Integer, ByVal iTimeout As Integer) Implements IComPort.Talk
            ' A frame holds iLen + 1 bytes: the command followed by the first iLen bytes of aData.
            ' Only the first iLen bytes are copied.
            Dim aTalk(iLen) As Byte
            aTalk(0) = byCmd
            If (iLen > 0) Then Array.Copy(aData, 0, aTalk, 1, iLen)
            lstTalks.Add(aTalk)
        End Sub

        ''' <summary>
        ''' Nothing here depends on timing, so ticks are ignored.
        ''' </summary>
        Public Sub handleTick(ByVal iTick As Integer) Implements IComPort.handleTick
        End Sub

        Public Sub reply(ParamArray aBytes() As Byte)
            Dim aBuf(255) As Byte
            ' The reply is copied into a 256-byte buffer, and its real length is passed
            ' separately, as a receive buffer larger than its data would be.
            Array.Copy(aBytes, aBuf, aBytes.Length)
            RaiseEvent Receive(Me, aBuf, aBytes.Length)
        End Sub
    End Class

    Private ReadOnly objPort As New RecordingPort()
    Private ReadOnly objProtocol As New clsProtocol(objPort)
    Private ReadOnly lstNotes As New List(Of String)

    Public Sub New()
        ' PROGRESS notes keep only their percent. Other notes keep their id name and message, so
        ' the whole sequence can be compared as strings.
        AddHandler objProtocol.Notify, Sub(sender As Object, iId As E_FLASH_PROTOCOL_MSG, iParam As Integer, strMsg As String)
                                           lstNotes.Add(If(iId = E_FLASH_PROTOCOL_MSG.PROGRESS, "PROGRESS " & iParam, iId.ToString() & " " & strMsg))
                                       End Sub
    End Sub

    <Fact>
    Public Sub WriteFlash_SendsOffsetAndBlockAndRaisesEachNewPercent()
        Dim aFile(303) As Byte
        For i As Integer = 0 To aFile.Length - 1
            ' Mod 251 keeps block contents from repeating every 256 bytes, so a block sent from
            ' the wrong offset would not compare equal.
            aFile(i) = i Mod 251
        Next
        Dim strFirm As String = Path.GetTempFileName()
        File.WriteAllBytes(strFirm, aFile)

        objProtocol.writeFlash(strFirm)
        For i As Integer = 1 To 4
            ' One reply more than there are blocks is sent. The extra reply must send nothing and
            ' must add no note.
            objPort.reply(&HA, 0)
        Next

        ' 300 data bytes: blocks at 0, 128 and 256 of 128, 128 and 44 bytes; the 4th reply is ignored.
        Assert.Equal(3, objPort.lstTalks.Count)
        For Each iOffset As Integer In {0, 128, 256}
            Dim aTalk() As Byte = objPort.lstTalks(iOffset \ 128)
            ' Each frame starts with command 9 and the offset as two little-endian bytes, followed
            ' by two zeros. For example, offset 256 gives 9, 0, 1, 0, 0.
            Assert.Equal(New Byte() {9, iOffset Mod 256, iOffset \ 256, 0, 0}, aTalk.Take(5))
            ' At offset 256, Take(128) yields only the last 44 bytes, so that frame must be
            ' exactly 49 bytes long.
            Assert.Equal(aFile.Skip(4 + iOffset).Take(128), aTalk.Skip(5))
        Next
        ' The list must match exactly: no other percent may be raised, and FINISHED must come
        ' last.
        Assert.Equal(New String() {"PROGRESS 85", "PROGRESS 100", "FINISHED Flash Write"}, lstNotes)
    End Sub

    <Fact>
    Public Sub ReadMac_GivesSevenHexDigitsOrADashForAForeignModule()
        objProtocol.readMac()
        ' The request is compared byte for byte against the frame the protocol sent.
        Assert.Equal(New Byte() {&H1F, &H70, &H15, 0, 1, 8, 0, 0}, objPort.lstTalks(0))
        objPort.reply(&H20, 0, 0, &H1B, &HC5, 1, &H23, &H45, &H67, &H89)

        objProtocol.readMac()
        ' This reply differs from the previous one only in the byte after 1: 0x23 gives the seven
        ' digits that follow it, 3456789, and 0x33 gives a dash instead.
        objPort.reply(&H20, 0, 0, &H1B, &HC5, 1, &H33, &H45, &H67, &H89)
        Assert.Equal(New String() {"FINISHED WELLABEX#3456789", "FINISHED WELLABEX#-"}, lstNotes)
    End Sub
End Class
