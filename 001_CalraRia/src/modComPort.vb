Imports System.IO.Ports
Imports System.Text.RegularExpressions
Imports System.Threading
Imports FTD2XX_NET

'''シリアルポート層 (CalraRia と WELLABEX Programmer の共通部)
Public Module modComPort

    '''COMポート一覧の1項目
    Public Class clsComEntry
        Public strName As String            ' "COMn"
        Public strPath As String            ' 開く名前 (Mono では /dev/ttyUSBn などのデバイスパス)
        Public iBaud As Integer
        Public strFtdiSerial As String
        Public strFtdiDesc As String
        Public bIsFtdiCtl As Boolean        ' FTDI の CBUS で RESET/PGM を制御できる RenmeRioStick
    End Class

    '''プログラムモードのやりとり (clsProtocol 用)
    Public Interface IComPort
        Event Err(ByVal sender As Object, ByRef strMsg As String)
        Event Receive(ByVal sender As Object, ByRef aBytes() As Byte, ByVal iLen As Integer)
        Sub Talk(ByVal byCmd As Byte, ByVal byReply As Byte, ByVal aData() As Byte, ByVal iLen As Integer, ByVal iTimeout As Integer)
        Sub handleTick(ByVal iTick As Integer)
    End Interface

    Public Class clsComPort
        Implements IComPort

        ' The stick's FTDI chip drives the module's RESET line with CBUS0 and its PGM line with CBUS1.
        Private Const CBUS_RESET As Byte = &H1
        Private Const CBUS_PGM As Byte = &H2
        Private Const FT_BITMODE_CBUS_BITBANG As Byte = &H20

        Public Event Err(ByVal sender As Object, ByRef strMsg As String) Implements IComPort.Err
        Public Event Receive(ByVal sender As Object, ByRef aBytes() As Byte, ByVal iLen As Integer) Implements IComPort.Receive
        Public Event DataComplete(ByVal sender As Object, ByRef objDatPres As IWellabexDataPresentation)

        Private objSerial As SerialPort
        Private thrRead As Thread
        ' Err handlers touch the window, and a reply must not reach the protocol before the worker
        ' that asked for it is in place: both are raised on the thread that made this object.
        Private syncCreator As SynchronizationContext = SynchronizationContext.Current

        ' Guarded by SyncLock Me: the frame that a Talk waits for, and the application-mode line.
        Private bTalking As Boolean
        Private iTalkTimeRest As Integer
        Private lstFrame As New List(Of Byte)
        Private strLine As String = ""

        '''全シリアルポートの一覧 ("COMn", clsComEntry)
        Public Function listAllComPorts() As Hashtable
            Dim lstPorts As New Hashtable
            For Each strPort As String In SerialPort.GetPortNames()
                ' Mono names device paths (/dev/ttyUSB5): the trailing number gives COMn.
                Dim m As Match = Regex.Match(strPort, "\d+$")
                If (m.Success) Then
                    Dim objent As New clsComEntry
                    objent.strName = "COM" & CInt(m.Value).ToString()
                    objent.strPath = strPort
                    lstPorts(objent.strName) = objent
                End If
            Next

            ' Ports of an FTDI chip get its serial number and description.
            Dim objFtdi As New FTDI
            Dim iDevs As UInteger
            objFtdi.GetNumberOfDevices(iDevs)
            Dim aDevs(iDevs - 1) As FTDI.FT_DEVICE_INFO_NODE
            objFtdi.GetDeviceList(aDevs)
            For Each objDev As FTDI.FT_DEVICE_INFO_NODE In aDevs
                Dim strCom As String = Nothing
                If (objFtdi.OpenBySerialNumber(objDev.SerialNumber) = FTDI.FT_STATUS.FT_OK) Then
                    objFtdi.GetCOMPort(strCom)
                    objFtdi.Close()
                End If
                If (Not IsNothing(strCom) AndAlso lstPorts.ContainsKey(strCom)) Then
                    Dim objent As clsComEntry = lstPorts(strCom)
                    objent.strFtdiSerial = objDev.SerialNumber
                    objent.strFtdiDesc = objDev.Description
                    objent.bIsFtdiCtl = objDev.Description.Contains("RenmeRioStick")
                End If
            Next
            Return lstPorts
        End Function

        '''一覧のCOMポート番号 (昇順)
        Public Function getComNumList(ByVal lstPorts As Hashtable) As List(Of Integer)
            Dim lstNum As New List(Of Integer)
            For Each strName As String In lstPorts.Keys
                lstNum.Add(CInt(Mid(strName, 4)))
            Next
            lstNum.Sort()
            Return lstNum
        End Function

        '''entry.iBaud, 8N1 で開く。開けなければ例外
        Public Sub doConnect(ByVal objent As clsComEntry)
            Dim objPort As New SerialPort(objent.strPath, objent.iBaud, Parity.None, 8, StopBits.One)
            ' Mono raises no DataReceived: a thread of our own reads, waking this often to stop.
            objPort.ReadTimeout = 20
            objPort.Open()
            SyncLock Me
                bTalking = False
                strLine = ""
            End SyncLock
            objSerial = objPort
            thrRead = New Thread(Sub() readLoop(objPort))
            thrRead.IsBackground = True
            thrRead.Start()
        End Sub

        Public Sub doDisConnect()
            Dim objPort As SerialPort = objSerial
            If (IsNothing(objPort)) Then
                Return
            End If
            objSerial = Nothing
            ' The reader stops within its read timeout, unless it waits on the caller's window.
            thrRead.Join(500)
            objPort.Close()
        End Sub

        Public ReadOnly Property isOpened As Boolean
            Get
                Return (Not IsNothing(objSerial)) AndAlso objSerial.IsOpen
            End Get
        End Property

        Public Sub doChangeBaudRate(ByVal iBaud As Integer)
            objSerial.BaudRate = iBaud
        End Sub

        Public Sub sendBytes(ByVal aBytes() As Byte)
            objSerial.Write(aBytes, 0, aBytes.Length)
        End Sub

        '''プログラムモードの1フレームを送る: 長さ(後続のバイト数), 種別, データ, チェックサム(XOR)
        ''' The reply is raised as Receive; its type is checked by the protocol worker.
        Public Sub Talk(ByVal byCmd As Byte, ByVal byReply As Byte, ByVal aData() As Byte, ByVal iLen As Integer, ByVal iTimeout As Integer) Implements IComPort.Talk
            Dim aFrame(iLen + 2) As Byte
            aFrame(0) = iLen + 2
            aFrame(1) = byCmd
            If (iLen > 0) Then
                Array.Copy(aData, 0, aFrame, 2, iLen)
            End If
            For i As Integer = 0 To iLen + 1
                aFrame(iLen + 2) = aFrame(iLen + 2) Xor aFrame(i)
            Next

            SyncLock Me
                lstFrame.Clear()
                iTalkTimeRest = iTimeout
                bTalking = True
            End SyncLock
            sendBytes(aFrame)
        End Sub

        '''Talk の応答待ち時間を数える (iTick: 前回からの ms)
        Public Sub handleTick(ByVal iTick As Integer) Implements IComPort.handleTick
            SyncLock Me
                If (Not bTalking) Then
                    Return
                End If
                iTalkTimeRest -= iTick
                If (iTalkTimeRest > 0) Then
                    Return
                End If
                bTalking = False
            End SyncLock
            RaiseEvent Err(Me, "応答がありません(タイムアウト)")
        End Sub

        '''FTDI の CBUS ビットバンで PGM を(bProgram のとき)保持し、RESET を入れて離す
        Public Function resetLiteR(ByVal objent As clsComEntry, ByVal bProgram As Boolean) As Boolean
            Dim objFtdi As New FTDI
            If (objFtdi.OpenBySerialNumber(objent.strFtdiSerial) <> FTDI.FT_STATUS.FT_OK) Then
                Return False
            End If
            ' High nibble: the pins driven as outputs; low nibble: their levels. A driven 0 holds
            ' the line, a pin left as input releases it.
            Dim byHeld As Byte = CBUS_RESET Or If(bProgram, CBUS_PGM, 0)
            objFtdi.SetBitMode(byHeld << 4, FT_BITMODE_CBUS_BITBANG)
            Thread.Sleep(50)
            objFtdi.SetBitMode((byHeld And Not CBUS_RESET) << 4, FT_BITMODE_CBUS_BITBANG)
            Thread.Sleep(50)
            objFtdi.SetBitMode(0, FT_BITMODE_CBUS_BITBANG)
            objFtdi.Close()
            Return True
        End Function

        Private Sub readLoop(ByVal objPort As SerialPort)
            Dim aBuf(1023) As Byte
            Try
                Do While (objPort Is objSerial)
                    Dim iRd As Integer
                    Try
                        iRd = objPort.Read(aBuf, 0, aBuf.Length)
                    Catch ex As TimeoutException
                        Continue Do
                    End Try
                    ' A hung-up port reads nothing at once instead of timing out.
                    If (iRd = 0) Then
                        Throw New IO.IOException("COMポートが切断されました")
                    End If
                    For i As Integer = 0 To iRd - 1
                        handleByte(objPort, aBuf(i))
                    Next
                Loop
            Catch ex As Exception
                raiseOnCreator(objPort, Sub() RaiseEvent Err(Me, ex.Message))
            End Try
        End Sub

        '''受信した1バイト: Talk の応答待ちならフレーム、それ以外はアプリケーションモードの行
        Private Sub handleByte(ByVal objPort As SerialPort, ByVal by As Byte)
            Dim aReply() As Byte = Nothing
            Dim iLen As Integer
            Dim objLine As IWellabexDataPresentation = Nothing
            Dim strErr As String = Nothing
            SyncLock Me
                If (bTalking) Then
                    lstFrame.Add(by)
                    If (lstFrame.Count <= lstFrame(0)) Then
                        Return
                    End If
                    bTalking = False
                    Dim byXor As Byte = 0
                    For i As Integer = 0 To lstFrame.Count - 2
                        byXor = byXor Xor lstFrame(i)
                    Next
                    If (byXor = by) Then
                        ' From the type byte on, without the checksum. The buffer is longer than
                        ' that: some workers read past a short reply.
                        iLen = lstFrame.Count - 2
                        ReDim aReply(255)
                        lstFrame.CopyTo(1, aReply, 0, iLen)
                    Else
                        strErr = "チェックサムが一致しません"
                    End If
                ElseIf (by = 10) Then
                    objLine = New clsDataPresentationAscii(strLine.TrimEnd(vbCr))
                    strLine = ""
                Else
                    strLine = strLine & ChrW(by)
                End If
            End SyncLock

            If (Not IsNothing(aReply)) Then
                raiseOnCreator(objPort, Sub() RaiseEvent Receive(Me, aReply, iLen))
            ElseIf (Not IsNothing(objLine)) Then
                RaiseEvent DataComplete(Me, objLine)
            ElseIf (Not IsNothing(strErr)) Then
                raiseOnCreator(objPort, Sub() RaiseEvent Err(Me, strErr))
            End If
        End Sub

        '''What a port found is dropped once that port has been closed.
        Private Sub raiseOnCreator(ByVal objPort As SerialPort, ByVal raise As Action)
            Dim raiseIfOpen As Action = Sub()
                                            If (objPort Is objSerial) Then raise()
                                        End Sub
            If (IsNothing(syncCreator)) Then
                raiseIfOpen()
            Else
                syncCreator.Post(Sub() raiseIfOpen(), Nothing)
            End If
        End Sub
    End Class
End Module
