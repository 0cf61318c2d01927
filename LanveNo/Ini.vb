' Keeps an INI file as its raw line array plus key and section collections parsed from it, so
' edits can be written back without reformatting the rest of the file. Decode records each key's
' line index and a back reference to this object. Setting IniKey.Value then rewrites that entry in
' the shared line array, and Save writes the array out through a temporary file. Open reads the
' file, decodes it, then looks for a matching definition file in three folders and loads it into
' Defs when found.
Imports System.IO
Imports System.Linq

'---------------------------------------------------------------------------------
Public Class Ini
    ''' <summary>
    ''' Shared with each parsed key through Body, and keys write their new lines directly into this
    ''' array.
    ''' </summary>
    Private strFileBody() As String
    Private strPath As String
    ''' <summary>
    ''' Lines whose trimmed text starts with this string are skipped as comments.
    ''' </summary>
    Private strCommentChar As String = ";"
    Private colSections As New Collection
    Private colKeys As New Collection
    Private objDefs As New IniDef

    ''' <summary>
    ''' Returns the array itself, not a copy, which is what lets IniKey update lines in place.
    ''' </summary>
    Friend ReadOnly Property Body() As String()
        Get
            Return strFileBody
        End Get
    End Property
    Public ReadOnly Property Defs() As IniDef
        Get
            Return objDefs
        End Get
    End Property
    Public Property Keys() As Collection
        Get
            Return colKeys
        End Get
        Set(ByVal Value As Collection)
            colKeys = Value
        End Set
    End Property

    Public Function Open(Optional ByVal Path As String = "") As Boolean
        Dim tmpBody() As String = {""}
        Dim DefName As String, DefPath As String
        ' Falls back to the last successfully opened path.
        If Len(Path) = 0 Then Path = strPath
        ' Decode returns False when it finds no key line, so a file holding only sections or
        ' comments fails to open.
        If GetFile(Path, tmpBody) Then
            If Decode(tmpBody) Then
                strPath = Path
                strFileBody = tmpBody
                ' Example: "settings.ini" looks for "settings.def" beside the file, then in the
                ' application folder, then in its IniDefs subfolder. Finding none still counts as
                ' a successful Open.
                DefName = System.IO.Path.GetFileNameWithoutExtension(strPath) & ".def"
                DefPath = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(strPath)), DefName)
                If Not objDefs.Open(DefPath) Then
                    DefPath = System.IO.Path.Combine(System.Windows.Forms.Application.StartupPath, DefName)
                    If Not objDefs.Open(DefPath) Then
                        DefPath = System.IO.Path.Combine(System.IO.Path.Combine(System.Windows.Forms.Application.StartupPath, "IniDefs"), DefName)
                        If objDefs.Open(DefPath) Then
                            Debug.Print("Using DEF file [" & DefPath & "]")
                        Else
                            Debug.Print("No associated DEF file found]")
                        End If
                    Else
                        Debug.Print("Using DEF file [" & DefPath & "]")
                    End If
                Else
                    Debug.Print("Using DEF file [" & DefPath & "]")
                End If
                Return True
            End If
        End If
        Return False
    End Function

    Public Function Decode(ByVal Body() As String, Optional ByVal DefsFile As String = "") As Boolean
        Dim colNewKeys As Collection, colNewSections As Collection
        Dim CurrentSection As String = ""
        colNewSections = New Collection
        colNewKeys = New Collection
        Dim Parameters() As String = {""}
        Dim SectionKey As IniKey, NewKey As IniKey
        ' A definition file that is given but fails to load aborts the call before any state is
        ' replaced.
        If Len(DefsFile) <> 0 Then
            If Not objDefs.Open(DefsFile) Then Return False
        End If
        For Index As Integer = LBound(Body) To UBound(Body)
            If Len(Body(Index)) <> 0 Then
                If Left(Trim(Body(Index)), Len(strCommentChar)) = strCommentChar Then
                Else
                    If IsSection(Body(Index)) Then
                        ' The section name keeps its brackets and original case, for example
                        ' "[Net]". Only the collection key is upper-cased.
                        CurrentSection = Trim(Body(Index))
                        If Not colNewSections.Contains(UCase(CurrentSection)) Then
                            SectionKey = New IniKey
                            SectionKey.Key = CurrentSection
                            SectionKey.Section = CurrentSection
                            ' Line is the array index, which IniKey.Value uses to rewrite this
                            ' exact line.
                            SectionKey.Line = Index
                            colNewSections.Add(SectionKey, UCase(CurrentSection))
                        End If
                    ElseIf SplitParametersLine(Body(Index), Parameters) Then
                        NewKey = New IniKey
                        With NewKey
                            .Key = Parameters(0)
                            .Value = Parameters(1)
                            .Section = CurrentSection
                            .Line = Index
                            ' ParentIni is set after Value, so filling the key here leaves the
                            ' original line text untouched.
                            .ParentIni = Me
                        End With
                        ' Key names must be unique across the whole file, ignoring case and
                        ' section. A later duplicate is only reported to the debug output, and the
                        ' first one stays.
                        If Not colNewKeys.Contains(UCase(NewKey.Key)) Then
                            colNewKeys.Add(NewKey, UCase(NewKey.Key))
                        Else
                            Debug.Print("Duplicate Key [" & NewKey.Key & "at line [" & NewKey.Line.ToString & "]")
                        End If
                    End If
                End If
            End If
        Next
        ' The new collections and body replace the old ones even when no keys were found and False
        ' is returned.
        colKeys = colNewKeys
        colSections = colNewSections
        strFileBody = Body
        If colKeys.Count = 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    Public Function Save(Optional ByVal Path As String = "") As Boolean
        ' Any failure jumps to ErrHandler, which closes the writer and removes the temporary file.
        ' The target is deleted only after the temporary copy is complete.
        On Error GoTo ErrHandler
        ' Saving to another path does not change the remembered path.
        If Len(Path) = 0 Then Path = strPath
        Dim Writer As System.IO.StreamWriter
        Dim TempPath As String = System.IO.Path.Combine(System.IO.Path.GetTempPath, System.IO.Path.GetTempFileName)
        Writer = New System.IO.StreamWriter(TempPath)
        ' Writes the body as it stands, including lines rewritten through IniKey.Value. Comments
        ' and unrecognised lines are kept.
        For Each Line As String In strFileBody
            Writer.WriteLine(Line)
        Next
        Writer.Close()
        If System.IO.File.Exists(Path) Then System.IO.File.Delete(Path)
        System.IO.File.Move(TempPath, Path)
        Return True
ErrHandler:
        If Writer IsNot Nothing Then Writer.Close()
        If System.IO.File.Exists(TempPath) Then System.IO.File.Delete(TempPath)
        Return False
    End Function
End Class
