'---------------------------------------------------------------------------------
Public Class IniKey
	Private strKey As String
       Private strSection As String
       Private strFamily As String
	Private strDescription As String
	Private strValue As String
	Private colValues As New Collection
       ''' <summary>
       ''' Index into the parent Ini's line array, which Ini.Decode sets to the line the key came
       ''' from.
       ''' </summary>
       Private lngLine As Long
       ''' <summary>
       ''' Set by Ini.Decode for parsed keys. While it is Nothing, changing Value affects only this
       ''' object.
       ''' </summary>
       Private objParentIni As Ini
	Public Property Key() As String
		Get
			Return strKey
		End Get
		Set(ByVal Value As String)
			strKey = Value
		End Set
       End Property
       Public Property Section() As String
		Get
               Return strSection
		End Get
		Set(ByVal Value As String)
               strSection = Value
		End Set
	End Property
       Public Property Line() As Long
           Get
               Return lngLine
           End Get
           Set(ByVal Value As Long)
               lngLine = Value
           End Set
       End Property


	Public Property Value() As String
		Get
               Value = strValue
		End Get
		Set(ByVal Value As String)
               strValue = Value
               ' Replaces the whole line with "Key = Value", so the original spacing and any text
               ' after the value on that line are lost. Key and Line must already be set.
               If objParentIni IsNot Nothing Then objParentIni.Body(lngLine) = strKey & " = " & strValue
		End Set
       End Property
       Public Property ParentIni() As Ini
           Get
               Return objParentIni
           End Get
           Set(ByVal Value As Ini)
               objParentIni = Value
           End Set
       End Property
   End Class
