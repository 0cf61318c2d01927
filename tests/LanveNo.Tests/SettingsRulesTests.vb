Imports System.IO
Imports System.Reflection
Imports LanveNo
Imports LanveNo.FileIni

''' <summary>
''' The rules under the program's own settings file, its configuration object and the helpers the
''' editor and the IP setter parse with.
''' </summary>
Public Class SettingsRulesTests

    <Fact>
    Public Sub IniManager_Decode_ReadsKeysBySectionAndSkipsComments()
        Dim ini As New IniManager
        ' Lines starting with ";", "#" or "'" are skipped. A key before any section has no section
        ' prefix, and only the first "=" splits a line, so "a=b" stays whole as the value.
        Assert.True(ini.Decode(New String() {"; comment", "# comment", "' comment", "Top = 1", "[Main]", "Width = 10", "Name = a=b", "[Other]", "Width = 20"}))

        ' The four keys are Top, Main.Width, Main.Name and Other.Width. The same Width under two
        ' sections gives two distinct keys.
        Assert.Equal(4, ini.Keys.Count)
        Assert.Equal("1", ini.Get_Key("Top").Value)
        ' Lookup ignores case in both the section and the key.
        Assert.Equal("10", ini.Get_Key("main.WIDTH").Value)
        Assert.Equal("a=b", ini.Get_Key("MAIN.NAME").Value)
        Assert.Equal("20", ini.Get_Key("Other.Width").Value)
        Assert.Null(ini.Get_Key("Main.Missing"))
        ' The key before any section adds no section.
        Assert.Equal(2, ini.Sections.Count)
    End Sub

    <Fact>
    Public Sub IniManager_SaveThenOpen_GivesTheKeysBackWithCrLfLineEnds()
        ' GetTempFileName creates an empty file, and the Finally removes it.
        Dim path As String = System.IO.Path.GetTempFileName()
        Try
            Dim ini As New IniManager
            ini.Add_Key("X", "22", "Interface")
            ini.Add_Key("DevicePort", "1777", "Parameters")
            Assert.True(ini.Save(path))

            Dim text As String = File.ReadAllText(path)
            Assert.Contains("[Interface]" & vbCrLf, text)
            ' Once every CRLF is removed, no bare LF may remain, so every line ends in CRLF.
            Assert.DoesNotContain(vbLf, text.Replace(vbCrLf, ""))

            Dim back As New IniManager
            Assert.True(back.Open(path))
            Assert.Equal("22", back.Get_Key("Interface.X").Value)
            Assert.Equal("1777", back.Get_Key("Parameters.DevicePort").Value)
        Finally
            File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub UcIP_MinAboveMaxSwapsThemAndLeavingAHexBoxClampsIt()
        Dim ip As New ucIP
        ' 300 is above the default Max of 255, so the two values are swapped.
        ip.Min = 300
        Assert.Equal(New Integer() {255, 300}, {ip.Min, ip.Max})

        ip.HexValues = True
        ip.Min = 0
        ip.Max = 15
        Dim box As TextBox = ip.Controls.OfType(Of TextBox).Last()
        box.Text = "1F"
        ' Validating is raised as leaving the box would raise it. Hex 1F is 31, which is above Max
        ' 15, so the part is clamped to 15 and written as two hex digits.
        GetType(Control).GetMethod("OnValidating", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box, {New System.ComponentModel.CancelEventArgs})
        Assert.Equal("0F", box.Text)
    End Sub

    <Fact>
    Public Sub ApplicationConfiguration_OutOfRangeValuesKeepTheOldOne()
        Dim cfg As New ApplicationConfiguration
        cfg.DevicePort = 1777
        ' Both 0 and 65535 are refused, so 1777 stays.
        cfg.DevicePort = 0
        cfg.DevicePort = 65535
        Assert.Equal(1777, cfg.DevicePort)

        cfg.ChannelTimeout = 0
        ' 0 is accepted for the channel timeout, while -1 is refused.
        cfg.ChannelTimeout = -1
        Assert.Equal(0, cfg.ChannelTimeout)
        ' All five column sizes start at -1.
        Assert.Equal(New Integer() {-1, -1, -1, -1, -1}, cfg.DeviceListColumnsSize)
    End Sub

    <Fact>
    Public Sub Functions_SplitParametersLine_SplitsAtTheFirstSeparatorOnly()
        Dim parts() As String = {"unchanged"}
        ' Each part is trimmed, and only the first "=" splits, so "80=x" stays whole as the value.
        Assert.True(SplitParametersLine(" Port = 80=x ", parts))
        Assert.Equal(New String() {"Port", "80=x"}, parts)

        parts = New String() {"unchanged"}
        Assert.False(SplitParametersLine("no separator", parts))
        ' On failure, the array passed in is left untouched.
        Assert.Equal(New String() {"unchanged"}, parts)
    End Sub

    <Fact>
    Public Sub Functions_IsSection_ReturnsTheUpperCaseNameWithoutBrackets()
        Dim name As String = ""
        ' Spaces are trimmed, the brackets are dropped and the name is upper-cased. A line without
        ' a closing bracket is not a section.
        Assert.True(IsSection(" [Network] ", name))
        Assert.Equal("NETWORK", name)
        Assert.False(IsSection("IP = 1.2.3.4", name))
        Assert.False(IsSection("", name))
        Assert.False(IsSection("[open", name))
    End Sub

    <Fact>
    Public Sub Functions_CheckIpAddress_NeedsFourNumbersUpTo255()
        ' 255 is accepted. Three or five parts, a letter, or a negative part are each refused.
        Assert.True(CheckIpAddress("0.0.0.255"))
        Assert.False(CheckIpAddress("1.2.3"))
        Assert.False(CheckIpAddress("1.2.3.4.5"))
        Assert.False(CheckIpAddress("1.a.3.4"))
        Assert.False(CheckIpAddress("1.-1.3.4"))
    End Sub

    <Fact>
    Public Sub Functions_StringArrayToString_PutsTheSeparatorBetweenItems()
        Assert.Equal("192.168.0.7", StringArrayToString(New String() {"192", "168", "0", "7"}, "."))
        ' The default separator is vbCrLf, and Nothing gives an empty string.
        Assert.Equal("a" & vbCrLf & "b", StringArrayToString(New String() {"a", "b"}))
        Assert.Equal("", StringArrayToString(Nothing))
    End Sub

    <Fact>
    Public Sub Functions_FromStringToEnum_GivesTheOrdinalOrZero()
        ' The result is the ordinal of the name within KeyDef.DataType, and a name not found gives
        ' 0.
        Assert.Equal(4, FromStringToEnum("Range", New KeyDef.DataType))
        Assert.Equal(2, FromStringToEnum("IP_Address", New KeyDef.DataType))
        Assert.Equal(0, FromStringToEnum("Unknown", New KeyDef.DataType))
    End Sub

    <Fact>
    Public Sub ListViewColumnSorter_OrdersBySubItemIgnoringCase()
        Dim a As New ListViewItem(New String() {"3", "b"})
        Dim b As New ListViewItem(New String() {"1", "A"})
        Dim c As New ListViewItem(New String() {"2", "c"})
        Dim items() As ListViewItem = {a, b, c}
        Dim sorter As New ListViewColumnSorter
        ' With no column or order set, Compare returns 0 even for items that differ.
        Assert.Equal(0, sorter.Compare(a, b))

        sorter.SortColumn = 1
        sorter.Order = SortOrder.Ascending
        ' Column 1 is compared ignoring case, so A comes before b, which comes before c.
        Array.Sort(items, sorter)
        Assert.Equal(New ListViewItem() {b, a, c}, items)

        sorter.Order = SortOrder.Descending
        ' Descending order reverses the ascending result.
        Array.Sort(items, sorter)
        Assert.Equal(New ListViewItem() {c, a, b}, items)
    End Sub

End Class
