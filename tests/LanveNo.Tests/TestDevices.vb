Imports System.IO

' The device jobs share the process's RALVINEX_DEVICES and Windows Forms, so tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A temporary devices folder for the Global_Interface stand-in, named by RALVINEX_DEVICES while
''' the test runs.
''' </summary>
Public Class TestDevices
    Implements IDisposable

    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "ralvinex-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(Root)
        Environment.SetEnvironmentVariable("RALVINEX_DEVICES", Root)
    End Sub

    ''' <summary>Adds a device folder with its naming.ini and files/device.ini, and returns it.</summary>
    Public Function Add(ByVal Name As String, ByVal Mac As String, ByVal Serial As Integer, ByVal Description As String, ByVal IP As String) As String
        Dim folder As String = Path.Combine(Root, Name)
        Directory.CreateDirectory(Path.Combine(folder, "files"))
        Write(Path.Combine(folder, "naming.ini"), "MAC = " & Mac, "SerialNumber = " & Serial, "Description = " & Description,
              "BoardCode = 310", "Temperature = 412", "ProgramDescription = Test program", "MaxErrorEvent = 100")
        Write(Path.Combine(folder, "files", "device.ini"), "[Network]", "IP = " & IP, "NetMask = 255.255.255.0", "DHCP = 0", "NetBiosName = " & UCase(Name))
        Return folder
    End Function

    Public Shared Sub Write(ByVal File As String, ByVal ParamArray Lines() As String)
        System.IO.File.WriteAllText(File, String.Join(vbCrLf, Lines) & vbCrLf)
    End Sub

    ''' <summary>A Naming that has run the start's discovery, as Main does.</summary>
    Public Shared Function Discover(Optional ByVal Filter As String = "", Optional ByVal Target As String = "255.255.255.255") As NamingControlLibrary.Naming
        Dim naming As New NamingControlLibrary.Naming
        Assert.True(naming.Discovery(Filter, 500, "0.0.0.0", Target, False))
        Return naming
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("RALVINEX_DEVICES", Nothing)
        Directory.Delete(Root, True)
    End Sub

End Class
