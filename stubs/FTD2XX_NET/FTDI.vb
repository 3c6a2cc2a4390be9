' Stand-in for FTDI's managed D2XX wrapper (FTD2XX_NET.dll), with only the members that modComPort
' calls. Its FTDI chips are the device stand-ins (stubs/renmerio_stick.py) running on this machine:
' each one that plays a stick registers as DIR_DEVICES/<FTDI serial>.dev (line 1 its description,
' line 2 its COM port), and each CBUS write is handed on to it as one line "<mode> <mask>" appended
' to DIR_DEVICES/<FTDI serial>.cbus, which it reads.
Public Class FTDI
    Private Const DIR_DEVICES As String = "/tmp/renmerio-ftdi"

    Public Enum FT_STATUS
        FT_OK = 0
        FT_DEVICE_NOT_FOUND = 2
        FT_DEVICE_NOT_OPENED = 3
    End Enum

    Public Class FT_DEVICE_INFO_NODE
        Public SerialNumber As String
        Public Description As String
    End Class

    Private strSerialOpened As String

    Private Shared Function listDeviceFiles() As String()
        If Not Directory.Exists(DIR_DEVICES) Then Return New String() {}
        Return Directory.GetFiles(DIR_DEVICES, "*.dev")
    End Function

    Private Shared Function getDeviceFile(ByVal strSerial As String) As String
        Return Path.Combine(DIR_DEVICES, strSerial & ".dev")
    End Function

    Public Function GetNumberOfDevices(ByRef iDevCount As UInteger) As FT_STATUS
        iDevCount = listDeviceFiles().Length
        Return FT_STATUS.FT_OK
    End Function

    Public Function GetDeviceList(ByVal aDevices() As FT_DEVICE_INFO_NODE) As FT_STATUS
        Dim aFiles() As String = listDeviceFiles()
        For i As Integer = 0 To Math.Min(aFiles.Length, aDevices.Length) - 1
            aDevices(i) = New FT_DEVICE_INFO_NODE()
            aDevices(i).SerialNumber = Path.GetFileNameWithoutExtension(aFiles(i))
            aDevices(i).Description = File.ReadAllLines(aFiles(i))(0)
        Next
        Return FT_STATUS.FT_OK
    End Function

    Public Function OpenBySerialNumber(ByVal strSerial As String) As FT_STATUS
        If Not File.Exists(getDeviceFile(strSerial)) Then Return FT_STATUS.FT_DEVICE_NOT_FOUND
        strSerialOpened = strSerial
        Return FT_STATUS.FT_OK
    End Function

    Public Function GetCOMPort(ByRef strComPort As String) As FT_STATUS
        If IsNothing(strSerialOpened) Then Return FT_STATUS.FT_DEVICE_NOT_OPENED
        strComPort = File.ReadAllLines(getDeviceFile(strSerialOpened))(1)
        Return FT_STATUS.FT_OK
    End Function

    Public Function SetBitMode(ByVal byMask As Byte, ByVal byBitMode As Byte) As FT_STATUS
        If IsNothing(strSerialOpened) Then Return FT_STATUS.FT_DEVICE_NOT_OPENED
        File.AppendAllText(Path.Combine(DIR_DEVICES, strSerialOpened & ".cbus"), byBitMode & " " & byMask & vbLf)
        Return FT_STATUS.FT_OK
    End Function

    Public Function Close() As FT_STATUS
        strSerialOpened = Nothing
        Return FT_STATUS.FT_OK
    End Function
End Class
