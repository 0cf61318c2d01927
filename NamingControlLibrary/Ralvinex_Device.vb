' Wraps one device entry of a Naming object: it keeps the index it was created with and a
' Type_DeviceInfo record that callers set through Info. Description, MAC and IP are read from that
' record on each access, with the MAC and IP formatted by the shared helpers.
Option Strict On
Option Explicit On
Option Infer On

Imports NamingControlLibrary.Naming

Public Class Ralvinex_Device


#Region "Variables"

    ''' <summary>
    ''' -1 until the constructor stores the index; Index and SYS_NamingIndex both return it.
    ''' </summary>
    Private intNamingIndex As Integer = -1
    Private objNamingInfo As Type_DeviceInfo
    Private strMacAddress As String = ""
    Private blnMacAddressDuplicated As Boolean = False

    Private WithEvents objNamingReference As Naming = Nothing

#End Region

#Region "Properties"

    Public ReadOnly Property Index As Integer
        Get
            Return intNamingIndex
        End Get
    End Property

    Public ReadOnly Property Description As String
        Get
            Return objNamingInfo.Description
        End Get
    End Property

    Public ReadOnly Property MacAddress As String
        Get
            ' Built on each read from Info's MACAddress with the default colon separator, e.g.
            ' 00:1A:2B:3C:4D:5E.
            Return MAC_ITF_to_MACString(objNamingInfo.MACAddress)
        End Get
    End Property

    Public Property Info As Type_DeviceInfo
        Get
            Return objNamingInfo
        End Get
        Set(value As Type_DeviceInfo)
            objNamingInfo = value
        End Set
    End Property

    Public ReadOnly Property IP As String
        Get
            ' Zero-padded dotted form of Info's IPDevice, e.g. 010.000.000.007.
            Return IPNumberToString(objNamingInfo.IPDevice)
        End Get
    End Property

    ''' <summary>
    ''' Set by callers; nothing in this class changes it.
    ''' </summary>
    Public Property MacAddressDuplicated As Boolean
        Get
            Return blnMacAddressDuplicated
        End Get
        Set(value As Boolean)
            blnMacAddressDuplicated = value
        End Set
    End Property

    Public ReadOnly Property SYS_NamingIndex As Integer
        Get
            Return intNamingIndex
        End Get
    End Property

#End Region

#Region "N e w"

    ''' <summary>
    ''' Stores only the index and the Naming reference; Info keeps its default value until assigned.
    ''' </summary>
    Public Sub New(ByVal Naming As Naming, ByVal NamingIndex As Integer)


        intNamingIndex = NamingIndex
        objNamingReference = Naming

    End Sub

#End Region


End Class
