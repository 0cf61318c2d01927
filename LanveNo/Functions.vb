' Shared helpers for reading text files, parsing INI-style lines, sizing list columns and checking
' values. Ini and IniDef build on GetFile, SplitParametersLine and IsSection. GetFile yields
' CRLF-split lines, SplitParametersLine cuts a line at its first separator, and IsSection
' recognises bracketed headers. The file readers and SplitParametersLine leave their ByRef output
' untouched when they return False.
Imports System.IO
Imports System.Windows.Forms
Public Module Functions
       ''' <summary>
       ''' Returns the whole text in Body. A missing or unreadable file returns False and leaves
       ''' Body as it was.
       ''' </summary>
       Public Function GetFileSimple(ByVal Path As String, ByRef Body As String) As Boolean
           Try
               If File.Exists(Path) Then
                   Dim file As New StreamReader(Path)
                   Body = file.ReadToEnd
                   file.Close()
                   Return True
               Else
                   Return False
               End If
           Catch
               Return False
           End Try
       End Function
	'''*****************************************************************************************************
	''' <summary>
	''' Gets the content of a file splitting the content fixing the CRLF bug
	''' </summary>
	''' <param name="Path">Complete path of the file</param>
	''' <param name="Body">Destination string array with the body of the file</param>
	''' <returns>True o false</returns>
	Public Function GetFile(ByVal Path As String, ByRef Body() As String) As Boolean
		Try
			If File.Exists(Path) Then
				' A trailing CRLF yields a final empty element, so "a" CRLF "b" CRLF gives {"a",
				' "b", ""}.
				Dim file As New StreamReader(Path)
				'--- Splitting the file with CRLF String
				Body = Split(file.ReadToEnd, vbCrLf, , CompareMethod.Binary)
				file.Close()
				Return True
			Else
				Return False
			End If
		Catch
			Return False
		End Try
	End Function
       ''' <summary>
       ''' InStr is 1-based, so plen - 1 characters come before the splitter. Example with ";":
       ''' "1;Enabled" gives plen 2, then "1" and "Enabled".
       ''' </summary>
       Public Function SplitParametersLine(ByVal Instring As String, ByRef Dest As String(), Optional ByVal Splitter As String = "=") As Boolean
           Dim plen As Integer
           Dim strtemp(1) As String
           plen = InStr(Instring, Splitter)
           If plen = 0 Then
               Return False
           End If
           strtemp(0) = Trim(Instring.Substring(0, plen - 1))
           strtemp(1) = Trim(Instring.Substring(plen, Len(Instring) - plen))
           Dest = strtemp
           Return True
       End Function
	Public Function IsSection(ByVal Line As String, Optional ByRef Section As String = Nothing) As Boolean
		Dim strTEmp As String
		Try
			strTEmp = Trim(UCase(Line))
			' An empty or blank line makes Substring throw, which the catch turns into False.
			' Section is filled only when the caller passes a non-Nothing variable. Example: "[
			' net ]" becomes "[ NET ]", Mid(2, 5) gives " NET ", and the trim gives "NET".
			If (strTEmp.Substring(0, 1) = "[") And (strTEmp.Substring(Len(strTEmp) - 1, 1) = "]") Then
				'--- Is a section string......now I cut the [ and ] returning the section
				If Section IsNot Nothing Then Section = Trim(Mid(strTEmp, 2, Len(strTEmp) - 2))
				Return True
			End If
           Catch
               Return False
           End Try
           Return False
       End Function

       ''' <summary>
       ''' Treats each column's Tag as a width weight, and sets a missing or non-numeric Tag to 1 on
       ''' the column itself. Example: client width 300 and weights 1 and 2 give 100 pixels per
       ''' part, so the widths are 100 and 200.
       ''' </summary>
       Public Sub ResizeHeaders(ByVal List As ListView)
           Dim Parts As Single = 0
           For Each currColumn As ColumnHeader In List.Columns
               If currColumn.Tag Is Nothing Then
                   currColumn.Tag = 1
               ElseIf Not IsNumeric(currColumn.Tag) Then
                   currColumn.Tag = 1
               End If
           Next
           For Each currColumn As ColumnHeader In List.Columns
               Parts += currColumn.Tag
           Next
           Dim PixelsPerPart As Single = List.ClientRectangle.Width / Parts
           For Each currColumn As ColumnHeader In List.Columns
               currColumn.Width = PixelsPerPart * currColumn.Tag
           Next
       End Sub
       ''' <summary>
       ''' Convert a String value to appropriate enum value
       ''' </summary>
       Public Function FromStringToEnum(ByVal Value As String, ByVal MyEnum As System.Enum) As Integer
           ' The enum argument is used only for its type. Parse accepts member names or numeric
           ' strings and is case-sensitive here. If it fails, the error is skipped and 0 comes
           ' back.
           On Error Resume Next
           Dim MyValue As Integer
           MyValue = CType([Enum].Parse(MyEnum.GetType, Value), Integer)
           Return MyValue
       End Function

       Public Function CheckIpAddress(ByVal Ip As String) As Boolean
           Dim strTemp As String()
           Dim intValue As Integer
           strTemp = Split(Ip, ".", , CompareMethod.Binary)
           ' Exactly four dot-separated parts are required, and each must pass IsNumeric and fall
           ' within 0 to 255.
           If (UBound(strTemp) - LBound(strTemp)) <> 3 Then Return False
           For Each x As String In strTemp
               If IsNumeric(x) Then
                   intValue = x
                   If intValue < 0 Or intValue > 255 Then Return False
               Else
                   Return False
               End If
           Next
           Return True
       End Function
       ''' <summary>
       ''' Puts the separator between elements but not after the last one. Nothing gives an empty
       ''' string.
       ''' </summary>
       Public Function StringArrayToString(ByVal InBuffer() As String, Optional ByVal Separator As String = vbCrLf) As String
           Dim i As Integer
           StringArrayToString = ""
           If InBuffer IsNot Nothing Then
               For i = LBound(InBuffer) To UBound(InBuffer)
                   StringArrayToString = StringArrayToString & InBuffer(i) & IIf(i <> UBound(InBuffer), Separator, "")
               Next i
           Else
               StringArrayToString = ""
           End If
       End Function

   End Module
