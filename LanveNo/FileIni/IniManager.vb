' Loads INI-style text into two hashtables, one of key objects and one of section objects, and
' writes the keys back out grouped by section. Open reads the file and hands its CRLF-split lines
' to Decode, which rebuilds both tables from scratch. Save orders the keys through the overload of
' SortSections that takes a table, writes them to a temporary file and only then replaces the
' target. Until Open or Decode has run, the sections table is unassigned, so Sections and
' Get_Section return Nothing.
Namespace FileIni
    Public Class IniManager
        ''' <summary>
        ''' Entries are stored under each key object's Key property. Keys hands out this same table,
        ''' so callers see and change the live contents.
        ''' </summary>
        Private colIParameters As New Hashtable
        Private colISections As Hashtable
        ''' <summary>
        ''' Path of the last successful Open or Save. Save falls back to it when it is given no
        ''' path.
        ''' </summary>
        Private strIPath As String = ""
        Public ReadOnly Property Keys As Hashtable
            Get
                Return colIParameters
            End Get
        End Property
        ''' <summary>
        ''' Built afresh on every read from the sections table, in the order Array.Sort gives.
        ''' </summary>
        Public ReadOnly Property Sections As Collection
            Get
                Return SortSections()
            End Get
        End Property
        Public Function Add_Key(ByVal Name As String, Optional ByVal Value As String = "", Optional ByVal Section As String = "") As IniKey
            Dim _Key As New IniKey(Name, Value, Section)
            ' Hashtable.Add throws if an entry with the same Key already exists, so a repeated key
            ' aborts the call instead of replacing the entry.
            colIParameters.Add(_Key.Key, _Key)
            Return _Key
        End Function
        Public Function Add_Section(ByVal Name As String) As Boolean
            ' Names are stored trimmed and upper-cased, so "net" and " NET " name the same
            ' section. A repeat returns False and keeps the existing object.
            Name = Trim(UCase(Name))
            If Not colISections.Contains(Name) Then
                Dim Section As New IniSection(Name)
                colISections.Add(Name, Section)
                Return True
            Else
                Return False
            End If
        End Function
        Public Function Decode(ByVal Body() As String) As Boolean
            Try
                Dim File() As String = Body
                Dim tmpCurrentSection As String = "", CurrentSection As IniSection = Nothing
                ' Both tables are replaced before parsing. If a later line throws, the catch
                ' returns False and whatever was added so far stays in place.
                colIParameters = New Hashtable
                colISections = New Hashtable
                For K As Long = LBound(File) To UBound(File)
                    If Len(File(K)) Then
                        ' Only the first character is tested, without trimming, so an indented
                        ' comment that contains "=" is read as a key.
                        If Not Left(File(K), 1) = "'" And Not Left(File(K), 1) = ";" And Not Left(File(K), 1) = "#" Then
                            ' A line holding "=" splits into two elements and becomes a key. This
                            ' test comes before the bracket test, so "[a=b]" is read as a key
                            ' named "[a".
                            Dim Parameters() As String = SplitParametersLine(File(K))
                            If LBound(Parameters) <> UBound(Parameters) Then
                                ' Keys before the first section header get an empty section name
                                ' and are attached to no section object.
                                Dim lkpKey As IniKey = Add_Key(Parameters(0), Parameters(1), tmpCurrentSection)
                                If CurrentSection IsNot Nothing Then
                                    CurrentSection.Add_Key(lkpKey)
                                End If
                            Else
                                If (Left(Trim(File(K)), 1) = "[") And (Right(Trim(File(K)), 1) = "]") Then
                                    File(K) = UCase(Trim(File(K)))
                                    ' Example: " [net] " trims and upper-cases to "[NET]" (length
                                    ' 5), and Substring(1, 3) leaves "NET".
                                    File(K) = File(K).Substring(1, Len(File(K)) - 2)
                                    '--- Same function of "mid"
                                    tmpCurrentSection = File(K)
                                    ' Add_Section ignores a repeated header, and Get_Section then
                                    ' returns the existing object, so keys under a repeated header
                                    ' join the first block.
                                    Me.Add_Section(tmpCurrentSection)
                                    CurrentSection = Me.Get_Section(tmpCurrentSection)
                                End If
                            End If
                        End If
                    End If
                Next K
                Return True
            Catch
            End Try
            Return False
        End Function
        Public Function Open(ByVal Path As String) As Boolean
            Try
                colIParameters = New Hashtable
                colISections = New Hashtable
                Dim File As New System.IO.StreamReader(Path)
                ' Lines are split on CRLF only, so a file using bare LF comes through as a single
                ' line.
                Dim str() As String = Split(File.ReadToEnd(), vbCrLf, , CompareMethod.Binary)
                File.Close()
                If Decode(str) Then
                    strIPath = Path
                    Return True
                End If
            Catch ex As Exception
            End Try
            Return False
        End Function
        Public Function Save(Optional ByVal Path As String = "") As Boolean
            Dim _Path As String = ""
            Dim File As System.IO.StreamWriter = Nothing
            Try
                ' GetTempFileName already returns a full path and creates the empty file, so
                ' Combine yields that path unchanged. The cleanup at the end deletes it whenever
                ' the move did not happen.
                _Path = System.IO.Path.Combine(System.IO.Path.GetTempPath, System.IO.Path.GetTempFileName)
                Dim oldkey As String = ""
                ' With no argument and no remembered path, nothing is written and the function
                ' returns False.
                If Len(Path) = 0 Then Path = strIPath
                If Len(Path) Then
                    File = New System.IO.StreamWriter(_Path)
                    File.NewLine = vbCrLf
                    For Each Key As IniKey In SortSections(colIParameters)
                        ' Sections are wrapped in brackets in place, so the key objects keep the
                        ' bracketed form after saving. Example: an empty section becomes "[" and
                        ' then "[]", which Decode later reads back as an empty section name.
                        Key.Section = Trim(Key.Section)
                        If Left(Key.Section, 1) <> "[" Then Key.Section = "[" & Key.Section
                        If Right(Key.Section, 1) <> "]" Then Key.Section = Key.Section & "]"
                        ' A header is written whenever the section text differs from the previous
                        ' key's, with a blank line before every header except the first.
                        If oldkey <> Key.Section Then
                            If Len(oldkey) Then File.WriteLine()
                            File.WriteLine(Key.Section)
                            oldkey = Key.Section
                        End If
                        File.WriteLine(Key.Name & " = " & Key.Value)
                    Next
                    File.Close()
                    ' The target is deleted only after the temporary file is complete, so a failed
                    ' write leaves the original file as it was.
                    If System.IO.File.Exists(Path) Then System.IO.File.Delete(Path)
                    System.IO.File.Move(_Path, Path)
                    strIPath = Path
                    Return True
                End If
            Catch
                If File IsNot Nothing Then File.Close()
            End Try
            If System.IO.File.Exists(_Path) Then System.IO.File.Delete(_Path)
            Return False
        End Function
        ''' <summary>
        ''' Groups keys by upper-cased section in the order the hashtable enumerates them, which is
        ''' not sorted, then flattens the groups. Collection keys ignore case, so two keys whose Key
        ''' differs only in case make Add throw.
        ''' </summary>
        Private Function SortSections(ByVal Items As Hashtable) As Collection
            Dim col As New Collection, ss As Collection, buff As New Collection, ikey As IniKey
            For Each item As System.Collections.DictionaryEntry In Items
                ikey = item.Value
                If buff.Contains(UCase(ikey.Section)) Then
                    ss = buff(UCase(ikey.Section))
                Else
                    ss = New Collection
                    buff.Add(ss, UCase(ikey.Section))
                End If
                ss.Add(ikey)
            Next
            For Each ss In buff
                For Each ikey In ss
                    col.Add(ikey, ikey.Key)
                Next
            Next
            Return col
        End Function
        Private Function SortSections() As Collection
            Try
                ' Sized from the table count: an empty table gives an empty array, so the loop is
                ' skipped and an empty collection comes back. Array.Sort uses the section objects'
                ' own comparison.
                Dim tmp(colISections.Count - 1) As IniSection
                Dim col As New Collection, buff As Integer
                buff = 0
                For Each item As System.Collections.DictionaryEntry In colISections
                    tmp(buff) = item.Value
                    buff += 1
                Next
                Array.Sort(tmp)
                For buff = LBound(tmp) To UBound(tmp)
                    col.Add(tmp(buff), tmp(buff).Name)
                Next
                Return col
            Catch
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' Splits at the first separator only. Example: "Port = 80" finds "=" at 6, giving "Port"
        ''' and "80". With no separator the untrimmed line comes back as a one-element array, which
        ''' Decode treats as a non-key line.
        ''' </summary>
        Private Function SplitParametersLine(ByVal InputString As String, Optional ByVal Separator As String = "=") As String()
            Dim pos As Long = InStr(InputString, Separator, CompareMethod.Binary), ris() As String
            If pos > 0 Then
                ReDim ris(1)
                ris(0) = Trim(Left(InputString, pos - 1))
                ris(1) = Trim(Right(InputString, Len(InputString) - pos))
            Else
                ReDim ris(0)
                ris(0) = InputString
            End If
            Return ris
        End Function
        Public Function Get_Key(ByVal Key As String) As IniKey
            Try
                ' Hashtable lookup is case-sensitive and returns Nothing for a missing key, so
                ' only entries stored under the trimmed, upper-case form are found.
                Key = UCase(Trim(Key))
                Return colIParameters.Item(Key)
            Catch
            End Try
            Return Nothing
        End Function
        Public Function Get_Section(ByVal Name As String) As IniSection
            Try
                Name = Trim(UCase(Name))
                Return colISections.Item(Name)
            Catch
            End Try
            Return Nothing
        End Function
    End Class
End Namespace
