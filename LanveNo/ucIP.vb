Imports System.ComponentModel

''' <summary>
''' Address entry control built from one TextBox per field and a Label between each pair. The boxes
''' are created at run time by CreateControls, and the count comes from Fields.
''' </summary>
Public Class ucIP

#Region "Private Member Variables"

    Private objFields() As TextBox
    Private objSeparators() As Label

    Private intFieldsCount As Integer = 4
    Private strSeparator As String = "."

    Private blnNumeric As Boolean = True
    Private blnAllowHex As Boolean = False

    Private intMin As Integer = 0
    Private intMax As Integer = 255

    ''' <summary>
    ''' A value of -1 means there is no length limit, and TEXT_KEYDOWN then ignores every key.
    ''' GetMaxLenght sets it in the constructor and again in the HexValues, Min and Max setters.
    ''' </summary>
    Private intMaxLenght As Integer = -1

#End Region

#Region "PROPERTIES"

    ' Retrieves or sets the text of the control. The text appears into the boxes
    ' of the Ip Control. If you set a string that is not a valid IP address, then the
    ' control doesn’t show that string. In other words, each time you set the Text
    ' property, it must follow IP rules; otherwise, it is ignored. You cannot type
    ' the fully qualified string, i.e., like this « 127.0.0.1 » on a 3 fields ip
    ' address; it simply will be ignored.
    Public Overrides Property Text() As String
        Get
            Dim strText As String = ""

            For intLoop As Integer = LBound(objFields) To UBound(objFields)
                strText &= objFields(intLoop).Text

                If intLoop <> UBound(objFields) Then
                    strText &= strSeparator
                End If
            Next

            Return strText

        End Get

        Set(ByVal value As String)

            ' ---
            ' split the string
            '
            Dim Result() As String = Split(value, strSeparator)

            ' The value is ignored unless it splits into exactly Fields parts. Every part is
            ' checked before any box is written, so one bad part leaves all boxes unchanged.
            If Result.Length = intFieldsCount Then
                ' ---
                ' check if the values are fine
                For intLoop As Integer = LBound(Result) To UBound(Result)

                    If (Not IsValid(Result(intLoop))) Then
                        Return
                    End If

                Next intLoop

                ' ---
                ' assign the values
                For intLoop As Integer = LBound(Result) To UBound(Result)
                    ' Upper case keeps hex digits consistent with Hex() and the "X2" format.
                    objFields(intLoop).Text = UCase(Result(intLoop))

                Next intLoop

            End If

        End Set

    End Property

    Private Function IsValid(ByVal Value As String) As Boolean

        On Error GoTo ERRORE

        If (blnNumeric) Then
            Dim intValore As Integer = 0

            If Len(Value) = 0 Then
                Return (False)

            End If

            If blnAllowHex Then
                ' The "&H" prefix makes CInt read the text as hex. Text that is not hex raises an
                ' error, which ERRORE turns into False.
                intValore = CInt("&H" & Value)

            Else
                If (Not IsNumeric(Value)) Then
                    Return (False)

                End If

                intValore = Value

            End If

            If intValore < intMin Then
                Return (False)

            End If

            If intValore > intMax Then
                Return (False)

            End If

            Return (True)

        Else
            Return (True)

        End If

        Exit Function

ERRORE:
        Return (False)

    End Function

    ' Retrieves or sets the number of fields of the IP Control. When you set this
    ' property, the control will destroy all the textfields inside it, and then it
    ' will created a new set of textfields of the specified number of fields. For
    ' example, if you set Fields = 4 you get the standard IP Control (the one used
    ' IPv4 address). If you set Fields = 2 you get a 2-field IP Control, and so on!
    ' Notice that if you reduce the number of fields (a4-field ip control becomes
    ' a 2-field ip control) you lose any data set before!
    Public Property Fields() As Integer

        Get
            Return (intFieldsCount)
        End Get

        Set(ByVal value As Integer)

            ' obvoiusly should be > 0 and < 16
            If value > 0 And value < 16 Then
                ' Removes the old boxes before the count changes, because DestroyControl walks the
                ' old arrays. Any entered values are lost, and the new boxes start at "0".
                Call Me.DestroyControl()

                intFieldsCount = value
                Call Me.CreateControls()

            End If
        End Set

    End Property

    ' Retrieves or Sets and option for the contro. If HexValues = True
    ' then the numbers in the textfields are hexadecimal; otherwhise, if HexValues = False
    ' the numbers in the textfields are decimal.
    Property HexValues() As Boolean
        Get
            Return (blnAllowHex)
        End Get

        Set(ByVal value As Boolean)
            blnNumeric = True
            blnAllowHex = value

            GetMaxLenght()

            ' Re-parses the current boxes under the new base. If any box is invalid in that base,
            ' the set is ignored and the boxes keep their text.
            Text = Text     'refresh the control.

        End Set
    End Property

    ' Retrieves or Sets the separator string to use between the fields of the ip
    Public Property Separator() As String
        Get
            Return (strSeparator)
        End Get

        Set(ByVal value As String)
            ' Only allow strings that have some contents (different from zero length).
            If Len(value) <> 0 Then
                strSeparator = value

                If Not objSeparators Is Nothing Then
                    For Each objLabel As Label In objSeparators
                        If Not objLabel Is Nothing Then
                            objLabel.Text = strSeparator
                        End If
                    Next
                End If

            End If

        End Set

    End Property

    Public Property Min() As Integer
        Get
            Return (intMin)
        End Get
        Set(ByVal value As Integer)

            intMin = value

            If intMin > intMax Then
                Dim intTemp As Integer = intMax
                Max = intMin
                intMin = intTemp

            End If

            ' extend customization
            blnNumeric = True

            GetMaxLenght()

        End Set

    End Property

    Public Property Max() As Integer
        Get

            Return (intMax)

        End Get

        Set(ByVal value As Integer)

            ' extend customization
            blnNumeric = True

            intMax = value

            If intMin > intMax Then
                Dim intTemp As Integer = intMin
                Min = intMax
                intMax = intTemp

            End If

            GetMaxLenght()

        End Set

    End Property

#End Region

#Region "PRIVATE METHODS"

    Private Sub DestroyControl()

        Dim intUbound As Integer
        Dim intLoop As Integer

        If Not objFields Is Nothing Then

            intUbound = objFields.Length - 1
            For intLoop = 0 To intUbound

                Me.Controls.Remove(objFields(intLoop))
                ' Detaching the handlers stops removed boxes from still calling into this control.
                RemoveHandler objFields(intLoop).Validating, AddressOf TEXT_VALIDATOR
                RemoveHandler objFields(intLoop).KeyDown, AddressOf TEXT_KEYDOWN
                RemoveHandler objFields(intLoop).Click, AddressOf TEXT_CLICK
                objFields(intLoop).Dispose()

                If intLoop <> intUbound Then
                    Me.Controls.Remove(objSeparators(intLoop))
                    objSeparators(intLoop).Dispose()
                End If

            Next

            objFields = Nothing
            objSeparators = Nothing

        End If

    End Sub

    Private Sub CreateControls()

        Dim intLoop As Integer

        ReDim objFields(0 To intFieldsCount - 1)
        ' This array has one slot per field, but the last slot stays Nothing. Code that walks it
        ' must skip that slot or check for Nothing.
        ReDim objSeparators(0 To objFields.Length - 1)

        For intLoop = 0 To UBound(objFields)
            objFields(intLoop) = New TextBox

            Me.Controls.Add(objFields(intLoop))

            objFields(intLoop).Visible = True
            objFields(intLoop).Text = "0"
            objFields(intLoop).TextAlign = HorizontalAlignment.Center
            objFields(intLoop).BorderStyle = BorderStyle.None

            AddHandler objFields(intLoop).Validating, AddressOf TEXT_VALIDATOR
            AddHandler objFields(intLoop).KeyDown, AddressOf TEXT_KEYDOWN
            AddHandler objFields(intLoop).Click, AddressOf TEXT_CLICK

            ' Crea i separatori
            If intLoop < UBound(objFields) Then
                objSeparators(intLoop) = New Label

                Me.Controls.Add(objSeparators(intLoop))

                objSeparators(intLoop).Text = strSeparator
                objSeparators(intLoop).Visible = True
                objSeparators(intLoop).AutoSize = True

            End If

        Next

        ' Lays out the new boxes now, because adding them does not raise SizeChanged.
        Call ucIP_SizeChanged(Me, Nothing)

    End Sub

    Private Function GetMaxLenght() As Integer

        If Not blnNumeric Then
            intMaxLenght = -1

        Else
            Dim strNumero As String

            ' The length limit is the number of digits in Max, in the current base. For example,
            ' 255 gives 3 in decimal and "FF" gives 2 in hex.
            strNumero = IIf(blnAllowHex, Hex(intMax), intMax.ToString)
            intMaxLenght = strNumero.Length

        End If

        Return intMaxLenght

    End Function

#End Region

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Fields = 4           ' default value.
        GetMaxLenght()

    End Sub

    Private Sub ucIP_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged

        ' Any error, such as an empty objFields array, abandons the layout silently. Normal flow
        ' also falls through to ERRORE, which does nothing.
        On Error GoTo ERRORE

        If Not objSeparators Is Nothing Then

            ' The last field has no separator after it, so adding one separator width lets the
            ' fields fill the control exactly. For example, a width of 300, a separator width of
            ' 10 and 4 fields give a slot of (300 + 10) / 4 = 77.5 and a box width of 67.5.
            ' A single field has no separator.
            Dim intSeparator As Integer = If(objSeparators(0) Is Nothing, 0, objSeparators(0).Width)
            Dim Width As Single = (Me.Width + intSeparator) / objFields.Length
            Dim intWidth As Single = Width - intSeparator

            For intLoop As Integer = LBound(objFields) To UBound(objFields)

                objFields(intLoop).Location = New Point((intLoop * Width), (Me.Height - objFields(0).Height) / 2)
                objFields(intLoop).Size = New Size(intWidth, Me.Height)

                If intLoop < UBound(objFields) Then
                    objSeparators(intLoop).Location = New Point(objFields(intLoop).Right, (Me.Height - objSeparators(0).Height) / 2)
                    objSeparators(intLoop).Size = New Size(objSeparators(intLoop).Width, Me.Height)

                End If

            Next

        End If

ERRORE:

    End Sub

    Private Sub TEXT_VALIDATOR(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)

        On Error GoTo ERRORE

        If blnNumeric Then
            Dim Valore As Integer

            If Len(sender.text) <> 0 Then
                If blnAllowHex Then
                    Valore = CInt("&h" & sender.text)

                Else
                    If Not IsNumeric(sender.text) Then
                        sender.text = IIf(blnAllowHex, Hex(intMin), intMin)

                    End If

                    Valore = CInt(sender.text)

                End If

                If Valore < intMin Then
                    sender.text = IIf(blnAllowHex, Hex(intMin), intMin)
                    Valore = intMin

                End If

                If Valore > intMax Then
                    sender.text = IIf(blnAllowHex, Hex(intMax), intMax)
                    Valore = intMax

                End If

                If blnAllowHex Then
                    ' "X2" pads to at least two digits, so 10 becomes "0A".
                    sender.text = Valore.ToString("X2")

                End If
            Else
                ' An empty box is replaced with Min.
                sender.text = IIf(blnAllowHex, Hex(intMin), intMin)

            End If

        Else
            sender.text = IIf(blnAllowHex, Hex(intMin), intMin)

        End If

        Exit Sub

ERRORE:
        sender.text = IIf(blnAllowHex, Hex(intMin), intMin)

    End Sub

    Private Sub TEXT_KEYDOWN(ByVal sender As Object, ByVal e As KeyEventArgs)

        If (intMaxLenght > 0) Then
            If (sender.text.length >= intMaxLenght) Then
                ' When text is selected, keys act normally so that typing replaces the selection.
                If (sender.selectionlength = 0) Then
                    ' Gestione dei tasti
                    Select Case (e.KeyCode)
                        Case Keys.Back, Keys.Delete, Keys.Home, Keys.End, Keys.ShiftKey
                            ' Non fare niente.
                        Case Keys.Left
                            SelectNextControl(sender, False, False, False, False)

                        Case Else
                            'allora sono standard characters da controllare...
                            ' se provo ad immettere un altro carattere devo andare
                            'avanti sul carattere successivo dell'ip control (cioè nel box successivo)
                            e.SuppressKeyPress = True
                            ' SelectNextControl returns False at the last box, so the value is
                            ' re-checked there instead.
                            If Not SelectNextControl(sender, True, False, False, False) Then
                                'vuol dire che sono in fondo e vado a ricontrollarmi tutti i valori.
                                Call Me.TEXT_VALIDATOR(sender, Nothing)
                            End If
                    End Select
                End If
            Else

                ' vado avanti e indietro con i tasti freccia
                Select Case e.KeyCode
                    Case Keys.Left
                        SelectNextControl(sender, False, False, False, False)
                    ' Space also moves forward, which lets it act like a separator.
                    Case Keys.Right, Keys.Space
                        SelectNextControl(sender, True, False, False, False)
                End Select

            End If
        End If

    End Sub

    Private Sub ucIP_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub TEXT_CLICK(ByVal sender As Object, ByVal e As EventArgs)

        Dim OBJTEXT As TextBox = sender
        ' Selecting everything on click means typing replaces the whole field.
        OBJTEXT.SelectAll()

    End Sub

End Class
