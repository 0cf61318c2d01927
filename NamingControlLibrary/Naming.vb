Option Explicit On
Option Infer Off

Imports NamingControlLibrary.ITF_Definitions
Imports System.Runtime.InteropServices

''' <summary>
''' Wraps a native device-naming library in a designer-built control that finds devices on the
''' network over one shared channel handle and runs commands on them: file transfer, flash format
''' and defrag, TSK writing, clock access, error-log reading and linker broadcasts. OpenChannel
''' stores the handle in lngNHandle and every command passes it. Discovery closes and reopens that
''' channel, sizes the DeviceInfo array and rebuilds both device containers, which UpdateDeviceInfo
''' and GetInfo then index by device position. Long commands start an asynchronous native operation
''' and poll its status structure, while ReadDeviceStatus and WaitDeviceStatus gate commands on the
''' device's ready or busy state. Results come back as Boolean returns, in the shared Status field
''' and through events raised around each operation. Device information arrives as a tagged Integer
''' buffer that the Extract helpers search by parameter code.
''' </summary>
Public Class Naming

#Region " Constants and Enumerations "

    ' -------------------------------------
    ' Enumerations
    ' -------------------------------------

    Public Enum Enum_ITF_ETHERNET_NAMING_CHANNEL_CODE_PARAMETER As Integer
        ''' <summary>
        ''' Channel parameter codes sent to itf_ethNamingSetParameter and itf_ethNamingGetParameter.
        ''' OpenChannel sets seven of them, every one except the two per-packet timeouts, and always
        ''' passes a 4-byte Integer value.
        ''' </summary>
        ITF_ETHERNET_NAMING_CHANNEL_CODE_TIMEOUT_RX = 1
        ITF_ETHERNET_NAMING_CHANNEL_CODE_TIMEOUT_TX = 2
        ITF_ETHERNET_NAMING_CHANNEL_CODE_BUFFER_SIZE_RX = 3
        ITF_ETHERNET_NAMING_CHANNEL_CODE_BUFFER_SIZE_TX = 4
        ITF_ETHERNET_NAMING_CHANNEL_CODE_DELAY_BETWEEN_PACKETS = 5
        ITF_ETHERNET_NAMING_CHANNEL_CODE_BROADCAST = 6
        ITF_ETHERNET_NAMING_CHANNEL_CODE_TIMEOUT_RX_PACKET = 7
        ITF_ETHERNET_NAMING_CHANNEL_CODE_TIMEOUT_TX_PACKET = 8
        ITF_ETHERNET_NAMING_CHANNEL_CODE_RETRIES = 9
    End Enum

    ''' <summary>
    ''' Device states reported in Type_ITF_ethNamingStatus.Status. ReadDeviceStatus folds them into
    ''' one go or no-go answer, and WaitDeviceStatus keeps polling for as long as the value is BUSY.
    ''' </summary>
    Public Enum Enum_ITF_ETHERNET_NAMING_DEVICE_STATUS As Integer
        ITF_ETHERNET_NAMING_DEVICE_READY = 0    ' the device is ready to receive commands
        ITF_ETHERNET_NAMING_DEVICE_BUSY = 1     ' the device is busy, send another command
        ITF_ETHERNET_NAMING_TSK_WRITTEN = 2     ' the device is waiting for automatic restart
        ITF_ETHERNET_NAMING_DEVICE_ERROR = 3    ' an error occoured
    End Enum


    ''' <summary>
    ''' Tags that label the entries in the buffer returned by itf_ethNamingGetInfo. The Extract
    ''' helpers search the buffer for a tag and then check that the word found equals it, so
    ''' changing a number here changes which entry is read. SERIAL_NUMBER is 0; the other tags start
    ''' at 10000.
    ''' </summary>
    Public Enum Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE As Integer
        ITF_ETH_NAMING_SERIAL_NUMBER = 0
        ITF_ETH_NAMING_MAC_ADDRESS = 10000
        ITF_ETH_NAMING_IP_ADDRESS = 10001
        ITF_ETH_NAMING_NETMASK = 10002
        ITF_ETH_NAMING_GATEWAY = 10003
        ITF_ETH_NAMING_DNS = 10004
        ITF_ETH_NAMING_WINS = 10005
        ITF_ETH_NAMING_DHCP = 10006
        ITF_ETH_NAMING_DHCP_LEASE_EXPIRED = 10007
        ITF_ETH_NAMING_NETBIOSNAME = 10008
        ITF_ETH_NAMING_TIMESERVER = 10009
        ITF_ETH_NAMING_DEVICE_INFORMATIONS = 10010
        ITF_ETH_NAMING_WIFI_RADIO_SNR = 10011
        ITF_ETH_NAMING_WIFI_STATUS = 10012
        ITF_ETH_NAMING_BOARD_CODE = 10013
        ITF_ETH_NAMING_BOARD_REVISION = 10014
        ITF_ETH_NAMING_FFS_TOTAL_SIZE = 10015
        ITF_ETH_NAMING_FFS_USED_SIZE = 10016
        ITF_ETH_NAMING_FFS_FREE_SIZE = 10017
        ITF_ETH_NAMING_FFS_DEAD_SIZE = 10018
        ITF_ETH_NAMING_TEMPERATURE = 10019
        ITF_ETH_NAMING_FPGA_VERSION = 10020
        ITF_ETH_NAMING_CPU_TIME = 10021
        ITF_ETH_NAMING_MEMORY_TOTAL_SIZE = 10022
        ITF_ETH_NAMING_MEMORY_USED_SIZE = 10023
        ITF_ETH_NAMING_MEMORY_FREE_SIZE = 10024
        ITF_ETH_NAMING_DATE = 10025
        ITF_ETH_NAMING_TIME = 10026
        ITF_ETH_NAMING_HD_FREE_SIZE = 10027
        ITF_ETH_NAMING_HD_TOTAL_SIZE = 10028
        ITF_ETH_NAMING_HD_USED_SIZE = 10029
        ITF_ETH_NAMING_HD_TOTAL_CLUSTERS = 10030
        ITF_ETH_NAMING_HD_BYTES_PER_SECTOR = 10031
        ITF_ETH_NAMING_HD_SECTORS_PER_CLUSTER = 10032
        ITF_ETH_NAMING_BOOT_VERSION = 10033
        ITF_ETH_NAMING_DEVICE_SERIAL_NUMBER = 10034
        ITF_ETH_NAMING_DEVICE_TYPE = 10035
        ITF_ETH_NAMING_FPGA_FRONT_END_VERSION = 10036
        ITF_ETH_NAMING_FPGA_FRONT_END_SW_VERSION = 10037
        ITF_ETH_NAMING_FPGA_RAM_SIZE = 10038
        ITF_ETH_NAMING_FPGA_SW_VERSION = 10039
        ITF_ETH_NAMING_FPGA_SUB_VERSION = 10040
        ITF_ETH_NAMING_CAMERA_0_FPGA_VERSION = 10041
        ITF_ETH_NAMING_CAMERA_1_FPGA_VERSION = 10042
        ITF_ETH_NAMING_CAMERA_2_FPGA_VERSION = 10043
        ITF_ETH_NAMING_CAMERA_3_FPGA_VERSION = 10044
        ITF_ETH_NAMING_CAMERA_0_FPGA_SW_VERSION = 10045
        ITF_ETH_NAMING_CAMERA_1_FPGA_SW_VERSION = 10046
        ITF_ETH_NAMING_CAMERA_2_FPGA_SW_VERSION = 10047
        ITF_ETH_NAMING_CAMERA_3_FPGA_SW_VERSION = 10048
    End Enum

    ''' <summary>
    ''' Write mode reported by the device in TSKWriteMode. TSK_Write sends the file with
    ''' itf_ethNamingAsynchWriteTsk for the two ALL modes and with the packet writer for BLOCK,
    ''' passing the mode number as the packet writer's last argument.
    ''' </summary>
    Public Enum Enum_ITF_ETHERNET_NAMING_TSK_WRITE_MODE As Integer
        ITF_ETHERNET_NAMING_TSK_WRITE_BLOCK = 0         ' send the file by single packets 
        ITF_ETHERNET_NAMING_TSK_WRITE_ALL_ASYNC = 1     ' send the whole file (sync - async) - directly written in flash
        ITF_ETHERNET_NAMING_TSK_WRITE_ALL_SYNC = 2      ' send the whole file (sync - sync) - directly written in flash
    End Enum

#End Region

#Region "Module-scope Variables"
    ' -------------------------------------
    ' Constants and Variables
    ' -------------------------------------

    Private Const MAX_IP As Short = 99  ' = MAX_IP_DEFINE

    ' Timouts
    Private Const K_NAMING_DEFAULT_TIMEOUT As Short = 2000

    ' Command related information:
    Private lngNHandle As Integer

    ''' <summary>
    ''' Set by the last itf_ethNamingSearch or itf_ethNamingSearchAll call. Every Infor array is
    ''' sized from it as lngNMaxSize / 4 Integers, so UpdateDeviceInfo and GetInfo depend on a
    ''' Discovery having run first.
    ''' </summary>
    Private lngNMaxSize As Integer  ' Memory allocation buffer size for get INFO commands

    ' Device list:
    Private colNDevices As Microsoft.VisualBasic.Collection              ' Stores the Device objects
    ''' <summary>
    ''' Holds the same devices as colNDevices under identical keys: the MAC string, or MAC@serial
    ''' for a repeated MAC. Discovery replaces the two objects as a pair rather than editing them,
    ''' which keeps them consistent.
    ''' </summary>
    Private colNDeviceCompatible As System.Collections.Hashtable         ' Stores the Device objects by MAC address key

    ''' <summary>
    ''' Result of the most recent native call, shared by nearly every method and overwritten by each
    ''' one, so it must be read right after the call of interest. Inside Outputs_Set a parameter
    ''' with the same name hides it.
    ''' </summary>
    Private Status As Enum_ITF_ERROR_CODE   ' Module Status - ITF_OK if nominal    
    ''' <summary>
    ''' Indexed by each device's search position. Discovery resizes it to numOfDevices entries, and
    ''' UpdateDeviceInfo and GetInfo read and write the slot at Device.Index, so an index from an
    ''' earlier, larger discovery falls outside it.
    ''' </summary>
    Private DeviceInfo() As Type_DeviceInfo ' used to store device info

#End Region

#Region "Events"
    ''' <summary>
    ''' Codes used: 1000 for a device whose naming index is -1, 2000 when the search reported no
    ''' buffer size, 5000 when no channel is open, 8000 when the linker command fails. Discovery
    ''' instead passes the native status and its message text. The arguments are ByRef, but the
    ''' raising code passes literals and never reads them back.
    ''' </summary>
    Public Event ErrorEvent(ByVal Source As Naming, ByRef [Function] As String, ByRef Code As Integer, ByRef Description As String)
    ''' <summary>
    ''' Raised after the containers have been replaced, on the success path, the search-failure path
    ''' and the exception path. On the exception path it receives whatever local collection had been
    ''' built up to that point.
    ''' </summary>
    Public Event DiscoveryComplete(ByVal Source As Naming, ByRef Devices As Collection)
    ''' <summary>
    ''' Raised only after the channel has opened, so an open failure produces ErrorEvent without
    ''' this event.
    ''' </summary>
    Public Event DiscoveryBegin(ByVal Source As Naming)
    ''' <summary>
    ''' Raised only for devices with a naming index. The matching Complete event carries the same
    ''' Boolean that FFS_Defrag or FFS_Format returns.
    ''' </summary>
    Public Event DefragBegin(ByVal Source As Naming, ByRef TargetDevice As Ralvinex_Device)
    Public Event DefragComplete(ByVal Source As Naming, ByRef TargetDevice As Ralvinex_Device, ByRef Result As Boolean)
    Public Event FormatBegin(ByVal Source As Naming, ByRef TargetDevice As Ralvinex_Device)
    Public Event FormatComplete(ByVal Source As Naming, ByRef TargetDevice As Ralvinex_Device, ByRef Result As Boolean)
    ''' <summary>
    ''' Raised once the naming index has been checked and before the device state is read.
    ''' TSKSendComplete is raised on every exit, including the invalid-index path, where this event
    ''' never fires.
    ''' </summary>
    Public Event TSKSendBegin(ByVal Source As Naming, ByRef TargetDevice As Ralvinex_Device, ByRef File As String)
    Public Event TSKSendComplete(ByVal Source As Naming, ByRef TargetDevice As Ralvinex_Device, ByRef Result As Boolean)
    ''' <summary>
    ''' Progress is a percentage with Total always 100. During the flash phase of the ALL write
    ''' modes, Message carries the phase text.
    ''' </summary>
    Public Event TSKSendStatus(Source As Naming, TargetDevice As Ralvinex_Device, Progress As Integer, Total As Integer, Message As String)
    ''' <summary>
    ''' SendLinkerMultiStart and SendLinkerMultiEnd bracket the whole linker window, including the
    ''' device resets.
    ''' </summary>
    Public Event SendLinkerMultiStart(ByVal Source As Naming)
    Public Event SendLinkerMultiEnd(ByVal Source As Naming)

#End Region

#Region "Module Initialization and Destruction Routines "

    ''' <summary>
    ''' The defaults below are plain field values. None reaches the native layer until OpenChannel
    ''' copies them into the open parameters and channel settings.
    ''' </summary>
    Public Sub New()
        Me.Status = Enum_ITF_ERROR_CODE.ITF_OK

        ' Initialize default values (should be made device type dependant)
        strNLocalIp = "0.0.0.0"                                     ' Default, use all interfaces
        intConnectionType = Enum_ITF_ETHERNET_SOCKET_TYPE.ITF_ETH_UDP
        intPCPort = 0
        intDevicePort = 1003
        ' OpenChannel replaces this with the 2000 ms constant or with its explicit Timeout
        ' argument, so this starting value never reaches a channel by itself.
        intChannelTimeout = 2000
        intDelayBetweenPackets = 3000
        intRetries = 3
        lngBroadcast = 1
        intBufferSizeRX = 1310712
        intBufferSizeTX = 16384
        ' In milliseconds. SendLinker and SendLinkerMulti compare it against differences of
        ' Environment.TickCount on each loop pass.
        intSendLinkerTimeout = 10000

        InitializeComponent()

        ' Initialize module variables
        colNDevices = New Microsoft.VisualBasic.Collection()
        colNDeviceCompatible = New System.Collections.Hashtable()
        ' Setting MinimumSize and MaximumSize to the size chosen by InitializeComponent fixes the
        ' control at its designed size.
        Me.MinimumSize = Me.Size
        Me.MaximumSize = Me.Size
    End Sub

#End Region

#Region " Pointer Helpers "

    Friend Function VarPtr(ByVal e As Object) As IntPtr
        Dim gc As GCHandle
        gc = GCHandle.Alloc(e, GCHandleType.Pinned)
        VarPtr = gc.AddrOfPinnedObject()
        gc.Free()
    End Function
#End Region

#Region "Module Public API Functions"

    '!------------------------------------------------------------------------------
    ' NAME: Request_Image
    ' DESC: Used for ITFServer
    '       Reads the ITF file associated with a specific index. 
    ' Specifications: 
    '       This control must be used to read the String file with LSString devices or with
    '       a file with Vista devices
    '------------------------------------------------------------------------------           
    Public Function Request_Image(ByVal File As String, ByVal Device As Ralvinex_Device, ByRef Destination As String) As Boolean

        ' Any exception jumps to ErrorHandler, which closes the local handle and returns False.
        On Error GoTo ErrorHandler

        ' Starts at 3000 × 2560 = 7,680,000 bytes. Being Static, any size learned from an
        ' ITF_ERROR_DIMENSION reply is kept for later calls on the same instance, whether that
        ' size is larger or smaller.
        Static lngImageMax As Integer = 3000 * 2560

        '****************************
        ' ITF variables
        Dim lngHandle As Integer
        Dim FileRead As Integer
        Dim dataITF() As Byte
        Dim strValue As String
        Dim lngReserved As Integer
        Dim status2 As Enum_ITF_ERROR_CODE
        Dim readStatus As Enum_ITF_ERROR_CODE
        Dim strIP As String
        Dim lngInfo As Integer
        Dim lngInfoCount As Integer

        '**********************************
        Dim enc As System.Text.ASCIIEncoding

        lngHandle = 0
        lngReserved = 0
        strIP = Device.IP
        lngInfo = 0
        lngInfoCount = 0
        ' Opens a channel of its own to Device.IP through itf_OpenChannel, in a local handle
        ' rather than lngNHandle. This method therefore neither needs nor disturbs the shared
        ' naming channel, and it closes its handle on every exit.
        status2 = CType(itf_OpenChannel(strIP, lngHandle, lngReserved, lngInfo, lngInfoCount, -1), Enum_ITF_ERROR_CODE)

        '*********************************************************************************


        ' Check if a valid naming index has been provided:
        If Device.SYS_NamingIndex <> -1 Then
            ' Repeats only while the read answers ITF_ERROR_DIMENSION. Each retry reallocates
            ' using the size returned in FileRead: a first attempt at 7,680,000 bytes answered
            ' with 9,000,000 is retried at 9,000,000. ReDim to upper bound lngImageMax gives one
            ' byte more than the size passed to the read.
            Do
                '********************************************************************************
                ReDim dataITF(lngImageMax)

                ' Read a device image into an array: 
                readStatus = CType(itf_ethWethReadImage(lngHandle, Device.SYS_NamingIndex, dataITF, lngImageMax, FileRead), Enum_ITF_ERROR_CODE)

                ' If succesfully retrieved the ITF File, process it:
                If readStatus = Enum_ITF_ERROR_CODE.ITF_OK Then

                    ' Convert from byte to char
                    enc = New System.Text.ASCIIEncoding()
                    ' ASCIIEncoding turns bytes above 127 into "?" and decodes the whole array,
                    ' zero bytes included. Trim below strips spaces, not NUL characters.
                    strValue = enc.GetString(dataITF)

                    Destination = Trim(strValue)   ' Return the value directly within the variable

                    itf_ethNamingClose(lngHandle)
                    Return True
                ElseIf readStatus = Enum_ITF_ERROR_CODE.ITF_ERROR_DIMENSION Then
                    lngImageMax = FileRead
                Else
                    Exit Do
                End If
            Loop

        Else
            ' The error code and text match the ones used by the file methods. Control then falls
            ' through to close the handle opened above and return False.
            RaiseEvent ErrorEvent(Me, "File_Read", 1000, "Invalid naming id for this device")
        End If

        itf_ethNamingClose(lngHandle)
        Return False

ErrorHandler:
        Debug.Print("[" & Me.ToString & "]." & System.Reflection.MethodBase.GetCurrentMethod().Name & ": " & Err.Description)
        itf_ethNamingClose(lngHandle)
        Return False
    End Function

    '**********************************************************************************************************************

    ' Contains the naming module version
    Public ReadOnly Property Version() As String
        Get
            ' Joins all four parts of the executing assembly's version, e.g. 2.1.0.15.
            Dim v As System.Version = System.Reflection.Assembly.GetExecutingAssembly().GetName.Version
            Return v.Major & "." & v.Minor & "." & v.Build & "." & v.Revision
        End Get
    End Property

    ' Contains the currently discovered devices
    ReadOnly Property Devices() As Collection
        Get
            ' Returns the live collection object. Discovery assigns a new collection, so a
            ' reference taken before a later discovery still holds the old devices.
            Return Me.colNDevices
        End Get
    End Property

    ReadOnly Property DevicesHashtable() As System.Collections.Hashtable
        Get
            ' Same devices and keys as Devices, in a Hashtable for direct lookup by MAC or
            ' MAC@serial. It is replaced together with Devices.
            Return Me.colNDeviceCompatible
        End Get
    End Property

    ' Communication: PC IP to which bind the UDP channel (opened by the software - visible from itfcmd.exe)
    Public Property [LocalIP]() As String
        Get
            ' Discovery binds to this address when its IP argument is empty. After a successful
            ' search, Discovery overwrites it with the address it actually used.
            Return Me.strNLocalIp
        End Get
        Set(ByVal value As String)
            Me.strNLocalIp = value
        End Set
    End Property

    ' Communication: Connection protocol (TCP - UDP)
    Property [ConnectionType]() As Enum_ITF_ETHERNET_SOCKET_TYPE
        Get
            ' These setters only store values. OpenChannel copies the connection type, both ports
            ' and the channel settings when it opens, so a change applies at the next open;
            ' Discovery always reopens.
            Return Me.intConnectionType
        End Get
        Set(ByVal Value As Enum_ITF_ETHERNET_SOCKET_TYPE)
            Me.intConnectionType = Value
        End Set
    End Property

    ' Communication: PC Port to which bind the UDP channel
    Property [PCPort]() As Integer
        Get
            ' Sent as PortPC in the open parameters.
            Return Me.intPCPort
        End Get
        Set(ByVal Value As Integer)
            Me.intPCPort = Value
        End Set
    End Property

    ' Communication: Remote Device Port
    Property [DevicePort]() As Integer
        Get
            ' Sent as PortDevice in the open parameters.
            Return Me.intDevicePort
        End Get
        Set(ByVal Value As Integer)
            Me.intDevicePort = Value
        End Set
    End Property

    ' Communication: Timeout value for STD i/o operations
    Property [ChannelTimeout]() As Integer
        Get
            ' After OpenChannel this reports the timeout actually applied to RX and TX. Setting it
            ' has no effect on the next open, which replaces it with the Timeout argument or 2000
            ' ms.
            Return Me.intChannelTimeout
        End Get
        Set(ByVal Value As Integer)
            Me.intChannelTimeout = Value
        End Set
    End Property

    ' Communication: Timeout represents the delay between two packets
    Property [DelayBetweenPackets]() As Integer
        Get
            Return Me.intDelayBetweenPackets
        End Get
        Set(ByVal Value As Integer)
            Me.intDelayBetweenPackets = Value
        End Set
    End Property

    ' Communication: Retries value for STD i/o operations
    Property Retries() As Integer
        Get
            ' Sent as the RETRIES channel setting, the last one OpenChannel applies.
            Return Me.intRetries
        End Get
        Set(ByVal Value As Integer)
            Me.intRetries = Value
        End Set
    End Property

    ' Communication: Broadcast Mode (0=NO 1=YES)
    Property [Broadcast]() As Integer
        Get
            ' Sent as the BROADCAST channel setting at open. WaitDeviceStatus reads the channel's
            ' value back: with 1 it tolerates up to five timeouts while polling, and with any
            ' other value the first timeout ends the wait.
            Return Me.lngBroadcast
        End Get
        Set(ByVal value As Integer)
            Me.lngBroadcast = value
        End Set
    End Property

    ' Communication: Tx-Rx Buffer dimensions

    Property BufferSizeTX() As Integer
        Get
            Return Me.intBufferSizeTX
        End Get
        Set(ByVal Value As Integer)
            Me.intBufferSizeTX = Value
        End Set
    End Property

    ''' <summary>
    ''' Both buffer sizes are applied at open together with the other channel settings, each with a
    ''' value size of 4 bytes.
    ''' </summary>
    Property BufferSizeRX() As Integer
        Get
            Return Me.intBufferSizeRX

        End Get
        Set(ByVal Value As Integer)
            Me.intBufferSizeRX = Value

        End Set
    End Property
    ' Communication: Timeout for send linker command
    Property SendLinkerTimeout() As Integer
        Get
            ' Compared on every loop pass, so the linker window lasts this many milliseconds
            ' measured from the start of the loop.
            Return Me.intSendLinkerTimeout
        End Get
        Set(ByVal Value As Integer)
            Me.intSendLinkerTimeout = Value
        End Set
    End Property

#End Region

#Region "Module Private Implementation"

#Region "Module Variables"

    ' Communication: PC IP to which bind the UDP channel (opened by the software - visible from itfcmd.exe)
    Private strNLocalIp As String

    ' Communication: Connection protocol (TCP - UDP)
    Private intConnectionType As Enum_ITF_ETHERNET_SOCKET_TYPE

    ' Communication: PC Port to which bind the UDP channel
    Private intPCPort As Integer

    ' Communication: Remote Device Port
    Private intDevicePort As Integer

    ' Communication: Timeout value for STD i/o operations
    ' Used also as default for search devices to avoid NO device connected
    Private intChannelTimeout As Integer

    ' Communication: Delay between packets
    Private intDelayBetweenPackets As Integer

    ' Communication: Retries value for STD i/o operations
    Private intRetries As Integer

    ' Communication: Broadcast Mode  (0=NO 1=YES)
    Private lngBroadcast As Integer

    ' Communication: Buffer Tx-Rx dimensions
    Private intBufferSizeRX As Integer
    ''' <summary>
    ''' Sent as BUFFER_SIZE_TX in OpenChannel, after the RX size.
    ''' </summary>
    Private intBufferSizeTX As Integer

    ' Communication: Timeout for send linker command
    Private intSendLinkerTimeout As Integer

    ''' <summary>
    ''' Holds the entry count and room for MAX_IP + 1 = 100 rows. The VBFixedArray attribute does
    ''' not allocate the array, so Initialize must be called before rows are stored, as
    ''' GetLocalPCIPAddresses does.
    ''' </summary>
    Private Structure MIB_IPADDRTABLE
        Dim dEntrys As Integer
        <VBFixedArray(MAX_IP)> Dim mIPInfo() As IPINFO
        ''' <summary>
        ''' ReDim to upper bound MAX_IP gives indices 0 to 99.
        ''' </summary>
        Public Sub Initialize()
            ReDim Me.mIPInfo(MAX_IP)
        End Sub
    End Structure

#End Region

#Region "Command Structures"

    ''' <summary>
    ''' Passed ByRef to itf_ethNamingInitOpenParameter and itf_ethNamingOpen. Its declaration order
    ''' and field types define the memory those calls receive, so the fields must not be reordered
    ''' or retyped.
    ''' </summary>
    Private Structure Type_ITF_ethNamingOpenParameter
        Dim IPAddressPC As Type_ITF_AddressIP
        Dim PortPC As Integer
        Dim IPAddressDevice As Type_ITF_AddressIP
        Dim PortDevice As Integer
        Dim TypeConnection As Enum_ITF_ETHERNET_SOCKET_TYPE
    End Structure

    ''' <summary>
    ''' Same field order and types as the naming open parameters above.
    ''' </summary>
    Private Structure Type_ITF_ethOpenParameter
        Dim IPAddressPC As Type_ITF_AddressIP
        Dim PortPC As Integer
        Dim IPAddressDevice As Type_ITF_AddressIP
        Dim PortDevice As Integer
        Dim TypeConnection As Enum_ITF_ETHERNET_SOCKET_TYPE
    End Structure

    ''' <summary>
    ''' Filled by itf_ethNamingReadStatus. Status drives the ready and busy gating, and TSKWriteMode
    ''' decides how TSK_Write sends the file.
    ''' </summary>
    Public Structure Type_ITF_ethNamingStatus
        Dim TSKWriteMode As Enum_ITF_ETHERNET_NAMING_TSK_WRITE_MODE
        Dim Status As Enum_ITF_ETHERNET_NAMING_DEVICE_STATUS
    End Structure

#End Region

#Region "Procedures for calls from VB application"

    ''' <summary>
    ''' Opens the shared naming channel into lngNHandle and then applies seven settings in a fixed
    ''' order; any rejected setting closes the handle and returns False. Both address strings must
    ''' have four dotted decimal parts, each 0 to 255, because CByte throws otherwise and this
    ''' method has no handler. Discovery passes its SubNetMask argument as TargetDeviceIP. The
    ''' timeout is reset to 2000 ms on every call unless Timeout is given.
    ''' </summary>
    Public Function OpenChannel(Optional ByRef IP As String = "0.0.0.0", Optional ByRef TargetDeviceIP As String = "255.255.255.255", Optional ByRef Timeout As Integer = -1) As Boolean

        ' Initialize timeout (use default if not specified)
        intChannelTimeout = K_NAMING_DEFAULT_TIMEOUT
        If Timeout <> -1 Then
            intChannelTimeout = Timeout
        End If

        Dim stc As Type_ITF_ethNamingOpenParameter
        Dim Temp() As String    ' Temporary variable used for IP processing

        ' Initialize
        Status = itf_ethNamingInitOpenParameter(stc)
        If Status <> Enum_ITF_ERROR_CODE.ITF_OK Then
            DisplayITF_Status(Status)
            Return False
        End If

        ' Set PC IP address (default)
        Temp = Split(IP, ".")
        stc.IPAddressPC.Adr1 = CByte(Temp(0))
        stc.IPAddressPC.Adr2 = CByte(Temp(1))
        stc.IPAddressPC.Adr3 = CByte(Temp(2))
        stc.IPAddressPC.Adr4 = CByte(Temp(3))

        ' Set Device IP address
        Temp = Split(TargetDeviceIP, ".")
        stc.IPAddressDevice.Adr1 = CByte(Temp(0))
        stc.IPAddressDevice.Adr2 = CByte(Temp(1))
        stc.IPAddressDevice.Adr3 = CByte(Temp(2))
        stc.IPAddressDevice.Adr4 = CByte(Temp(3))
        stc.TypeConnection = intConnectionType
        stc.PortDevice = intDevicePort
        stc.PortPC = intPCPort

        ' Open channel
        Me.lngNHandle = itf_ethNamingOpen(stc)
        ' A zero handle means the open failed. lngNHandle then stays 0, so CloseChannel and
        ' Discovery treat the channel as closed.
        If Me.lngNHandle = 0 Then
            DisplayITF_Status(Enum_ITF_ERROR_CODE.ITF_ERROR)
            Return False
        End If

        ' Channel RX timeout - System Function
        Status = itf_ethNamingSetParameter(lngNHandle, Enum_ITF_ETHERNET_NAMING_CHANNEL_CODE_PARAMETER.ITF_ETHERNET_NAMING_CHANNEL_CODE_TIMEOUT_RX, intChannelTimeout, Len(intChannelTimeout))
        If Status <> Enum_ITF_ERROR_CODE.ITF_OK Then
            itf_ethNamingClose(Me.lngNHandle)
            Return False
        End If

        ' Channel TX timeout - System Function
        Status = itf_ethNamingSetParameter(lngNHandle, Enum_ITF_ETHERNET_NAMING_CHANNEL_CODE_PARAMETER.ITF_ETHERNET_NAMING_CHANNEL_CODE_TIMEOUT_TX, intChannelTimeout, Len(intChannelTimeout))
        If Status <> Enum_ITF_ERROR_CODE.ITF_OK Then
            itf_ethNamingClose(Me.lngNHandle)
            Return False
        End If

        ' DOPO AVERLA MESSA IN RETE
        Status = itf_ethNamingSetParameter(lngNHandle, Enum_ITF_ETHERNET_NAMING_CHANNEL_CODE_PARAMETER.ITF_ETHERNET_NAMING_CHANNEL_CODE_BROADCAST, lngBroadcast, Len(lngBroadcast))
        If Status <> Enum_ITF_ERROR_CODE.ITF_OK Then
            itf_ethNamingClose(Me.lngNHandle)
            Return False
        End If

        'SetParameter channel delay between packets
        Status = itf_ethNamingSetParameter(lngNHandle, Enum_ITF_ETHERNET_NAMING_CHANNEL_CODE_PARAMETER.ITF_ETHERNET_NAMING_CHANNEL_CODE_DELAY_BETWEEN_PACKETS, intDelayBetweenPackets, Len(intDelayBetweenPackets))
        If Status <> Enum_ITF_ERROR_CODE.ITF_OK Then
            DisplayITF_Status(Status)
            itf_ethNamingClose(Me.lngNHandle)
            Return False
        End If

        ' Set RX Buffer size (also not used but important to keep same value of [itfcmd.dll] because is not implemented to work with file)
        Status = itf_ethNamingSetParameter(lngNHandle, Enum_ITF_ETHERNET_NAMING_CHANNEL_CODE_PARAMETER.ITF_ETHERNET_NAMING_CHANNEL_CODE_BUFFER_SIZE_RX, intBufferSizeRX, Len(intBufferSizeRX))
        If Status <> Enum_ITF_ERROR_CODE.ITF_OK Then
            DisplayITF_Status(Status)
            itf_ethNamingClose(Me.lngNHandle)
            Return False
        End If

        ' Set TX Buffer size (not used but important to keep same value of [itfcmd.dll])
        Status = itf_ethNamingSetParameter(lngNHandle, Enum_ITF_ETHERNET_NAMING_CHANNEL_CODE_PARAMETER.ITF_ETHERNET_NAMING_CHANNEL_CODE_BUFFER_SIZE_TX, intBufferSizeTX, Len(intBufferSizeTX))
        If Status <> Enum_ITF_ERROR_CODE.ITF_OK Then
            itf_ethNamingClose(Me.lngNHandle)
            Return False
        End If

        ' Retries repeate a command setted time when no answer came from Device
        Status = itf_ethNamingSetParameter(lngNHandle, Enum_ITF_ETHERNET_NAMING_CHANNEL_CODE_PARAMETER.ITF_ETHERNET_NAMING_CHANNEL_CODE_RETRIES, intRetries, Len(intRetries))
        If Status <> Enum_ITF_ERROR_CODE.ITF_OK Then
            itf_ethNamingClose(Me.lngNHandle)
            Return False
        End If

        ' Reached only after all seven settings have been accepted.
        Return True
    End Function

    ''' <summary>
    ''' Returns False when no handle is held. Otherwise it closes the channel and zeroes lngNHandle
    ''' so later checks see it as closed.
    ''' </summary>
    Public Function CloseChannel() As Boolean
        ' Have to force close Naming channel refered handle
        If Me.lngNHandle <> 0 Then
            itf_ethNamingClose(Me.lngNHandle)       'Closes any communication channel. 
            Me.lngNHandle = 0
            Return True
        Else
            Return False
        End If
    End Function

    Public Function Discovery(Optional ByRef FilterOnDescription As String = "*", Optional ByRef Timeout As Integer = -1, Optional ByRef IP As String = "", Optional ByRef SubNetMask As String = "255.255.255.255", Optional ByVal MacAddressSpecialMode As Boolean = False) As Boolean
        On Error GoTo ErrorHandler

        Dim NewDevicesFound As Microsoft.VisualBasic.Collection = New Microsoft.VisualBasic.Collection()
        Dim NewDevicesCompatible As System.Collections.Hashtable
        Dim tmpDevice As Ralvinex_Device
        Dim intI As Integer

        ' Stays False when the search call fails, and also on the exception path.
        Dim uiOk As Boolean = False

        If Len(IP) = 0 Then
            IP = strNLocalIp
        End If

        ' Initialize IP to default if necessary
        If Len(IP) = 0 Then IP = "0.0.0.0"

        ' If channel already open, close it
        If lngNHandle <> 0 Then
            ' Closing first makes the reopen pick up the current bind address, target and channel
            ' settings, since OpenChannel reads all of them afresh.
            Call CloseChannel()
        End If

        ' If channel not open (preceeeding close operation didn't fine or was not opened)
        If lngNHandle = 0 Then
            If OpenChannel(IP, SubNetMask, Timeout) = False Then
                RaiseEvent ErrorEvent(Me, "Discovery", 1000, "Unable to open channel!")
                Return False
            End If
        End If

        RaiseEvent DiscoveryBegin(Me)

        ' New containers are built locally, so the public ones change only once, after the search.
        NewDevicesFound = New Collection()
        NewDevicesCompatible = New Hashtable()

        ' Initialize filter if not specified
        If Len(FilterOnDescription) = 0 Then FilterOnDescription = "*"

        ' Make filter UCase
        FilterOnDescription = UCase(FilterOnDescription)

        Dim numOfDevices As Integer
        ' Both search calls return the device count and lngNMaxSize, the byte size that every
        ' later info buffer is built from.
        If MacAddressSpecialMode = True Then
            ' Get info for all devices connected (with mac address emulation)
            Status = itf_ethNamingSearchAll(lngNHandle, numOfDevices, lngNMaxSize)
        Else
            ' Get info for all devices connected
            Status = itf_ethNamingSearch(lngNHandle, numOfDevices, lngNMaxSize)
        End If

        ' Analyze result of first command (search)
        If Status = Enum_ITF_ERROR_CODE.ITF_OK Then
            ' A count of 0 is a success with empty containers. A positive count with lngNMaxSize 0
            ' also succeeds, but no device is added because no info buffer can be sized.
            If numOfDevices > 0 Then
                ' If MAX memory size allocated
                If lngNMaxSize > 0 Then

                    ' If more than one device increment array dimension
                    ReDim DeviceInfo(numOfDevices - 1)

                    ' Looking for all devices
                    For intI = 0 To numOfDevices - 1

                        ' Create new device
                        tmpDevice = New Ralvinex_Device(Me, intI)

                        ' Leggi info dal dispositivo
                        If UpdateDeviceInfo(tmpDevice) = False Then
                        Else
                            ' Save general info for every device (call the Get_Info procedure)
                            If (UCase(tmpDevice.Description) Like FilterOnDescription) Then
                                ' If yes, add device to collection


                                If NewDevicesFound.Contains(tmpDevice.MacAddress) Then

                                    Debug.Print("[!] Duplicate device found - MAC=" & tmpDevice.MacAddress)

                                    NewDevicesFound.Add(tmpDevice, tmpDevice.MacAddress & "@" & tmpDevice.Info.SerialNumber.ToString)

                                    NewDevicesCompatible.Add(tmpDevice.MacAddress & "@" & tmpDevice.Info.SerialNumber.ToString, tmpDevice)

                                    tmpDevice.MacAddressDuplicated = True

                                Else
                                    NewDevicesFound.Add(tmpDevice, tmpDevice.MacAddress)
                                    NewDevicesCompatible.Add(tmpDevice.MacAddress, tmpDevice)
                                End If

                            End If
                        End If
                    Next intI

                End If
                ' Finished adding devices to global collection, store current local ip used to identify devices
                strNLocalIp = IP
                ' The bind address was stored in strNLocalIp just above. LocalIP then reports it,
                ' and a later Discovery with an empty IP reuses it.
                uiOk = True
            Else
                uiOk = True
            End If
        Else
            ' Get error message
            Dim Description As String
            ' A buffer of 255 NUL characters gives itf_MessageError room for the text. The unused
            ' NULs stay in the string passed with ErrorEvent.
            Description = New String(ChrW(0), 255)
            itf_MessageError(CInt(Status), Description, 255)
            ' Raise the error
            RaiseEvent ErrorEvent(Me, "Discovery", Status, Description)
        End If

        ' Update the class module variables (availables to callers)
        Me.colNDevices = NewDevicesFound
        ' The two containers are assigned together, so Devices and DevicesHashtable always
        ' describe the same discovery.
        Me.colNDeviceCompatible = NewDevicesCompatible

        ' Throw Discovery Completed Event passig on events variable
        RaiseEvent DiscoveryComplete(Me, NewDevicesFound)

        NewDevicesFound = Nothing
        tmpDevice = Nothing

        Return uiOk
ErrorHandler:
        ' On an exception both public containers are emptied, but DiscoveryComplete still receives
        ' the partly built local collection. A handler can therefore see devices that Devices does
        ' not hold.
        Me.colNDevices = New Microsoft.VisualBasic.Collection()
        Me.colNDeviceCompatible = New Hashtable
        Debug.Print("Naming.Discovery Error: " & Err.Description)
        RaiseEvent DiscoveryComplete(Me, NewDevicesFound)
        Return False
    End Function

    ' FFS_Defrag
    Function FFS_Defrag(ByRef Device As Ralvinex_Device) As Boolean
        ' FFS_Defrag works only when ReadDeviceStatus answers READY, then waits until the device
        ' leaves BUSY. It returns True unless the wait fails or the device's final state is ERROR.
        ' A non-zero command return also gives False; DefragBegin and DefragComplete bracket every
        ' attempt.
        Dim DeviceStatus As Type_ITF_ethNamingStatus
        Dim uiOK As Boolean = False

        If Device.SYS_NamingIndex <> -1 Then
            RaiseEvent DefragBegin(Me, Device)

            ' ReadDeviceStatus can show a modal MsgBox here if the device reports an earlier
            ' error.
            If ReadDeviceStatus(Device.SYS_NamingIndex) = Enum_ITF_ETHERNET_NAMING_DEVICE_STATUS.ITF_ETHERNET_NAMING_DEVICE_READY Then
                If itf_ethNamingDefragFFS(lngNHandle, Device.SYS_NamingIndex) = 0 Then
                    If WaitDeviceStatus(Device.SYS_NamingIndex, DeviceStatus) = Enum_ITF_ERROR_CODE.ITF_OK Then
                        If DeviceStatus.Status = Enum_ITF_ETHERNET_NAMING_DEVICE_STATUS.ITF_ETHERNET_NAMING_DEVICE_ERROR Then
                            uiOK = False
                        Else
                            uiOK = True
                        End If
                    End If
                End If
            End If

            RaiseEvent DefragComplete(Me, Device, uiOK)
        Else
            RaiseEvent ErrorEvent(Me, "FFS_Defrag", 1000, "Invalid naming id for this device")
        End If

        Return uiOK
    End Function

    ' FFS_Format
    Public Function FFS_Format(ByRef Device As Ralvinex_Device) As Boolean
        ' Any exception continues at the next statement, so FormatComplete is still raised and
        ' uiOK, False unless set, is returned.
        On Error Resume Next

        Dim DeviceStatus As Type_ITF_ethNamingStatus
        Dim uiOK As Boolean = False

        ' Check for present naming arrangement (newer devices)
        If Device.SYS_NamingIndex <> -1 Then
            RaiseEvent FormatBegin(Me, Device)

            ' Same gating as FFS_Defrag: the device must read READY, and after the format command
            ' the wait runs until it leaves BUSY.
            If ReadDeviceStatus(Device.SYS_NamingIndex) = Enum_ITF_ETHERNET_NAMING_DEVICE_STATUS.ITF_ETHERNET_NAMING_DEVICE_READY Then
                If itf_ethNamingFormatFFS(lngNHandle, Device.SYS_NamingIndex) = 0 Then
                    If WaitDeviceStatus(Device.SYS_NamingIndex, DeviceStatus) = Enum_ITF_ERROR_CODE.ITF_OK Then
                        If DeviceStatus.Status = Enum_ITF_ETHERNET_NAMING_DEVICE_STATUS.ITF_ETHERNET_NAMING_DEVICE_ERROR Then
                            uiOK = False
                        Else
                            uiOK = True
                        End If
                    End If
                End If
            End If

            RaiseEvent FormatComplete(Me, Device, uiOK)
        Else
            RaiseEvent ErrorEvent(Me, "FFS_Format", 1000, "Invalid naming id for this device")
        End If

        Return uiOK
    End Function

    ' File_List
    Public Function File_List(ByRef Device As Ralvinex_Device, ByRef FileList() As String, Optional ByRef FileInfo() As String = Nothing) As Boolean

        ' Static, so it survives between calls on this instance. A call made while one is already
        ' running returns True at once without touching FileList or FileInfo.
        Static Busy As Boolean

        If Not (Busy) Then
            Busy = True
            ' From here on, errors continue at the next statement, so the parsing below reaches
            ' the line that clears Busy.
            On Error Resume Next
            Dim File_ListStatus As Type_ITF_ethNamingAsynchStatus
            Dim BytesRead As Integer

            ' Create a directory listing of the Device:
            Status = itf_ethNamingAsynchDir(lngNHandle, Device.SYS_NamingIndex)
            If Status <> Enum_ITF_ERROR_CODE.ITF_OK Then
                Busy = False
                Return False
            End If

            ' Polls every 50 ms with kernel32 Sleep, which blocks the calling thread without
            ' pumping messages, until IsFinished becomes non-zero.
            Do
                Status = itf_ethNamingAsynchGetStatus(lngNHandle, File_ListStatus)
                If Status <> Enum_ITF_ERROR_CODE.ITF_OK Then
                    Busy = False
                    Return False
                End If

                Sleep(50)

            Loop While File_ListStatus.IsFinished = 0

            ' The status call can succeed while the operation itself failed. The operation's own
            ' result is copied into the shared Status field.
            If File_ListStatus.Status <> Enum_ITF_ERROR_CODE.ITF_OK Then
                Status = File_ListStatus.Status
                Busy = False
                Return False
            End If

            Dim dataITF() As Byte
            Dim lngSize As Integer

            ' First fetch uses a 1,048,576-byte request; ReDim to that upper bound adds one extra
            ' byte. On ITF_ERROR_DIMENSION the needed size comes back in BytesRead and a single
            ' retry follows.
            lngSize = 1024 * 1024
            ReDim dataITF(lngSize)
            Status = itf_ethNamingAsynchGetData(lngNHandle, dataITF, lngSize, BytesRead)

            If Status = Enum_ITF_ERROR_CODE.ITF_ERROR_DIMENSION Then
                lngSize = BytesRead
                ReDim dataITF(lngSize)
                Status = itf_ethNamingAsynchGetData(lngNHandle, dataITF, lngSize, BytesRead)
            End If

            If Status <> Enum_ITF_ERROR_CODE.ITF_OK Then
                Busy = False
                Return False
            End If

            ' Convert from byte to char
            Dim enc As New System.Text.ASCIIEncoding()

            ' Copy in String the list of file available
            Dim strDirectory As String = enc.GetString(dataITF)
            Dim ListFile() As String

            ' Split the single file line and return a file arrangement.
            ListFile = Split(strDirectory, vbCrLf)

            ' resize FileList and FileInfo
            ReDim Preserve FileList(UBound(ListFile) - 3)
            ReDim FileInfo(UBound(ListFile) - 3)

            ' Fill the list
            For X As Integer = LBound(FileList) To UBound(FileList)
                ' Get File Name. Each info
                FileList(X) = Microsoft.VisualBasic.Right(ListFile(X), Len(ListFile(X)) - 8)

                ' Get File Info. Each info consist in several attribute associated with the device file. Usually are represented with P,R&W+T/A-H-I 
                FileInfo(X) = Trim(ListFile(X).Substring(0, 8))

            Next
            Busy = False
        Else
            Debug.Print("")
        End If

        ' True on the busy path and after parsing. False is returned only when a native call
        ' fails.
        Return True
    End Function

    ' File_Read
    Public Function File_Read(ByVal File As String, ByVal Device As Ralvinex_Device, ByRef Destination As String) As Boolean
        ' Any exception is logged to the debug output and returns False.
        On Error GoTo ErrorHandler

        Dim Data() As Byte
        ' Starting at 0, ReDim Data(-1) creates an empty array. The first read is therefore
        ' expected to answer ITF_ERROR_DIMENSION with the file size in lngBytesRead, and the loop
        ' reads again with that size.
        Dim lngSize As Integer = 0          ' Size of the file exported in bytes
        Dim lngBytesRead As Integer
        Dim reason As Enum_ITF_ERROR_CODE

        If Device.SYS_NamingIndex <> -1 Then

            Do
                ' ReDim Data(lngSize - 1) gives exactly lngSize bytes, e.g. 10 bytes for a 10-byte
                ' file.
                ReDim Data(lngSize - 1)     ' Set the dimension of the array to contain the Data

                reason = itf_ethNamingReadFile(lngNHandle, Device.SYS_NamingIndex, File, Data, lngSize, lngBytesRead)

                If reason = Enum_ITF_ERROR_CODE.ITF_OK Then

                    Dim strValue As String = ""     ' Stores the value returned by API which need to be converted
                    Dim zeroes As Integer = 0       ' Counts the zero characters readed by the API

                    ' Zero bytes are dropped, and every other byte becomes a character through Chr
                    ' using the current ANSI code page, so no NUL reaches Destination.
                    For X As Integer = LBound(Data) To UBound(Data)
                        If Data(X) <> 0 Then
                            strValue = strValue & Chr(Data(X))
                        Else
                            zeroes += 1
                        End If
                    Next

                    Debug.Print("File_Read: file cleaned size is " & strValue.Length.ToString & " bytes, number of zeroes is [" & zeroes.ToString & "]")
                    ' A debug check only: 7 characters plus 3 zeroes for a 10-byte file prints
                    ' "OK". The result of the method is not affected.
                    Debug.Print("File_Read: Clean Size + Zeroes Count = " & (strValue.Length + zeroes).ToString & " -> " & IIf((strValue.Length + zeroes) = lngSize, "OK", "ERROR: Missing characters!"))

                    Destination = Trim(strValue)    ' Return the value directly within the variable

                    Return True
                ElseIf reason = Enum_ITF_ERROR_CODE.ITF_ERROR_DIMENSION Then
                    lngSize = lngBytesRead
                    Debug.Print("Read_File: Size of the file to download is " & lngSize.ToString & " Bytes...")
                Else
                    ' Any status other than OK or ITF_ERROR_DIMENSION leaves the loop and returns
                    ' False.
                    Exit Do

                End If
            Loop
        Else
            RaiseEvent ErrorEvent(Me, "File_Read", 1000, "Invalid naming id for this device")
        End If

        Return False

ErrorHandler:
        Debug.Print("[" & Me.ToString & "]." & System.Reflection.MethodBase.GetCurrentMethod().Name & ": " & Err.Description)
        Return False
    End Function

    ' File_Write
    Public Function File_Write(ByRef FileName As String, ByRef Device As Ralvinex_Device, ByRef DataToWrite As String) As Boolean

        ' Converts DataToWrite to bytes, refuses a BUSY device, starts an asynchronous write,
        ' polls it while pumping messages, then waits until the device leaves BUSY. Every failure
        ' jumps to ErrorHandler and returns False. True needs the operation to finish with ITF_OK
        ' and the device's final state not to be ERROR.
        If Device.SYS_NamingIndex <> -1 Then
            Dim data() As Byte, Info As Type_ITF_ethNamingAsynchStatus
            Dim lngSize As Integer, devstatus As Integer
            Dim i As Integer
            Dim strValue As String
            Dim deviceinforsp As Type_ITF_ethNamingStatus

            strValue = ""

            ' An empty DataToWrite gives ReDim data(-1), an empty array, and a write of size 0.
            ReDim data(Len(DataToWrite) - 1)              ' Set the dimension of the array to contain the datea

            Debug.Print("File_Write: Size of the data to write is [" & data.Length.ToString() & "] bytes")

            lngSize = data.Length                         ' Size of the file exported in bytes 

            For i = LBound(data) To UBound(data)
                ' Asc gives each character's code in the current ANSI code page, one byte per
                ' character: "AB" becomes 65 and 66.
                data(i) = CByte(Asc(DataToWrite.Chars(i)))
            Next i

            ' Only a BUSY answer stops the write at this point.
            devstatus = ReadDeviceStatus(Device.SYS_NamingIndex)
            If devstatus = Enum_ITF_ETHERNET_NAMING_DEVICE_STATUS.ITF_ETHERNET_NAMING_DEVICE_BUSY Then
                GoTo ErrorHandler
            End If

            Status = itf_ethNamingAsynchWriteFileAsynch(lngNHandle, Device.SYS_NamingIndex, FileName, data, lngSize)

            If Status <> Enum_ITF_ERROR_CODE.ITF_OK Then
                GoTo ErrorHandler
            End If

            Do
                Status = itf_ethNamingAsynchGetStatus(lngNHandle, Info)
                If Status <> Enum_ITF_ERROR_CODE.ITF_OK Then
                    GoTo ErrorHandler
                End If

                ' The loop does not sleep, so it polls as fast as the calls return. DoEvents lets
                ' other event handlers run meanwhile, including ones that call back into this
                ' control.
                Application.DoEvents()
            Loop While Info.IsFinished = 0

            ' The operation status is compared with a value from the Ethernet error enum. An
            ' unknown-command answer counts as failure.
            If Info.Status = Enum_ITF_ETHERNET_ERROR_CODE.ITF_ERROR_ETHERNET_UNKNOWN_CMD Then
                ' reset required
                GoTo ErrorHandler
            End If

            If Info.Status <> Enum_ITF_ERROR_CODE.ITF_OK Then
                Status = Info.Status
                GoTo ErrorHandler
            End If

            ' WaitDeviceStatus returns an error code, and any non-zero result is treated as
            ' failure.
            devstatus = WaitDeviceStatus(Device.SYS_NamingIndex, deviceinforsp)
            If devstatus <> 0 Then
                GoTo ErrorHandler
            End If

            If deviceinforsp.Status = Enum_ITF_ETHERNET_NAMING_DEVICE_STATUS.ITF_ETHERNET_NAMING_DEVICE_ERROR Then
                GoTo ErrorHandler
            End If

            Return True
        Else
            ' After the event, control falls through to ErrorHandler and returns False.
            RaiseEvent ErrorEvent(Me, "File_Read", 1000, "Invalid naming id for this device")
        End If

ErrorHandler:
        Return False

    End Function

    ' File_Delete
    Public Function File_Delete(ByRef FileToDelete As String, ByRef Device As Ralvinex_Device) As Boolean

        If Device.SYS_NamingIndex <> -1 Then
            ' One synchronous call with no device-state check first; True only on ITF_OK.
            If itf_ethNamingDeleteFile(lngNHandle, Device.SYS_NamingIndex, FileToDelete) = Enum_ITF_ERROR_CODE.ITF_OK Then
                Return True
            End If
        Else
            RaiseEvent ErrorEvent(Me, "File_Read", 1000, "Invalid naming id for this device")
        End If
        Return False

    End Function

    ' Reset_Device
    Public Function Reset_Device(ByRef Device As Ralvinex_Device) As Boolean

        If Device.SYS_NamingIndex <> -1 Then
            ' One synchronous reset request. SendLinker and SendLinkerMulti call it before they
            ' re-send the linker.
            If itf_ethNamingResetDevice(lngNHandle, Device.SYS_NamingIndex) = Enum_ITF_ERROR_CODE.ITF_OK Then
                Return True
            End If
        Else
            RaiseEvent ErrorEvent(Me, "Reset_Device", 1000, "Invalid id for this device")
        End If

        Return False

    End Function

    ' Shutdown_Device
    Public Function Shutdown_Device(ByRef Device As Ralvinex_Device) As Boolean

        If Device.SYS_NamingIndex <> -1 Then
            ' One synchronous shutdown request; True only on ITF_OK.
            If itf_ethNamingShutDown(lngNHandle, Device.SYS_NamingIndex) = Enum_ITF_ERROR_CODE.ITF_OK Then
                Return True
            End If
        Else
            RaiseEvent ErrorEvent(Me, "Reset_Device", 1000, "Invalid id for this device")
        End If

        Return False

    End Function

    ' SendLinker
    Public Function SendLinker(ByRef Device As Ralvinex_Device, Optional ByVal TargetMacAddress As String = "") As Boolean

        ' Sends the linker command for one MAC, taken from TargetMacAddress when given and from
        ' Device.MacAddress otherwise, then resets the device. It keeps re-sending the command and
        ' calling GetInfo until GetInfo succeeds (True) or SendLinkerTimeout ms pass (False). If
        ' the first send fails, it raises ErrorEvent 8000 and returns False without resetting.
        Dim startTime As Integer
        Dim FinalLinkerMac As Type_ITF_MacAddress = New Type_ITF_MacAddress()
        Dim pszLinkerMAC As String = ""
        Dim result As Boolean
        Dim info As String

        ' Check if mac address of device has been passed
        If Len(TargetMacAddress) Then
            ' Use passed device type
            pszLinkerMAC = TargetMacAddress
        Else
            ' Use current device type
            pszLinkerMAC = Device.MacAddress
        End If

        Dim parts() As String
        ' The MAC must be six colon-separated hex pairs: "00:1A:2B:3C:4D:5E" gives Adr2 = 26 and
        ' Adr6 = 94. Fewer parts or non-hex text throw, and this method has no handler.
        parts = Microsoft.VisualBasic.Split(pszLinkerMAC, ":")
        FinalLinkerMac.Adr1 = CInt("&H" + parts(0))
        FinalLinkerMac.Adr2 = CInt("&H" + parts(1))
        FinalLinkerMac.Adr3 = CInt("&H" + parts(2))
        FinalLinkerMac.Adr4 = CInt("&H" + parts(3))
        FinalLinkerMac.Adr5 = CInt("&H" + parts(4))
        FinalLinkerMac.Adr6 = CInt("&H" + parts(5))

        ' Only the exact upper-case string sets the two padding bytes to &HFF. "ff:ff:ff:ff:ff:ff"
        ' parses to the same six bytes but leaves the padding at 0.
        If pszLinkerMAC = "FF:FF:FF:FF:FF:FF" Then
            FinalLinkerMac.empty1 = &HFF
            FinalLinkerMac.empty2 = &HFF
        Else
            FinalLinkerMac.empty1 = &H0
            FinalLinkerMac.empty2 = &H0
        End If

        'SendLinker
        Status = itf_ethNamingLinker(lngNHandle, FinalLinkerMac)
        ' Blocks the calling thread for half a second after the first send.
        Sleep(500)

        info = ""

        If Status = Enum_ITF_ERROR_CODE.ITF_OK Then

            ' Reset Device
            result = Reset_Device(Device)

            startTime = Environment.TickCount()

            ' Each pass re-sends the linker, calls GetInfo (itself several network calls) and
            ' sleeps 50 ms. The number of passes before the default 10000 ms runs out therefore
            ' depends on how long GetInfo takes.
            Do While (Environment.TickCount() - startTime) < Me.intSendLinkerTimeout

                itf_ethNamingLinker(lngNHandle, FinalLinkerMac)

                ' Check information (to work with IP address)
                If (GetInfo(Device, info)) Then
                    Return True
                End If

                Sleep(50)

            Loop

            Return False
        Else
            RaiseEvent ErrorEvent(Me, "Linker", 8000, "Unable to send linker command!")
            ' Assigning the function name sets the return value. The method then ends and returns
            ' False.
            SendLinker = False
        End If
    End Function

    ''' <summary>
    ''' Builds one MAC structure per device, resets every device, then re-sends the linker to all
    ''' MACs for the whole SendLinkerTimeout window. There is no early exit and no success check; it
    ''' returns True when the window ends. An empty collection still waits out the full window.
    ''' </summary>
    Public Function SendLinkerMulti(ByRef Devices As Collection) As Boolean

        ' Upper bound Count - 1 gives one slot per device. Slot i - 1 matches Collection index i,
        ' which is 1-based: 3 devices fill slots 0 to 2.
        Dim FinalLinkerMac(Devices.Count - 1) As Type_ITF_MacAddress
        Dim parts() As String

        RaiseEvent SendLinkerMultiStart(Me)

        For i As Integer = 1 To Devices.Count
            Dim c As Ralvinex_Device = CType(Devices.Item(i), Ralvinex_Device)
            parts = Microsoft.VisualBasic.Split(c.MacAddress, ":")
            With FinalLinkerMac(i - 1)
                .Adr1 = CInt("&H" + parts(0))
                .Adr2 = CInt("&H" + parts(1))
                .Adr3 = CInt("&H" + parts(2))
                .Adr4 = CInt("&H" + parts(3))
                .Adr5 = CInt("&H" + parts(4))
                .Adr6 = CInt("&H" + parts(5))
                ' The padding bytes are 0 for every device here, with no broadcast special case as
                ' in SendLinker.
                .empty1 = &H0
                .empty2 = &H0
            End With
        Next i

        For Each d As Ralvinex_Device In Devices
            ' CInt of the Boolean gives -1 for True and 0 for False, stored in Status as an error
            ' code. The linker loop overwrites it.
            Status = CType(CInt(Reset_Device(d)), Enum_ITF_ERROR_CODE)
        Next d

        Dim lngTimer As Long = Environment.TickCount()

        ' Send linker (once, multiple times and check after)
        Do While (Environment.TickCount() - lngTimer) < Me.intSendLinkerTimeout

            ' Send linker command
            For i As Integer = LBound(FinalLinkerMac) To UBound(FinalLinkerMac)
                ' Every MAC is sent once per pass, followed by a 50 ms sleep. With the default
                ' 10000 ms and fast sends, that is roughly 200 passes.
                Status = itf_ethNamingLinker(lngNHandle, FinalLinkerMac(i))
            Next i

            Sleep(50)

        Loop

        RaiseEvent SendLinkerMultiEnd(Me)

        Return True

    End Function

    ' TSK_Write
    Public Function TSK_Write(ByRef TSKPath As String, ByRef Device As Ralvinex_Device) As Boolean
        ' Writes the TSK file named by TSKPath to the device. It checks the device state, frees
        ' device memory, picks a send method from the device's TSKWriteMode, polls the
        ' asynchronous transfer with progress events and, for the ALL modes, waits for the flash
        ' write to end. It returns True only when the transfer finished OK and, in the ALL modes,
        ' the device's final state is not ERROR.
        Dim TSKWriteAsync As Type_ITF_ethNamingAsynchStatus
        Dim DeviceStatus As Type_ITF_ethNamingStatus
        Dim intPercent As Integer

        ' Set the reason while the function open the tsk return an error
        Dim reason As Enum_ITF_ERROR_CODE = Enum_ITF_ERROR_CODE.ITF_OK
        ' Reset flag indicates file successfully written
        Dim success As Boolean = False

        If Device.SYS_NamingIndex <> -1 Then

            ' Raise Event before start the procedure
            RaiseEvent TSKSendBegin(Me, Device, TSKPath)

            ' The device state is reused as an error code, so this check passes only when the
            ' state's number equals ITF_OK's value. Any other state ends with success False.
            reason = CType(ReadDeviceStatus(Device.SYS_NamingIndex), Enum_ITF_ERROR_CODE)
            If reason <> Enum_ITF_ERROR_CODE.ITF_OK Then
                GoTo Raising
            End If

            ' Frees device memory before writing. OK means wait for the device and give up if it
            ' then reports ERROR; an unknown-command answer skips straight to the write; any other
            ' status gives up.
            Status = itf_ethNamingFreeMemory(lngNHandle, Device.SYS_NamingIndex)
            If Status = Enum_ITF_ERROR_CODE.ITF_OK Then
                reason = WaitDeviceStatus(Device.SYS_NamingIndex, DeviceStatus)
                If reason <> Enum_ITF_ERROR_CODE.ITF_OK Then
                    GoTo Raising
                End If
                If DeviceStatus.Status = Enum_ITF_ETHERNET_NAMING_DEVICE_STATUS.ITF_ETHERNET_NAMING_DEVICE_ERROR Then
                    Status = Enum_ITF_ERROR_CODE.ITF_ERROR
                    GoTo Raising
                End If
            ElseIf Status = Enum_ITF_ETHERNET_ERROR_CODE.ITF_ERROR_ETHERNET_UNKNOWN_CMD Then
                ' COME FATO E' gia libera
                GoTo JumpAtWrite
            Else
                ' Don't need unlock 
                GoTo Raising
            End If
' When reached through the unknown-command branch, DeviceStatus has never been read, so
' TSKWriteMode is still 0 (BLOCK). The packet writer is then used with mode 0 as its PacketSize
' argument.
JumpAtWrite:
            ' If we have setted the type ethernet naming, setting to write in flash then in the first case i use the write_all command
            If DeviceStatus.TSKWriteMode = Enum_ITF_ETHERNET_NAMING_TSK_WRITE_MODE.ITF_ETHERNET_NAMING_TSK_WRITE_ALL_ASYNC Or DeviceStatus.TSKWriteMode = Enum_ITF_ETHERNET_NAMING_TSK_WRITE_MODE.ITF_ETHERNET_NAMING_TSK_WRITE_ALL_SYNC Then
                ' Async if used newer devices
                Status = itf_ethNamingAsynchWriteTsk(lngNHandle, Device.SYS_NamingIndex, TSKPath)
            Else
                ' Unlock devices and proceed in write for erase and write cycling
                Status = itf_ethNamingAsynchPacketWriteTsk(lngNHandle, Device.SYS_NamingIndex, TSKPath, CInt(DeviceStatus.TSKWriteMode))
            End If

            Dim lngOldPosition As Int64 = 0

            Do
                ' Polled every 200 ms. A failed status call abandons the transfer with success
                ' False.
                Status = itf_ethNamingAsynchGetStatus(lngNHandle, TSKWriteAsync)
                If Status <> Enum_ITF_ERROR_CODE.ITF_OK Then
                    GoTo Raising
                End If

                System.Threading.Thread.Sleep(200)

                If lngOldPosition <> TSKWriteAsync.BytesWritten Then
                    ' Percent is BytesWritten × 100 / BytesToWrite rounded by CInt: 3,000,000 of
                    ' 12,000,000 gives 25. CInt rounds halves to even, so 12.5 becomes 12.
                    intPercent = CInt((TSKWriteAsync.BytesWritten * 100) / TSKWriteAsync.BytesToWrite)
                    RaiseEvent TSKSendStatus(Me, Device, intPercent, 100, "Sending TSK to device...")
                End If

                ' DoEvents lets the UI process TSKSendStatus handlers and other messages during
                ' the transfer.
                Application.DoEvents()

            Loop While TSKWriteAsync.IsFinished = 0

            ' One more status read after IsFinished picks up the operation's final Status.
            Status = itf_ethNamingAsynchGetStatus(lngNHandle, TSKWriteAsync)
            If TSKWriteAsync.Status <> Enum_ITF_ERROR_CODE.ITF_OK Then
                ' reset required
                Status = TSKWriteAsync.Status
            Else
                ' In the ALL modes the device writes flash after the transfer. WaitDeviceStatus
                ' has no overall time limit, and the outcome is reported here only as message
                ' text.
                If DeviceStatus.TSKWriteMode = Enum_ITF_ETHERNET_NAMING_TSK_WRITE_MODE.ITF_ETHERNET_NAMING_TSK_WRITE_ALL_ASYNC Or DeviceStatus.TSKWriteMode = Enum_ITF_ETHERNET_NAMING_TSK_WRITE_MODE.ITF_ETHERNET_NAMING_TSK_WRITE_ALL_SYNC Then
                    RaiseEvent TSKSendStatus(Me, Device, 100, 100, "Writing TSK in flash...")
                    ' Wait the end of write process in flash ((31 x 256Kb)= 8MB aprox sector section: 20s)
                    Status = WaitDeviceStatus(Device.SYS_NamingIndex, DeviceStatus)

                    If Status <> Enum_ITF_ERROR_CODE.ITF_OK Then
                        GoTo Raising
                    End If
                    If DeviceStatus.Status = Enum_ITF_ETHERNET_NAMING_DEVICE_STATUS.ITF_ETHERNET_NAMING_DEVICE_READY Then
                        RaiseEvent TSKSendStatus(Me, Device, 100, 100, "Writing TSK in flash... Written!")
                    Else
                        RaiseEvent TSKSendStatus(Me, Device, 100, 100, "Writing TSK in flash... ERROR")
                    End If
                End If

                ' A second wait decides success in the ALL modes: True unless the final state is
                ' ERROR. BLOCK mode succeeds once the transfer status is OK.
                If DeviceStatus.TSKWriteMode = Enum_ITF_ETHERNET_NAMING_TSK_WRITE_MODE.ITF_ETHERNET_NAMING_TSK_WRITE_ALL_ASYNC Or DeviceStatus.TSKWriteMode = Enum_ITF_ETHERNET_NAMING_TSK_WRITE_MODE.ITF_ETHERNET_NAMING_TSK_WRITE_ALL_SYNC Then
                    reason = WaitDeviceStatus(Device.SYS_NamingIndex, DeviceStatus)
                    If reason <> Enum_ITF_ERROR_CODE.ITF_OK Then
                        GoTo Raising
                    End If
                    If DeviceStatus.Status <> Enum_ITF_ETHERNET_NAMING_DEVICE_STATUS.ITF_ETHERNET_NAMING_DEVICE_ERROR Then
                        success = True
                    End If
                Else
                    success = True
                End If
            End If

        Else
            RaiseEvent ErrorEvent(Me, "TSK_Send", 1000, "Invalid naming id for this device")
        End If

' Every path arrives here, so TSKSendComplete always pairs with the return value.
Raising:
        RaiseEvent TSKSendComplete(Me, Device, success)
        Return success

    End Function

    ' TSK_Read
    Public Function TSK_Read(ByVal TSKPath As String, ByVal Device As Ralvinex_Device) As Enum_ITF_ERROR_CODE

        ' Reads a TSK from the device using TSKPath as the file-name argument, in one synchronous
        ' call made while the control is disabled. It returns ITF_OK or ITF_ERROR and re-enables
        ' the control on both paths.
        Dim TSKReadSync As Type_ITF_ethNamingAsynchStatus

        On Error Resume Next

        ' Disabling the control blocks user input to it during the call. Because of On Error
        ' Resume Next, an exception still reaches the re-enable lines.
        Me.Enabled = False  ' Disabilito il modulo per evitare errori

        Status = itf_ethNamingReadTsk(lngNHandle, Device.SYS_NamingIndex, TSKPath)
        If Status <> Enum_ITF_ERROR_CODE.ITF_OK Then
            GoTo Raising
        End If

        If TSKReadSync.Status <> Enum_ITF_ERROR_CODE.ITF_OK Then
            ' reset required
            Status = TSKReadSync.Status
            GoTo Raising
        End If

        Me.Enabled = True
        If Status = Enum_ITF_ERROR_CODE.ITF_OK Then Return Enum_ITF_ERROR_CODE.ITF_OK

Raising:
        Me.Enabled = True
        Return Enum_ITF_ERROR_CODE.ITF_ERROR

    End Function


    ' UpdateDeviceInfo
    ' Update Device arrangement
    ' Devices must be inside
    Friend Function UpdateDeviceInfo(ByRef Device As Ralvinex_Device) As Boolean

        ' Reads one device's info buffer and decodes it into a new Type_DeviceInfo, stored both on
        ' the device and in DeviceInfo(Device.Index). It needs an open channel, an index other
        ' than -1, a positive lngNMaxSize and a DeviceInfo array covering the index, all prepared
        ' by Discovery. Each value has a flag recording whether its tag was found; a missing tag
        ' leaves the default value.
        If lngNHandle <> 0 Then
            Dim lngIndex As Integer = Device.Index

            If lngIndex <> -1 Then

                If lngNMaxSize > 0 Then

                    Dim Infor() As Integer

                    ' lngNMaxSize / 4 is a Double that CType rounds half to even: 1026 / 4 = 256.5
                    ' becomes 256. ReDim to upper bound 256 then gives 257 Integers, 1028 bytes.
                    ReDim Infor(CType(lngNMaxSize / 4, Integer))

                    If lngIndex = -1 Then
                        Return False
                    End If

                    Dim InfoSize As Integer

                    Try
                        ' If the call throws, the exception is swallowed and Status keeps the
                        ' value of the previous native call, which the check below then reads.
                        Status = itf_ethNamingGetInfo(lngNHandle, lngIndex, Infor, lngNMaxSize, InfoSize)
                    Catch EX As Exception
                        System.Diagnostics.Debug.WriteLine("")
                    End Try


                    If Status = Enum_ITF_ERROR_CODE.ITF_OK Then

                        Dim Info As Type_DeviceInfo

                        ' Strings start as "" so that an absent tag leaves an empty string rather
                        ' than Nothing.
                        Info.Description = ""
                        Info.FlagDescription = ExtractString(Info.Description, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_DEVICE_INFORMATIONS)
                        Info.FlagSerialNumber = ExtractLong(Info.SerialNumber, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_SERIAL_NUMBER)
                        Info.FlagMacAddress = ExtractMAC(Info.MACAddress, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_MAC_ADDRESS)
                        Info.FlagIPDevice = ExtractIP(Info.IPDevice, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_IP_ADDRESS)
                        Info.FlagNetMask = ExtractIP(Info.NetMask, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_NETMASK)
                        Info.FlagGateway = ExtractIP(Info.Gateway, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_GATEWAY)
                        Info.FlagDNS = ExtractIP(Info.DNS, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_DNS)
                        Info.FlagWins = ExtractIP(Info.Wins, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_WINS)
                        Info.FlagTimeServer = ExtractIP(Info.TimeServer, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_TIMESERVER)
                        Info.FlagDhcp = ExtractBoolean(Info.Dhcp, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_DHCP)

                        ' New information
                        Info.NetBiosName = ""
                        Info.FlagNetBiosName = ExtractString(Info.NetBiosName, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_NETBIOSNAME)
                        Info.FlagWiFiRadioSNR = ExtractLong(Info.WiFiRadioSNR, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_WIFI_RADIO_SNR)
                        Info.FlagWiFiStatus = ExtractLong(Info.WiFiStatus, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_WIFI_STATUS)
                        Info.FlagBoardCode = ExtractLong(Info.BoardCode, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_BOARD_CODE)
                        Info.FlagBoardRevision = ExtractLong(Info.BoardRevision, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_BOARD_REVISION)
                        Info.FlagFFSTotalSize = ExtractLong(Info.FFSTotalSize, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_FFS_TOTAL_SIZE)
                        Info.FlagFFSDeadSize = ExtractLong(Info.FFSDeadSize, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_FFS_DEAD_SIZE)
                        Info.FlagFFSFreeSize = ExtractLong(Info.FFSFreeSize, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_FFS_FREE_SIZE)
                        Info.FlagFFSUsedSize = ExtractLong(Info.FFSUsedSize, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_FFS_USED_SIZE)
                        Info.FlagTemperature = ExtractLong(Info.Temperature, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_TEMPERATURE)
                        Info.FlagFPGAVersion = ExtractLong(Info.FPGAVersion, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_FPGA_VERSION)
                        Info.FlagCPUTime = ExtractLong(Info.CPUTime, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_CPU_TIME)
                        Info.FlagMemoryTotalSize = ExtractLong(Info.MemoryTotalSize, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_MEMORY_TOTAL_SIZE)
                        Info.FlagMemoryUsedSize = ExtractLong(Info.MemoryUsedSize, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_MEMORY_USED_SIZE)
                        Info.FlagMemoryFreeSize = ExtractLong(Info.MemoryFreeSize, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_MEMORY_FREE_SIZE)

                        ' Extract date and time:
                        Info.FlagDate = ExtractDate(Info.DateDevice, Infor)
                        Info.FlagTime = ExtractTime(Info.TimeDevice, Infor)

                        Info.FlagHDTotalSize = ExtractLong(Info.HDTotalSize, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_HD_TOTAL_SIZE)
                        Info.FlagHDFreeSize = ExtractLong(Info.HDFreeSize, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_HD_FREE_SIZE)
                        Info.FlagHDUsedSize = ExtractLong(Info.HDUsedSize, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_HD_USED_SIZE)
                        Info.FlagHDTotalClusters = ExtractLong(Info.HDTotalClusters, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_HD_TOTAL_CLUSTERS)
                        Info.FlagHDBytesPerSector = ExtractLong(Info.HDBytesPerSector, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_HD_BYTES_PER_SECTOR)
                        Info.FlagHDSectorsPerClusters = ExtractLong(Info.HDSectorsPerClusters, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_HD_SECTORS_PER_CLUSTER)

                        ' Update the Device.Info data structure
                        Device.Info = Info
                        ' The same structure goes to both places. GetInfo later updates this
                        ' DeviceInfo copy field by field and copies it back to Device.Info.
                        DeviceInfo(lngIndex) = Info

                        Return True

                    End If

                Else
                    ' Raise the error
                    RaiseEvent ErrorEvent(Me, "UpdateDeviceInfo", 2000, "itf_ethNamingSearch got lngNMaxSize = 0")
                End If
            Else
                RaiseEvent ErrorEvent(Me, "UpdateDeviceInfo", 1000, "Invalid naming id for this device")
            End If
        Else
            ' Code 5000: lngNHandle is 0, so no info query is made.
            RaiseEvent ErrorEvent(Me, "UpdateDeviceInfo", 5000, "Channel not opened")
        End If

        Return False
    End Function

    ' GetInfo
    Public Function GetInfo(ByVal Device As Ralvinex_Device, ByRef Text As String) As Boolean

        ' Asks the device to refresh its info, then re-reads it. DeviceInfo(Device.Index) is
        ' updated field by field, and a text report is built in sections for device, FPGA, RAM,
        ' date and time, network and flash, each line added only when its tag was found. It
        ' returns True with Text set; on failure Text is unchanged. The refresh uses
        ' SYS_NamingIndex, while the read and the storage use Device.Index.
        Dim InfoIndex As Integer = Device.Index
        Dim uiOK As Boolean = False
        Dim Infor() As Integer
        ' Same sizing as UpdateDeviceInfo. With lngNMaxSize 0 the array has a single element.
        ReDim Infor(CType(lngNMaxSize / 4, Integer))

        ' A zero return counts as a successful refresh. Anything else skips to DisplayITF_Status
        ' and returns False.
        If itf_ethNamingUpdateInfo(lngNHandle, Device.SYS_NamingIndex) = 0 Then

            Dim InfoSize As Integer

            Status = itf_ethNamingGetInfo(lngNHandle, InfoIndex, Infor, lngNMaxSize, InfoSize)

            If Status <> Enum_ITF_ERROR_CODE.ITF_OK Then
                GetInfo = False
                Exit Function
            End If

            If Status <= 0 Then

                ' The header uses the stored MAC and NetBios name before this call re-extracts
                ' them, so it shows values from the previous update. NetBios appears only when it
                ' is non-empty.
                Dim strInfo As String = "-- Device's Information ( Mac =" & Common.MAC_ITF_to_MACString(DeviceInfo(InfoIndex).MACAddress, ":") & IIf(Len(DeviceInfo(InfoIndex).NetBiosName) <> 0, " NetBios = " & DeviceInfo(InfoIndex).NetBiosName, "") & " ) --" & vbCrLf

                DeviceInfo(InfoIndex).FlagDescription = ExtractString(DeviceInfo(InfoIndex).Description, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_DEVICE_INFORMATIONS)
                If DeviceInfo(InfoIndex).FlagDescription Then
                    strInfo = strInfo & "Description          = " & DeviceInfo(InfoIndex).Description & vbCrLf
                End If

                DeviceInfo(InfoIndex).FlagSerialNumber = ExtractLong(DeviceInfo(InfoIndex).SerialNumber, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_SERIAL_NUMBER)
                If DeviceInfo(InfoIndex).FlagSerialNumber Then
                    strInfo = strInfo & "Serial Number        = " & DeviceInfo(InfoIndex).SerialNumber & vbCrLf
                End If

                DeviceInfo(InfoIndex).FlagBoardCode = ExtractLong(DeviceInfo(InfoIndex).BoardCode, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_BOARD_CODE)
                If DeviceInfo(InfoIndex).FlagBoardCode Then
                    strInfo = strInfo & "Board Code           = " & DeviceInfo(InfoIndex).BoardCode.ToString & vbCrLf
                End If

                DeviceInfo(InfoIndex).FlagBoardRevision = ExtractLong(DeviceInfo(InfoIndex).BoardRevision, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_BOARD_REVISION)
                If DeviceInfo(InfoIndex).FlagBoardRevision Then
                    strInfo = strInfo & "Board Revision       = " & DeviceInfo(InfoIndex).BoardRevision.ToString & vbCrLf
                End If

                DeviceInfo(InfoIndex).FlagBootVersion = ExtractLong(DeviceInfo(InfoIndex).BootVersion, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_BOOT_VERSION)
                If DeviceInfo(InfoIndex).FlagBootVersion Then
                    strInfo = strInfo & "Boot Version         = " & DeviceInfo(InfoIndex).BootVersion.ToString & vbCrLf
                End If


                DeviceInfo(InfoIndex).FlagDeviceSerialNumber = ExtractLong(DeviceInfo(InfoIndex).DeviceSerialNumber, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_DEVICE_SERIAL_NUMBER)
                If DeviceInfo(InfoIndex).FlagDeviceSerialNumber Then
                    strInfo = strInfo & "Device Serial Number = " & DeviceInfo(InfoIndex).DeviceSerialNumber & vbCrLf
                End If

                DeviceInfo(InfoIndex).FlagDeviceType = ExtractLong(DeviceInfo(InfoIndex).DeviceType, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_DEVICE_TYPE)
                If DeviceInfo(InfoIndex).FlagDeviceType Then
                    strInfo = strInfo & "Device Type          = " & DeviceInfo(InfoIndex).DeviceType & vbCrLf
                End If

                DeviceInfo(InfoIndex).FlagTemperature = ExtractLong(DeviceInfo(InfoIndex).Temperature, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_TEMPERATURE)
                If DeviceInfo(InfoIndex).FlagTemperature Then
                    ' The raw value is divided by 10: 253 prints as 25.3 °C.
                    Dim Temp As Double = DeviceInfo(InfoIndex).Temperature / 10
                    strInfo = strInfo & "Temperature          = " & Temp.ToString & " °C" & vbCrLf
                End If

                DeviceInfo(InfoIndex).FlagCPUTime = ExtractLong(DeviceInfo(InfoIndex).CPUTime, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_CPU_TIME)
                If DeviceInfo(InfoIndex).FlagCPUTime Then
                    strInfo = strInfo & "CPU Time             = " & DeviceInfo(InfoIndex).CPUTime.ToString & " millisecs" & vbCrLf
                End If

                strInfo = strInfo & vbCrLf & "-- FPGA Information --" & vbCrLf

                DeviceInfo(InfoIndex).FlagFPGAVersion = ExtractLong(DeviceInfo(InfoIndex).FPGAVersion, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_FPGA_VERSION)
                If DeviceInfo(InfoIndex).FlagFPGAVersion Then

                    Dim Vers, DeviceCode As Long
                    strInfo = strInfo & "FPGA Code            = " & DeviceInfo(InfoIndex).FPGAVersion.ToString & vbCrLf
                    ' The low byte is the version and the second byte the device code: FPGAVersion
                    ' &H0312 (786) prints code 3, version 18.
                    Vers = DeviceInfo(InfoIndex).FPGAVersion And &HFF
                    DeviceCode = (DeviceInfo(InfoIndex).FPGAVersion And &HFF00) >> 8

                    strInfo = strInfo & "FPGA DeviceCode      = " & DeviceCode.ToString & vbCrLf
                    strInfo = strInfo & "FPGA Version         = " & Vers.ToString & vbCrLf

                End If


                DeviceInfo(InfoIndex).FlagFpgaSwVersion = ExtractLong(DeviceInfo(InfoIndex).FpgaSwVersion, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_FPGA_SW_VERSION)
                If DeviceInfo(InfoIndex).FlagFpgaSwVersion Then
                    strInfo = strInfo & "FPGA SW Version      = " & DeviceInfo(InfoIndex).FpgaSwVersion.ToString & vbCrLf
                End If

                DeviceInfo(InfoIndex).FlagFpgaRamSize = ExtractLong(DeviceInfo(InfoIndex).FpgaRamSize, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_FPGA_RAM_SIZE)
                If DeviceInfo(InfoIndex).FlagFpgaRamSize Then
                    ' Bytes are divided by 1024 twice: 33,554,432 prints 32 MBytes and 1,572,864
                    ' prints 1.5.
                    strInfo = strInfo & "FPGA RAM Size        = " & (DeviceInfo(InfoIndex).FpgaRamSize / 1024 / 1024).ToString & " MBytes" & vbCrLf
                End If

                DeviceInfo(InfoIndex).FlagFpgaSubVersion = ExtractLong(DeviceInfo(InfoIndex).FpgaSubVersion, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_FPGA_SUB_VERSION)
                If DeviceInfo(InfoIndex).FlagFpgaSubVersion Then
                    strInfo = strInfo & "FPGA Sub Version     = " & DeviceInfo(InfoIndex).FpgaSubVersion.ToString & vbCrLf
                End If

                strInfo = strInfo & vbCrLf & "-- RAM Information --" & vbCrLf

                DeviceInfo(InfoIndex).FlagMemoryTotalSize = ExtractLong(DeviceInfo(InfoIndex).MemoryTotalSize, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_MEMORY_TOTAL_SIZE)
                If DeviceInfo(InfoIndex).FlagMemoryTotalSize Then
                    ' Each memory line shows the raw byte count and the same value divided by 1024
                    ' twice.
                    strInfo = strInfo & "Memory Total Size = " & DeviceInfo(InfoIndex).MemoryTotalSize.ToString & " Bytes (" & (DeviceInfo(InfoIndex).MemoryTotalSize / 1024 / 1024).ToString & " MBytes)" & vbCrLf
                End If

                DeviceInfo(InfoIndex).FlagMemoryUsedSize = ExtractLong(DeviceInfo(InfoIndex).MemoryUsedSize, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_MEMORY_USED_SIZE)
                If DeviceInfo(InfoIndex).FlagMemoryUsedSize Then
                    strInfo = strInfo & "Memory Used Size  = " & DeviceInfo(InfoIndex).MemoryUsedSize.ToString & " Bytes (" & (DeviceInfo(InfoIndex).MemoryUsedSize / 1024 / 1024).ToString & " MBytes)" & vbCrLf
                End If

                DeviceInfo(InfoIndex).FlagMemoryFreeSize = ExtractLong(DeviceInfo(InfoIndex).MemoryFreeSize, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_MEMORY_FREE_SIZE)
                If DeviceInfo(InfoIndex).FlagMemoryFreeSize Then
                    strInfo = strInfo & "Memory Free Size  = " & DeviceInfo(InfoIndex).MemoryFreeSize.ToString & " Bytes (" & (DeviceInfo(InfoIndex).MemoryFreeSize / 1024 / 1024).ToString & " MBytes)" & vbCrLf
                End If

                strInfo = strInfo & vbCrLf & "-- Date and Time --" & vbCrLf

                ' Date and time boolean flags set on ExtractDate and Time functions
                DeviceInfo(InfoIndex).FlagDate = ExtractDate(DeviceInfo(InfoIndex).DateDevice, Infor)
                If DeviceInfo(InfoIndex).FlagDate Then
                    ' Printed in day/month/year order without zero padding.
                    strInfo = strInfo & "Date = " & DeviceInfo(InfoIndex).DateDevice.dDay.ToString & "/" & DeviceInfo(InfoIndex).DateDevice.dMonth.ToString & "/" & DeviceInfo(InfoIndex).DateDevice.dYear.ToString & " (DD/MM/YYYY)" & vbCrLf
                End If

                DeviceInfo(InfoIndex).FlagTime = ExtractTime(DeviceInfo(InfoIndex).TimeDevice, Infor)
                If DeviceInfo(InfoIndex).FlagTime Then
                    ' Printed without zero padding, so 5 minutes shows as 5, not 05.
                    strInfo = strInfo & "Time = " & DeviceInfo(InfoIndex).TimeDevice.tHour.ToString & ":" & DeviceInfo(InfoIndex).TimeDevice.tMinute.ToString & ":" & DeviceInfo(InfoIndex).TimeDevice.tSecond.ToString & "." & DeviceInfo(InfoIndex).TimeDevice.tMillisecond.ToString & vbCrLf
                End If

                'Network Tab 
                strInfo = strInfo & vbCrLf & "-- Network Information --" & vbCrLf

                DeviceInfo(InfoIndex).FlagNetBiosName = ExtractString(DeviceInfo(InfoIndex).NetBiosName, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_NETBIOSNAME)
                If DeviceInfo(InfoIndex).FlagNetBiosName Then
                    strInfo = strInfo & "NetBios Name   = " & DeviceInfo(InfoIndex).NetBiosName & vbCrLf
                End If

                DeviceInfo(InfoIndex).FlagMacAddress = ExtractMAC(DeviceInfo(InfoIndex).MACAddress, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_MAC_ADDRESS)
                If DeviceInfo(InfoIndex).FlagMacAddress Then
                    strInfo = strInfo & "Mac Address    = " & Common.MAC_ITF_to_MACString(DeviceInfo(InfoIndex).MACAddress, ":") & vbCrLf
                End If

                DeviceInfo(InfoIndex).FlagIPDevice = ExtractIP(DeviceInfo(InfoIndex).IPDevice, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_IP_ADDRESS)
                If DeviceInfo(InfoIndex).FlagIPDevice Then
                    strInfo = strInfo & "IP Address     = " & Common.IPNumberToString(DeviceInfo(InfoIndex).IPDevice) & vbCrLf
                End If

                DeviceInfo(InfoIndex).FlagNetMask = ExtractIP(DeviceInfo(InfoIndex).NetMask, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_NETMASK)
                If DeviceInfo(InfoIndex).FlagNetMask Then
                    strInfo = strInfo & "Subnet Mask    = " & Common.IPNumberToString(DeviceInfo(InfoIndex).NetMask) & vbCrLf
                End If

                DeviceInfo(InfoIndex).FlagGateway = ExtractIP(DeviceInfo(InfoIndex).Gateway, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_GATEWAY)
                If DeviceInfo(InfoIndex).FlagGateway Then
                    strInfo = strInfo & "Gateway        = " & Common.IPNumberToString(DeviceInfo(InfoIndex).Gateway) & vbCrLf
                End If

                DeviceInfo(InfoIndex).FlagDNS = ExtractIP(DeviceInfo(InfoIndex).DNS, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_DNS)
                If DeviceInfo(InfoIndex).FlagDNS Then
                    strInfo = strInfo & "DNS            = " & Common.IPNumberToString(DeviceInfo(InfoIndex).DNS) & vbCrLf
                End If

                DeviceInfo(InfoIndex).FlagWins = ExtractIP(DeviceInfo(InfoIndex).Wins, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_WINS)
                If DeviceInfo(InfoIndex).FlagWins Then
                    strInfo = strInfo & "WINS           = " & Common.IPNumberToString(DeviceInfo(InfoIndex).Wins) & vbCrLf
                End If

                DeviceInfo(InfoIndex).FlagTimeServer = ExtractIP(DeviceInfo(InfoIndex).TimeServer, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_TIMESERVER)
                If DeviceInfo(InfoIndex).FlagTimeServer Then
                    strInfo = strInfo & "Time Server    = " & Common.IPNumberToString(DeviceInfo(InfoIndex).TimeServer) & vbCrLf
                End If

                DeviceInfo(InfoIndex).FlagDhcp = ExtractBoolean(DeviceInfo(InfoIndex).Dhcp, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_DHCP)
                If DeviceInfo(InfoIndex).FlagDhcp Then
                    ' IIf turns the decoded flag into "Yes" or "No".
                    strInfo = strInfo & "DHCP           = " & IIf(DeviceInfo(InfoIndex).Dhcp, "Yes", "No") & vbCrLf
                End If

                DeviceInfo(InfoIndex).FlagWiFiRadioSNR = ExtractLong(DeviceInfo(InfoIndex).WiFiRadioSNR, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_WIFI_RADIO_SNR)
                If DeviceInfo(InfoIndex).FlagWiFiRadioSNR Then
                    strInfo = strInfo & "WiFi Radio SNR = " & DeviceInfo(InfoIndex).WiFiRadioSNR.ToString & vbCrLf
                End If

                DeviceInfo(InfoIndex).FlagWiFiStatus = ExtractLong(DeviceInfo(InfoIndex).WiFiStatus, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_WIFI_STATUS)
                If DeviceInfo(InfoIndex).FlagWiFiStatus Then
                    strInfo = strInfo & "WiFi Status    = " & DeviceInfo(InfoIndex).WiFiStatus.ToString & vbCrLf
                End If

                strInfo = strInfo & vbCrLf & "-- Flash Information --" & vbCrLf

                DeviceInfo(InfoIndex).FlagFFSTotalSize = ExtractLong(DeviceInfo(InfoIndex).FFSTotalSize, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_FFS_TOTAL_SIZE)
                If DeviceInfo(InfoIndex).FlagFFSTotalSize Then
                    strInfo = strInfo & "FFS Total Size         = " & DeviceInfo(InfoIndex).FFSTotalSize.ToString & vbCrLf
                End If

                DeviceInfo(InfoIndex).FlagFFSDeadSize = ExtractLong(DeviceInfo(InfoIndex).FFSDeadSize, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_FFS_DEAD_SIZE)
                If DeviceInfo(InfoIndex).FlagFFSDeadSize Then
                    strInfo = strInfo & "FFS Dead Size          = " & DeviceInfo(InfoIndex).FFSDeadSize.ToString & vbCrLf
                End If

                DeviceInfo(InfoIndex).FlagFFSFreeSize = ExtractLong(DeviceInfo(InfoIndex).FFSFreeSize, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_FFS_FREE_SIZE)
                If DeviceInfo(InfoIndex).FlagFFSFreeSize Then
                    strInfo = strInfo & "FFS Free Size          = " & DeviceInfo(InfoIndex).FFSFreeSize.ToString & vbCrLf
                End If

                DeviceInfo(InfoIndex).FlagFFSUsedSize = ExtractLong(DeviceInfo(InfoIndex).FFSUsedSize, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_FFS_USED_SIZE)
                If DeviceInfo(InfoIndex).FlagFFSUsedSize Then
                    strInfo = strInfo & "FFS Used Size          = " & DeviceInfo(InfoIndex).FFSUsedSize.ToString & vbCrLf
                End If

                ' Check on the availabilty of HD of the device
                DeviceInfo(InfoIndex).FlagHDTotalSize = ExtractLong(DeviceInfo(InfoIndex).HDTotalSize, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_HD_TOTAL_SIZE)
                If DeviceInfo(InfoIndex).FlagHDTotalSize Then
                    strInfo = strInfo & "HD Total Size          = " & DeviceInfo(InfoIndex).HDTotalSize.ToString & vbCrLf
                End If


                DeviceInfo(InfoIndex).FlagHDFreeSize = ExtractLong(DeviceInfo(InfoIndex).HDFreeSize, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_HD_FREE_SIZE)
                If DeviceInfo(InfoIndex).FlagHDFreeSize Then
                    strInfo = strInfo & "HD Free Size           = " & DeviceInfo(InfoIndex).HDFreeSize.ToString & vbCrLf
                End If

                DeviceInfo(InfoIndex).FlagHDUsedSize = ExtractLong(DeviceInfo(InfoIndex).HDUsedSize, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_HD_USED_SIZE)
                If DeviceInfo(InfoIndex).FlagHDUsedSize Then
                    strInfo = strInfo & "HD Used Size           = " & DeviceInfo(InfoIndex).HDUsedSize.ToString & vbCrLf
                End If

                DeviceInfo(InfoIndex).FlagHDTotalClusters = ExtractLong(DeviceInfo(InfoIndex).HDTotalClusters, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_HD_TOTAL_CLUSTERS)
                If DeviceInfo(InfoIndex).FlagHDTotalClusters Then
                    strInfo = strInfo & "HD Total Cluster       = " & DeviceInfo(InfoIndex).HDTotalClusters.ToString & vbCrLf
                End If

                DeviceInfo(InfoIndex).FlagHDBytesPerSector = ExtractLong(DeviceInfo(InfoIndex).HDBytesPerSector, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_HD_BYTES_PER_SECTOR)
                If DeviceInfo(InfoIndex).FlagHDBytesPerSector Then
                    strInfo = strInfo & "HD Bytes Per Sector    = " & DeviceInfo(InfoIndex).HDBytesPerSector.ToString & vbCrLf
                End If

                DeviceInfo(InfoIndex).FlagHDSectorsPerClusters = ExtractLong(DeviceInfo(InfoIndex).HDSectorsPerClusters, Infor, Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_HD_SECTORS_PER_CLUSTER)
                If DeviceInfo(InfoIndex).FlagHDSectorsPerClusters Then
                    strInfo = strInfo & "HD Sectors per Cluster = " & DeviceInfo(InfoIndex).HDSectorsPerClusters.ToString & vbCrLf
                End If

                ' Update the RalvinexDevice module with the new data
                Device.Info = DeviceInfo(InfoIndex)

                ' Final Values:
                Text = strInfo
                ' Set only after every section has been appended and Device.Info updated.
                uiOK = True
            End If
        End If

        ' Reached on every path except the early exit after a failed info read.
        Call DisplayITF_Status(Status)

        GetInfo = uiOK

    End Function

    ' Date_Read
    Public Function Date_Read(ByVal Device As Ralvinex_Device, ByRef Day As Integer, ByRef Month As Integer, ByRef Year As Integer) As Boolean
        ' A zero return means success. Day, Month and Year are written only then, so after a
        ' failure the caller's variables keep their values.
        Dim devicedate As Type_ITF_Date

        If itf_ethNamingReadDate(lngNHandle, Device.SYS_NamingIndex, devicedate) = 0 Then
            Day = devicedate.dDay
            Month = devicedate.dMonth
            Year = devicedate.dYear
            Return True
        End If

        Return False
    End Function

    ' Date_Write
    Public Function Date_Write(ByVal Device As Ralvinex_Device, ByVal Day As Integer, ByVal Month As Integer, ByVal Year As Integer) As Boolean
        ' The values are copied as given; no range check is made here.
        Dim devicedate As Type_ITF_Date
        devicedate.dDay = Day
        devicedate.dMonth = Month
        devicedate.dYear = Year

        If itf_ethNamingWriteDate(lngNHandle, Device.SYS_NamingIndex, devicedate) = 0 Then
            Return True
        End If

        Return False
    End Function

    ' Time_Read
    Public Function Time_Read(ByVal Device As Ralvinex_Device, ByRef Hour As Integer, ByRef Minutes As Integer, ByRef Seconds As Integer, ByRef Milliseconds As Integer) As Boolean
        ' Same pattern as Date_Read: the four outputs are written only when the native call
        ' returns 0.
        Dim deviceTime As Type_ITF_Time

        If itf_ethNamingReadTime(lngNHandle, Device.SYS_NamingIndex, deviceTime) = 0 Then
            Hour = deviceTime.tHour
            Minutes = deviceTime.tMinute
            Seconds = deviceTime.tSecond
            Milliseconds = deviceTime.tMillisecond
            Return True
        End If
        Return False
    End Function

    ' Time_Write
    Public Function Time_Write(ByVal Device As Ralvinex_Device, ByVal Hour As Integer, ByVal Minutes As Integer, ByVal Seconds As Integer, ByVal Milliseconds As Integer) As Boolean
        ' The values are copied into the time structure as given, with no range check.
        Dim deviceTime As Type_ITF_Time
        deviceTime.tHour = Hour
        deviceTime.tMinute = Minutes
        deviceTime.tSecond = Seconds
        deviceTime.tMillisecond = Milliseconds

        If itf_ethNamingWriteTime(lngNHandle, Device.SYS_NamingIndex, deviceTime) = 0 Then
            Return True
        End If

        Return False
    End Function

    ' ErrorList_Reset
    Public Function ErrorList_Reset(ByRef Device As Ralvinex_Device) As Boolean

        ' Clears the device's stored error list with one call. The result stays in Status.
        If Device.SYS_NamingIndex <> -1 Then
            Status = itf_ethNamingResetErrors(lngNHandle, Device.SYS_NamingIndex)
            If Status = Enum_ITF_ERROR_CODE.ITF_OK Then
                Return True
            End If
        Else
            RaiseEvent ErrorEvent(Me, "File_Read", 1000, "Invalid naming id for this device")
        End If

        ErrorList_Reset = False
    End Function

    ' ErrorList_Read
    Public Function ErrorList_Read(ByRef Device As Ralvinex_Device, ByRef Target As String, Optional ByVal Nios As Boolean = False) As Boolean

        ' Requests up to 100 error records (the NIOS variant when Nios is True), polls until done
        ' and fetches the raw bytes. It decodes a fixed header and the records into ErrorList and
        ' renders a text report with boot and per-error times derived from the PC clock. Any
        ' failure, or a buffer too short for the header or the records, returns False and leaves
        ' Target unchanged.
        Dim Data() As Byte, devicestatus As Type_ITF_ethNamingAsynchStatus, devicerstatus As Integer, SystemTime As SYSTEMTIME
        Dim lngSize As Integer, ErrorList As Type_ITF_DeviceErrorsList
        Dim i As Integer, ptr As Integer
        Dim str As String, tErrorTime As System.DateTime, timer As Double

        ErrorList = New Type_ITF_DeviceErrorsList()
        ErrorList.Initialize()

        If Device.SYS_NamingIndex <> -1 Then

            '###########################################################

            If Nios Then
                ' 100 is the ErrorsNumber argument, the count of records requested.
                Status = itf_ethNamingAsynchReadErrorsNIOSM12(lngNHandle, Device.SYS_NamingIndex, 100)
            Else
                Status = itf_ethNamingAsynchReadErrors(lngNHandle, Device.SYS_NamingIndex, 100)
            End If

            If Status <> Enum_ITF_ERROR_CODE.ITF_OK Then
                GoTo ErrorHandler
            End If

            Do
                Status = itf_ethNamingAsynchGetStatus(lngNHandle, devicestatus)
                If Status <> Enum_ITF_ERROR_CODE.ITF_OK Then
                    GoTo ErrorHandler
                End If

                ' Polls without sleeping while DoEvents pumps messages, until IsFinished becomes
                ' non-zero.
                Application.DoEvents()
            Loop While devicestatus.IsFinished = 0

            If devicestatus.Status <> Enum_ITF_ERROR_CODE.ITF_OK Then
                GoTo ErrorHandler
            End If

            ' First fetch with a 1,048,576-byte request. On ITF_ERROR_DIMENSION the needed size
            ' comes back in devicerstatus and one retry follows.
            lngSize = 1024 * 1024
            ReDim Data(lngSize)
            Status = itf_ethNamingAsynchGetData(lngNHandle, Data, lngSize, devicerstatus)

            If Status = Enum_ITF_ERROR_CODE.ITF_ERROR_DIMENSION Then
                lngSize = devicerstatus
                ReDim Data(lngSize)
                Status = itf_ethNamingAsynchGetData(lngNHandle, Data, lngSize, devicerstatus)
            End If

            If Status <> Enum_ITF_ERROR_CODE.ITF_OK Then
                GoTo ErrorHandler
            End If

            ' Per gestire wrap della timer di sistema
            GetLocalTime(SystemTime)

            ' The header fields read below span 104 bytes
            If Data.Length < 104 Then
                GoTo ErrorHandler
            End If

            ' Header layout in bytes: description 40, date 16, time 12, then nine 32-bit integers
            ' at offsets 68 to 100, 104 bytes in all. BitConverter reads them in the PC's byte
            ' order.
            ptr = 0
            ' HEADER
            Marshal.Copy(Data, ptr, Marshal.UnsafeAddrOfPinnedArrayElement(ErrorList.Header.prgdesc, 0), 40) : ptr += 40
            ' 40
            Marshal.Copy(Data, ptr, Marshal.UnsafeAddrOfPinnedArrayElement(ErrorList.Header.prgdate, 0), 16) : ptr += 16

            ' 56
            Marshal.Copy(Data, ptr, Marshal.UnsafeAddrOfPinnedArrayElement(ErrorList.Header.prgtime, 0), 12) : ptr += 12

            ' 68
            ErrorList.Header.ErrorCount = BitConverter.ToInt32(Data, ptr) : ptr += 4
            ' 72
            ErrorList.Header.maxerrorevent = BitConverter.ToInt32(Data, ptr) : ptr += 4
            ' 76
            ErrorList.Header.mssystemtimer = BitConverter.ToInt32(Data, ptr) : ptr += 4
            ' 80
            ErrorList.Header.freemem = BitConverter.ToInt32(Data, ptr) : ptr += 4
            ' 84
            ErrorList.Header.allocmem = BitConverter.ToInt32(Data, ptr) : ptr += 4
            ' 88
            ErrorList.Header.freestack = BitConverter.ToInt32(Data, ptr) : ptr += 4
            ' 92
            ErrorList.Header.notused(0) = BitConverter.ToInt32(Data, ptr) : ptr += 4
            ' 96
            ErrorList.Header.notused(1) = BitConverter.ToInt32(Data, ptr) : ptr += 4
            ' 100
            ErrorList.Header.ListErrNumber = BitConverter.ToInt32(Data, ptr)

            '-----------------------------------

            ' ERROR LIST
            ptr = Len(ErrorList.Header)

            ' Each error record takes 128 bytes
            If ErrorList.Header.ListErrNumber < 0 OrElse ptr < 0 OrElse _
               (ErrorList.Header.ListErrNumber > 0 AndAlso CLng(ptr) + CLng(ErrorList.Header.ListErrNumber) * 128L > CLng(Data.Length)) Then
                GoTo ErrorHandler
            End If

            ' Records start at Len(ErrorList.Header) and take 128 bytes each: 64 message, 4 code,
            ' 32 file and seven 4-byte integers. With ptr 104 and 3 records, the check above needs
            ' 104 + 3 × 128 = 488 bytes. ListErrNumber 0 gives an empty array.
            ReDim ErrorList.Errors(ErrorList.Header.ListErrNumber - 1)

            For i = 0 To ErrorList.Header.ListErrNumber - 1
                ErrorList.Errors(i).Initialize()

                With ErrorList.Errors(i)
                    Marshal.Copy(Data, ptr, Marshal.UnsafeAddrOfPinnedArrayElement(.errormsg, 0), 64) : ptr += 64
                    .errorcod = BitConverter.ToInt32(Data, ptr) : ptr += 4
                    ' 68 
                    Marshal.Copy(Data, ptr, Marshal.UnsafeAddrOfPinnedArrayElement(.errorfile, 0), 32) : ptr += 32
                    ' 100
                    .errorfileline = BitConverter.ToInt32(Data, ptr) : ptr += 4
                    ' 104
                    .mssystemtimer = BitConverter.ToInt32(Data, ptr) : ptr += 4
                    ' 108
                    .freemem = BitConverter.ToInt32(Data, ptr) : ptr += 4
                    ' 112
                    .allocmem = BitConverter.ToInt32(Data, ptr) : ptr += 4
                    ' 116
                    .freestack = BitConverter.ToInt32(Data, ptr) : ptr += 4
                    ' 120
                    .notused(0) = BitConverter.ToInt32(Data, ptr) : ptr += 4
                    ' 124
                    .notused(1) = BitConverter.ToInt32(Data, ptr) : ptr += 4
                End With
            Next i

            '--------------------------
            str = ""
            With ErrorList
                Dim enc As System.Text.ASCIIEncoding

                ' Boot time uses the header timer as the reference and 0 as the record timer,
                ' measured against the local PC time read by GetLocalTime before decoding.
                tErrorTime = SystemTimerToDate(SystemTime, .Header.mssystemtimer, 0)

                str = str & "Boot time: " & ControlChars.Tab & ControlChars.Tab & CStr(tErrorTime)

                ' Convert from byte to char
                enc = New System.Text.ASCIIEncoding()
                str = str & vbCrLf & "Program description: " & ControlChars.Tab & TrimZero(enc.GetString(.Header.prgdesc))
                str = str & vbCrLf & "Compilation Date: " & ControlChars.Tab & ControlChars.Tab & TrimZero(enc.GetString(.Header.prgdate))
                str = str & " " & TrimZero(enc.GetString(.Header.prgtime))

                ' Se il contatore della timer e' disposto male	
                If .Header.mssystemtimer < 0 Then timer = .Header.mssystemtimer + 4294967295.0# Else timer = .Header.mssystemtimer
                ' A negative reading is shifted up by 4294967295 before printing: -1000 prints as
                ' 4294966295.
                str = str & vbCrLf & "system timer (ms): " & ControlChars.Tab & ControlChars.Tab & timer
                str = str & vbCrLf & "Free memory (bytes): " & ControlChars.Tab & CStr(.Header.freemem)
                str = str & vbCrLf & "Used memory (bytes): " & ControlChars.Tab & CStr(.Header.allocmem)
                str = str & vbCrLf & "Free stack (bytes): " & ControlChars.Tab & ControlChars.Tab & CStr(.Header.freestack)
                str = str & vbCrLf & "Errors buffer size: " & ControlChars.Tab & ControlChars.Tab & CStr(.Header.maxerrorevent)
                str = str & vbCrLf & "Total errors count: " & ControlChars.Tab & ControlChars.Tab & CStr(.Header.ErrorCount)
                str = str & vbCrLf & "List errors number : " & ControlChars.Tab & ControlChars.Tab & CStr(.Header.ListErrNumber)

                If .Header.ListErrNumber > 0 Then
                    For i = 0 To .Header.ListErrNumber - 1
                        tErrorTime = SystemTimerToDate(SystemTime, .Header.mssystemtimer, .Errors(i).mssystemtimer)
                        ' Errors are numbered down from the total: with ErrorCount 57 and three
                        ' listed records, they show as 57, 56 and 55. Each time comes from
                        ' SystemTimerToDate with the header timer and that record's timer.
                        str = str & vbCrLf & vbCrLf & "-> Error n. " & CStr(.Header.ErrorCount - i) & " - " & tErrorTime & " <---------------------------------"
                        If .Errors(i).mssystemtimer < 0 Then timer = .Errors(i).mssystemtimer + 4294967295.0# Else timer = .Errors(i).mssystemtimer
                        str = str & vbCrLf & "System timer (ms): " & ControlChars.Tab & ControlChars.Tab & CStr(timer)
                        ' Convert from byte to char
                        str = str & vbCrLf & "Error message: " & ControlChars.Tab & ControlChars.Tab & TrimZero(enc.GetString(.Errors(i).errormsg))
                        str = str & vbCrLf & "Error code: " & ControlChars.Tab & ControlChars.Tab & CStr(.Errors(i).errorcod)
                        str = str & vbCrLf & "Source file: " & ControlChars.Tab & ControlChars.Tab & TrimZero(enc.GetString(.Errors(i).errorfile))
                        str = str & vbCrLf & "Source file line: " & ControlChars.Tab & ControlChars.Tab & CStr(.Errors(i).errorfileline)
                        str = str & vbCrLf & "Free memory (bytes): " & ControlChars.Tab & CStr(.Errors(i).freemem)
                        str = str & vbCrLf & "Used memory (bytes): " & ControlChars.Tab & CStr(.Errors(i).allocmem)
                        str = str & vbCrLf & "Free stack (bytes): " & ControlChars.Tab & ControlChars.Tab & CStr(.Errors(i).freestack)
                    Next i

                End If

            End With

            ' Target is assigned only here, after the full report has been built.
            Target = str
            Return True

            '###########################################################

        Else
            RaiseEvent ErrorEvent(Me, "File_Read", 1000, "Invalid naming id for this device")
        End If

ErrorHandler:
        Return False

    End Function

    ''' <summary>
    ''' The parameter named Status hides the class field here, so the field is not updated. The
    ''' value is passed as the output state, and a zero return means success.
    ''' </summary>
    Public Function Outputs_Set(ByVal Device As Ralvinex_Device, ByVal Status As Integer) As Boolean
        If itf_ethNamingDigitalIO(lngNHandle, Device.SYS_NamingIndex, Status) = 0 Then
            Return True
        End If

        Return False

    End Function

#End Region

#Region "Module Private Implementation"
    ''' <summary>
    ''' Searches the info buffer for the tag and confirms that the word at the returned offset is
    ''' the tag. It then reads the word just past the header: 0 becomes False, anything else True.
    ''' It returns whether the tag was found and leaves bool unchanged otherwise.
    ''' </summary>
    Private Function ExtractBoolean(ByRef bool As Boolean, ByRef InfoBuffer() As Integer, ByVal code As Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE) As Boolean
        Dim i As Integer, startaddress As Integer
        Dim stcParamHdr As Type_ITF_ParameterHeader, search As Integer

        ' A result of 0 is treated as found, with the tag's byte offset in startaddress. The
        ' length passed is UBound × 4, e.g. 1024 bytes for a 257-element buffer.
        search = itf_SearchParameter(startaddress, InfoBuffer, (UBound(InfoBuffer) * 4), code)
        If search = 0 Then
            ' Byte offset to Integer index: offset 40 gives index 10. The value starts
            ' Len(stcParamHdr) bytes further on. The division is exact for offsets that are
            ' multiples of 4.
            i = CType(startaddress / 4, Integer)
            If InfoBuffer(i) = code Then
                i = CType((startaddress + Len(stcParamHdr)) / 4, Integer)
                If InfoBuffer(i) = 0 Then bool = False Else bool = True
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Same lookup as the other Extract helpers, but the search and the tag check both use the
    ''' MAC-address tag. The structure is rebuilt by RawDeserialize from the Integers after the
    ''' header.
    ''' </summary>
    Private Function ExtractMAC(ByRef MAC As Type_ITF_MacAddress, ByRef InfoBuffer() As Integer, ByVal code As Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE) As Boolean
        Dim i As Integer, startaddress As Integer
        Dim stcParamHdr As Type_ITF_ParameterHeader, search As Integer

        search = itf_SearchParameter(startaddress, InfoBuffer, (UBound(InfoBuffer) * 4), Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_MAC_ADDRESS)

        If search = 0 Then
            i = CType(startaddress / 4, Integer)
            If InfoBuffer(i) = Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_MAC_ADDRESS Then


                i = CType((startaddress + Len(stcParamHdr)) / 4, Integer)

                MAC = CType(RawDeserialize(InfoBuffer, i, MAC), Type_ITF_MacAddress)

                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Reads DataSize from the word after the tag and rounds it up to whole words. It copies that
    ''' many bytes following the header into a byte array, decodes them as ASCII and cuts the result
    ''' at the first NUL.
    ''' </summary>
    Private Function ExtractString(ByRef strInfo As String, ByVal InfoBuffer() As Integer, ByVal code As Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE) As Boolean

        Dim stcParamHdr As Type_ITF_ParameterHeader, search As Integer, startaddress As Integer
        Dim i As Integer

        search = itf_SearchParameter(startaddress, InfoBuffer, (UBound(InfoBuffer) * 4), code)

        If search = 0 Then
            i = CType(startaddress / 4, Integer)
            If InfoBuffer(i) = code Then
                stcParamHdr.code = InfoBuffer(i)
                stcParamHdr.DataSize = InfoBuffer(i + 1)

                Dim Dimension, fullsize As Integer

                Dimension = stcParamHdr.DataSize

                ' With DataSize 12 no rounding occurs, and 3 words (12 bytes) land in a 13-byte
                ' array. With DataSize 11, Dimension becomes 15, and 4 words (16 bytes) land in a
                ' 16-byte array.
                fullsize = (Dimension \ 4) * 4

                If Dimension <> fullsize Then
                    Dimension = Dimension + 4
                End If

                Dim info() As Byte
                ReDim info(Dimension)

                i = CType((startaddress + Len(stcParamHdr)) / 4, Integer)

                Buffer.BlockCopy(InfoBuffer, i * 4, info, 0, CType(Dimension / 4, Integer) * 4)

                Dim enc As System.Text.ASCIIEncoding = New System.Text.ASCIIEncoding()
                Dim rv As String = enc.GetString(info)

                strInfo = TrimZero(rv)

                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Fixed date tag. The structure is rebuilt by RawDeserialize from the Integers after the
    ''' header, and a False result leaves DateDevice unchanged.
    ''' </summary>
    Private Function ExtractDate(ByRef DateDevice As Type_ITF_Date, ByRef InfoBuffer() As Integer) As Boolean
        Dim stcParamHdr As Type_ITF_ParameterHeader, search As Integer
        Dim i As Integer, startaddress As Integer

        search = itf_SearchParameter(startaddress, InfoBuffer, (UBound(InfoBuffer) * 4), Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_DATE)
        If search = 0 Then
            i = CType(startaddress / 4, Integer)

            If InfoBuffer(i) = Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_DATE Then
                i = CType((startaddress + Len(stcParamHdr)) / 4, Integer)

                DateDevice = CType(RawDeserialize(InfoBuffer, i, DateDevice), Type_ITF_Date)

                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Fixed time tag, decoded the same way as the date.
    ''' </summary>
    Private Function ExtractTime(ByRef TimeDevice As Type_ITF_Time, ByRef InfoBuffer() As Integer) As Boolean
        Dim stcParamHdr As Type_ITF_ParameterHeader, search As Integer
        Dim i As Integer, startaddress As Integer

        search = itf_SearchParameter(startaddress, InfoBuffer, (UBound(InfoBuffer) * 4), Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_TIME)
        If search = 0 Then
            i = CType(startaddress / 4, Integer)

            If InfoBuffer(i) = Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE.ITF_ETH_NAMING_TIME Then
                i = CType((startaddress + Len(stcParamHdr)) / 4, Integer)

                TimeDevice = CType(RawDeserialize(InfoBuffer, i, TimeDevice), Type_ITF_Time)

                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Trims spaces first and then cuts at the first NUL, so "ABC" followed by NULs gives "ABC",
    ''' while "AB " followed by a NUL keeps its trailing space.
    ''' </summary>
    Private Function TrimZero(ByVal Stringa As String) As String
        Stringa = Trim(Stringa)
        Dim i As Integer
        i = InStr(Stringa, Chr(0))
        If i > 0 Then
            Stringa = Microsoft.VisualBasic.Left(Stringa, i - 1)
        End If
        TrimZero = Stringa

    End Function

    ''' <summary>
    ''' Decodes the address structure that follows the header of the tagged entry. It returns False
    ''' and leaves IP unchanged when the tag is absent.
    ''' </summary>
    Private Function ExtractIP(ByRef IP As Type_ITF_AddressIP, ByRef InfoBuffer() As Integer, ByVal code As Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE) As Boolean
        Dim i As Integer, startaddress As Integer
        Dim stcParamHdr As Type_ITF_ParameterHeader, search As Integer

        search = itf_SearchParameter(startaddress, InfoBuffer, (UBound(InfoBuffer) * 4), code)

        If search = 0 Then
            i = CType(startaddress / 4, Integer)
            If InfoBuffer(i) = code Then

                'Read returned value
                i = CType((startaddress + Len(stcParamHdr)) / 4, Integer)

                IP = CType(RawDeserialize(InfoBuffer, i, IP), Type_ITF_AddressIP)

                Return True
            Else
                Return False
            End If
        Else
            Return False

        End If

    End Function

    ''' <summary>
    ''' The value is the single Integer after the header. Long fields in Type_DeviceInfo pass
    ''' through this Integer parameter, so they carry 32-bit values: -5 stays -5 after widening.
    ''' </summary>
    Private Function ExtractLong(ByRef Value As Integer, ByRef InfoBuffer() As Integer, ByVal code As Enum_ITF_ETHERNET_NAMING_PARAMETER_CODE) As Boolean

        Dim i As Integer, startaddress As Integer
        Dim stcParamHdr As Type_ITF_ParameterHeader, search As Integer

        search = itf_SearchParameter(startaddress, InfoBuffer, (UBound(InfoBuffer) * 4), code)

        If search = 0 Then
            i = CType(startaddress / 4, Integer)

            If InfoBuffer(i) = code Then
                i = CType((startaddress + Len(stcParamHdr)) / 4, Integer)

                Value = InfoBuffer(i)

                Return True
            Else
                Return False
            End If
        Else
            Return False

        End If

    End Function

    Private Function IP_ITF_to_IPString(ByRef IP_ITF As Type_ITF_AddressIP) As String
        IP_ITF_to_IPString = IP_ITF.Adr1.ToString("d3") & "." & IP_ITF.Adr2.ToString("d3") & "." & IP_ITF.Adr3.ToString("d3") & "." & IP_ITF.Adr4.ToString("d3")
    End Function

    ''' <summary>
    ''' Maps a device millisecond timer to a PC date. Negative readings are shifted up by
    ''' 4294967295, itf_DiffSystemTime receives PCDate and the difference SystemTimer − PCTimer and
    ''' fills ds, and ds's fields build the result. A failing native call or invalid fields return
    ''' the date parsed from "1/1/1" under the current culture. It also writes the shared Status
    ''' field.
    ''' </summary>
    Private Function SystemTimerToDate(ByRef PCDate As SYSTEMTIME, ByVal PCTimer As Double, ByVal SystemTimer As Double) As System.DateTime
        On Error Resume Next

        Dim ds As SYSTEMTIME

        ' Se il contatore della timer e' disposto male	
        If PCTimer < 0 Then PCTimer = PCTimer + 4294967295.0#
        If SystemTimer < 0 Then SystemTimer = SystemTimer + 4294967295.0#

        Status = itf_DiffSystemTime(ds, PCDate, SystemTimer - PCTimer)
        If Status <> Enum_ITF_ERROR_CODE.ITF_OK Then
            Return CDate(CStr(1) + "/" + CStr(1) + "/" + CStr(1))
        End If

        ' Clearing Err first means Err.Number afterwards reflects only the New Date call made
        ' under On Error Resume Next.
        Err.Clear()
        SystemTimerToDate = New Date(ds.wYear, ds.wMonth, ds.wDay, ds.wHour, ds.wMinute, ds.wSecond)

        If Err.Number <> 0 Then
            Return CDate(CStr(1) + "/" + CStr(1) + "/" + CStr(1))
        End If

    End Function

    ''' <summary>
    ''' Marshals the structure into unmanaged memory and copies it out, giving an array exactly
    ''' Marshal.SizeOf bytes long.
    ''' </summary>
    Private Shared Function RawSerializeInt8(ByRef Anything As Object) As Byte()
        Dim buffer As IntPtr
        Dim rawdatas() As Byte
        Dim rawsize As Integer = Marshal.SizeOf(Anything)
        ReDim rawdatas(rawsize - 1)
        buffer = Marshal.AllocHGlobal(rawsize)
        Marshal.StructureToPtr(Anything, buffer, False)
        Marshal.Copy(buffer, rawdatas, 0, rawsize)
        Marshal.FreeHGlobal(buffer)
        Return rawdatas
    End Function

    ''' <summary>
    ''' Same approach for Integers: a 12-byte structure gives an array with upper bound 3 (four
    ''' elements), of which the first three are filled.
    ''' </summary>
    Private Shared Function RawSerializeInt32(ByRef Anything As Object) As Integer()
        Dim buffer As IntPtr
        Dim rawdatas() As Integer
        Dim rawsize As Integer = Marshal.SizeOf(Anything)
        ReDim rawdatas(CInt(rawsize / 4))
        buffer = Marshal.AllocHGlobal(rawsize)
        Marshal.StructureToPtr(Anything, buffer, False)
        Marshal.Copy(buffer, rawdatas, 0, CInt(rawsize / 4))
        Marshal.FreeHGlobal(buffer)
        Return rawdatas
    End Function

    ''' <summary>
    ''' Copies Len(DestinationStructure) bytes starting at offset into unmanaged memory and reads
    ''' back a new structure of the same type. DestinationStructure supplies only the size and type.
    ''' Returns Nothing when that size exceeds the array length.
    ''' </summary>
    Private Shared Function RawDeserialize(ByVal rawdatas() As Byte, ByVal offset As Integer, ByVal DestinationStructure As Object) As Object
        Dim buffer As IntPtr
        Dim rawsize As Short = CShort(Len(DestinationStructure))
        If rawsize > rawdatas.Length Then
            Return Nothing
        Else
            buffer = Marshal.AllocHGlobal(rawsize)
            Marshal.Copy(rawdatas, offset, buffer, rawsize)
            Dim retobj As Object = Marshal.PtrToStructure(buffer, DestinationStructure.GetType())
            Marshal.FreeHGlobal(buffer)
            Return retobj
        End If
    End Function

    ''' <summary>
    ''' Here offset counts Integers, and rawsize / 4 Integers are copied: a 4-byte structure takes
    ''' one word.
    ''' </summary>
    Private Shared Function RawDeserialize(ByVal rawdatas() As Integer, ByVal offset As Integer, ByVal DestinationStructure As Object) As Object
        Dim buffer As IntPtr
        Dim rawsize As Short = CShort(Len(DestinationStructure))
        If rawsize > rawdatas.Length Then
            Return Nothing
        Else
            buffer = Marshal.AllocHGlobal(rawsize)
            Marshal.Copy(rawdatas, offset, buffer, CInt(rawsize / 4))
            Dim retobj As Object = Marshal.PtrToStructure(buffer, DestinationStructure.GetType())
            Marshal.FreeHGlobal(buffer)
            Return retobj
        End If
    End Function

    Private Function ConvertAddressToString(ByRef bytesAddr() As Byte) As String
        Dim address As System.Net.IPAddress = New System.Net.IPAddress(bytesAddr)
        Return address.ToString()
    End Function

    ' Returns the local PC addresses (address-mask), loopback excluded
    Public Function GetLocalPCIPAddresses(ByRef TargetStringArray() As String) As Boolean
        Dim TableSize As Integer
        Dim TableBuffer() As Byte
        Dim IPTable As MIB_IPADDRTABLE = New MIB_IPADDRTABLE()
        IPTable.Initialize()

        On Error GoTo ErrorHandler

        Dim intI As Integer
        Dim AddressBytes() As Byte, MaskBytes() As Byte
        Dim AddressCount As Integer, Offset As Integer
        Dim strAddress As String
        Dim intJ As Integer

        ' With a zero size the call fills no data; it only sets TableSize to the required number
        ' of bytes.
        GetIpAddrTable(0, TableSize, True)
        If TableSize > 0 Then
            ReDim TableBuffer(TableSize - 1)
            GetIpAddrTable(TableBuffer(0), TableSize, False)
            CopyMemory2(IPTable.dEntrys, TableBuffer(0), 4)

            ' Sized for every row but one: 3 rows, one of them loopback, give slots 0 and 1.
            ReDim TargetStringArray(IPTable.dEntrys - 2)
            AddressCount = 0
            ReDim AddressBytes(3)
            ReDim MaskBytes(3)
            For intI = 0 To IPTable.dEntrys - 1
                ' Offset is 4 plus 24 bytes per row: row 2 starts at byte 52.
                Offset = 4 + intI * Len(IPTable.mIPInfo(0))
                IPTable.mIPInfo(intI) = CType(RawDeserialize(TableBuffer, Offset, IPTable.mIPInfo(0)), IPINFO)
                For intJ = 0 To 3
                    AddressBytes(intJ) = TableBuffer(Offset + intJ)
                    MaskBytes(intJ) = TableBuffer(Offset + intJ + 8)
                Next intJ
                strAddress = ConvertAddressToString(AddressBytes)
                If strAddress <> "127.0.0.1" Then
                    TargetStringArray(AddressCount) = strAddress & "-" & ConvertAddressToString(MaskBytes)
                    AddressCount = AddressCount + 1
                End If
            Next intI
            Return True
        End If

        ' A table size of 0 also returns True, with TargetStringArray untouched.
        Return True

ErrorHandler:
        Return False
    End Function

    ' Checks if the two addresses are in the same network of the first mask
    Public Function CheckIfIpAreConnectable(ByRef IP1 As String, ByRef MASK1 As String, ByRef IP2 As String, ByRef MASK2 As String) As Boolean
        ' Parses all four addresses, each needing four dotted parts, and compares IP1 with IP2
        ' octet by octet. Only the octets where MASK1 is exactly 255 are compared.
        Dim parts() As String = Split(IP1, ".")
        Dim ip1Address As Type_ITF_AddressIP
        ip1Address.Adr1 = CInt(parts(0))
        ip1Address.Adr2 = CInt(parts(1))
        ip1Address.Adr3 = CInt(parts(2))
        ip1Address.Adr4 = CInt(parts(3))

        parts = Split(MASK1, ".")
        Dim ip2Address, mask1Address As Type_ITF_AddressIP
        mask1Address.Adr1 = CInt(parts(0))
        mask1Address.Adr2 = CInt(parts(1))
        mask1Address.Adr3 = CInt(parts(2))
        mask1Address.Adr4 = CInt(parts(3))

        parts = Split(IP2, ".")
        ip2Address.Adr1 = CInt(parts(0))
        ip2Address.Adr2 = CInt(parts(1))
        ip2Address.Adr3 = CInt(parts(2))
        ip2Address.Adr4 = CInt(parts(3))

        parts = Split(MASK2, ".")
        Dim mask2Address As Type_ITF_AddressIP
        mask2Address.Adr1 = CInt(parts(0))
        mask2Address.Adr2 = CInt(parts(1))
        mask2Address.Adr3 = CInt(parts(2))
        mask2Address.Adr4 = CInt(parts(3))

        If mask1Address.Adr4 = 255 Then
            If ip1Address.Adr4 <> ip2Address.Adr4 Then Return False
        End If
        If mask1Address.Adr3 = 255 Then
            If ip1Address.Adr3 <> ip2Address.Adr3 Then Return False
        End If
        If mask1Address.Adr2 = 255 Then
            If ip1Address.Adr2 <> ip2Address.Adr2 Then Return False
        End If
        If mask1Address.Adr1 = 255 Then
            If ip1Address.Adr1 <> ip2Address.Adr1 Then Return False
        End If

        Return True
    End Function

#End Region

#Region "Helper Modules"

    '***************************************************************************
    ' Kernel32 Structures, Enums, Constants and API:
    '***************************************************************************

    'lib "kernel32" 
    <System.Runtime.InteropServices.DllImport("kernel32", EntryPoint:="RtlMoveMemory", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> Private Shared Sub CopyMemory(ByVal Destination As IntPtr, ByVal Source As IntPtr, ByVal Length As Integer)
    End Sub

    <System.Runtime.InteropServices.DllImport("kernel32", EntryPoint:="RtlMoveMemory", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> Private Shared Sub CopyMemory2(ByRef Destination As IntPtr, ByRef Source As IntPtr, ByVal Length As Integer)
    End Sub

    'lib kernel32 
    <System.Runtime.InteropServices.DllImport("kernel32", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> Private Shared Sub Sleep(ByVal dwMilliseconds As Integer)
    End Sub


    '**************************************************************************
    ' PINVOKE implementations and types for listing devices on network
    '**************************************************************************

    'lib kernel32
    <System.Runtime.InteropServices.DllImport("kernel32", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Sub GetLocalTime(ByRef lpSystemTime As SYSTEMTIME)
    End Sub

    'iphlpapi
    <System.Runtime.InteropServices.DllImport("IPHlpApi", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function GetIpAddrTable(ByRef pIPAdrTable As Byte, ByRef pdwSize As Integer, ByVal Sort As Integer) As Integer
    End Function

    ''' <summary>
    ''' Pack 1 with five Integers and two Shorts gives 24 bytes, the row stride
    ''' GetLocalPCIPAddresses uses. dwMask begins at byte 8, where the mask bytes are read.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Private Structure IPINFO
        Dim dwAddr As Integer
        Dim dwIndex As Integer
        Dim dwMask As Integer
        Dim dwBCastAddr As Integer
        Dim dwReasmSize As Integer
        Dim unused1 As Short
        Dim unused2 As Short
    End Structure

    '*************************************************************************************************
    'Ethernet Communication Channel 
    '*************************************************************************************************


    <System.Runtime.InteropServices.DllImport("Global_Interface.dll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function itf_ethWethReadImage(ByVal chHandle As Integer, ByVal DeviceIndex As Integer, ByVal pData() As Byte, ByVal DataSize As Integer, ByRef DataRead As Integer) As Integer
    End Function


    '***********************************************************************************************
    '                                             ASINCRONO
    '***********************************************************************************************

    ' Define Naming Asynch Structures
    Friend Structure Type_ITF_ethNamingAsynchStatus
        ''' <summary>
        ''' Filled by itf_ethNamingAsynchGetStatus. IsFinished 0 means the operation is still
        ''' running, Status holds the operation's own result, and BytesWritten and BytesToWrite
        ''' drive TSK progress.
        ''' </summary>
        Dim BytesToRead As Integer
        Dim BytesToWrite As Integer
        Dim BytesWritten As Integer
        Dim BytesRead As Integer
        Dim IsFinished As Integer
        Dim Status As Enum_ITF_ERROR_CODE
    End Structure


    ' Define Asynch List Directory Ethernet Functions
    <System.Runtime.InteropServices.DllImport("Global_Interface.dll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function itf_ethNamingAsynchDir(ByVal chHandle As Integer, ByVal DeviceIndex As Integer) As Integer
    End Function

    <System.Runtime.InteropServices.DllImport("Global_Interface.dll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function itf_ethNamingInitOpenParameter(ByRef par As Type_ITF_ethNamingOpenParameter) As Integer
    End Function

    <System.Runtime.InteropServices.DllImport("Global_Interface.dll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function itf_ethNamingOpen(ByRef par As Type_ITF_ethNamingOpenParameter) As Integer
    End Function

    ''' <summary>
    ''' The handle is passed ByRef, so the native side receives the variable's address.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("Global_Interface.dll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function itf_ethNamingClose(ByRef chHandle As Integer) As Integer
    End Function

    ''' <summary>
    ''' Value is passed by reference, with Size in bytes; every caller passes Len of an Integer,
    ''' which is 4.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("Global_Interface.dll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function itf_ethNamingSetParameter(ByVal chHandle As Integer, ByVal code As Enum_ITF_ETHERNET_NAMING_CHANNEL_CODE_PARAMETER, ByRef Value As Integer, ByVal Size As Integer) As Integer
    End Function

    ''' <summary>
    ''' Called only by WaitDeviceStatus, to read the broadcast setting back from the channel.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("Global_Interface.dll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function itf_ethNamingGetParameter(ByVal chHandle As Integer, ByVal code As Enum_ITF_ETHERNET_NAMING_CHANNEL_CODE_PARAMETER, ByRef Value As Integer, ByVal Size As Integer) As Integer
    End Function

    <System.Runtime.InteropServices.DllImport("Global_Interface.dll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function itf_ethNamingSearch(ByVal chHandle As Integer, ByRef nDevices As Integer, ByRef MaxSize As Integer) As Integer
    End Function

    <System.Runtime.InteropServices.DllImport("Global_Interface.dll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function itf_ethNamingSearchAll(ByVal chHandle As Integer, ByRef nDevices As Integer, ByRef MaxSize As Integer) As Integer
    End Function

    ''' <summary>
    ''' A blittable Integer array is pinned and passed as a pointer to its first element, so the
    ''' native call writes directly into the caller's Infor.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("Global_Interface.dll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function itf_ethNamingGetInfo(ByVal chHandle As Integer, ByVal DeviceIndex As Integer, ByVal pData() As Integer, ByVal DataSize As Integer, ByRef DataRead As Integer) As Integer
    End Function

    <System.Runtime.InteropServices.DllImport("Global_Interface.dll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function itf_ethNamingResetDevice(ByVal chHandle As Integer, ByVal DeviceIndex As Integer) As Integer
    End Function

    ' Define File Ethernet Functions
    <System.Runtime.InteropServices.DllImport("Global_Interface.dll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function itf_ethNamingAsynchWriteFileAsynch(ByVal chHandle As Integer, ByVal DeviceIndex As Integer, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef FileName As String, ByVal pData() As Byte, ByVal DataSize As Integer) As Integer
    End Function

    ''' <summary>
    ''' VBByRefStr passes FileName as a modifiable ANSI buffer and copies any change back to the VB
    ''' string.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("Global_Interface.dll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function itf_ethNamingAsynchReadFile(ByVal chHandle As Integer, ByVal DeviceIndex As Integer, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef FileName As String) As Integer
    End Function

    <System.Runtime.InteropServices.DllImport("Global_Interface.dll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function itf_ethNamingDeleteFile(ByVal chHandle As Integer, ByVal DeviceIndex As Integer, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef FileName As String) As Integer
    End Function

    'Define TSK Ethernet Functions
    <System.Runtime.InteropServices.DllImport("Global_Interface.dll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function itf_ethNamingWriteTsk(ByVal chHandle As Integer, ByVal DeviceIndex As Integer, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef FileName As String) As Integer
    End Function

    <System.Runtime.InteropServices.DllImport("Global_Interface.dll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function itf_ethNamingAsynchWriteTsk(ByVal chHandle As Integer, ByVal DeviceIndex As Integer, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef FileName As String) As Integer
    End Function

    ''' <summary>
    ''' TSK_Write passes the device's write-mode number as PacketSize.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("Global_Interface.dll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function itf_ethNamingAsynchPacketWriteTsk(ByVal chHandle As Integer, ByVal DeviceIndex As Integer, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef FileName As String, ByVal PacketSize As Integer) As Integer
    End Function
    ''' <summary>
    ''' Called by ReadDeviceStatus for a single reading and by WaitDeviceStatus in its polling loop.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("Global_Interface.dll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function itf_ethNamingReadStatus(ByVal chHandle As Integer, ByVal DeviceIndex As Integer, ByRef Status As Type_ITF_ethNamingStatus) As Integer
    End Function


    ' Define FFS and HD Ethernet Functions
    <System.Runtime.InteropServices.DllImport("Global_Interface.dll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function itf_ethNamingFormatFFS(ByVal chHandle As Integer, ByVal DeviceIndex As Integer) As Integer
    End Function

    <System.Runtime.InteropServices.DllImport("Global_Interface.dll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function itf_ethNamingDefragFFS(ByVal chHandle As Integer, ByVal DeviceIndex As Integer) As Integer
    End Function

    <System.Runtime.InteropServices.DllImport("Global_Interface.dll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function itf_ethNamingFormatHD(ByVal chHandle As Integer, ByVal DeviceIndex As Integer, ByVal FormatMode As Enum_ITF_HD_FORMAT_MODE) As Integer
    End Function

    ' Define Misceleanous Ethernet Functions 
    <System.Runtime.InteropServices.DllImport("Global_Interface.dll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function itf_ethNamingLinker(ByVal chHandle As Integer, ByRef MACAddress As Type_ITF_MacAddress) As Integer
    End Function

    <System.Runtime.InteropServices.DllImport("Global_Interface.dll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function itf_ethNamingWriteDate(ByVal chHandle As Integer, ByVal DeviceIndex As Integer, ByRef DateDevice As Type_ITF_Date) As Integer
    End Function

    <System.Runtime.InteropServices.DllImport("Global_Interface.dll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function itf_ethNamingReadDate(ByVal chHandle As Integer, ByVal DeviceIndex As Integer, ByRef DateDevice As Type_ITF_Date) As Integer
    End Function

    <System.Runtime.InteropServices.DllImport("Global_Interface.dll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function itf_ethNamingWriteTime(ByVal chHandle As Integer, ByVal DeviceIndex As Integer, ByRef TimeDevice As Type_ITF_Time) As Integer
    End Function

    <System.Runtime.InteropServices.DllImport("Global_Interface.dll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function itf_ethNamingReadTime(ByVal chHandle As Integer, ByVal DeviceIndex As Integer, ByRef TimeDevice As Type_ITF_Time) As Integer
    End Function

    <System.Runtime.InteropServices.DllImport("Global_Interface.dll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function itf_ethNamingReadErrors(ByVal chHandle As Integer, ByVal DeviceIndex As Integer, ByVal ErrorsNumber As Integer, ByVal pData As Integer, ByVal DataSize As Integer, ByRef DataRead As Integer) As Integer
    End Function

    ''' <summary>
    ''' Variant used by ErrorList_Read when Nios is True; it takes the same record count.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("Global_Interface.dll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function itf_ethNamingAsynchReadErrorsNIOSM12(ByVal chHandle As Integer, ByVal DeviceIndex As Integer, ByVal ErrorsNumber As Integer) As Integer
    End Function

    <System.Runtime.InteropServices.DllImport("Global_Interface.dll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function itf_ethNamingAsynchReadErrors(ByVal chHandle As Integer, ByVal DeviceIndex As Integer, ByVal ErrorsNumber As Integer) As Integer
    End Function


    <System.Runtime.InteropServices.DllImport("Global_Interface.dll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function itf_ethNamingResetErrors(ByVal chHandle As Integer, ByVal DeviceIndex As Integer) As Integer
    End Function


    <System.Runtime.InteropServices.DllImport("Global_Interface.dll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function itf_ethNamingWriteReadCmd(ByVal chHandle As Integer, ByVal DeviceIndex As Integer, ByVal code As Integer, ByVal pUserDataTX As Integer, ByVal UserDataSizeTX As Integer, ByRef pUserDataRX As Integer, ByVal UserDataSizeRX As Integer, ByRef lpBytesRead As Integer) As Integer
    End Function

    <System.Runtime.InteropServices.DllImport("Global_Interface.dll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function itf_ethNamingAsynchAbort(ByVal chHandle As Integer) As Integer
    End Function

    ''' <summary>
    ''' Callers treat ITF_ERROR_DIMENSION as "buffer too small", with the needed size in DataRead,
    ''' and retry once.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("Global_Interface.dll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function itf_ethNamingAsynchGetData(ByVal chHandle As Integer, ByVal pData() As Byte, ByVal DataSize As Integer, ByRef DataRead As Integer) As Integer
    End Function

    <System.Runtime.InteropServices.DllImport("Global_Interface.dll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function itf_ethNamingAsynchGetStatus(ByVal chHandle As Integer, ByRef Status As Type_ITF_ethNamingAsynchStatus) As Integer
    End Function

    ''' <summary>
    ''' Synchronous read with the same size handshake: File_Read's first call with an empty array
    ''' learns the size from DataRead.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("Global_Interface.dll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function itf_ethNamingReadFile(ByVal chHandle As Integer, ByVal DeviceIndex As Integer, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef FileName As String, ByVal pData() As Byte, ByVal DataSize As Integer, ByRef DataRead As Integer) As Integer
    End Function

    ''' <summary>
    ''' Called by TSK_Write before writing.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("Global_Interface.dll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function itf_ethNamingFreeMemory(ByVal chHandle As Integer, ByVal DeviceIndex As Integer) As Integer
    End Function

    <System.Runtime.InteropServices.DllImport("Global_Interface.dll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function itf_ethNamingShutDown(ByVal chHandle As Integer, ByVal DeviceIndex As Integer) As Integer
    End Function

    <System.Runtime.InteropServices.DllImport("Global_Interface.dll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function itf_ethNamingReadTsk(ByVal chHandle As Integer, ByVal DeviceIndex As Integer, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef FileName As String) As Integer
    End Function

    ''' <summary>
    ''' Called by GetInfo before it re-reads the info buffer.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("Global_Interface.dll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function itf_ethNamingUpdateInfo(ByVal chHandle As Integer, ByVal DeviceIndex As Integer) As Integer
    End Function

    ''' <summary>
    ''' Called by Outputs_Set with the requested output state.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("Global_Interface.dll", SetLastError:=True, CharSet:=CharSet.Ansi, ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function itf_ethNamingDigitalIO(ByVal chHandle As Integer, ByVal DeviceIndex As Integer, ByVal State As Integer) As Integer
    End Function

    ''' <summary>
    ''' Maps one status read to a single state. An unknown-command reply gives TSK_WRITTEN; any
    ''' other call failure gives ERROR; a BUSY device gives BUSY; a READY device gives READY. A
    ''' device reporting TSK_WRITTEN keeps the initial ERROR. A device reporting ERROR triggers a
    ''' Yes/No MsgBox: Yes gives READY, No gives BUSY.
    ''' </summary>
    Private Function ReadDeviceStatus(ByRef DeviceId As Integer) As Enum_ITF_ETHERNET_NAMING_DEVICE_STATUS
        Dim DeviceStatus As Type_ITF_ethNamingStatus, state As Enum_ITF_ETHERNET_NAMING_DEVICE_STATUS

        ' This initial value is also what a device reporting TSK_WRITTEN returns.
        state = Enum_ITF_ETHERNET_NAMING_DEVICE_STATUS.ITF_ETHERNET_NAMING_DEVICE_ERROR

        ' BYPASS ON Status.Status. Known Bug on Dll communication looses the first packet sent from
        ' Device_Status; on the second attempt the read is form time saved and works properly   
        Status = itf_ethNamingReadStatus(lngNHandle, DeviceId, DeviceStatus)

        If Status = Enum_ITF_ETHERNET_ERROR_CODE.ITF_ERROR_ETHERNET_UNKNOWN_CMD Then
            ' reset required
            state = Enum_ITF_ETHERNET_NAMING_DEVICE_STATUS.ITF_ETHERNET_NAMING_TSK_WRITTEN

        ElseIf Status <> Enum_ITF_ERROR_CODE.ITF_OK Then
            ' reset required
            state = Enum_ITF_ETHERNET_NAMING_DEVICE_STATUS.ITF_ETHERNET_NAMING_DEVICE_ERROR
        ElseIf DeviceStatus.Status = Enum_ITF_ETHERNET_NAMING_DEVICE_STATUS.ITF_ETHERNET_NAMING_DEVICE_BUSY Then
            state = Enum_ITF_ETHERNET_NAMING_DEVICE_STATUS.ITF_ETHERNET_NAMING_DEVICE_BUSY
        Else
            If DeviceStatus.Status <> Enum_ITF_ETHERNET_NAMING_DEVICE_STATUS.ITF_ETHERNET_NAMING_TSK_WRITTEN Then
                state = Enum_ITF_ETHERNET_NAMING_DEVICE_STATUS.ITF_ETHERNET_NAMING_DEVICE_READY
            End If

            If DeviceStatus.Status = Enum_ITF_ETHERNET_NAMING_DEVICE_STATUS.ITF_ETHERNET_NAMING_DEVICE_ERROR Then
                ' The modal box blocks the calling thread until the user answers, even when a long
                ' operation is waiting on this method.
                If MsgBox("An error occoured during the execution of the preview command." & vbCrLf & "Continue anyway?", MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo, "Device Error") = MsgBoxResult.No Then
                    state = Enum_ITF_ETHERNET_NAMING_DEVICE_STATUS.ITF_ETHERNET_NAMING_DEVICE_BUSY
                End If
            End If
        End If

        Return state
    End Function

    ''' <summary>
    ''' Polls the device status every 250 ms until it stops reporting BUSY, then returns ITF_OK with
    ''' the last status in DeviceStatus. In broadcast mode 1 a timeout is retried at once, up to
    ''' five times over the whole wait, and the sixth returns ITF_ERROR. Without broadcast, or on
    ''' any other error, it returns ITF_ERROR. There is no overall time limit.
    ''' </summary>
    Private Function WaitDeviceStatus(ByRef lngDeviceId As Integer, ByRef DeviceStatus As Type_ITF_ethNamingStatus) As Enum_ITF_ERROR_CODE
        'Kernel BroadCast 
        Dim retry As Integer = 0
        Dim BroadcastMode As Integer = 0
        ' The mode is read from the channel rather than from lngBroadcast, so the value the
        ' channel actually holds decides.
        itf_ethNamingGetParameter(lngNHandle, Enum_ITF_ETHERNET_NAMING_CHANNEL_CODE_PARAMETER.ITF_ETHERNET_NAMING_CHANNEL_CODE_BROADCAST, BroadcastMode, Len(BroadcastMode))

        Do
            Status = itf_ethNamingReadStatus(lngNHandle, lngDeviceId, DeviceStatus)

            If Status = Enum_ITF_ERROR_CODE.ITF_ERROR_TIMEOUT Then
                If BroadcastMode = 1 Then
                    ' Counts timeouts across the whole wait; a successful read in between does not
                    ' reset it.
                    retry = retry + 1
                    If retry > 5 Then
                        Return Enum_ITF_ERROR_CODE.ITF_ERROR
                    End If
                Else
                    Return Enum_ITF_ERROR_CODE.ITF_ERROR
                End If

            ElseIf Status <> Enum_ITF_ERROR_CODE.ITF_OK Then
                Return Enum_ITF_ERROR_CODE.ITF_ERROR

            ElseIf Status = Enum_ITF_ERROR_CODE.ITF_OK Then
                System.Threading.Thread.Sleep(250)
            End If

        Loop While DeviceStatus.Status = Enum_ITF_ETHERNET_NAMING_DEVICE_STATUS.ITF_ETHERNET_NAMING_DEVICE_BUSY

        Return Enum_ITF_ERROR_CODE.ITF_OK
    End Function

    Private Sub DisplayITF_Status(ByRef Status As Integer)

    End Sub

    ''' <summary>
    ''' Closes the channel if one is open and drops the device collection. colNDeviceCompatible and
    ''' DeviceInfo are left as they are.
    ''' </summary>
    Private Sub ClassTerminate()
        If Me.lngNHandle <> 0 Then
            CloseChannel()
        End If

        colNDevices = Nothing
    End Sub

#End Region

    ' Naming.DeviceInfo - Stored Data structure
    Public Structure Type_DeviceInfo

        ' ITF Naming VARIABLES
        Dim IPDevice As Type_ITF_AddressIP
        ''' <summary>
        ''' Each value field has a matching Flag field below, set from the result of its Extract
        ''' call. A False flag means the value is the default from UpdateDeviceInfo or was left over
        ''' from an earlier read in GetInfo.
        ''' </summary>
        Dim NetMask As Type_ITF_AddressIP
        Dim Gateway As Type_ITF_AddressIP
        Dim TimeServer As Type_ITF_AddressIP
        Dim DNS As Type_ITF_AddressIP
        Dim Wins As Type_ITF_AddressIP
        Dim Dhcp As Boolean
        ''' <summary>
        ''' Filled through ExtractLong's Integer argument. Discovery also uses its text form in the
        ''' MAC@serial key of a repeated MAC.
        ''' </summary>
        Dim SerialNumber As Long
        Dim MACAddress As Type_ITF_MacAddress
        Dim Description As String

        ' New Naming VARIABLES
        Dim NetBiosName As String
        Dim WiFiRadioSNR As Long
        Dim WiFiStatus As Long
        Dim BoardCode As Long
        Dim BoardRevision As Long
        Dim FFSTotalSize As Long
        Dim FFSFreeSize As Long
        Dim FFSUsedSize As Long
        Dim FFSDeadSize As Long
        Dim Temperature As Long
        Dim FPGAVersion As Long
        Dim CPUTime As Long
        Dim MemoryTotalSize As Long
        Dim MemoryFreeSize As Long
        Dim MemoryUsedSize As Long
        Dim DateDevice As Type_ITF_Date
        Dim TimeDevice As Type_ITF_Time
        Dim HDTotalSize As Long         'NewVar
        Dim HDFreeSize As Long          'NewVar
        Dim HDUsedSize As Long          'NewVar
        Dim HDTotalClusters As Long     'NewVar
        Dim HDBytesPerSector As Long    'NewVar
        Dim HDSectorsPerClusters As Long 'NewVar
        Dim BootVersion As Long
        Dim DeviceSerialNumber As Long
        Dim DeviceType As Long
        Dim FpgaFrontEndVersion As Long
        Dim FpgaFrontEndSwVersion As Long
        Dim FpgaRamSize As Long
        Dim FpgaSwVersion As Long
        Dim FpgaSubVersion As Long
        Dim Camera0FpgaVersion As Long
        Dim Camera1FpgaVersion As Long
        Dim Camera2FpgaVersion As Long
        Dim Camera3FpgaVersion As Long

        Dim Camera0FpgaSwVersion As Long
        Dim Camera1FpgaSwVersion As Long
        Dim Camera2FpgaSwVersion As Long
        Dim Camera3FpgaSwVersion As Long

        ' Flags indicating that a variable has been succesfully read, if false means it could not be read and may contain garbage                                                      
        Dim FlagIPDevice As Boolean
        Dim FlagNetMask As Boolean
        Dim FlagGateway As Boolean
        Dim FlagTimeServer As Boolean
        Dim FlagDNS As Boolean
        Dim FlagWins As Boolean
        Dim FlagDhcp As Boolean
        Dim FlagSerialNumber As Boolean
        Dim FlagMacAddress As Boolean
        Dim FlagDescription As Boolean

        Dim FlagNetBiosName As Boolean
        Dim FlagWiFiRadioSNR As Boolean
        Dim FlagWiFiStatus As Boolean
        Dim FlagBoardCode As Boolean
        Dim FlagBoardRevision As Boolean
        Dim FlagFFSTotalSize As Boolean
        Dim FlagFFSFreeSize As Boolean
        Dim FlagFFSUsedSize As Boolean
        Dim FlagFFSDeadSize As Boolean
        Dim FlagTemperature As Boolean
        Dim FlagFPGAVersion As Boolean
        Dim FlagCPUTime As Boolean
        Dim FlagMemoryTotalSize As Boolean
        Dim FlagMemoryFreeSize As Boolean
        Dim FlagMemoryUsedSize As Boolean
        Dim FlagDate As Boolean
        Dim FlagTime As Boolean
        Dim FlagHDTotalSize As Boolean          'NewFlag
        Dim FlagHDFreeSize As Boolean           'NewFlag
        Dim FlagHDUsedSize As Boolean           'NewFlag
        Dim FlagHDTotalClusters As Boolean      'NewFlag
        Dim FlagHDBytesPerSector As Boolean     'NewFlag
        Dim FlagHDSectorsPerClusters As Boolean 'NewFlag

        Dim FlagBootVersion As Boolean
        Dim FlagDeviceSerialNumber As Boolean
        Dim FlagDeviceType As Boolean
        Dim FlagFpgaFrontEndVersion As Boolean
        Dim FlagFpgaFrontEndSwVersion As Boolean
        Dim FlagFpgaRamSize As Boolean
        Dim FlagFpgaSwVersion As Boolean
        Dim FlagFpgaSubVersion As Boolean
        Dim FlagCamera0FpgaVersion As Boolean
        Dim FlagCamera1FpgaVersion As Boolean
        Dim FlagCamera2FpgaVersion As Boolean
        Dim FlagCamera3FpgaVersion As Boolean

        Dim FlagCamera0FpgaSwVersion As Boolean
        Dim FlagCamera1FpgaSwVersion As Boolean
        Dim FlagCamera2FpgaSwVersion As Boolean
        Dim FlagCamera3FpgaSwVersion As Boolean

    End Structure

#End Region

End Class
