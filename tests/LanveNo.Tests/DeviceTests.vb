Imports System.IO
Imports NamingControlLibrary
Imports NamingControlLibrary.ITF_Definitions

''' <summary>
''' Each device job through Naming, as Main joins it, against devices of the Global_Interface
''' stand-in in a temporary folder.
''' </summary>
Public Class DeviceTests

    <Fact>
    Public Sub Discovery_FindsTheDevicesByDescriptionAndIPAndMarksASharedMac()
        ' Each Add call sets up one device from a name, MAC, serial number, description and IP;
        ' devices b and c share a MAC, and that sharing is what the duplicate checks below rely
        ' on.
        Using devices As New TestDevices
            devices.Add("a", "00:1A:2B:3C:4D:01", 1001, "Vista Controller", "127.0.0.11")
            devices.Add("b", "00:1A:2B:3C:4D:02", 1002, "Vista Controller", "127.0.0.12")
            devices.Add("c", "00:1A:2B:3C:4D:02", 1003, "LS String Reader", "127.0.0.13")

            ' With no arguments, discovery lists every device, so all three appear, including both
            ' devices that share a MAC.
            Dim naming As Naming = TestDevices.Discover()
            Assert.Equal(3, naming.Devices.Count)
            ' Devices is indexed by the MAC text here and by position further down, where index 1
            ' is the first device.
            Dim first As Ralvinex_Device = naming.Devices("00:1A:2B:3C:4D:01")
            Assert.Equal("127.000.000.011", first.IP)
            Assert.Equal("Vista Controller", first.Description)
            Assert.Equal(1001L, first.Info.SerialNumber)
            ' The NetBios name is the device name in upper case, so "a" gives "A".
            Assert.Equal("A", first.Info.NetBiosName)
            ' The second device seen with an already-listed MAC is keyed by the MAC, then "@",
            ' then its serial number. Here that gives "00:1A:2B:3C:4D:02@1003".
            Dim twin As Ralvinex_Device = naming.Devices("00:1A:2B:3C:4D:02@1003")
            Assert.True(twin.MacAddressDuplicated)
            ' Only the later device of a shared MAC is flagged, so device a, whose MAC is unique,
            ' stays unflagged.
            Assert.False(first.MacAddressDuplicated)

            ' The first argument filters by description, and "vista*" also matches "Vista
            ' Controller". That shows the match ignores case and takes "*" as a wildcard, leaving
            ' out the string reader.
            Assert.Equal(2, TestDevices.Discover("vista*").Devices.Count)
            ' The second argument narrows discovery to the device at that IP, so only device c
            ' answers.
            Dim one As Naming = TestDevices.Discover("", "127.0.0.13")
            Assert.Equal(1, one.Devices.Count)
            Assert.Equal("LS String Reader", one.Devices(1).Description)
        End Using

        ' With RALVINEX_DEVICES pointing at a folder that does not exist, discovery returns an
        ' empty list rather than throwing.
        Environment.SetEnvironmentVariable("RALVINEX_DEVICES", Path.Combine(Path.GetTempPath(), "no-such-folder"))
        Assert.Equal(0, TestDevices.Discover().Devices.Count)
    End Sub

    <Fact>
    Public Sub GetInfo_PrintsTheDeviceValues()
        Using devices As New TestDevices
            devices.Add("a", "00:1A:2B:3C:4D:01", 1001, "Vista Controller", "127.0.0.11")
            Dim naming As Naming = TestDevices.Discover()
            Dim text As String = ""
            ' GetInfo fills text with a printed report of the device's values and returns True
            ' when the device answered.
            Assert.True(naming.GetInfo(naming.Devices(1), text))

            Assert.Contains("( Mac =00:1A:2B:3C:4D:01 NetBios = A )", text)
            Assert.Contains("Serial Number        = 1001", text)
            Assert.Contains("Board Code           = 310", text)
            ' The expected temperature is formatted with the current culture, so the decimal
            ' separator agrees with how the report prints it.
            Assert.Contains("Temperature          = " & (41.2).ToString & " °C", text)
            Assert.Contains("IP Address     = 127.000.000.011", text)
            Assert.Contains("Subnet Mask    = 255.255.255.000", text)
            Assert.Contains("DHCP           = No", text)
            ' The date in the report has no zero padding and uses the PC's clock at the time of
            ' the call.
            Assert.Contains("Date = " & Now.Day & "/" & Now.Month & "/" & Now.Year, text)
            ' No "FPGA Code" line appears for this device.
            Assert.DoesNotContain("FPGA Code", text)
        End Using
    End Sub

    <Fact>
    Public Sub Files_ListReadWriteAndDelete()
        Using devices As New TestDevices
            Dim folder As String = devices.Add("a", "00:1A:2B:3C:4D:01", 1001, "Vista Controller", "127.0.0.11")
            Dim naming As Naming = TestDevices.Discover()
            Dim device As Ralvinex_Device = naming.Devices(1)

            ' File_Write stores the text under the device folder's files subfolder, byte for byte,
            ' CRLF included.
            Assert.True(naming.File_Write("notes.txt", device, "first line" & vbCrLf & "second"))
            Assert.Equal("first line" & vbCrLf & "second", File.ReadAllText(Path.Combine(folder, "files", "notes.txt")))

            Dim names() As String = Nothing, sizes() As String = Nothing
            Assert.True(naming.File_List(device, names, sizes))
            ' Names come back in this order, and device.ini is already there before notes.txt is
            ' written.
            Assert.Equal(New String() {"device.ini", "notes.txt"}, names)
            ' Sizes come back as strings, so CLng converts them before they are compared with the
            ' byte length on disk.
            Assert.Equal(New FileInfo(Path.Combine(folder, "files", "device.ini")).Length, CLng(sizes(0)))
            ' "first line" is 10 bytes, CRLF is 2 and "second" is 6, which makes 18.
            Assert.Equal(18L, CLng(sizes(1)))

            Dim body As String = ""
            Assert.True(naming.File_Read("notes.txt", device, body))
            Assert.Equal("first line" & vbCrLf & "second", body)
            ' A name that does not exist gives False.
            Assert.False(naming.File_Read("missing.txt", device, body))

            Assert.True(naming.File_Delete("notes.txt", device))
            Assert.False(File.Exists(Path.Combine(folder, "files", "notes.txt")))
            ' Deleting the same file a second time gives False because it is already gone.
            Assert.False(naming.File_Delete("notes.txt", device))
        End Using
    End Sub

    <Fact>
    Public Sub ResetAndShutdown_AShutDownDeviceStopsAnswering()
        Using devices As New TestDevices
            devices.Add("a", "00:1A:2B:3C:4D:01", 1001, "Vista Controller", "127.0.0.11")
            devices.Add("b", "00:1A:2B:3C:4D:02", 1002, "Vista Controller", "127.0.0.12")
            Dim naming As Naming = TestDevices.Discover()
            Dim device As Ralvinex_Device = naming.Devices("00:1A:2B:3C:4D:02")

            ' Reset succeeds while the device is running.
            Assert.True(naming.Reset_Device(device))
            Assert.True(naming.Shutdown_Device(device))
            ' After Shutdown the device no longer answers, so both Reset and GetInfo fail. GetInfo
            ' takes a literal here because the report text is not used.
            Assert.False(naming.Reset_Device(device))
            Assert.False(naming.GetInfo(device, ""))
            ' A fresh discovery leaves out the shut-down device, so only device a is listed.
            Dim after As Naming = TestDevices.Discover()
            Assert.Equal(1, after.Devices.Count)
            Assert.True(after.Devices.Contains("00:1A:2B:3C:4D:01"))
        End Using
    End Sub

    <Fact>
    Public Sub SendLinker_AnswersForTheDevicesMacOnly()
        Using devices As New TestDevices
            devices.Add("a", "00:1A:2B:3C:4D:01", 1001, "Vista Controller", "127.0.0.11")
            devices.Add("b", "00:1A:2B:3C:4D:02", 1002, "Vista Controller", "127.0.0.12")
            Dim naming As Naming = TestDevices.Discover()
            ' A short timeout keeps the unanswered call below from waiting long.
            naming.SendLinkerTimeout = 300
            Dim errors As New List(Of String)
            ' The handler keeps only the message text of each ErrorEvent so it can be compared
            ' later.
            AddHandler naming.ErrorEvent, Sub(source As Naming, ByRef name As String, ByRef code As Integer, ByRef text As String) errors.Add(text)

            ' With no MAC argument, the linker command goes to the device's own MAC and is
            ' answered.
            Assert.True(naming.SendLinker(naming.Devices(1)))
            ' The broadcast MAC is also answered.
            Assert.True(naming.SendLinker(naming.Devices(1), "FF:FF:FF:FF:FF:FF"))
            ' A MAC that matches neither the device's own nor the broadcast one gets no answer,
            ' and the call returns False.
            Assert.False(naming.SendLinker(naming.Devices(1), "02:00:00:00:00:99"))
            ' Only the failed call raised ErrorEvent, once, with this text; the two successful
            ' calls raised none.
            Assert.Equal(New String() {"Unable to send linker command!"}, errors.ToArray())

            Dim events As New List(Of String)
            AddHandler naming.SendLinkerMultiStart, Sub(source As Naming) events.Add("start")
            AddHandler naming.SendLinkerMultiEnd, Sub(source As Naming) events.Add("end")
            ' SendLinkerMulti raises its start event and then its end event, once each, around the
            ' whole batch.
            Assert.True(naming.SendLinkerMulti(naming.Devices))
            Assert.Equal(New String() {"start", "end"}, events.ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub Tsk_WrittenThenReadBack()
        Using devices As New TestDevices
            Dim folder As String = devices.Add("a", "00:1A:2B:3C:4D:01", 1001, "Vista Controller", "127.0.0.11")
            Dim naming As Naming = TestDevices.Discover()
            Dim sent As String = Path.Combine(devices.Root, "sent.tsk")
            Dim back As String = Path.Combine(devices.Root, "back.tsk")
            ' The 4000 bytes cycle through 0 to 250, so a lost, repeated or misplaced chunk would
            ' almost surely change the file, and the compare below would catch it.
            File.WriteAllBytes(sent, Enumerable.Range(0, 4000).Select(Function(i) CByte(i Mod 251)).ToArray())
            Dim progress As New List(Of Integer)
            ' Only the progress value of each TSKSendStatus event is kept.
            AddHandler naming.TSKSendStatus, Sub(source, device, value, total, message) progress.Add(value)

            ' Before any program has been written, reading one back gives ITF_ERROR.
            Assert.Equal(Enum_ITF_ERROR_CODE.ITF_ERROR, naming.TSK_Read(back, naming.Devices(1)))
            Assert.True(naming.TSK_Write(sent, naming.Devices(1)))
            ' The device stores the program as program.tsk in its folder, identical to the file
            ' that was sent.
            Assert.Equal(File.ReadAllBytes(sent), File.ReadAllBytes(Path.Combine(folder, "program.tsk")))
            Assert.True(progress.Count >= 3)
            ' Progress is reported at least three times and ends at 100.
            Assert.Equal(100, progress.Last())

            Assert.Equal(Enum_ITF_ERROR_CODE.ITF_OK, naming.TSK_Read(back, naming.Devices(1)))
            Assert.Equal(File.ReadAllBytes(sent), File.ReadAllBytes(back))

            ' A device in block write mode takes the program in packets.
            Dim block As String = devices.Add("b", "00:1A:2B:3C:4D:02", 1002, "Vista Controller", "127.0.0.12")
            ' The setting is appended to device b's naming.ini before the next discovery.
            File.AppendAllText(Path.Combine(block, "naming.ini"), "TSKWriteMode = 0" & vbCrLf)
            ' Discovery runs again so that the new device b is in the list.
            naming = TestDevices.Discover()
            Assert.True(naming.TSK_Write(sent, naming.Devices("00:1A:2B:3C:4D:02")))
            Assert.Equal(File.ReadAllBytes(sent), File.ReadAllBytes(Path.Combine(block, "program.tsk")))
        End Using
    End Sub

    <Fact>
    Public Sub Flash_FormatEmptiesTheFilesAndDefragKeepsThem()
        Using devices As New TestDevices
            Dim folder As String = devices.Add("a", "00:1A:2B:3C:4D:01", 1001, "Vista Controller", "127.0.0.11")
            Dim naming As Naming = TestDevices.Discover()

            ' Defrag reports success and leaves the existing files in place.
            Assert.True(naming.FFS_Defrag(naming.Devices(1)))
            Assert.True(File.Exists(Path.Combine(folder, "files", "device.ini")))
            ' Format removes every file from the device's files folder.
            Assert.True(naming.FFS_Format(naming.Devices(1)))
            Assert.Empty(Directory.GetFiles(Path.Combine(folder, "files")))

            ' On the broadcast channel, a status answer lost after the command is waited out.
            File.AppendAllText(Path.Combine(folder, "naming.ini"), "LostStatusAnswers = 1" & vbCrLf)
            ' The same Naming and device objects are reused, and Defrag still returns True even
            ' though one status answer goes missing.
            Assert.True(naming.FFS_Defrag(naming.Devices(1)))
        End Using
    End Sub

    <Fact>
    Public Sub DateAndTime_WrittenThenRead()
        Using devices As New TestDevices
            devices.Add("a", "00:1A:2B:3C:4D:01", 1001, "Vista Controller", "127.0.0.11")
            Dim naming As Naming = TestDevices.Discover()
            Dim device As Ralvinex_Device = naming.Devices(1)

            ' 29 February 2028 is a leap day, so the device has to accept it as a valid date.
            Assert.True(naming.Date_Write(device, 29, 2, 2028))
            Assert.True(naming.Time_Write(device, 23, 58, 30, 0))
            Dim day, month, year, hour, minute, second, ms As Integer
            Assert.True(naming.Date_Read(device, day, month, year))
            Assert.True(naming.Time_Read(device, hour, minute, second, ms))
            Assert.Equal(New Integer() {29, 2, 2028, 23, 58}, New Integer() {day, month, year, hour, minute})
            ' The seconds may have moved on between the write and the read, so up to two seconds
            ' of drift is allowed, while hour and minute are checked exactly.
            Assert.InRange(second, 30, 32)
        End Using
    End Sub

    <Fact>
    Public Sub ErrorList_ReadThenReset()
        Using devices As New TestDevices
            Dim folder As String = devices.Add("a", "00:1A:2B:3C:4D:01", 1001, "Vista Controller", "127.0.0.11")
            ' Each line holds code, message, source file, source line and a timer value, separated
            ' by semicolons.
            TestDevices.Write(Path.Combine(folder, "errors.txt"), "101;Camera timeout;camera.c;212;3500000", "57;Encoder lost;motion.c;88;3550000")
            ' 3600000 is one hour in milliseconds, which is the hour the boot-time check below
            ' expects.
            File.AppendAllText(Path.Combine(folder, "naming.ini"), "SystemTimer = 3600000" & vbCrLf)
            Dim naming As Naming = TestDevices.Discover()
            Dim device As Ralvinex_Device = naming.Devices(1)

            Dim text As String = "", nios As String = ""
            Assert.True(naming.ErrorList_Read(device, text))
            ' Booted an hour before the PC's time, as the device's system timer counts.
            Dim boot As Date = CDate(Split(Split(text, "Boot time: " & vbTab & vbTab)(1), vbCrLf)(0))
            ' The parsed boot time may be up to one second after, or five seconds before, one hour
            ' before now.
            Assert.InRange((Now.AddHours(-1) - boot).TotalSeconds, -1, 5)
            Assert.Contains("Program description: " & vbTab & "Test program", text)
            Assert.Contains("Errors buffer size: " & vbTab & vbTab & "100", text)
            Assert.Contains("List errors number : " & vbTab & vbTab & "2", text)
            ' Each Contains check stands alone, so these expected lines come from both entries:
            ' the message from the second entry and the code, file and line from the first.
            Assert.Contains("Error message: " & vbTab & vbTab & "Encoder lost", text)
            Assert.Contains("Error code: " & vbTab & vbTab & "101", text)
            Assert.Contains("Source file: " & vbTab & vbTab & "motion.c", text)
            Assert.Contains("Source file line: " & vbTab & vbTab & "212", text)
            ' Passing True as the third argument gives a second form of the list, and the checks
            ' below compare it with the first.
            Assert.True(naming.ErrorList_Read(device, nios, True))
            ' The two reads may fall in different seconds of the PC clock, so their times are left out.
            Dim undated As Func(Of String, String) = Function(list) System.Text.RegularExpressions.Regex.Replace(list, "\d+/\d+/\d+ [\d:]+", "")
            Assert.Equal(undated(text), undated(nios))

            ' After the reset, a new read reports zero errors.
            Assert.True(naming.ErrorList_Reset(device))
            Assert.True(naming.ErrorList_Read(device, text))
            Assert.Contains("List errors number : " & vbTab & vbTab & "0", text)
        End Using
    End Sub

    <Fact>
    Public Sub Outputs_SwitchedOn()
        Using devices As New TestDevices
            Dim folder As String = devices.Add("a", "00:1A:2B:3C:4D:01", 1001, "Vista Controller", "127.0.0.11")
            Dim naming As Naming = TestDevices.Discover()

            Assert.True(naming.Outputs_Set(naming.Devices(1), 1))
            ' Setting output 1 leaves "1" in the device's outputs file.
            Assert.Equal("1", File.ReadAllText(Path.Combine(folder, "outputs")).Trim())
        End Using
    End Sub

    <Fact>
    Public Sub LocalAddresses_ListThisMachinesAddressesAndMatchNetworks()
        ' This test needs no devices; it checks the PC's own network addresses.
        Dim naming As New Naming
        Dim addresses() As String = Nothing
        Assert.True(naming.GetLocalPCIPAddresses(addresses))
        Dim expected = From nic In System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
                       From unicast In nic.GetIPProperties().UnicastAddresses
                       Where unicast.Address.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork AndAlso unicast.Address.ToString() <> "127.0.0.1"
                       Select text = unicast.Address.ToString() & "-" & unicast.IPv4Mask.ToString()
        ' Both lists are sorted first, so only the set of entries matters, not their order.
        Assert.Equal(expected.OrderBy(Function(a) a), addresses.OrderBy(Function(a) a))

        Assert.True(naming.CheckIfIpAreConnectable("192.168.0.10", "255.255.255.0", "192.168.0.99", "255.255.255.0"))
        Assert.False(naming.CheckIfIpAreConnectable("192.168.0.10", "255.255.255.0", "192.168.1.10", "255.255.255.0"))
        Assert.True(naming.CheckIfIpAreConnectable("10.1.2.3", "255.0.0.0", "10.9.9.9", "255.255.255.0"))
    End Sub

    <Fact>
    Public Sub RequestImage_ReadsTheImageOfTheDeviceAtItsIP()
        Using devices As New TestDevices
            Dim folder As String = devices.Add("a", "00:1A:2B:3C:4D:01", 1001, "Vista Controller", "127.0.0.11")
            File.WriteAllText(Path.Combine(folder, "image"), "IMAGE DATA")
            Dim naming As Naming = TestDevices.Discover()
            ' Closes and counts any box that Request_Image shows; it should show none.
            Dim boxes As Integer = 0
            ' Every 300 ms, the tick counts and closes any form that is open at that moment.
            Dim closer As New Timer With {.Interval = 300, .Enabled = True}
            AddHandler closer.Tick, Sub()
                                        ' The forms are copied into a list first, because closing
                                        ' a form changes Application.OpenForms while it is being
                                        ' enumerated.
                                        For Each box As Form In Application.OpenForms.Cast(Of Form).ToList()
                                            boxes += 1
                                            box.Close()
                                        Next
                                    End Sub

            Dim image As String = ""
            ' More reads than the driver has channels: each read closes the channel it opens.
            For i As Integer = 1 To 64
                ' Each read returns True, and image holds the device's image data.
                Assert.True(naming.Request_Image("", naming.Devices(1), image))
            Next
            closer.Dispose()
            Assert.Equal(0, boxes)
            ' Trailing NUL characters are trimmed, so the check holds whether or not the returned
            ' data is padded with them.
            Assert.Equal("IMAGE DATA", image.TrimEnd(ChrW(0)))
        End Using
    End Sub

End Class
