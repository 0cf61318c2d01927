Imports System.IO
Imports System.Reflection
Imports LanveNo

''' <summary>
''' The editor's key view: a device's device.ini shown through the shipped Defs/device.def, and the
''' rules of Ini, IniDef and ValidateKeyValue under it.
''' </summary>
Public Class EditorTests

    ''' <summary>
    ''' The body has one comment line, two sections and five keys, and every line ends in CRLF; the
    ''' Body checks below expect this text back unchanged.
    ''' </summary>
    Private Const DeviceIni As String = "; Network settings" & vbCrLf & "[Network]" & vbCrLf & "IP = 127.0.0.11" & vbCrLf &
        "NetMask = 255.255.255.0" & vbCrLf & "DHCP = 1" & vbCrLf & "NetBiosName = VISTA-01" & vbCrLf & "[Service]" & vbCrLf & "Port = 1003" & vbCrLf

    ''' <summary>
    ''' Builds a key definition of the given type and bounds, with one allowed value per string.
    ''' Each value serves as its own description and is keyed in upper case, so lookups such as
    ''' "AUTO" find "auto".
    ''' </summary>
    Private Shared Function Definition(ByVal Type As KeyDef.DataType, ByVal Min As Double, ByVal Max As Double, ByVal ParamArray Values() As String) As KeyDef
        Dim def As New KeyDef With {.Type = Type, .Min = Min, .Max = Max}
        For Each value As String In Values
            def.Values.Add(New DefValue With {.Value = value, .Description = value}, UCase(value))
        Next
        Return def
    End Function

    <Fact>
    Public Sub Setup_ShowsTheKeysOfDeviceIniAndAnEditComesBackInBody()
        Dim editor As New IniEditor
        ' The second argument names the definition file that Setup loads for the key view.
        editor.Setup(DeviceIni, "device.def")

        ' When the definition file loads, the editor opens in its key view rather than as plain
        ' text.
        Assert.Equal(IniEditor.EditMode.Enhaced, editor.Mode)
        Dim keys As ListView = editor.Controls.Find("lvKeys", True)(0)
        ' The key view shows DHCP's stored "1" as "Yes", the description the definition gives that
        ' value.
        Assert.Equal("Yes", keys.Items("DHCP").SubItems(1).Text)
        Assert.Equal("127.0.0.11", keys.Items("IP").SubItems(1).Text)
        ' The comment line is not a key, so the five keys are IP, NetMask, DHCP, NetBiosName and
        ' Port.
        Assert.Equal(5, keys.Items.Count)

        ' Each list item's Tag holds the IniKey it shows, and the key can reach its definition
        ' through its parent Ini.
        Dim ip As IniKey = keys.Items("IP").Tag
        Dim ipDef As KeyDef = ip.ParentIni.Defs.Keys("IP")
        ' An IP key whose octet 300 is above 255 is refused.
        Assert.False(editor.ValidateKeyValue("300.1.1.1", ipDef))
        Assert.True(editor.ValidateKeyValue("127.0.0.60", ipDef))
        ip.Value = "127.0.0.60"
        ' Changing the key's Value rewrites only that line of Body, and the comment, the spacing
        ' and the line order stay as they were.
        Assert.Equal(DeviceIni.Replace("IP = 127.0.0.11", "IP = 127.0.0.60"), editor.Body)

        ' When the definition file cannot be found, the editor falls back to plain text and Body
        ' stays exactly as given.
        editor.Setup(DeviceIni, "missing.def")
        Assert.Equal(IniEditor.EditMode.SimpleText, editor.Mode)
        Assert.Equal(DeviceIni, editor.Body)

        ' A rename typed in the key view, as the double-click's text box commits it on leaving.
        editor.Setup(DeviceIni, "device.def")
        ' The editor sits in a shown form before the double-click and lost-focus handlers below
        ' are run.
        Dim host As New Form
        host.Controls.Add(editor)
        host.Show()
        keys.Items("NetBiosName").Selected = True
        ' OnDoubleClick is protected, so reflection calls it to act as if the user double-clicked
        ' the selected item.
        GetType(ListView).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(keys, {EventArgs.Empty})
        Dim text As TextBox = editor.Controls.Find("txtValue", True)(0)
        text.Text = "VISTA-99"
        ' A refused value shows "Invalid value for this field!"; this closes it.
        Dim closer As New Timer With {.Interval = 300, .Enabled = True}
        ' This closer closes every open form except the host.
        AddHandler closer.Tick, Sub() Application.OpenForms.Cast(Of Form).Where(Function(box) box IsNot host).ToList().ForEach(Sub(box) box.Close())
        ' OnLostFocus is protected as well. Calling it commits the typed text as if focus had left
        ' the text box.
        GetType(TextBox).GetMethod("OnLostFocus", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(text, {EventArgs.Empty})
        closer.Dispose()
        ' The accepted rename shows up in Body with the rest of the text unchanged.
        Assert.Equal(DeviceIni.Replace("VISTA-01", "VISTA-99"), editor.Body)
        host.Dispose()
    End Sub

    Private Shared Function AllControls(ByVal Parent As Control) As IEnumerable(Of Control)
        ' Returns each child control followed by all of its descendants, depth first, so controls
        ' nested inside the dialog's panels are found.
        Return Parent.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

    <Fact>
    Public Sub Save_WritesTheBodyAndTellsWhenItCannot()
        Dim editor As New IniEditor
        editor.Setup(DeviceIni, "device.def")
        Dim host As New Form
        host.Controls.Add(editor)
        host.Show()
        ' A GUID in "N" format keeps the file name unique across test runs.
        Dim target As String = Path.Combine(Path.GetTempPath(), "editor-" & Guid.NewGuid().ToString("N") & ".ini")
        Dim boxes As New List(Of String)
        ' Types the file name into the save dialog and presses Save; closes and counts any other box.
        Dim answer As New Timer With {.Interval = 300, .Enabled = True}
        AddHandler answer.Tick, Sub()
                                    ' The last form in OpenForms is the topmost one. While only
                                    ' the host is open, the tick does nothing.
                                    Dim top As Form = Application.OpenForms(Application.OpenForms.Count - 1)
                                    If top Is host Then Exit Sub
                                    ' A form with an editable drop-down combo box is treated as
                                    ' the save dialog, and that combo box takes the file name.
                                    Dim name As ComboBox = AllControls(top).OfType(Of ComboBox).FirstOrDefault(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                                    If name Is Nothing Then
                                        ' Any other box is recorded by its title and then closed,
                                        ' so the assertions can count failures that were shown.
                                        boxes.Add(top.Text)
                                        top.Close()
                                    Else
                                        name.Text = target
                                        AllControls(top).OfType(Of Button).First(Function(b) b.Text = "Save").PerformClick()
                                    End If
                                End Sub
        Dim save As Control = editor.Controls.Find("cmdSave", True)(0)
        Dim click As MethodInfo = GetType(Button).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance)
        ' OnClick is protected, so reflection calls it to press the editor's save button.
        click.Invoke(save, {EventArgs.Empty})
        ' The saved file holds exactly the text of Body.
        Assert.Equal(DeviceIni, File.ReadAllText(target))
        Assert.Empty(boxes)
        File.Delete(target)

        ' A folder that takes no files: the failure is shown.
        target = "/proc/editor.ini"
        click.Invoke(save, {EventArgs.Empty})
        answer.Dispose()
        ' A failed save shows exactly one box.
        Assert.Equal(1, boxes.Count)
        host.Dispose()
    End Sub

    <Fact>
    Public Sub IniDecode_KeepsTheFirstOfARepeatedKeyAndSkipsComments()
        Dim ini As New Ini
        ' The commented "IP" line is skipped. "Top" comes before any section, and "ip" under
        ' [Other] repeats IP regardless of case.
        Assert.True(ini.Decode(New String() {"; IP = 1.1.1.1", "Top = 0", "[Network]", "IP = 127.0.0.11", "[Other]", "ip = 127.0.0.99", ""}))
        ' Only two keys are kept, because the repeated IP under [Other] is not stored.
        Assert.Equal(2, ini.Keys.Count)
        Dim ip As IniKey = ini.Keys("IP")
        Assert.Equal("127.0.0.11", ip.Value)
        ' The section is stored with its brackets, and the first IP value read is the one kept.
        Assert.Equal("[Network]", ip.Section)
        ' Line is the zero-based array index: the comment is 0, Top is 1, [Network] is 2 and IP is
        ' 3.
        Assert.Equal(3L, ip.Line)
        ' Keys are looked up in upper case, and a key before any section gets section "".
        Assert.Equal("", CType(ini.Keys("TOP"), IniKey).Section)

        ' A body that has no key at all makes Decode return False, even though it contains a
        ' section.
        Assert.False(ini.Decode(New String() {"; only a comment", "[Empty]"}))
    End Sub

    <Fact>
    Public Sub IniDefOpen_ReadsEachKeysProperties()
        Dim path As String = System.IO.Path.GetTempFileName()
        Try
            ' The TYPE line before any section belongs to no key, so it adds no definition.
            File.WriteAllText(path, String.Join(vbCrLf, "TYPE = Numeric", "; comment", "[DHCP]", "DESCRIPTION = From DHCP", "TYPE = Range",
                                                "VALUE = 0 ; No", "VALUE = auto", "", "[Port]", "TYPE = Numeric", "MIN = 1", "MAX = 65534",
                                                "EDITABLE = False", "VISIBLE = False", "[Name]"))
            Dim defs As New IniDef
            Assert.True(defs.Open(path))
            ' Only the three sections become definitions, and [Name] counts even though it has no
            ' lines.
            Assert.Equal(3, defs.Keys.Count)

            Dim dhcp As KeyDef = defs.Keys("DHCP")
            Assert.Equal("From DHCP", dhcp.Description)
            Assert.Equal(KeyDef.DataType.Range, dhcp.Type)
            ' Text after ";" in a VALUE line becomes the value's description, and the value itself
            ' is trimmed to "0".
            Assert.Equal("No", CType(dhcp.Values("0"), DefValue).Description)
            ' A VALUE with no description uses its own text as the description and is keyed in
            ' upper case.
            Assert.Equal("auto", CType(dhcp.Values("AUTO"), DefValue).Description)

            Dim port As KeyDef = defs.Keys("PORT")
            ' MIN and MAX are read as numbers.
            Assert.Equal(New Double() {1, 65534}, New Double() {port.Min, port.Max})
            Assert.False(port.Editable)
            Assert.False(port.Visible)

            Dim name As KeyDef = defs.Keys("NAME")
            ' A section with no lines defaults to type String and is editable.
            Assert.Equal(KeyDef.DataType.String, name.Type)
            Assert.True(name.Editable)
            ' Opening a file that does not exist returns False.
            Assert.False(defs.Open(path & ".missing"))
        Finally
            File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub ValidateKeyValue_FollowsEachTypesRule()
        Dim editor As New IniEditor
        ' A String definition accepts any text.
        Assert.True(editor.ValidateKeyValue("VISTA-01", Definition(KeyDef.DataType.String, 0, 0)))

        ' A Range with no listed values accepts anything, but once values are listed, only they
        ' are accepted, with case ignored.
        Assert.True(editor.ValidateKeyValue("anything", Definition(KeyDef.DataType.Range, 0, 0)))
        Assert.True(editor.ValidateKeyValue("yes", Definition(KeyDef.DataType.Range, 0, 0, "0", "Yes")))
        Assert.False(editor.ValidateKeyValue("2", Definition(KeyDef.DataType.Range, 0, 0, "0", "Yes")))

        Dim port As KeyDef = Definition(KeyDef.DataType.Numeric, 1, 65534)
        ' The bounds are inclusive: 1 and 65534 pass, while 0 and 65535 fail, and text that is not
        ' a number fails as well.
        Assert.True(editor.ValidateKeyValue("1", port))
        Assert.True(editor.ValidateKeyValue("65534", port))
        Assert.False(editor.ValidateKeyValue("0", port))
        Assert.False(editor.ValidateKeyValue("65535", port))
        Assert.False(editor.ValidateKeyValue("port", port))

        ' A Path definition refuses "/tmp".
        Assert.False(editor.ValidateKeyValue("/tmp", Definition(KeyDef.DataType.Path, 0, 0)))
    End Sub

End Class
