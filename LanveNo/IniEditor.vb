' Hosts an editor for INI text that shows either the raw text in a text box or, when a matching
' definition file decodes it, a sorted list of keys with an inline editor for each value. Setup is
' the single entry point: it always falls back to raw text first, and only switches to the list
' after the Ini object decodes the body against a definition file from the Defs folder. Edits made
' in the list are validated against the key definitions and written into the Ini object, and the
' raw text box is rebuilt from it. Saving and drag-and-drop loading both go through Body and
' Setup.
Imports System.IO
Imports NamingControlLibrary

Public Class IniEditor
    Enum EditMode
        SimpleText = 0
        Enhaced = 1
    End Enum

    Private objIni As New Ini
    ''' <summary>
    ''' Path of smartreader.ini beside the executable.
    ''' </summary>
    Private strSource As String = Path.Combine(Application.StartupPath, "smartreader.ini")
    ''' <summary>
    ''' Folder under the startup path where Setup looks for definition files by name.
    ''' </summary>
    Private strDefsBasePath As String = Path.Combine(Application.StartupPath, "Defs")
    Private strBody As String = ""
    ''' <summary>
    ''' Definition file name from the last Setup, kept so that switching back to the list view can
    ''' decode again with the same definitions.
    ''' </summary>
    Private strDefFilename As String = ""

    ''' <summary>
    ''' The Mode setter and Setup move this between the two values; Setup writes it directly after a
    ''' successful decode so that the setter's side effects do not run again.
    ''' </summary>
    Private intMode As EditMode = EditMode.SimpleText
    Public Event FileDropped(ByVal File As String)

    ''' <summary>
    ''' Setting the mode shows the matching view and hides any open inline editor. Choosing Enhaced
    ''' runs Setup on the current raw text, so edits typed in simple mode are carried into the list,
    ''' and the view falls back to text if decoding fails.
    ''' </summary>
    Public Property Mode As EditMode
        Get
            Return intMode
        End Get
        Set(value As EditMode)
            intMode = value
            txtValue.Visible = False
            cmbValues.Visible = False

            If intMode = EditMode.SimpleText Then
                cmdMode.Text = "Enhaced"
                txtText.Visible = True
                lvKeys.Visible = False
                strBody = txtText.Text
            Else
                cmdMode.Text = "Simple"
                txtText.Visible = False
                lvKeys.Visible = True
                strBody = txtText.Text
                Setup(strBody, strDefFilename)
            End If
        End Set
    End Property

    ''' <summary>
    ''' In list mode the text is rebuilt from the decoded Ini lines joined with CRLF, so it reflects
    ''' committed inline edits; otherwise it is the text box content as typed.
    ''' </summary>
    Public ReadOnly Property Body As String
        Get
            If intMode = EditMode.Enhaced Then
                Return (StringArrayToString(objIni.Body, vbCrLf))
            Else
                Return (txtText.Text)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Loads a body and tries to show it as a key list using the named definition file under the
    ''' Defs folder. An empty FileName, or a failed decode, leaves the control in raw text mode with
    ''' the mode button disabled.
    ''' </summary>
    Public Sub Setup(ByVal FileBody As String, Optional ByVal FileName As String = "")
        ResizeHeaders(lvKeys)

        Dim strDefFile As String = Path.Combine(strDefsBasePath, FileName)

        'Se non trovo il file DEF
        '  imposto lo stato a simpletext
        Mode = EditMode.SimpleText
        ' The mode button stays disabled unless decoding succeeds below, so the user cannot ask
        ' for a list view that has no definitions.
        cmdMode.Enabled = False
        cmdMode.Text = "Enhaced"

        If Len(FileName) Then
            lvKeys.Visible = False
            txtText.Visible = False

            If objIni.Decode(Split(FileBody, vbCrLf), strDefFile) Then
                Dim blShowItem As Boolean
                Dim colOldColor As Color
                Dim fntNew As Font

                lvKeys.Items.Clear()
                For Each objKey As IniKey In objIni.Keys
                    Dim objKeyDef As KeyDef = Nothing

                    blShowItem = True
                    colOldColor = lvKeys.ForeColor
                    fntNew = lvKeys.Font

                    ' Definition keys are looked up in upper case, so key matching is
                    ' case-insensitive; keys without a definition are shown normally and can be
                    ' edited freely.
                    If objKey.ParentIni.Defs.Keys.Contains(UCase(objKey.Key)) Then
                        objKeyDef = objKey.ParentIni.Defs.Keys(UCase(objKey.Key))

                        blShowItem = objKeyDef.Visible
                        colOldColor = IIf(objKeyDef.Editable, lvKeys.ForeColor, Color.Gray)
                        ' Keys that are not editable are drawn gray and italic as a visual cue;
                        ' the double-click handler refuses to edit them.
                        fntNew = IIf(objKeyDef.Editable, lvKeys.Font, New Font(lvKeys.Font, FontStyle.Italic))
                    End If

                    If blShowItem Then
                        ' Each item is keyed by the upper-case key name, and its Tag holds the
                        ' IniKey so that the edit handlers can reach the underlying value.
                        Dim objNewItem As ListViewItem = lvKeys.Items.Add(UCase(objKey.Key), objKey.Key, "")
                        Dim strDescription As String = objKey.Value

                        objNewItem.Tag = objKey

                        'Se è un def a valori prefissati provvediamo a dare i valori descrittivi
                        If Not (objKeyDef Is Nothing) Then
                            Dim objDef As DefValue

                            'Find def description
                            For Each objDef In objKeyDef.Values
                                ' When a stored value matches a predefined value, ignoring case,
                                ' the row shows its description instead; for example, a stored
                                ' value "1" with a definition pairing "1" with a description shows
                                ' that description.
                                If UCase(objDef.Value) = UCase(strDescription) Then
                                    strDescription = objDef.Description
                                    Exit For
                                End If
                            Next
                        End If

                        objNewItem.SubItems.Add(strDescription)
                        objNewItem.ForeColor = colOldColor
                        objNewItem.Font = fntNew
                    End If
                Next

                strDefFilename = FileName
                ' Set on the field rather than through Mode, because the setter would call Setup
                ' again and reset the views.
                intMode = EditMode.Enhaced
                cmdMode.Text = "Simple"
                cmdMode.Enabled = True
                lvKeys.Visible = True
            Else
                txtText.Visible = True
            End If
        End If

        txtText.Text = FileBody
        ' Still SimpleText here means that decoding was skipped or failed, so the raw text is
        ' shown.
        If (Mode = EditMode.SimpleText) Then
            txtText.Visible = True
            lvKeys.Visible = False
        End If

        strBody = FileBody
        strDefFilename = FileName

        lvKeys.Sorting = Windows.Forms.SortOrder.Ascending
        lvKeys.Sort()
        ' Save is enabled only once a non-empty body has been loaded; Setup never disables it
        ' again.
        If Len(FileBody) Then
            cmdSave.Enabled = True
        End If
    End Sub


    ''' <summary>
    ''' Opens an inline editor over the value column of the single selected row. It uses a combo of
    ''' descriptions for keys with predefined values and a text box otherwise. The row is stored in
    ''' lvKeys.Tag so that MyValidate knows which key to update when the editor loses focus.
    ''' </summary>
    Private Sub lvKeys_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvKeys.DoubleClick
        If (lvKeys.SelectedItems.Count = 1) Then
            Dim objItem As ListViewItem
            Dim objIK As IniKey
            Dim objKeyDef As KeyDef

            objItem = lvKeys.SelectedItems(0)
            If Not (objItem.Tag Is Nothing) Then
                objIK = objItem.Tag
                objKeyDef = Nothing

                lvKeys.Tag = objItem

                If objIK.ParentIni.Defs.Keys.Contains(UCase(objIK.Key)) Then
                    objKeyDef = objIK.ParentIni.Defs.Keys(UCase(objIK.Key))

                    'Se la key è editabile provvediamo a fare la modifica
                    If objKeyDef.Editable Then
                        If objKeyDef.Values.Count > 0 Then
                            Dim objDef As DefValue

                            cmbValues.Items.Clear()
                            For Each objDef In objKeyDef.Values
                                cmbValues.Items.Add(objDef.Description)
                            Next

                            If cmbValues.Items.Contains(objIK.Value) Then
                                cmbValues.Text = objIK.Value
                            Else
                                'Find def description
                                For Each objDef In objKeyDef.Values
                                    If UCase(objDef.Value) = UCase(objIK.Value) Then
                                        cmbValues.Text = objDef.Description
                                    End If
                                Next
                            End If

                            ' The editor is placed at the row's position plus the first column's
                            ' width, which lines it up over the second (value) column.
                            cmbValues.Location = New Point(objItem.Position.X + lvKeys.Left + lvKeys.Columns(0).Width, objItem.Position.Y + lvKeys.Top)
                            cmbValues.Width = lvKeys.Columns(1).Width

                            cmbValues.BringToFront()
                            cmbValues.Visible = True
                            cmbValues.Focus()
                        Else
                            txtValue.Text = objIK.Value
                            txtValue.Location = New Point(objItem.Position.X + lvKeys.Left + lvKeys.Columns(0).Width, objItem.Position.Y + lvKeys.Top)
                            txtValue.Width = lvKeys.Columns(1).Width

                            txtValue.BringToFront()
                            txtValue.Visible = True
                            txtValue.Focus()
                        End If
                    End If
                Else
                    txtValue.Text = objIK.Value
                    txtValue.Location = New Point(objItem.Position.X + lvKeys.Left + lvKeys.Columns(0).Width, objItem.Position.Y + lvKeys.Top)
                    txtValue.Width = lvKeys.Columns(1).Width

                    txtValue.BringToFront()
                    txtValue.Visible = True
                    txtValue.Focus()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enter moves focus back to the list; the resulting LostFocus runs MyValidate, which commits
    ''' the edit.
    ''' </summary>
    Private Sub txtValue_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtValue.KeyUp, cmbValues.KeyUp
        If e.KeyCode = Keys.Enter Then
            lvKeys.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Commits the inline edit when the text box or combo loses focus. Valid values update the
    ''' IniKey and the row's value column, and the raw text is regenerated from the Ini object. The
    ''' editor is hidden whether or not the value was accepted.
    ''' </summary>
    Private Sub MyValidate(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtValue.LostFocus, cmbValues.LostFocus
        Dim blIsValid As Boolean

        Dim objTag As ListViewItem = lvKeys.Tag
        If Not (objTag Is Nothing) Then
            Dim objIK As IniKey = objTag.Tag
            blIsValid = False

            If Not (objIK Is Nothing) Then
                Dim objKeyDef As KeyDef = Nothing
                Dim strRealValue As String = ""
                Dim strFriendlyValue As String = ""

                If objIK.ParentIni.Defs.Keys.Contains(UCase(objIK.Key)) Then
                    objKeyDef = objIK.ParentIni.Defs.Keys(UCase(objIK.Key))
                End If

                If Not (objKeyDef Is Nothing) Then
                    If (cmbValues.SelectedIndex >= 0) And (cmbValues.SelectedIndex < objKeyDef.Values.Count) Then
                        ' Combo items were added in the same order as Values, so the selected
                        ' index maps to the real value; the +1 offsets into Values, which the code
                        ' indexes from 1 up to Count.
                        strRealValue = objKeyDef.Values(cmbValues.SelectedIndex + 1).value
                        strFriendlyValue = sender.text
                    Else
                        strRealValue = sender.Text
                        strFriendlyValue = sender.text
                    End If

                    blIsValid = ValidateKeyValue(strRealValue, objKeyDef)
                Else
                    strRealValue = sender.Text
                    strFriendlyValue = sender.text
                    ' Keys with no definition accept any text.
                    blIsValid = True
                End If

                If blIsValid Then
                    objIK.Value = strRealValue
                    objTag.SubItems(1).Text = strFriendlyValue
                Else
                    MsgBox("Invalid value for this field!", MsgBoxStyle.Critical)
                End If
            End If

            ' Keeps the raw text view in step with the decoded data, so switching to simple mode
            ' shows the edit.
            txtText.Text = StringArrayToString(objIni.Body, vbCrLf)
        End If
        sender.Visible = False
    End Sub

    ''' <summary>
    ''' Checks a value against a key definition's type. Types not listed here are rejected.
    ''' </summary>
    Public Function ValidateKeyValue(ByVal Value As String, ByVal Def As KeyDef) As Boolean
        Select Case Def.Type
            Case KeyDef.DataType.String
                Return (True)
            Case KeyDef.DataType.Range
                Dim blRes As Boolean = False

                If Def.Values.Count > 0 Then
                    ' Values is searched with the upper-cased value, so a Range key accepts only
                    ' values matching its entries in that form; a Range with no entries accepts
                    ' anything.
                    blRes = Def.Values.Contains(UCase(Value))
                Else
                    blRes = True
                End If

                Return (blRes)
            Case KeyDef.DataType.IP_Address, KeyDef.DataType.IP_Mask
                Return (CheckIpAddress(Value))
            Case KeyDef.DataType.Numeric
                ' The value must be numeric and lie within Min to Max inclusive: with Min 1 and
                ' Max 10, "5" passes, while "11" and "abc" fail.
                If IsNumeric(Value) Then
                    If Value >= Def.Min Then
                        If Value <= Def.Max Then
                            Return (True)
                        End If
                    End If
                End If
                Return (False)
        End Select

        Return (False)
    End Function

    Private Sub lvKeys_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lvKeys.KeyUp
        If e.KeyCode = Keys.Enter Then
            ' Enter on the list behaves like a double-click; the handler ignores its event
            ' arguments, so Nothing is passed.
            lvKeys_DoubleClick(lvKeys, Nothing)
        End If
    End Sub

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        'Updating graphics
        lvKeys.Visible = False
        ' Starts in raw text mode with both buttons disabled until Setup loads a body.
        txtText.Visible = True
        cmdMode.Enabled = False
        cmdSave.Enabled = False
    End Sub

    ''' <summary>
    ''' Anchors both buttons to the bottom-right, with Save 5 pixels left of the mode button. The
    ''' list fills the area above them, and the text box shares the same rectangle so switching
    ''' views does not move anything.
    ''' </summary>
    Private Sub IniEditor_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        cmdMode.Location = New Drawing.Point(Me.ClientRectangle.Width - (cmdMode.Width), Me.ClientRectangle.Height - (cmdMode.Height))
        cmdSave.Location = New Drawing.Point(cmdMode.Left - 5 - cmdSave.Width, cmdMode.Top)

        lvKeys.Location = New Drawing.Point(0, 0)
        lvKeys.Size = New Drawing.Size(Me.ClientRectangle.Width - (lvKeys.Left * 2), cmdMode.Top - 5)
        txtText.Location = lvKeys.Location
        txtText.Size = lvKeys.Size

        ResizeHeaders(lvKeys)
    End Sub

    Private Sub BUTTON_HANDLER(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click, cmdMode.Click
        Select Case sender.name
            Case cmdMode.Name
                ' EditMode has only the values 0 and 1, so 1 - Mode toggles between them through
                ' the property setter.
                Mode = 1 - Mode
            Case cmdSave.Name
                Dim strTempFile As String
                Dim objFS As StreamWriter = Nothing

                ' The content is written to a temporary file first and then moved over the chosen
                ' path, so the target is replaced only after writing has succeeded.
                strTempFile = Path.GetTempFileName
                Try
                    With dlgSave
                        .Filter = "Generic Ini File|*.ini"

                        If (.ShowDialog(Me) = DialogResult.OK) AndAlso (Len(.FileName)) Then
                            Dim strContent As String = Body
                            objFS = New StreamWriter(strTempFile)

                            objFS.Write(strContent)
                            objFS.Close()

                            If File.Exists(.FileName) Then
                                ' File.Move does not overwrite an existing file, so the target is
                                ' deleted first.
                                File.Delete(.FileName)
                            End If

                            File.Move(strTempFile, .FileName)
                        End If
                    End With
                    ' The temp file is left unused when the dialog is cancelled.
                    If (File.Exists(strTempFile)) Then File.Delete(strTempFile)
                Catch ex As Exception
                    MsgBox("Error while saving the file: " & ex.Message, MsgBoxStyle.Critical)
                    ' The writer is closed before the temp file is deleted, since an open writer
                    ' would keep it in use.
                    If objFS IsNot Nothing Then objFS.Close()
                    If (File.Exists(strTempFile)) Then
                        File.Delete(strTempFile)
                    End If
                End Try
        End Select
    End Sub

    ''' <summary>
    ''' Accepts a drag only when it carries exactly one path and that file exists.
    ''' </summary>
    Private Sub IniEditor_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles MyBase.DragEnter, txtText.DragEnter, lvKeys.DragEnter
        If (e.Data.GetDataPresent(DataFormats.FileDrop)) Then
            Dim objFiles As String() = e.Data.GetData(DataFormats.FileDrop)

            If (objFiles.Length = 1) Then
                If (File.Exists(objFiles(0))) Then
                    e.Effect = DragDropEffects.All
                Else
                    e.Effect = DragDropEffects.None
                End If
            Else
                e.Effect = DragDropEffects.None
            End If
        End If
    End Sub

    Private Sub IniEditor_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles MyBase.DragDrop, txtText.DragDrop, lvKeys.DragDrop
        If (e.Data.GetDataPresent(DataFormats.FileDrop)) Then
            Dim objFiles As String() = e.Data.GetData(DataFormats.FileDrop)
            Dim strNewBody As String = ""

            If (GetFileSimple(objFiles(0), strNewBody)) Then
                ' The definition file name is taken from the dropped file's name: "config.ini"
                ' becomes "config.def", which Setup looks for under the Defs folder.
                Dim strDefFile As String = Path.GetFileNameWithoutExtension(objFiles(0)) & ".def"

                Setup(strNewBody, strDefFile)

                ' Raised after Setup, so listeners see the control already loaded with the dropped
                ' file.
                RaiseEvent FileDropped(objFiles(0))
            Else
                MsgBox("Error while opening file!", MsgBoxStyle.Critical)
            End If
        End If
    End Sub
End Class
