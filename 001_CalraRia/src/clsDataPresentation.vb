'''アプリケーションモードの電文（表現形式を問わない）
Public Interface IWellabexDataPresentation
    ''' <summary>
    ''' Nothing where the message could not be read.
    ''' </summary>
    ReadOnly Property objFormat As clsDataFormatSimple
    ReadOnly Property timeGot As DateTime
    Function toByteArray() As Byte()
End Interface

'''ASCII形式の電文 ":" + バイト列の16進 + チェックサム + CRLF
Public Class clsDataPresentationAscii
    Implements IWellabexDataPresentation

    Private _objFormat As clsDataFormatSimple
    Private _timeGot As DateTime
    Private strLine As String

    '''送信用：書式から電文を作る
    Public Sub New(ByVal objFmt As clsDataFormatSimple)
        _objFormat = objFmt
        _timeGot = DateTime.Now

        ' The checksum is the two's complement of the byte sum, so all bytes and it sum to 0.
        Dim aBytes() As Byte = objFmt.toByteArray()
        Dim iSum As Integer = 0
        strLine = ":"
        For Each by As Byte In aBytes
            strLine = strLine & by.ToString("X2")
            iSum += by
        Next
        strLine = strLine & ((256 - (iSum Mod 256)) Mod 256).ToString("X2")
    End Sub

    '''受信用：受け取った1行を解釈する
    Public Sub New(ByVal strRecv As String)
        strLine = strRecv
        _timeGot = DateTime.Now

        ' A line that is not ":" and whole hex bytes, whose bytes do not sum to 0, or that is too short
        ' for its command, has no format.
        Try
            Dim aBytes((strRecv.Length - 1) \ 2 - 1) As Byte
            Dim iSum As Integer = 0
            For i As Integer = 0 To aBytes.Length - 1
                aBytes(i) = Convert.ToByte(Mid(strRecv, 2 + i * 2, 2), 16)
                iSum += aBytes(i)
            Next
            If (Mid(strRecv, 1, 1) = ":" And (strRecv.Length Mod 2) = 1 And (iSum Mod 256) = 0) Then
                ReDim Preserve aBytes(aBytes.Length - 2)
                _objFormat = New clsDataFormatSimple(aBytes)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public ReadOnly Property objFormat As clsDataFormatSimple Implements IWellabexDataPresentation.objFormat
        Get
            Return _objFormat
        End Get
    End Property

    Public ReadOnly Property timeGot As DateTime Implements IWellabexDataPresentation.timeGot
        Get
            Return _timeGot
        End Get
    End Property

    Public Function toByteArray() As Byte() Implements IWellabexDataPresentation.toByteArray
        Return System.Text.Encoding.ASCII.GetBytes(strLine & vbCrLf)
    End Function

    '''一覧(lstIncomingData)に出す文字列
    Public Overrides Function ToString() As String
        Return strLine
    End Function
End Class

'''簡易書式：宛先ID, コマンド, ペイロード
Public Class clsDataFormatSimple
    Public byFormatType As Byte = 1
    Public byDstAddr As Byte
    Public byCmd As Byte
    Public objPayload As Object

    Public Sub New(ByVal byId As Byte, ByVal objPay As clsDataPayloadIO_0x80)
        byDstAddr = byId
        byCmd = &H80
        objPayload = objPay
    End Sub

    '''受信したバイト列(チェックサムを除く)から。ペイロードを解釈するのは 0x81 だけ
    Public Sub New(ByVal aBytes() As Byte)
        byDstAddr = aBytes(0)
        byCmd = aBytes(1)
        If (byCmd = &H81) Then
            objPayload = New clsDataPayloadIO_0x81(aBytes)
        End If
    End Sub

    Public Function toByteArray() As Byte()
        Dim lstBytes As New List(Of Byte)
        lstBytes.Add(byDstAddr)
        lstBytes.Add(byCmd)
        lstBytes.AddRange(objPayload.toByteArray())
        Return lstBytes.ToArray()
    End Function
End Class

'''0x80 子機の出力設定：書式(0x01), DO状態, DOマスク, PWM1-PWM4(上位バイトから)
Public Class clsDataPayloadIO_0x80
    Private byDoState As Byte
    Private byDoMask As Byte
    Private arrPwm() As UInt16

    Public Sub New(ByVal iDoState As Integer, ByVal iDoMask As Integer, ByVal arrPwmDuty() As UInt16)
        byDoState = iDoState
        byDoMask = iDoMask
        arrPwm = arrPwmDuty
    End Sub

    Public Function toByteArray() As Byte()
        Dim lstBytes As New List(Of Byte)
        lstBytes.Add(&H1)
        lstBytes.Add(byDoState)
        lstBytes.Add(byDoMask)
        For Each iPwm As UInt16 In arrPwm
            lstBytes.Add(iPwm >> 8)
            lstBytes.Add(iPwm And &HFF)
        Next
        Return lstBytes.ToArray()
    End Function
End Class

'''0x81 子機からの報告
Public Class clsDataPayloadIO_0x81
    Public iAddrSender As UInt32
    Public byLQI As Byte
    Public iVolt As Integer
    Public iBtnMask As Integer
    Public iBtnUsedMask As Integer
    Private arrAD(3) As Integer

    '''aBytes: ID, 0x81, パケットID, 版, LQI, 送信元(4), 宛先, タイムスタンプ(2), 中継数, 電圧(2), 未使用, DI状態, DI使用, AD1-AD4, AD下位ビット
    Public Sub New(ByVal aBytes() As Byte)
        byLQI = aBytes(4)
        iAddrSender = (CUInt(aBytes(5)) << 24) Or (CUInt(aBytes(6)) << 16) Or (CUInt(aBytes(7)) << 8) Or aBytes(8)
        iVolt = aBytes(13) * 256 + aBytes(14)
        iBtnMask = aBytes(16)
        iBtnUsedMask = aBytes(17)
        ' A channel's mV is (ADn * 4 + its two low bits) * 4. 0xFF marks an unused channel.
        For i As Integer = 0 To 3
            If (aBytes(18 + i) = &HFF) Then
                arrAD(i) = &HFFFF
            Else
                arrAD(i) = (aBytes(18 + i) * 4 + ((aBytes(22) >> (i * 2)) And &H3)) * 4
            End If
        Next
    End Sub

    '''AD1-AD4 [mV]。未使用は &HFFFF
    Default Public ReadOnly Property AD(ByVal idx As Integer) As Integer
        Get
            Return arrAD(idx)
        End Get
    End Property
End Class
