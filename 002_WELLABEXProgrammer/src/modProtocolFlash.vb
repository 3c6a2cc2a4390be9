''' <summary>
''' Drives a flash-programming session over a port, one request and reply at a time. clsProtocol
''' holds the port and the current worker. Each of its operation methods builds a new worker whose
''' constructor sends a request through objPort.Talk, and every reply the port raises goes to that
''' worker's Receive. A worker checks the reply's first two bytes, then reports through Notify
''' (FINISHED or PROGRESS) or Err, which clsProtocol raises again with itself as sender. All workers
''' share one clsProtocolFlashData, and clsPwWriteFlash is the only worker that sends again from
''' Receive, one block per acknowledged reply.
''' </summary>
Public Module modProtocolFlash
    ''' <summary>
    ''' In this module ERR_STATE carries the reply's status byte in iParam, PROGRESS carries a
    ''' percentage, and the FINISHED raised by clsPwWriteFlash carries the elapsed milliseconds.
    ''' </summary>
    Public Enum E_FLASH_PROTOCOL_MSG
        FINISHED = 0
        PROGRESS = 1
        ERR_STATE = 2
        ERR_TIMEOUT = 3
        ERR_OTHER = 4
        START = 5
        KICK = 6
        NEW_STATE = 7

    End Enum

    ''' <summary>
    ''' Each implementation here sends its request in its constructor, so Receive only has to judge
    ''' the single reply that follows, or each block reply in the write case.
    ''' </summary>
    Public Interface IProtocolWorker
        Event Notify(ByVal sender As Object, ByVal iId As E_FLASH_PROTOCOL_MSG, ByVal iParam As Integer, ByVal strMsg As String)
        Event Err(ByVal sender As Object, ByVal iId As E_FLASH_PROTOCOL_MSG, ByVal iParam As Integer, ByVal strMsg As String)
        Sub Receive(ByVal sender As Object, ByRef aBytes() As Byte, ByVal iLen As Integer)
    End Interface

    ''' <summary>
    ''' One instance is created by clsProtocol and passed to every worker; clsPwIdentifyFlash fills
    ''' both fields from reply bytes 2 and 3.
    ''' </summary>
    Public Class clsProtocolFlashData
        Public iIdFlashManufacturer As Integer
        Public iIdFlashType As Integer

        
    End Class
    ''' <summary>
    ''' Base class that holds the port, the shared flash data and a state field for the workers.
    ''' </summary>
    Public Class clsProtocolWorker
        Protected WithEvents objPort As modComPort.IComPort
        Protected eState As Integer
        Protected sFlashData As clsProtocolFlashData


    End Class
    Public Class clsPwChangeBaud
        Inherits clsProtocolWorker
        Implements IProtocolWorker

        ''' <summary>
        ''' abySend has two elements, but the count of 1 passed to Talk sends only abySend(0).
        ''' </summary>
        Public Sub New(ByRef objP As modComPort.IComPort, ByRef objF As clsProtocolFlashData)
            objPort = objP
            sFlashData = objF
            Dim abySend(1) As Byte
            abySend(0) = &H1
            objPort.Talk(&H27, &H28, abySend, 1, 100)

        End Sub

        ''' <summary>
        ''' A reply is accepted only when byte 0 equals the second code given to Talk (&amp;H28) and
        ''' byte 1 is zero; otherwise byte 1 is passed on as the Err parameter.
        ''' </summary>
        Public Sub Receive(ByVal sender As Object, ByRef aBytes() As Byte, ByVal iLen As Integer) Implements modProtocolFlash.IProtocolWorker.Receive
            If aBytes(0) <> &H28 Or aBytes(1) <> &H0 Then
                RaiseEvent Err(Me, E_FLASH_PROTOCOL_MSG.ERR_STATE, aBytes(1), "Change Baud (" + aBytes(1).ToString() + ")")
            Else


                RaiseEvent Notify(Me, E_FLASH_PROTOCOL_MSG.FINISHED, 0, "Change Baud")
            End If

        End Sub

        Public Event Err(ByVal sender As Object, ByVal iId As E_FLASH_PROTOCOL_MSG, ByVal iParam As Integer, ByVal strMsg As String) Implements modProtocolFlash.IProtocolWorker.Err
        Public Event Notify(ByVal sender As Object, ByVal iId As E_FLASH_PROTOCOL_MSG, ByVal iParam As Integer, ByVal strMsg As String) Implements modProtocolFlash.IProtocolWorker.Notify
    End Class


    Public Class clsPwReadMacAddr
        Inherits clsProtocolWorker
        Implements IProtocolWorker

        Public Sub New(ByRef objP As modComPort.IComPort, ByRef objF As clsProtocolFlashData)
            objPort = objP
            sFlashData = objF

            Dim abySend(6) As Byte
            Dim abyAddr As Byte()
            Dim iAddr As Int64

            ' GetBytes on an Int64 gives 8 bytes, and only the low four go into the request.
            iAddr = &H1001570
            abyAddr = BitConverter.GetBytes(iAddr)


            ' The address goes out as 4 little-endian bytes, then an 8 in abySend(4). abySend has 7
            ' elements, so 7 bytes are sent.
            If (BitConverter.IsLittleEndian) Then
                abySend(0) = abyAddr(0)
                abySend(1) = abyAddr(1)
                abySend(2) = abyAddr(2)
                abySend(3) = abyAddr(3)
                abySend(4) = &H8
                ' abySend(6) keeps its default of zero.
                abySend(5) = &H0

            Else
                RaiseEvent Err(Me, E_FLASH_PROTOCOL_MSG.ERR_OTHER, 0, "Flash Write (BigEndian!)")
            End If
            objPort.Talk(&H1F, &H20, abySend, abySend.Length, 1000)

        End Sub

        Public Sub Receive(ByVal sender As Object, ByRef aBytes() As Byte, ByVal iLen As Integer) Implements modProtocolFlash.IProtocolWorker.Receive
            ' Same two-byte status check as the other workers, against reply code &H20.
            If aBytes(0) <> &H20 Or aBytes(1) <> &H0 Then
                RaiseEvent Err(Me, E_FLASH_PROTOCOL_MSG.ERR_STATE, aBytes(1), "Flash identify (" + aBytes(1).ToString() + ")")
            Else

                ' Bytes 2 to 5 must match fixed values and the high nibble of byte 6 must be 2;
                ' any mismatch turns the result into "-".
                Dim bOk As Boolean = True
                If aBytes(2) <> &H0 Then bOk = False
                If aBytes(3) <> &H1B Then bOk = False
                If aBytes(4) <> &HC5 Then bOk = False
                If aBytes(5) <> &H1 Then bOk = False
                If ((aBytes(6) And &HF0) <> &H20) Then bOk = False

                Dim strMac As String
                Dim i As Integer
                If bOk Then
                    ' The lower nibble of byte 6 and bytes 7 to 9 give 7 hex digits. Bytes 23 45
                    ' 67 89 give "WELLABEX#3456789".
                    aBytes(6) = aBytes(6) Mod &H10
                    ' Example: bytes 6 to 9 of 2A 0B 1C 3D give "A" from the lower nibble, then
                    ' "0B", "1C" and "3D", so the text is "A0B1C3D". The Mod writes back into the
                    ' port's reply array.
                    strMac = aBytes(6).ToString("X1")
                    For i = 7 To 9
                        strMac += aBytes(i).ToString("X2")
                    Next
                Else
                    strMac = "-"
                End If

                ' A failed content check still ends with FINISHED, not Err, and the message is
                ' "WELLABEX#-".
                RaiseEvent Notify(Me, E_FLASH_PROTOCOL_MSG.FINISHED, 0, "WELLABEX#" + strMac)
            End If
        End Sub

        Public Event Err(ByVal sender As Object, ByVal iId As E_FLASH_PROTOCOL_MSG, ByVal iParam As Integer, ByVal strMsg As String) Implements modProtocolFlash.IProtocolWorker.Err
        Public Event Notify(ByVal sender As Object, ByVal iId As E_FLASH_PROTOCOL_MSG, ByVal iParam As Integer, ByVal strMsg As String) Implements modProtocolFlash.IProtocolWorker.Notify
    End Class

    Public Class clsPwIdentifyFlash
        Inherits clsProtocolWorker
        Implements IProtocolWorker

        Public Sub New(ByRef objP As modComPort.IComPort, ByRef objF As clsProtocolFlashData)
            objPort = objP
            sFlashData = objF
            objPort.Talk(&H25, &H26, Nothing, 0, 1000)
        End Sub

        Public Sub Receive(ByVal sender As Object, ByRef aBytes() As Byte, ByVal iLen As Integer) Implements modProtocolFlash.IProtocolWorker.Receive
            ' Both values go into the shared flash data before the status check, so an error reply
            ' also overwrites them.
            sFlashData.iIdFlashManufacturer = aBytes(2)
            sFlashData.iIdFlashType = aBytes(3)

            If aBytes(0) <> &H26 Or aBytes(1) <> &H0 Then
                RaiseEvent Err(Me, E_FLASH_PROTOCOL_MSG.ERR_STATE, aBytes(1), "Flash identify (" + aBytes(1).ToString() + ")")
            Else
                RaiseEvent Notify(Me, E_FLASH_PROTOCOL_MSG.FINISHED, 0, "Flash identified Mnfg:" + sFlashData.iIdFlashManufacturer.ToString() + "/Type:" + sFlashData.iIdFlashType.ToString())
            End If
        End Sub

        Public Event Err(ByVal sender As Object, ByVal iId As E_FLASH_PROTOCOL_MSG, ByVal iParam As Integer, ByVal strMsg As String) Implements modProtocolFlash.IProtocolWorker.Err
        Public Event Notify(ByVal sender As Object, ByVal iId As E_FLASH_PROTOCOL_MSG, ByVal iParam As Integer, ByVal strMsg As String) Implements modProtocolFlash.IProtocolWorker.Notify
    End Class

    Public Class clsPwSelectFlash
        Inherits clsProtocolWorker
        Implements IProtocolWorker

        Public Sub New(ByRef objP As modComPort.IComPort, ByRef objF As clsProtocolFlashData, ByVal iFlashID As Byte)
            objPort = objP
            sFlashData = objF

            Dim abySend(1) As Byte
            ' The chip id goes out as a single byte; clsProtocol.selectFlash always passes &H8.
            abySend(0) = iFlashID

            objPort.Talk(&H2C, &H2D, abySend, 1, 1000)

        End Sub

        Public Sub Receive(ByVal sender As Object, ByRef aBytes() As Byte, ByVal iLen As Integer) Implements modProtocolFlash.IProtocolWorker.Receive
            If aBytes(0) <> &H2D Or aBytes(1) <> &H0 Then
                RaiseEvent Err(Me, E_FLASH_PROTOCOL_MSG.ERR_STATE, aBytes(1), "Flash Select (" + aBytes(1).ToString() + ")")
            Else
                RaiseEvent Notify(Me, E_FLASH_PROTOCOL_MSG.FINISHED, 0, "Flash Select")
            End If
        End Sub

        Public Event Err(ByVal sender As Object, ByVal iId As E_FLASH_PROTOCOL_MSG, ByVal iParam As Integer, ByVal strMsg As String) Implements modProtocolFlash.IProtocolWorker.Err
        Public Event Notify(ByVal sender As Object, ByVal iId As E_FLASH_PROTOCOL_MSG, ByVal iParam As Integer, ByVal strMsg As String) Implements modProtocolFlash.IProtocolWorker.Notify
    End Class

    Public Class clsPwEraseFlash
        Inherits clsProtocolWorker
        Implements IProtocolWorker

        Public Sub New(ByRef objP As modComPort.IComPort, ByRef objF As clsProtocolFlashData)
            objPort = objP
            sFlashData = objF
            ' No payload is sent: the buffer is Nothing and the count is 0.
            objPort.Talk(&H7, &H8, Nothing, 0, 2000)
        End Sub

        Public Sub Receive(ByVal sender As Object, ByRef aBytes() As Byte, ByVal iLen As Integer) Implements modProtocolFlash.IProtocolWorker.Receive
            If aBytes(0) <> &H8 Or aBytes(1) <> &H0 Then
                RaiseEvent Err(Me, E_FLASH_PROTOCOL_MSG.ERR_STATE, aBytes(1), "Flash Erase (" + aBytes(1).ToString() + ")")
            Else
                RaiseEvent Notify(Me, E_FLASH_PROTOCOL_MSG.FINISHED, 0, "Flash Erase")
            End If
        End Sub

        Public Event Err(ByVal sender As Object, ByVal iId As E_FLASH_PROTOCOL_MSG, ByVal iParam As Integer, ByVal strMsg As String) Implements modProtocolFlash.IProtocolWorker.Err
        Public Event Notify(ByVal sender As Object, ByVal iId As E_FLASH_PROTOCOL_MSG, ByVal iParam As Integer, ByVal strMsg As String) Implements modProtocolFlash.IProtocolWorker.Notify
    End Class

    ''' <summary>
    ''' Sends a firmware file in blocks of up to 128 bytes, each headed by its 4-byte data offset.
    ''' The constructor loads the file and sends the first block, and each accepted reply sends the
    ''' next one, until the reply to the last block ends the transfer.
    ''' </summary>
    Public Class clsPwWriteFlash
        Inherits clsProtocolWorker
        Implements IProtocolWorker

        Const BLOCK_SIZE = 128

        Private strFileName As String
        ''' <summary>
        ''' Upper bound 160*1024 gives 163841 bytes; a file whose data is longer makes the Read in
        ''' openFile throw, so openFile returns False.
        ''' </summary>
        Private abyData(160 * 1024) As Byte
        Private abyHeader(4) As Byte
        Private iDataLen, iDataLenRest As Integer
        Private iDataIdx As Integer
        ''' <summary>
        ''' Holds 4 offset bytes followed by up to BLOCK_SIZE data bytes.
        ''' </summary>
        Private abyDataBlock(BLOCK_SIZE + 4) As Byte
        Private iLastProgress As Integer
        Private bFinished As Boolean
        Private timStart As DateTime
        Private timEnd As DateTime


        ''' <summary>
        ''' A failed load throws, which clsProtocol.writeFlash turns into an ERR_OTHER Err; on
        ''' success the start time is taken and the first block is sent before the constructor
        ''' returns.
        ''' </summary>
        Public Sub New(ByRef objP As modComPort.IComPort, ByRef objF As clsProtocolFlashData, ByRef strFname As String)
            objPort = objP
            sFlashData = objF
            strFileName = strFname
            bFinished = False

            If openFile() Then
                timStart = DateTime.Now
                performWrite()
            Else
                Throw New Exception
            End If


        End Sub

        ''' <summary>
        ''' Loads the file into abyHeader and abyData and resets the counters; any exception,
        ''' including the short-file check, closes the stream and yields False.
        ''' </summary>
        Private Function openFile() As Boolean
            Dim fs As IO.FileStream
            Dim bOk As Boolean = False
            fs = Nothing
            Dim i As Integer
            Dim iLen As Integer

            Try
                fs = New IO.FileStream(strFileName, IO.FileMode.Open, IO.FileAccess.Read)

                'Load bin
                Dim iRd As Integer
                Dim iRest As Integer
                iLen = fs.Length

                ' Files shorter than one block (128 bytes) are rejected by jumping to the Catch.
                If iLen < BLOCK_SIZE Then
                    Throw New Exception
                End If


                iRest = iLen
                i = 0
                ' The first 4 bytes go to abyHeader and are not part of the data that is sent.
                fs.Read(abyHeader, 0, 4)
                iRest -= 4
                While (iRest > 0)
                    ' Reads in chunks of at most 1024 bytes and advances by the count actually
                    ' read, so short reads are handled.
                    iRd = fs.Read(abyData, i, Math.Min(1024, iRest))

                    i += iRd
                    iRest -= iRd
                End While
                ' Example: a 300-byte file gives iDataLen 296, written as blocks of 128, 128 and
                ' 40 bytes at offsets 0, 128 and 256.
                iDataLen = iLen - 4
                iDataLenRest = iLen - 4
                iDataIdx = 0
                fs.Close()
                bOk = True
            Catch ex As Exception
                If (IsNothing(fs) = False) Then fs.Close()
                bOk = False
            End Try

            Return bOk
        End Function


        ''' <summary>
        ''' Does nothing once all data has been sent; otherwise sends the next block of up to
        ''' BLOCK_SIZE bytes starting at iDataIdx.
        ''' </summary>
        Private Sub performWrite()
            If (iDataIdx >= iDataLen) Then Return

            Dim iLen As Integer

            iLen = iDataLen - iDataIdx
            If iLen > BLOCK_SIZE Then iLen = BLOCK_SIZE

            Dim abyOffset As Byte()
            ' The offset counts from the first byte after the header; offset 256 goes out as 00 01
            ' 00 00.
            abyOffset = BitConverter.GetBytes(iDataIdx)

            If (BitConverter.IsLittleEndian) Then
                abyDataBlock(0) = abyOffset(0)
                abyDataBlock(1) = abyOffset(1)
                abyDataBlock(2) = abyOffset(2)
                abyDataBlock(3) = abyOffset(3)
            Else
                RaiseEvent Err(Me, E_FLASH_PROTOCOL_MSG.ERR_OTHER, 0, "Flash Write (BigEndian!)")
            End If

            Array.Copy(abyData, iDataIdx, abyDataBlock, 4, iLen)

            ' The index moves past the block before it is acknowledged, so Receive's end test and
            ' progress both refer to data already sent.
            iDataIdx += iLen

            objPort.Talk(&H9, &HA, abyDataBlock, iLen + 4, 1000)

        End Sub

        Public Sub Receive(ByVal sender As Object, ByRef aBytes() As Byte, ByVal iLen As Integer) Implements modProtocolFlash.IProtocolWorker.Receive

            ' Once FINISHED has been raised, further replies are ignored.
            If (bFinished) Then Return
            If aBytes(0) <> &HA Or aBytes(1) <> &H0 Then
                RaiseEvent Err(Me, E_FLASH_PROTOCOL_MSG.ERR_STATE, aBytes(1), "Flash Write (" + aBytes(1).ToString() + ")")
            Else

                Dim span As TimeSpan
                ' True only after the reply to the last block, because performWrite leaves
                ' iDataIdx equal to iDataLen once that block is sent.
                If iDataIdx = iDataLen Then

                    bFinished = True
                    timEnd = DateTime.Now
                    span = timEnd - timStart

                    ' The elapsed time from the constructor to the last reply goes out as iParam
                    ' in milliseconds.
                    RaiseEvent Notify(Me, E_FLASH_PROTOCOL_MSG.FINISHED, span.TotalMilliseconds, "Flash Write")


                Else

                    performWrite()

                    Dim iProgress As Integer
                    ' The Double result of the division is rounded when stored. In the 300-byte
                    ' example, the first reply sends the block at 128, giving 256*100/296 = 86.49,
                    ' so 86; the second reply gives 100.
                    iProgress = (iDataIdx * 100) / iDataLen
                    If iProgress <> iLastProgress Then
                        RaiseEvent Notify(Me, E_FLASH_PROTOCOL_MSG.PROGRESS, iProgress, Nothing)
                    End If
                    ' Notify fires only when the whole percentage changes, which limits events for
                    ' large files.
                    iLastProgress = iProgress

                End If

            End If
           
        End Sub

        Public Event Err(ByVal sender As Object, ByVal iId As E_FLASH_PROTOCOL_MSG, ByVal iParam As Integer, ByVal strMsg As String) Implements modProtocolFlash.IProtocolWorker.Err
        Public Event Notify(ByVal sender As Object, ByVal iId As E_FLASH_PROTOCOL_MSG, ByVal iParam As Integer, ByVal strMsg As String) Implements modProtocolFlash.IProtocolWorker.Notify
    End Class

    ''' <summary>
    ''' Entry point for the caller: it starts operations, forwards ticks to the port, and raises
    ''' worker and port events as its own with itself as sender.
    ''' </summary>
    Public Class clsProtocol
        Private WithEvents objPort As modComPort.IComPort
        Private WithEvents objWorker As IProtocolWorker
        Private sFlashInfo As clsProtocolFlashData

        Public Event Notify(ByVal sender As Object, ByVal iId As E_FLASH_PROTOCOL_MSG, ByVal iParam As Integer, ByVal strMsg As String)
        Public Event Err(ByVal sender As Object, ByVal iId As E_FLASH_PROTOCOL_MSG, ByVal iParam As Integer, ByVal strMsg As String)

        Public Sub New(ByRef objP As modComPort.IComPort)
            objPort = objP
            sFlashInfo = New clsProtocolFlashData
        End Sub
        ''' <summary>
        ''' Any error from the port is reported as ERR_TIMEOUT with parameter 0 and the port's
        ''' message.
        ''' </summary>
        Private Sub objPort_Err(ByVal sender As Object, ByRef strMsg As String) Handles objPort.Err
            RaiseEvent Err(Me, E_FLASH_PROTOCOL_MSG.ERR_TIMEOUT, 0, strMsg)
        End Sub
        Public Sub handleTick(ByVal iTick As Integer)
            objPort.handleTick(iTick)
        End Sub
        ''' <summary>
        ''' Replies that arrive while no worker is set are dropped.
        ''' </summary>
        Private Sub objPort_Receive(ByVal sender As Object, ByRef aBytes() As Byte, ByVal iLen As Integer) Handles objPort.Receive
            If Not (IsNothing(objWorker)) Then
                objWorker.Receive(sender, aBytes, iLen)
            End If
        End Sub
        Private Sub objWorker_Err(ByVal sender As Object, ByVal iId As Integer, ByVal iParam As Integer, ByVal strMsg As String) Handles objWorker.Err
            RaiseEvent Err(Me, iId, iParam, strMsg)
        End Sub
        Private Sub objWorker_Notify(ByVal sender As Object, ByVal iId As Integer, ByVal iParam As Integer, ByVal strMsg As String) Handles objWorker.Notify
            RaiseEvent Notify(Me, iId, iParam, strMsg)
        End Sub

        Public Sub changeBaud()
            ' The worker's constructor sends its request before this assignment. Assigning to the
            ' WithEvents field then moves the Notify and Err handlers from the previous worker to
            ' the new one.
            objWorker = New clsPwChangeBaud(objPort, sFlashInfo)
        End Sub

        Public Sub readMac()
            objWorker = New clsPwReadMacAddr(objPort, sFlashInfo)
        End Sub

        Public Sub identifyFlash()
            objWorker = New clsPwIdentifyFlash(objPort, sFlashInfo)
        End Sub
        Public Sub selectFlash()
            objWorker = New clsPwSelectFlash(objPort, sFlashInfo, &H8)
        End Sub
        Public Sub eraseFlash()

            objWorker = New clsPwEraseFlash(objPort, sFlashInfo)

        End Sub

        ''' <summary>
        ''' The only operation that can fail at construction; a missing, short or oversized file is
        ''' reported as an ERR_OTHER Err instead of an exception.
        ''' </summary>
        Public Sub writeFlash(ByVal strFileFirm As String)

            Try
                objWorker = New clsPwWriteFlash(objPort, sFlashInfo, strFileFirm)
            Catch ex As Exception
                RaiseEvent Err(Me, E_FLASH_PROTOCOL_MSG.ERR_OTHER, 0, "Flash Write (file open)")
            End Try

        End Sub


    End Class
End Module
