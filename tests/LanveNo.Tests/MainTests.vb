Imports System.IO
Imports LanveNo.FileIni

''' <summary>
''' The program's start: Main opened as the program opens it, against devices of the stand-in.
''' </summary>
Public Class MainTests

    Private Shared Function Open() As LanveNo.Main
        Dim form As New LanveNo.Main
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    <Fact>
    Public Sub Start_ListsTheDevicesAndKeepsTheSettingsForTheNextStart()
        Dim settings As String = Path.Combine(Application.StartupPath, "LanveNo.cfg")
        File.Delete(settings)
        Try
            Using devices As New TestDevices
                devices.Add("a", "00:1A:2B:3C:4D:01", 1001, "Vista Controller", "127.0.0.11")
                devices.Add("b", "00:1A:2B:3C:4D:02", 1002, "Vista Controller", "127.0.0.12")
                devices.Add("c", "00:1A:2B:3C:4D:02", 1003, "LS String Reader", "127.0.0.13")

                Dim form As LanveNo.Main = Open()
                Dim list As ListView = form.Controls.Find("lvDevices", True)(0)
                Assert.Equal(New String() {"1001", "1002", "1003"}, list.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).OrderBy(Function(t) t))
                Assert.Equal(2, list.Items.Cast(Of ListViewItem).Count(Function(i) i.ForeColor = Color.Red))
                Assert.Equal("Found [3] devices", form.Controls.Find("lblDevices", True)(0).Text)
                form.Close()

                Dim ini As New IniManager
                Assert.True(ini.Open(settings))
                ini.Get_Key("Parameters.DevicePort").Value = "1777"
                ini.Get_Key("Interface.Width").Value = "900"
                ini.Get_Key("Interface.Height").Value = "500"
                Assert.True(ini.Save())

                form = Open()
                Assert.Equal(New Size(900, 500), form.Size)
                form.Close()
                Assert.True(ini.Open(settings))
                Assert.Equal("1777", ini.Get_Key("Parameters.DevicePort").Value)
                Assert.Equal("900", ini.Get_Key("Interface.Width").Value)
                Assert.Equal("500", ini.Get_Key("Interface.Height").Value)
            End Using
        Finally
            File.Delete(settings)
        End Try
    End Sub

End Class
