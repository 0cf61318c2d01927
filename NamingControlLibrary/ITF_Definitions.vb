' Declares the shared definitions for calls into Global_Interface.dll: numeric error codes,
' fixed-layout structures for addresses, times and device error logs, and the Declare entry points
' themselves. Several structures use sequential layout with one-byte packing, so their fields sit
' at fixed byte offsets with no padding between them. Structures holding byte or integer arrays
' need their Initialize method run first, because the arrays are only allocated there.
' itf_MessageError turns a code and text into a blocking message box.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

Public Module ITF_Definitions
#Region "Definitions"

#Region "Constants"

    ''' <summary>
    ''' Equals the first Ethernet error code, 3500, the value of both
    ''' ITF_ERROR_ETHERNET_PACKET_NUMBER and ITF_ERROR_PACKET_OUT_OF_ORDER.
    ''' </summary>
    Public Const ITF_ERROR_ETHERNET_BASE As Integer = 3500
    ''' <summary>
    ''' Byte lengths of the text fields in the error header and event structures; Initialize sizes
    ''' the arrays with these, matching the VBFixedArray upper bounds of 39, 15, 11, 63 and 31.
    ''' </summary>
    Public Const ITF_ERRORHEADER_PRGDESC As Integer = 40
    Public Const ITF_ERRORHEADER_PRGDATE As Integer = 16
    Public Const ITF_ERRORHEADER_PRGTIME As Integer = 12
    Public Const ITF_ERROREVENT_MSG As Integer = 64
    Public Const ITF_ERROREVENT_FILE As Integer = 32

#End Region

#Region "Enumeratives"

    ''' <summary>
    ''' Members up to ITF_ERROR_CH_CLOSE take implicit values 0 to 21 in order, so inserting one
    ''' shifts every later code in that run.
    ''' </summary>
    Enum Enum_ITF_ERROR_CODE
        ITF_OK
        ITF_ERROR
        ITF_ERROR_TIMEOUT
        ITF_ERROR_DIMENSION
        ITF_ERROR_RACK
        ITF_ERROR_MEMORY
        ITF_ERROR_VALUE
        ITF_ERROR_FEWDATA
        ITF_ERROR_MUCHDATA
        ITF_ERROR_RACK_CODE
        ITF_ERROR_READ_EXIT
        ITF_ERROR_READ_ABORT
        ITF_ERROR_READ_BUFFER
        ITF_ERROR_CHECKSUM
        ITF_ERROR_CMD_DIFFERENT
        ITF_ERROR_WRITE_ABORT
        ITF_ERROR_CLEAN_READ_BUFFER
        ITF_ERROR_CH_HANDLE
        ITF_ERROR_NULL_POINTER
        ITF_ERROR_WRONG_STRUCT_SIZE
        ITF_ERROR_CODE_NOT_FOUND
        ITF_ERROR_CH_CLOSE
        ''' <summary>
        ''' Pinned at 22; the later members jump to separate numeric ranges.
        ''' </summary>
        ITF_TRACE = 22

        ITF_ERROR_CMD_UNKNOWN = 2008

        'Ethernet Channel
        ITF_ERROR_PACKET_OUT_OF_ORDER = 3500
        ITF_ERROR_FILE_NOT_FOUND = 3902
    End Enum

    ''' <summary>
    ''' Only the first member and ITF_ERROR_ETHERNET_UNKNOWN_CMD are explicit and the rest count up
    ''' from them, so ITF_ERROR_ETHERNET_WRITE is 3504, ITF_ERROR_ETHERNET_READ_FILE is 3902 (the
    ''' same number as ITF_ERROR_FILE_NOT_FOUND) and ITF_ERROR_ETHERNET_PACKET_OUT_OF_ORDER is 3914.
    ''' </summary>
    Enum Enum_ITF_ETHERNET_ERROR_CODE
        ITF_ERROR_ETHERNET_PACKET_NUMBER = 3500   'Pacchetto in ricezione fuori ordine
        ITF_ERROR_ETHERNET_PACKET_FEWDATA
        ITF_ERROR_ETHERNET_PACKET_MUCHDATA
        ITF_ERROR_ETHERNET_AFX_SOCKET_INIT
        ITF_ERROR_ETHERNET_WRITE
        ITF_ERROR_ETHERNET_UNKNOWN_CMD = 3900
        ITF_ERROR_ETHERNET_INSUFFICIENT_MEMORY
        ITF_ERROR_ETHERNET_READ_FILE
        ITF_ERROR_ETHERNET_NULL_PTR_READ
        ITF_ERROR_ETHERNET_NULL_PTR_WRITE
        ITF_ERROR_ETHERNET_PACKET_SIZE
        ITF_ERROR_ETHERNET_FUNCTION_DISABLED
        ITF_ERROR_ETHERNET_TSK_SIZE
        ITF_ERROR_ETHERNET_DEVICE_BUSY
        ITF_ERROR_ETHERNET_READING_TSK
        ITF_ERROR_ETHERNET_ADDRESS_OUT_RANGE
        ITF_ERROR_ETHERNET_SIZE
        ITF_ERROR_ETHERNET_INTERNAL
        ITF_ERROR_ETHERNET_CHECKSUM
        ITF_ERROR_ETHERNET_PACKET_OUT_OF_ORDER
    End Enum

    Enum Enum_ITF_HD_FORMAT_MODE
        ITF_HD_FORMAT_MODE_COMPLETE       ' All sectors zeroed 
        ITF_HD_FORMAT_MODE_FAST           ' First sector zeroed 
        ITF_HD_FORMAT_MODE_SUPER_FAST     ' File System deleted 
    End Enum

    ''' <summary>
    ''' UDP is 0 and TCP is 1; carried in TypeConnection of the naming open parameters.
    ''' </summary>
    Enum Enum_ITF_ETHERNET_SOCKET_TYPE
        ITF_ETH_UDP
        ITF_ETH_TCP
    End Enum

#End Region

#Region "Structures"


    Public Structure Type_ITF_ParameterHeader
        Dim code As Integer
        Dim DataSize As Integer
    End Structure

    ''' <summary>
    ''' Packed to exactly four bytes with Adr4 at the lowest offset, so the octet printed first
    ''' (Adr1) is the last byte in memory.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure Type_ITF_AddressIP
        Dim Adr4 As Byte
        Dim Adr3 As Byte
        Dim Adr2 As Byte
        Dim Adr1 As Byte
    End Structure

    ''' <summary>
    ''' Eight bytes: the six address bytes stored last to first, then two padding bytes;
    ''' MAC_ITF_to_MACString prints Adr1 first.
    ''' </summary>
    Public Structure Type_ITF_MacAddress
        Dim Adr6 As Byte
        Dim Adr5 As Byte
        Dim Adr4 As Byte
        Dim Adr3 As Byte
        Dim Adr2 As Byte
        Dim Adr1 As Byte
        Dim empty2 As Byte
        Dim empty1 As Byte
    End Structure

    Public Structure Type_ITF_Date
        Dim dDay As Integer
        Dim dMonth As Integer
        Dim dYear As Integer
    End Structure

    Public Structure Type_ITF_Time
        Dim tSecond As Integer
        Dim tMinute As Integer
        Dim tHour As Integer
        Dim tMillisecond As Integer
    End Structure

    ''' <summary>
    ''' Eight 16-bit fields in the Win32 SYSTEMTIME order; passed by reference to
    ''' itf_DiffSystemTime.
    ''' </summary>
    Public Structure SYSTEMTIME
        Dim wYear As Short
        Dim wMonth As Short
        Dim wDayOfWeek As Short
        Dim wDay As Short
        Dim wHour As Short
        Dim wMinute As Short
        Dim wSecond As Short
        Dim wMilliseconds As Short
    End Structure

    ' Structure of errors events (Message and position (program,line)
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure Type_ITF_DeviceErrorEvent
        ''' <summary>
        ''' The attribute records a fixed length of 64 bytes but allocates nothing; the field stays
        ''' Nothing until Initialize runs.
        ''' </summary>
        <VBFixedArray(63)> Dim errormsg() As Byte
        Dim errorcod As Integer
        <VBFixedArray(31)> Dim errorfile() As Byte
        Dim errorfileline As Integer
        Dim mssystemtimer As Integer ' system timer (milliseconds from reboot)
        Dim freemem As Integer ' free memory (C-program)
        Dim allocmem As Integer ' allocated memory (byte in malloc of C-program)
        Dim freestack As Integer ' free stack (byte free on C-stack)
        ''' <summary>
        ''' Upper bound 1, so two integers.
        ''' </summary>
        <VBFixedArray(1)> Dim notused() As Integer ' idented "not used" parameters
        ''' <summary>
        ''' Call on each new instance before the arrays are used; it allocates fresh zeroed arrays
        ''' and discards any previous contents.
        ''' </summary>
        Public Sub Initialize()
            ReDim errormsg(ITF_ERROREVENT_MSG - 1)
            ReDim errorfile(ITF_ERROREVENT_FILE - 1)
            ReDim notused(1)
        End Sub
    End Structure

    ' Structure of errors file infos
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Public Structure Type_ITF_DeviceErrorsHeader
        <VBFixedArray(39)> Dim prgdesc() As Byte
        <VBFixedArray(15)> Dim prgdate() As Byte
        <VBFixedArray(11)> Dim prgtime() As Byte
        Dim ErrorCount As Integer
        Dim maxerrorevent As Integer
        Dim mssystemtimer As Integer ' system timer (milliseconds from reboot)
        Dim freemem As Integer ' free memory (C-program)
        Dim allocmem As Integer ' allocated memory (byte in malloc of C-program)
        Dim freestack As Integer ' free stack (byte free on C-stack)
        <VBFixedArray(1)> Dim notused() As Integer
        Dim ListErrNumber As Integer
        Public Sub Initialize()
            ReDim prgdesc(ITF_ERRORHEADER_PRGDESC - 1)
            ReDim prgdate(ITF_ERRORHEADER_PRGDATE - 1)
            ReDim prgtime(ITF_ERRORHEADER_PRGTIME - 1)
            ReDim notused(1)
        End Sub
    End Structure
    ''' <summary>
    ''' Initialize sizes only the header's arrays; Errors stays Nothing and each event placed in it
    ''' needs its own Initialize call.
    ''' </summary>
    Public Structure Type_ITF_DeviceErrorsList
        Dim Header As Type_ITF_DeviceErrorsHeader
        Dim Errors() As Type_ITF_DeviceErrorEvent
        Public Sub Initialize()
            Header.Initialize()
        End Sub
    End Structure

#Region "Ralvinex Device Types"


    ''' <summary>
    ''' Holds the PC-side and device-side address and port together with the socket type.
    ''' </summary>
    Structure Type_ITF_ethNamingOpenParameter

        Public IPAddressPC As Type_ITF_AddressIP
        Public PortPC As Integer
        Public IPAddressDevice As Type_ITF_AddressIP
        Public PortDevice As Integer
        Public TypeConnection As Enum_ITF_ETHERNET_SOCKET_TYPE

    End Structure


#End Region


#End Region

#Region "API Socket Definitions"
    ''' <summary>
    ''' Declare passes String parameters as ANSI strings by default, and ByRef integers let the DLL
    ''' write Handle, RacId, Info and InfoCount back.
    ''' </summary>
    Friend Declare Function itf_OpenChannel Lib "Global_Interface.dll" (ByVal ipstr As String, ByRef Handle As Integer, _
            ByRef RacId As Integer, ByRef Info As Integer, ByRef InfoCount As Integer, ByVal BufferDimension As Integer) As Integer
    ''' <summary>
    ''' The Integer array goes to the DLL as a pointer to its data, and Offset is passed by
    ''' reference so the DLL can write it.
    ''' </summary>
    Friend Declare Function itf_SearchParameter Lib "Global_Interface.dll" (ByRef Offset As Integer, ByVal pBuffer() As Integer, ByVal BufferSize As Integer, ByVal code As Integer) As Integer
    Friend Declare Function itf_DiffSystemTime Lib "Global_Interface.dll" (ByRef OutSystemTime As SYSTEMTIME, ByRef InSystemTime As SYSTEMTIME, ByVal ms As Double) As Integer
    ''' <summary>
    ''' IPNum is passed by reference, so the DLL fills the four address bytes in place.
    ''' </summary>
    Friend Declare Function itf_ethGetHostByName Lib "Global_Interface.dll" (ByVal ipstr As String, ByRef IPNum As Type_ITF_AddressIP, ByVal Address As String) As Integer

#End Region


    ''' <summary>
    ''' Builds text like "( ErrorCode = 5 )", a blank line, then the message, and shows it in a
    ''' critical-style modal box that blocks the calling thread until dismissed.
    ''' </summary>
    Public Sub itf_MessageError(ByVal ErrCode As Integer, ByVal ErrMsg As String, ByVal SizeErrMsg As Integer)
        Dim msg As String
        msg = "( ErrorCode = " & ErrCode & " )" & vbCrLf & vbCrLf
        msg = msg & ErrMsg
        MsgBox(msg, MsgBoxStyle.Critical)
    End Sub

#End Region

End Module
