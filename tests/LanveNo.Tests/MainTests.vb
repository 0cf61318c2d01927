Imports System.IO
Imports System.Reflection
Imports LanveNo.FileIni
Imports NamingControlLibrary

''' <summary>
''' The program's jobs through Main, as the program opens it, against devices of the stand-in.
''' Modal boxes are answered from a timer, as a user would.
''' </summary>
Public Class MainTests

    ''' <summary>
    ''' The settings file sits beside the running program. WithoutSettings deletes it before and
    ''' after each test, so every test starts with no saved bounds or parameters, and the start and
    ''' settings tests read back what Main wrote there.
    ''' </summary>
    Private Shared ReadOnly Settings As String = Path.Combine(Application.StartupPath, "LanveNo.cfg")

    ''' <summary>
    ''' Show raises Load, and DoEvents lets the messages queued by showing be handled. Without that
    ''' pump, the device list and label could still be empty when the test reads them.
    ''' </summary>
    Private Shared Function Open() As LanveNo.Main
        Dim form As New LanveNo.Main
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    ''' <summary>
    ''' The search covers the whole control tree and takes the first match. An unknown name gives an
    ''' empty array, so indexing it throws.
    ''' </summary>
    Private Shared Function Find(ByVal Form As Form, ByVal Name As String) As Control
        Return Form.Controls.Find(Name, True)(0)
    End Function

    ''' <summary>Clicks a button of Main, whether or not its tab is the one shown.</summary>
    Private Shared Sub Click(ByVal Form As Form, ByVal Name As String)
        ' OnClick is protected, so it is reached through reflection. PerformClick only clicks a
        ' button that can be selected, which a button on a hidden tab page cannot be.
        GetType(Button).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Find(Form, Name), {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' Reads a private instance field of Main by its exact name. A wrong name makes GetField return
    ''' Nothing, and the next call then throws.
    ''' </summary>
    Private Shared Function Member(ByVal Form As LanveNo.Main, ByVal Name As String) As Object
        Return GetType(LanveNo.Main).GetField(Name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Form)
    End Function

    ''' <summary>Clicks the button with this caption on a box.</summary>
    Private Shared Sub Press(ByVal Box As Form, ByVal Caption As String)
        ' The "&" mnemonic markers are removed and case is ignored, so "OK" matches "&OK". Only
        ' direct children of the box are searched, and First throws when none matches.
        CType(Box.Controls.Cast(Of Control).First(Function(c) TypeOf c Is Button AndAlso UCase(c.Text.Replace("&", "")) = UCase(Caption)), Button).PerformClick()
    End Sub

    ''' <summary>
    ''' Runs each step, one a tick, on the box shown on top of Main.
    ''' </summary>
    Private Shared Function Answer(ByVal Main As Form, ByVal ParamArray Steps() As Action(Of Form)) As Timer
        ' Steps run in the order given, and at most one runs per tick.
        Dim queue As New Queue(Of Action(Of Form))(Steps)
        ' The Windows Forms timer ticks on the UI thread, and it keeps ticking while a modal box
        ' runs its own message loop. This lets steps act while the click that opened the box is
        ' still blocked.
        Dim timer As New Timer With {.Interval = 300, .Enabled = True}
        AddHandler timer.Tick, Sub()
                                   ' The last open form is taken to be the one on top. While only
                                   ' Main is open, the tick does nothing and the next step keeps
                                   ' waiting.
                                   Dim top As Form = Application.OpenForms(Application.OpenForms.Count - 1)
                                   If top Is Main Then Exit Sub
                                   ' A box that no step waits for, such as an error, is closed.
                                   If queue.Count = 0 Then top.Close() : Exit Sub
                                   ' A step may open another box, so it runs after this tick ends.
                                   Dim [step] As Action(Of Form) = queue.Dequeue()
                                   top.BeginInvoke(Sub() [step](top))
                               End Sub
        ' Callers wrap the timer in Using around the click. Since a modal box blocks the click,
        ' every step runs inside that call, and disposing the timer afterwards stops any later
        ' ticks.
        Return timer
    End Function

    ''' <summary>Runs a test on devices of its own, with no settings file before or after.</summary>
    Private Shared Sub WithoutSettings(ByVal Test As Action(Of TestDevices))
        ' File.Delete does nothing when the file is absent, so a first run needs no check.
        File.Delete(Settings)
        Try
            ' TestDevices points RALVINEX_DEVICES at a new empty folder and clears it on dispose.
            ' The Finally removes the settings Main saved, even when an assertion fails.
            Using devices As New TestDevices
                Test(devices)
            End Using
        Finally
            File.Delete(Settings)
        End Try
    End Sub

    ''' <summary>
    ''' Selecting every device makes the multi-device commands act on all of them.
    ''' </summary>
    Private Shared Sub SelectAll(ByVal Form As Form)
        For Each item As ListViewItem In CType(Find(Form, "lvDevices"), ListView).Items
            item.Selected = True
        Next
    End Sub

    <Fact>
    Public Sub Start_ListsTheDevicesAndClosingSavesTheWindowBounds()
        WithoutSettings(Sub(devices)
            devices.Add("a", "00:1A:2B:3C:4D:01", 1001, "Vista Controller", "127.0.0.11")
            devices.Add("b", "00:1A:2B:3C:4D:02", 1002, "Vista Controller", "127.0.0.12")
            ' Devices b and c share a MAC address, and the test expects exactly two items drawn in
            ' red.
            devices.Add("c", "00:1A:2B:3C:4D:02", 1003, "LS String Reader", "127.0.0.13")

            Dim form As LanveNo.Main = Open()
            Dim list As ListView = Find(form, "lvDevices")
            ' The list order is not fixed, so the serial numbers are sorted before the compare.
            Assert.Equal(New String() {"1001", "1002", "1003"}, list.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).OrderBy(Function(t) t))
            Assert.Equal(2, list.Items.Cast(Of ListViewItem).Count(Function(i) i.ForeColor = Color.Red))
            Assert.Equal("Found [3] devices", Find(form, "lblDevices").Text)
            ' Pumping after the resize lets the move and size be handled before Close, so these
            ' are the values that get saved.
            form.Bounds = New Rectangle(40, 30, 900, 500)
            Application.DoEvents()
            form.Close()

            ' Keys are looked up as Section.Key, and the four bounds are stored as text under
            ' Interface.
            Dim ini As New IniManager
            Assert.True(ini.Open(Settings))
            Assert.Equal(New String() {"40", "30", "900", "500"},
                         {"X", "Y", "Width", "Height"}.Select(Function(k) ini.Get_Key("Interface." & k).Value))
            ' A second Main reads the file back and restores the same rectangle.
            form = Open()
            Assert.Equal(New Rectangle(40, 30, 900, 500), form.Bounds)
            form.Close()
        End Sub)
    End Sub

    <Fact>
    Public Sub SingleSearch_FindsTheDeviceAtTheIPAndRefusesAnEmptyOne()
        WithoutSettings(Sub(devices)
            devices.Add("a", "00:1A:2B:3C:4D:01", 1001, "Vista Controller", "127.0.0.11")
            devices.Add("b", "00:1A:2B:3C:4D:02", 1002, "Vista Controller", "127.0.0.12")
            Dim form As LanveNo.Main = Open()
            Dim ip As Control = Find(form, "txtDeviceIP")
            ip.Text = "127.0.0.12"
            Click(form, "cmdSearchUDP")
            ' A search at one address leaves only the device answering there in the list.
            Assert.Equal(New String() {"1002"}, CType(Find(form, "lvDevices"), ListView).Items.Cast(Of ListViewItem).Select(Function(i) i.Text))

            ' Clearing the part that holds "127" leaves the address incomplete. Clicking search
            ' must then show a box, which the step records and closes.
            ip.Controls.OfType(Of TextBox).First(Function(box) box.Text = "127").Text = ""
            Dim refused As Boolean = False
            Using Answer(form, Sub(box)
                                   refused = True
                                   box.Close()
                               End Sub)
                Click(form, "cmdSearchUDP")
            End Using
            Assert.True(refused)
            form.Close()
        End Sub)
    End Sub

    <Fact>
    Public Sub Settings_OkHandsTheValuesOnAndCancelKeepsThem()
        WithoutSettings(Sub(devices)
            Dim form As LanveNo.Main = Open()
            Dim stayed As Boolean = False
            ' The first step enters a channel timeout that is not a number and presses OK. A
            ' second box appears and is answered OK. The third step checks that the settings box
            ' is still open, then enters a valid value.
            Using Answer(form,
                         Sub(box)
                             Find(box, "txtDevicePort").Text = "40000"
                             Find(box, "txtLinkerTimeout").Text = "1500"
                             Find(box, "txtDiscoveryTimeout").Text = "777"
                             Find(box, "txtChannelTimeout").Text = "many"
                             Press(box, "OK")
                         End Sub,
                         Sub(box) Press(box, "OK"),
                         Sub(box)
                             stayed = TypeOf box Is LanveNo.frmConfig
                             Find(box, "txtChannelTimeout").Text = "3000"
                             Press(box, "OK")
                         End Sub)
                Click(form, "cmdSettings")
            End Using
            Assert.True(stayed)
            Dim naming As Naming = Member(form, "_objNaming")
            ' The expected order is port, linker timeout, channel timeout, then discovery timeout.
            ' The channel timeout of 3000 comes from the corrected entry.
            Assert.Equal(New Integer() {40000, 1500, 3000, 777},
                         {naming.DevicePort, naming.SendLinkerTimeout, naming.ChannelTimeout, Member(form, "intDiscoveryTimeout")})

            ' Cancel after an edit must leave the port at 40000.
            Using Answer(form, Sub(box)
                                   Find(box, "txtDevicePort").Text = "1234"
                                   Press(box, "Cancel")
                               End Sub)
                Click(form, "cmdSettings")
            End Using
            Assert.Equal(40000, naming.DevicePort)
            form.Close()

            ' A new Main reads the port from the settings file written by the OK.
            form = Open()
            Assert.Equal(40000, CType(Member(form, "_objNaming"), Naming).DevicePort)
            form.Close()
        End Sub)
    End Sub

    <Fact>
    Public Sub IpSetter_GivesTheSelectedDevicesTheNextAddresses()
        WithoutSettings(Sub(devices)
            ' Add returns the device folder, and files/device.ini holds the [Network] IP line.
            Dim files() As String = {Path.Combine(devices.Add("a", "00:1A:2B:3C:4D:01", 1001, "Vista Controller", "127.0.0.11"), "files", "device.ini"),
                                     Path.Combine(devices.Add("b", "00:1A:2B:3C:4D:02", 1002, "Vista Controller", "127.0.0.12"), "files", "device.ini")}
            ' Whole file texts are kept, so the check below proves that only the IP value changed.
            Dim before() As String = files.Select(Function(f) File.ReadAllText(f)).ToArray()
            Dim form As LanveNo.Main = Open()
            SelectAll(form)
            Using Answer(form, Sub(box)
                                   ' The box's first TextBox takes the start address. The selected
                                   ' devices get consecutive addresses from it: a becomes .50 and
                                   ' b becomes .51.
                                   box.Controls.OfType(Of TextBox).First().Text = "127.0.0.50"
                                   Press(box, "OK")
                               End Sub)
                Click(form, "cmdUtilitiesIpSetter")
            End Using

            Dim after() As String = files.Select(Function(f) File.ReadAllText(f)).ToArray()
            Assert.Equal(New String() {before(0).Replace("127.0.0.11", "127.0.0.50"), before(1).Replace("127.0.0.12", "127.0.0.51")}, after)
            ' Main must be enabled again once the job ends.
            Assert.True(form.Enabled)
            form.Close()
        End Sub)
    End Sub

    <Fact>
    Public Sub MultiDeviceNo_LeavesTheFilesAndMainEnabled()
        WithoutSettings(Sub(devices)
            Dim folder As String = devices.Add("a", "00:1A:2B:3C:4D:01", 1001, "Vista Controller", "127.0.0.11")
            devices.Add("b", "00:1A:2B:3C:4D:02", 1002, "Vista Controller", "127.0.0.12")
            Dim form As LanveNo.Main = Open()
            SelectAll(form)
            ' cmbFileName names the file that the delete looks for in each device's files folder.
            Find(form, "cmbFileName").Text = "device.ini"
            ' Answering No must leave the file in place and re-enable Main.
            Using Answer(form, Sub(box) Press(box, "No"))
                Click(form, "cmdFileDelete")
            End Using

            Assert.True(File.Exists(Path.Combine(folder, "files", "device.ini")))
            Assert.True(form.Enabled)
            form.Close()
        End Sub)
    End Sub

End Class
