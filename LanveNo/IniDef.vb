' Reads a definition file that describes the keys of an INI file. Each bracketed section names a
' key, and its DESCRIPTION, VALUE, TYPE, MIN, MAX, EDITABLE and VISIBLE entries fill a KeyDef. The
' KeyDefs end up in Keys, stored under the upper-cased section name, and Ini.Open calls Open with
' each candidate path in turn. Open returns True whenever the file could be read, whatever its
' lines contain.
Imports System.Linq
Public Class IniDef
    Private strPath As String
    Private strCommentChar As String = ";"
    Private colKeys As New Collection
    Public ReadOnly Property Keys() As Collection
        Get

            Keys = colKeys
        End Get
    End Property
    Public Function Open(Optional ByVal Path As String = "") As Boolean
        ' Any failing statement is skipped and parsing goes on. An unparsable number or boolean
        ' leaves that field at its default, and a duplicate value or section key is dropped.
        On Error Resume Next
        Dim colSection As Collection, TempKey As KeyDef
        Dim tmpDefLine As String() = {""}, tmpSectionName As String = "", tmpParameter As String(), tmpPosition As Integer, tmpComment As DefValue, tmpArrayBuffer() As String, Index As Integer
        colSection = New Collection
        tmpParameter = {""}
        If Len(Path) = 0 Then Path = strPath
        TempKey = Nothing
        If GetFile(Path, tmpDefLine) Then
            For Index = LBound(tmpDefLine) To UBound(tmpDefLine)
                If Len(tmpDefLine(Index)) = 0 Then
                    '--- Blank line....is a comment (do nothing)
                    Continue For
                ElseIf (Left(Trim(tmpDefLine(Index)), Len(strCommentChar)) = strCommentChar) Then
                    Continue For
                End If
                If IsSection(tmpDefLine(Index), tmpSectionName) Then
                    TempKey = New KeyDef
                    TempKey.Key = tmpSectionName
                    ' A repeated section name cannot be added, but TempKey still points to the new
                    ' KeyDef, so the entries under the repeat fill an object that is not stored.
                    colSection.Add(TempKey, UCase(TempKey.Key))
                ElseIf SplitParametersLine(tmpDefLine(Index), tmpParameter) Then
                    ' Entries before the first section header are ignored.
                    If TempKey IsNot Nothing Then
                        Select Case UCase(tmpParameter(0))
                            Case "DESCRIPTION" : TempKey.Description = tmpParameter(1)
                            Case "VALUE"
                                ' Example: "Value = 1;Enabled" leaves "1;Enabled", which splits on
                                ' ";" into value "1" and description "Enabled". Without ";" the
                                ' description repeats the value.
                                tmpPosition = InStr(tmpParameter(1), strCommentChar)
                                tmpArrayBuffer = {""}
                                tmpComment = Nothing
                                If tmpPosition Then
                                    If SplitParametersLine(tmpParameter(1), tmpArrayBuffer, strCommentChar) Then
                                        tmpComment.Value = tmpArrayBuffer(0)
                                        tmpComment.Description = tmpArrayBuffer(1)
                                        TempKey.Values.Add(tmpComment, UCase(tmpComment.Value))
                                    End If
                                Else
                                    tmpComment.Value = tmpParameter(1)
                                    tmpComment.Description = tmpParameter(1)
                                    TempKey.Values.Add(tmpComment, UCase(tmpComment.Value))
                                End If
                            ' The enum instance only supplies the type. An unknown name gives 0,
                            ' which is the String type.
                            Case "TYPE" : TempKey.Type = FromStringToEnum(tmpParameter(1), New KeyDef.DataType)
                            Case "MIN" : TempKey.Min = CType(tmpParameter(1), Double)
                            Case "MAX" : TempKey.Max = CType(tmpParameter(1), Double)
                            Case "EDITABLE" : TempKey.Editable = CType(tmpParameter(1), Boolean)
                            Case "VISIBLE" : TempKey.Visible = CType(tmpParameter(1), Boolean)
                        End Select
                    End If
                End If
            Next
            ' The old definitions are replaced only when the file could be read.
            colKeys = colSection
            Open = True
        End If
    End Function
End Class
