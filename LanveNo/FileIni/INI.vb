Namespace FileIni
''' <summary>
''' Represents an Ini File Key
''' </summary>
Public Class IniKey
	''' <summary>Holds the Value for the Section Property</summary>
	Private strPSection As String
	''' <summary>Holds the Value for the Name Property</summary>
	Private strPName As String
	''' <summary>Holds the Value for the Value Property</summary>
	Private strPValue As String

	''' <summary>Gets or sets the Ini File section to which this key belongs</summary>
	Public Property Section() As String
		Get
			Return strPSection
		End Get
		Set(ByVal Value As String)
			strPSection = Value
		End Set
	End Property
	''' <summary>Gets or sets the name of this Key</summary>
	Public Property Name() As String
		Get
			Return strPName
		End Get
		Set(ByVal Value As String)
			strPName = Value
		End Set
	End Property
	''' <summary>Gets or Sets the value of this key</summary>
	Public Property Value() As String
		Get
			Return strPValue
		End Get
		Set(ByVal Value As String)
			strPValue = Value
		End Set
	End Property
	''' <summary>Gets the fully qualified key (if applicable) and key name </summary>
	Public ReadOnly Property Key() As String
		Get
			' Builds SECTION.NAME in upper case, e.g. section "Main" and name "Width" give
			' "MAIN.WIDTH". An empty or Nothing section leaves just "WIDTH".
			Return UCase(Trim(IIf(Len(strPSection) <> 0, strPSection & ".", "").ToString & strPName))
		End Get
	End Property

	Public Sub New(ByVal Name As String, ByVal Value As String, Optional ByVal Section As String = "")
		strPName = Name
		strPValue = Value
    ' Every bracket is removed, not only the outer pair, so "[Main]" and "Main" name the same
    ' section.
    strPSection = Replace(Section, "[", "")
    strPSection = Replace(strPSection, "]", "")
  End Sub
End Class

''' <summary>
''' Represents an Initialization file (.ini) Section
''' </summary>
Public Class IniSection
	Implements IComparable


	''' <summary>Holds the keys of this section</summary>
	Private colSKeys As Hashtable
	''' <summary>Holds the Value for the Name Property</summary>
	Private strSName As String = ""
	''' <summary>Gets the Collection containing the Keys for this section</summary>
	Public ReadOnly Property Keys() As Hashtable
		Get
			Return colSKeys
		End Get
	End Property
	''' <summary>Gets this section's name </summary>
	Public ReadOnly Property Name() As String
		Get
			Return strSName
		End Get
	End Property

	Public Function Add_Key(ByVal Key As IniKey) As Boolean
		' Keys are stored upper-cased, so names differing only by case count as duplicates. The
		' existing key is kept and False is returned.
		If Not colSKeys.Contains(UCase(Key.Name)) Then
			colSKeys.Add(UCase(Key.Name), Key)
			Return True
		End If
		Return False
	End Function

	Default Public ReadOnly Property ContainsKey(ByVal Key As String) As Boolean
		Get
			Key = UCase(Trim(Key))
			Return colSKeys.Contains(Key)
		End Get
	End Property
	Public Function Get_Key(ByVal Key As String) As IniKey
		Key = UCase(Trim(Key))
		' Returns Nothing when the key is absent rather than throwing.
		Return DirectCast(colSKeys.Item(Key), IniKey)
	End Function

	Public Sub New(ByVal Name As String)
		' Names are stored upper-cased, so CompareTo orders sections ignoring their original case.
		strSName = Trim(UCase(Name))
		colSKeys = New Hashtable
	End Sub

	Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
		' Throws when obj is not an IniSection.
		Dim ObjIniSection As IniSection = DirectCast(obj, IniSection)
		If Name > ObjIniSection.Name Then Return 1
		If Name < ObjIniSection.Name Then Return -1
		Return 0
	End Function
End Class
End Namespace
