''' <summary>
''' Holds the program's network and list settings as validated properties over private fields that
''' carry built-in defaults. Each setter silently ignores an out-of-range value and keeps the
''' previous one, so a caller cannot tell whether an assignment took effect. Ports accept only 1 to
''' 65534, while the timeout, delay, packet-size and retry values accept zero or more. The
''' column-size array starts with five entries of -1, filled in by the constructor.
''' </summary>
Public Class ApplicationConfiguration

    Public Property PCPort() As Integer
        Get
            PCPort = intLocalPort
        End Get
        Set(ByVal Value As Integer)
            ' And does not short-circuit, so both tests always run; for example, 65535 fails the
            ' second test and the port keeps its old value, initially 0.
            If Value > 0 And Value < 65535 Then
                intLocalPort = Value
            End If
        End Set
    End Property
    Public Property DevicePort() As Integer
        Get
            DevicePort = intDevicePort
        End Get
        Set(ByVal Value As Integer)
            If Value > 0 And Value < 65535 Then
                intDevicePort = Value
            End If
        End Set
    End Property
    Public Property DeviceListColumnsSize() As Integer()
        Get
            ' The array is handed out and stored by reference, so changing an element through a
            ' caller's array changes this configuration; the setter makes no length or Nothing
            ' check.
            DeviceListColumnsSize = intDeviceListColumsSize
        End Get
        Set(ByVal value() As Integer)
            intDeviceListColumsSize = value
        End Set
    End Property
    Public Property DiscoveryTimeout() As Integer
        Get
            DiscoveryTimeout = intDiscoveryTimeout
        End Get
        Set(ByVal Value As Integer)
            If Value >= 0 Then
                intDiscoveryTimeout = Value
            End If
        End Set
    End Property
    Public Property SendLinkerTimeout() As Integer
        Get
            SendLinkerTimeout = intSendLinkerTimeout
        End Get
        Set(ByVal Value As Integer)
            If Value >= 0 Then
                intSendLinkerTimeout = Value
            End If
        End Set
    End Property
    Public Property ChannelTimeout() As Integer
        Get
            ChannelTimeout = intChannelTimeout
        End Get
        Set(ByVal Value As Integer)
            If Value >= 0 Then
                intChannelTimeout = Value
            End If
        End Set
    End Property
    Public Property DelayBetweenPackets() As Integer
        Get
            DelayBetweenPackets = intDelayBetweenPacket
        End Get
        Set(ByVal Value As Integer)
            If Value >= 0 Then
                intDelayBetweenPacket = Value
            End If
        End Set
    End Property
    Public Property MTUPacketSize() As Integer
        Get
            MTUPacketSize = intMTUPacketSize
        End Get
        Set(ByVal Value As Integer)
            If Value >= 0 Then
                intMTUPacketSize = Value
            End If
        End Set
    End Property
    Public Property BlockWriteRetryes() As Integer
        Get
            BlockWriteRetryes = intBlockWriteRetryes
        End Get
        Set(ByVal Value As Integer)
            If Value >= 0 Then
                intBlockWriteRetryes = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Zero is the default but can never be assigned back through PCPort, whose setter rejects
    ''' values below 1.
    ''' </summary>
    Private intLocalPort As Integer = 0
    Private intDevicePort As Integer = 1003
    Private intDiscoveryTimeout As Integer = 500
    Private intSendLinkerTimeout As Integer = 15000
    Private intChannelTimeout As Integer = 1000
    Private intDelayBetweenPacket As Integer = 1500
    Private intMTUPacketSize As Integer = 548
    Private intBlockWriteRetryes As Integer = 5
    ''' <summary>
    ''' The declared bound of 4 gives five elements, indexes 0 to 4.
    ''' </summary>
    Private intDeviceListColumsSize(4) As Integer
    Public Sub New()
        Dim cont As Integer
        For cont = LBound(intDeviceListColumsSize) To UBound(intDeviceListColumsSize)
            intDeviceListColumsSize(cont) = -1
        Next
    End Sub
End Class
