''' <summary>
''' Holds the definition of one INI key as read by IniDef: its description, allowed values, data
''' type, numeric limits and editable and visible flags.
''' </summary>
Public Class KeyDef
Private strKey As String
Private strDescription As String
''' <summary>
''' IniDef adds one entry per VALUE line, stored under the upper-cased value text.
''' </summary>
Private colValues As New Collection
''' <summary>
''' Keys with no TYPE entry, or an unparsable one, stay String.
''' </summary>
Private intDataType As DataType = DataType.String
Private blnEditable As Boolean = True
Private blnVisible As Boolean = True
''' <summary>
''' Min and Max stay 0 unless MIN or MAX lines set them.
''' </summary>
Private dblMin As Double
Private dblMax As Double
Private strCondition As String = ""

Public Property Visible As Boolean
    Get
        Return blnVisible
    End Get
    Set(value As Boolean)
        blnVisible = value
    End Set
End Property
Public Property Min As Double
    Get
        Return dblMin
    End Get
    Set(value As Double)
        dblMin = value
    End Set
End Property
Public Property Max As Double
    Get
        Return dblMax
    End Get
    Set(value As Double)
        dblMax = value
    End Set
End Property
Public Property Key() As String
    Get

        Key = strKey
    End Get
    Set(ByVal Value As String)

        strKey = Value
    End Set
End Property
Public Property Description() As String
    Get

        Description = strDescription
    End Get
    Set(ByVal Value As String)

        strDescription = Value
    End Set
End Property
Public Property Values() As Collection
    Get

        Values = colValues
    End Get
    Set(ByVal Value As Collection)

        colValues = Value
    End Set
End Property
Public Property Type() As DataType
    Get

        Type = intDataType
    End Get
    Set(ByVal Value As DataType)

        intDataType = Value
    End Set
End Property
Public Property Editable() As Boolean
    Get

        Editable = blnEditable
    End Get
    Set(ByVal Value As Boolean)

        blnEditable = Value
    End Set
End Property
''' <summary>
''' Members take the values 0 to 5 in declaration order. IniDef stores the Integer from
''' FromStringToEnum, so 0 also results from a failed parse.
''' </summary>
Public Enum DataType
    [String]
    [Numeric]
    [IP_Address]
    [IP_Mask]
    [Range]
    [Path]
End Enum
End Class
