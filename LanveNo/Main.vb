' Main window of a tool that finds networked devices through the Naming library and runs commands
' on the ones selected in a list. At startup an INI settings file is loaded into the form and into
' objNaming, and then a UDP broadcast discovery runs. The library's DiscoveryComplete event
' refills the list, and every command handler acts on the device stored in each list item's Tag.
' Command handlers loop over the selected rows and raise the MultiOperation events so a progress
' display can follow. They stop once AbortMultiOperation has set the shared abort flag, and window
' bounds, splitter, column widths and parameters are written back to the same file when the form
' closes.
Imports NamingControlLibrary.ITF_Definitions
Imports NamingControlLibrary
Imports System.IO
Imports System.Net
Imports System.Threading
Imports System.ComponentModel
Public Class Main


#Region "Properties"

    ''' <summary>
    ''' Declared WithEvents so that objNaming_DiscoveryComplete receives the library's results. It
    ''' is created in LoadCFG, so nothing may use it before STARTUP has called LoadCFG.
    ''' </summary>
    Private WithEvents objNaming As Naming
    ''' <summary>
    ''' Opened in LoadCFG and kept for the whole session. SaveCFG updates its keys by their
    ''' section.key names and writes them back to strFileConfiguration.
    ''' </summary>
    Private objIni As FileIni.IniManager
    ''' <summary>
    ''' Last bounds of the window in the normal state. Main_SizeChanged keeps it current, LoadCFG
    ''' fills it from the file and CreateCFG writes it as the default.
    ''' </summary>
    Private objWinPos As Rectangle
    ''' <summary>
    ''' Local adapter address used as the source of discoveries. Each discovery takes it from
    ''' cmbNetworkInterface, and it is saved as Network_Interface.Local_IP.
    ''' </summary>
    Private strIP As String
    ''' <summary>
    ''' MAC of the last device clicked in the list. RefreshList reselects the row with this MAC
    ''' after every discovery, and SaveCFG stores it as Last_Device.
    ''' </summary>
    Private strLastDeviceMAC As String
    Private strFilterDescription As String
    Private strLastFile As String
    Private intDiscoveryTimeout As Integer
    ''' <summary>
    ''' True only while STARTUP restores the window and runs the first discovery. This keeps the
    ''' combo change and the window resizes caused by startup from starting another discovery or
    ''' overwriting objWinPos.
    ''' </summary>
    Private blnBootup As Boolean
    Private lngSendLinkerTimeout As Long
    ''' <summary>
    ''' Label appended to the window title by objNaming_DiscoveryComplete, showing which search
    ''' produced the current list.
    ''' </summary>
    Private strDiscoveryProtocol As String
    ''' <summary>
    ''' Modifier state tracked from the form's key events. blnCTRL is passed to the broadcast
    ''' discovery as its last argument, and it makes a list click copy the device into the address
    ''' boxes.
    ''' </summary>
    Private blnShift As Boolean
    Private blnCTRL As Boolean
    Private objNamingConfiguration As ApplicationConfiguration
    Private strFileConfiguration As String
    ''' <summary>
    ''' Set by AbortMultiOperation and checked by the device loops right after each progress event.
    ''' MultiOperationAborted clears it before a run and after an aborted one.
    ''' </summary>
    Private blnAbortMultiOperation As Boolean
    ''' <summary>
    ''' Shared sorter. Column clicks change its column and order, and RefreshList reapplies it after
    ''' every refill.
    ''' </summary>
    Private lvwColumnSorter As ListViewColumnSorter
    ''' <summary>
    ''' Rows that were selected when the mouse went down on the list. lvDevices_MouseUp restores
    ''' them when the click lands on empty space.
    ''' </summary>
    Private colSelection As Collection
    ''' <summary>
    ''' True from LoadCFG until the end of STARTUP. While it is set, column width changes are not
    ''' stored as the user's sizes.
    ''' </summary>
    Private blnBoot As Boolean

    ''' <summary>
    ''' Start is raised with the number of selected devices as Max before a run over several
    ''' devices. Progress then carries the zero-based index of the device being handled, and End
    ''' closes the run with -1 as Timeout.
    ''' </summary>
    Public Event MultiOperationStart(ByVal Message As String, ByVal Max As Integer)
    Public Event MultiOperationProgress(ByVal Message As String, ByVal Value As Integer)
    Public Event MultiOperationEnd(ByVal Message As String, ByVal Timeout As Integer)

#End Region

#Region "Abort Multioperation"

    ''' <summary>
    ''' Can be called from a handler of MultiOperationProgress. Events run synchronously, so the
    ''' flag is already set when the loop tests it on the next line, and that device is skipped.
    ''' </summary>
    Public Sub AbortMultiOperation()
        blnAbortMultiOperation = True
    End Sub

    ''' <summary>
    ''' Clears the abort flag so that an earlier abort does not stop the next run.
    ''' </summary>
    Private Sub MultiOperationAborted()
        blnAbortMultiOperation = False
    End Sub

#End Region

#Region "MainForm"

    ''' <summary>
    ''' Keeps blnCTRL and blnShift in step with the modifier keys while the form receives the key
    ''' events.
    ''' </summary>
    Private Sub Main_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        blnCTRL = e.Control
        blnShift = e.Shift
    End Sub

    ''' <summary>
    ''' On release the flags are read again, so CTRL counts as held only between its press and its
    ''' release. F5 runs the same broadcast discovery as the Discovery button.
    ''' </summary>
    Private Sub Main_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        blnCTRL = e.Control
        blnShift = e.Shift
        Select Case e.KeyCode
            Case Keys.F5
                'Executes Discovery
                BUTTON_HANDLER(cmdDiscovery, Nothing)
        End Select
    End Sub

    ''' <summary>
    ''' Order matters here. LoadCFG creates objIni and objNaming, so it must run before anything
    ''' that reads them. blnBootup stays True across the restore and the first discovery, so
    ''' cmbNetworkInterface_SelectedIndexChanged and Main_SizeChanged do not react to the changes
    ''' made here.
    ''' </summary>
    Private Sub STARTUP(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        blnBootup = True

        LoadCFG(strFileConfiguration)

        'Set the location
        Me.Location = New Point(objWinPos.Left, objWinPos.Top)
        ' While blnBootup is set, the resize events raised by these assignments leave objWinPos as
        ' it was read from the file.
        Me.Size = objWinPos.Size
        ' Separator comes back from the file as text and is converted on assignment.
        panContainer.SplitterDistance = objIni.Get_Key("Interface.Separator").Value

        lvDevices.FullRowSelect = True
        lvDevices.MultiSelect = True

        ieEditor.Mode = IniEditor.EditMode.Enhaced

        ' The broadcast MAC stays in the single-device box until a device is CTRL-clicked.
        txtDeviceMac.Text = "FF:FF:FF:FF:FF:FF"

        ' Fills the adapter list and selects the saved address if the machine still has it.
        ' Otherwise the combo text is not set from strIP.
        DetectIPList(strIP)

        'Executes Discovery
        BUTTON_HANDLER(cmdDiscovery, Nothing)
        blnBootup = False

        ' Called once by hand after blnBootup is cleared, so the layout is fitted and objWinPos
        ' takes the restored bounds.
        Main_SizeChanged(Me, Nothing)

        ' A first column width of -1 is the value CreateCFG writes for a fresh file, and it makes
        ' the list size its columns proportionally. blnBoot is still True here, so those widths
        ' are not copied into the settings. The proportional sizing therefore repeats on each
        ' start until the user drags a column.
        If objNamingConfiguration.DeviceListColumnsSize(0) = -1 Then
            ResizeHeaders(lvDevices)
        End If

        blnBoot = False
    End Sub

    ''' <summary>
    ''' Dispatches on the sender's Name, so other code starts a command by passing the button
    ''' itself. F5, the adapter combo and the command handlers do this with cmdDiscovery.
    ''' tmrUpdateInfo is stopped first so the info refresh does not query a device while a discovery
    ''' runs.
    ''' </summary>
    Private Sub BUTTON_HANDLER(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles cmdSettings.Click, cmdDiscovery.Click, cmdSearchUDP.Click, cmdSearchTCP.Click, cmdUpdateIps.Click

        tmrUpdateInfo.Enabled = False

        Select Case sender.name
            Case cmdSettings.Name
                'Execute settings form
                Dim frmSettings As New frmConfig(objNamingConfiguration, Me)
                ' Once the settings form object has been created with objNamingConfiguration, the
                ' values it holds are pushed into objNaming.
                HandSettingsOn()
                frmSettings.Dispose()
                frmSettings = Nothing

            Case cmdDiscovery.Name
                'Executes Discovery
                objNaming.ConnectionType = Enum_ITF_ETHERNET_SOCKET_TYPE.ITF_ETH_UDP
                strIP = cmbNetworkInterface.Text
                strDiscoveryProtocol = "/UDP"
                ' Broadcast discovery from the selected adapter address. The list itself is
                ' refilled by objNaming_DiscoveryComplete, and a False return only shows the
                ' adapter message here.
                If Not objNaming.Discovery(strFilterDescription, intDiscoveryTimeout, strIP, "255.255.255.255", blnCTRL) Then

                    MsgBox("Error in discovering device(s), please check the local Network Adapter address selected!", MsgBoxStyle.Critical)
                End If

            Case cmdSearchTCP.Name
                'Executes Discovery

                strIP = cmbNetworkInterface.Text
                strDiscoveryProtocol = "/TCP (Single)"

                objNaming.ConnectionType = Enum_ITF_ETHERNET_SOCKET_TYPE.ITF_ETH_TCP

                Dim ip As String = SimplifyAddress(txtDeviceIP.Text, ".")
                If ip <> "0.0.0.0" Then
                    If Not objNaming.Discovery(strFilterDescription, intDiscoveryTimeout, strIP, txtDeviceIP.Text, False) Then

                        MsgBox("Error in discovering device(s), please check the local Network Adapter address selected!", MsgBoxStyle.Critical)
                    End If
                Else
                    MsgBox("The IP [" & txtDeviceIP.Text & "] in an invalid IP, please enter a valid one!", MsgBoxStyle.Exclamation)
                End If

            Case cmdSearchUDP.Name
                'Executes Discovery

                strIP = cmbNetworkInterface.Text
                strDiscoveryProtocol = "/UDP (Single)"

                objNaming.ConnectionType = Enum_ITF_ETHERNET_SOCKET_TYPE.ITF_ETH_UDP

                ' Same check as the TCP search; only the socket type and the title label differ.
                Dim ip As String = SimplifyAddress(txtDeviceIP.Text, ".")
                If ip <> "0.0.0.0" Then
                    If Not objNaming.Discovery(strFilterDescription, intDiscoveryTimeout, strIP, txtDeviceIP.Text, False) Then

                        MsgBox("Error in discovering device(s), please check the local Network Adapter address selected!", MsgBoxStyle.Critical)
                    End If
                Else
                    MsgBox("The IP [" & txtDeviceIP.Text & "] in an invalid IP, please enter a valid one!", MsgBoxStyle.Exclamation)
                End If

            Case cmdUpdateIps.Name
                ' Rebuilds the adapter list and keeps strIP selected if it is still present.
                DetectIPList(strIP)

        End Select

    End Sub

    Private Function SimplifyAddress(ByVal Value As String, Separator As String) As String
        Dim parts() As String = Split(Value, Separator)
        Dim values(UBound(parts)) As Integer
        Dim result As String = ""
        For i As Integer = LBound(parts) To UBound(parts)
            ' A part that is not a number makes the whole address invalid.
            If Not IsNumeric(parts(i)) Then Return "0.0.0.0"
            parts(i) = CInt(parts(i)).ToString
            ' IIf adds the separator after every part except the last one.
            result &= parts(i) & IIf(i <> UBound(parts), Separator, "")
        Next
        Return result
    End Function

    ''' <summary>
    ''' Lays out both panels from the container size. The list fills Panel1 with a 5 pixel margin,
    ''' the tabs sit at the top of Panel2 and the editor fills the space below them. The device box
    ''' is stretched to the list's right edge, and the adapter combo ends 10 pixels left of the
    ''' settings button.
    ''' </summary>
    Private Sub panContainer_SizeChanged(sender As Object, e As EventArgs) Handles panContainer.SizeChanged
        lvDevices.Height = panContainer.Panel1.Height - lvDevices.Top - 5
        lvDevices.Width = panContainer.Panel1.Width - 5

        tabFunctions.Location = New Point(5, 5)
        tabFunctions.Width = panContainer.Panel2.Width - 10

        ieEditor.Location = New Point(tabFunctions.Left, tabFunctions.Bottom + 5)
        ' The editor's height is derived from the tabs' bottom edge, so the tabs must be placed
        ' first.
        ieEditor.Size = New Size(tabFunctions.Width, panContainer.Panel2.Height - ieEditor.Top - 5)

        ieEditor.BringToFront()

        gbDevice.Width = lvDevices.Right - gbDevice.Left
        txtDeviceMac.Width = gbDevice.Width - 10 - txtDeviceMac.Left
        txtDeviceIP.Width = txtDeviceMac.Width

        cmdSettings.Left = panContainer.Panel1.Width - 5 - cmdSettings.Width
        cmbNetworkInterface.Width = cmdSettings.Left - 10 - cmbNetworkInterface.Left
    End Sub

    Private Sub panContainer_SplitterMoved(sender As Object, e As SplitterEventArgs) Handles panContainer.SplitterMoved
        ' Moving the splitter changes the panel sizes without resizing the container, so the
        ' layout is rerun by hand.
        panContainer_SizeChanged(sender, Nothing)
    End Sub

    ''' <summary>
    ''' Fits the split container to the client area and keeps objWinPos at the normal-state
    ''' bounds, which SaveCFG writes. While STARTUP restores the saved bounds they are left alone.
    ''' </summary>
    Private Sub Main_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged, MyBase.LocationChanged
        ' Leaves an 8 pixel margin on every side; the split container's own SizeChanged then lays
        ' out its panels.
        panContainer.Bounds = New Rectangle(8, 8, Me.ClientSize.Width - 16, Me.ClientSize.Height - 16)
        If Not blnBootup And Me.WindowState = FormWindowState.Normal Then objWinPos = Me.Bounds
    End Sub

    Private Sub Main_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Window bounds, splitter position and column widths gathered during the session reach the
        ' file here.
        SaveCFG(strFileConfiguration)
    End Sub

    Private Sub cmbNetworkInterface_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbNetworkInterface.SelectedIndexChanged
        ' Picking another adapter reruns the broadcast discovery, except while STARTUP is filling
        ' the combo.
        If Not blnBootup Then BUTTON_HANDLER(cmdDiscovery, Nothing)
    End Sub

#End Region

#Region "CFG"

    ''' <summary>
    ''' Creates the naming object, the settings and the list sorter, opens the settings file (or
    ''' writes a new one with CreateCFG) and reads back the keys that SaveCFG writes. With no path
    ''' the file lies beside the program.
    ''' </summary>
    Private Sub LoadCFG(ByVal Path As String)
        objNaming = New Naming
        objIni = New FileIni.IniManager
        objNamingConfiguration = New ApplicationConfiguration
        lvwColumnSorter = New ListViewColumnSorter
        ' Column widths set here must not be copied back by lvDevices_ColumnWidthChanged.
        blnBoot = True

        If Len(Path) = 0 Then Path = System.IO.Path.Combine(Application.StartupPath, "LanveNo.cfg")
        strFileConfiguration = Path

        ' If Open fails, CreateCFG writes defaults built from the current fields, using the
        ' designer bounds as the window position. The keys are then read back as from any existing
        ' file.
        If Not objIni.Open(Path) Then
            objWinPos = Me.Bounds
            CreateCFG(Path)
        End If

        strIP = objIni.Get_Key("Network_Interface.Local_IP").Value
        strLastDeviceMAC = objIni.Get_Key("Selection.Last_Device").Value
        objWinPos = New Rectangle(objIni.Get_Key("Interface.X").Value, objIni.Get_Key("Interface.Y").Value,
                                  objIni.Get_Key("Interface.Width").Value, objIni.Get_Key("Interface.Height").Value)

        For I As Integer = LBound(objNamingConfiguration.DeviceListColumnsSize) To UBound(objNamingConfiguration.DeviceListColumnsSize)
            ' A stored -1 leaves that column at its designer width. The loop needs the list to
            ' have at least as many columns as the settings array has entries.
            objNamingConfiguration.DeviceListColumnsSize(I) = objIni.Get_Key("Interface.ColumnSize" & I).Value
            If objNamingConfiguration.DeviceListColumnsSize(I) <> -1 Then lvDevices.Columns(I).Width = objNamingConfiguration.DeviceListColumnsSize(I)
        Next

        ' DiscoveryTimeout is not among these keys, so it keeps whatever value the new
        ' ApplicationConfiguration holds.
        With objNamingConfiguration
            .BlockWriteRetryes = objIni.Get_Key("Parameters.BlockWriteRetries").Value
            .ChannelTimeout = objIni.Get_Key("Parameters.ChannelTimeout").Value
            .DelayBetweenPackets = objIni.Get_Key("Parameters.DelayBetweenPackets").Value
            .DevicePort = objIni.Get_Key("Parameters.DevicePort").Value
            .MTUPacketSize = objIni.Get_Key("Parameters.MTUPacketSize").Value
            .PCPort = objIni.Get_Key("Parameters.PCPort").Value
            .SendLinkerTimeout = objIni.Get_Key("Parameters.SendLinkerTimeout").Value
        End With
        ' Copies the loaded values into objNaming before the first discovery uses them.
        HandSettingsOn()
    End Sub

    ''' <summary>
    ''' The settings are copied into objNaming so that later calls use the new timeouts, ports and
    ''' packet delay; the discoveries read the discovery timeout from intDiscoveryTimeout.
    ''' </summary>
    Private Sub HandSettingsOn()
        With objNamingConfiguration
            objNaming.ChannelTimeout = .ChannelTimeout
            objNaming.DevicePort = .DevicePort
            objNaming.PCPort = .PCPort
            objNaming.DelayBetweenPackets = .DelayBetweenPackets
            objNaming.SendLinkerTimeout = .SendLinkerTimeout
            intDiscoveryTimeout = .DiscoveryTimeout
        End With
    End Sub

    ''' <summary>
    ''' Adds every key that LoadCFG reads, each under its own section, then saves through SaveCFG.
    ''' Column sizes start at -1, which STARTUP takes as a request for proportional widths. On any
    ''' failure control goes to L0, which prints the error and returns False; the normal path
    ''' returns before reaching L0.
    ''' </summary>
    Public Function CreateCFG(ByVal Path As String) As Boolean
        On Error GoTo L0

        objIni.Add_Key("Local_IP", strIP, "Network_Interface")
        objIni.Add_Key("Last_Device", strLastDeviceMAC, "Selection")

        objIni.Add_Key("X", objWinPos.Left, "Interface")
        objIni.Add_Key("Y", objWinPos.Top, "Interface")
        objIni.Add_Key("Width", objWinPos.Width, "Interface")
        objIni.Add_Key("Height", objWinPos.Height, "Interface")
        ' Stores the current splitter position as the default; STARTUP applies it back on the next
        ' run.
        objIni.Add_Key("Separator", panContainer.SplitterDistance, "Interface")

        For I As Integer = LBound(objNamingConfiguration.DeviceListColumnsSize) To UBound(objNamingConfiguration.DeviceListColumnsSize)
            objIni.Add_Key("ColumnSize" & I, -1, "Interface")
        Next

        ' Parameters are stored as text and converted back to numbers when LoadCFG assigns them.
        objIni.Add_Key("BlockWriteRetries", objNamingConfiguration.BlockWriteRetryes.ToString(), "Parameters")
        objIni.Add_Key("ChannelTimeout", objNamingConfiguration.ChannelTimeout.ToString(), "Parameters")
        objIni.Add_Key("DelayBetweenPackets", objNamingConfiguration.DelayBetweenPackets.ToString(), "Parameters")
        objIni.Add_Key("DevicePort", objNamingConfiguration.DevicePort.ToString(), "Parameters")
        objIni.Add_Key("MTUPacketSize", objNamingConfiguration.MTUPacketSize.ToString(), "Parameters")
        objIni.Add_Key("PCPort", objNamingConfiguration.PCPort.ToString(), "Parameters")
        objIni.Add_Key("SendLinkerTimeout", objNamingConfiguration.SendLinkerTimeout.ToString(), "Parameters")

        Return SaveCFG(Path)

L0:
        Debug.Print("[!] Error in CreateCFG: " & Err.Description)
        Return False
    End Function

    Public Function SaveCFG(ByVal Path As String) As Boolean
        ' With Resume Next, a key that cannot be found or set is skipped and the remaining keys
        ' are still written. The result is whatever objIni.Save returns.
        On Error Resume Next

        ' Mirrors LoadCFG key for key. A key added to one of them must also be added to the other
        ' and to CreateCFG.
        objIni.Get_Key("Network_Interface.Local_IP").Value = strIP
        objIni.Get_Key("Selection.Last_Device").Value = strLastDeviceMAC

        objIni.Get_Key("Interface.X").Value = objWinPos.Left.ToString()
        objIni.Get_Key("Interface.y").Value = objWinPos.Top.ToString()
        objIni.Get_Key("Interface.Width").Value = objWinPos.Width.ToString()
        objIni.Get_Key("Interface.Height").Value = objWinPos.Height.ToString()
        objIni.Get_Key("Interface.Separator").Value = panContainer.SplitterDistance.ToString()

        ' Debug output only. The file receives objWinPos, not the current form bounds, so a
        ' maximized window still saves its normal size.
        Debug.Print("SaveCFG Win Pos: " & Me.Left.ToString() & "," & Me.Top.ToString() _
        & " / W=" & Me.Width.ToString() & " H=" & Me.Height.ToString())

        For I As Integer = LBound(objNamingConfiguration.DeviceListColumnsSize) To UBound(objNamingConfiguration.DeviceListColumnsSize)
            ' Holds the widths captured by lvDevices_ColumnWidthChanged, or -1 when no column was
            ' resized.
            objIni.Get_Key("Interface.ColumnSize" & I).Value = objNamingConfiguration.DeviceListColumnsSize(I)
        Next

        objIni.Get_Key("Parameters.BlockWriteRetries").Value = objNamingConfiguration.BlockWriteRetryes
        objIni.Get_Key("Parameters.ChannelTimeout").Value = objNamingConfiguration.ChannelTimeout
        objIni.Get_Key("Parameters.DelayBetweenPackets").Value = objNamingConfiguration.DelayBetweenPackets
        objIni.Get_Key("Parameters.DevicePort").Value = objNamingConfiguration.DevicePort
        objIni.Get_Key("Parameters.MTUPacketSize").Value = objNamingConfiguration.MTUPacketSize
        objIni.Get_Key("Parameters.PCPort").Value = objNamingConfiguration.PCPort
        objIni.Get_Key("Parameters.SendLinkerTimeout").Value = objNamingConfiguration.SendLinkerTimeout

        Return objIni.Save(Path)
    End Function

#End Region

#Region "LISTVIEW"

    ''' <summary>
    ''' Rebuilds the device list from objNaming.Devices. The sorter is removed while rows are added,
    ''' so they go in library order. It is then attached again and applied once at the end, using
    ''' the column and order the user chose last.
    ''' </summary>
    Public Sub RefreshList(Optional ByVal LastMAC As String = "")

        Dim dev As Ralvinex_Device

        lvDevices.Items.Clear()
        lvDevices.ListViewItemSorter = Nothing

        '****** Device MAC Duplicated check**************************************************************************
        Dim devlist As New Collection
        Dim devToCheck As New Collection
        Dim sno As Integer = 0
        For Each dv As Ralvinex_Device In objNaming.Devices
            ' Columns in order are serial number, MAC, IP, description and NetBIOS name. The Tag
            ' holds the device, and every handler reads it back from there.
            Dim itm As ListViewItem = lvDevices.Items.Add("DEV_" & sno, dv.Info.SerialNumber.ToString(), "")
            itm.SubItems.Add(dv.MacAddress)
            itm.SubItems.Add(dv.IP)
            itm.SubItems.Add(dv.Description)
            itm.SubItems.Add(dv.Info.NetBiosName)
            itm.Tag = dv
            ' The library's own duplicate flag colours the row at once; duplicates found within
            ' this list are marked further below.
            itm.ForeColor = IIf(dv.MacAddressDuplicated, Color.Red, lvDevices.ForeColor)

            '**************Scelta automatica dispositivo;
            If Len(LastMAC) Then
                If LastMAC = dv.MacAddress Then
                    itm.Selected = True
                End If
            End If
            '*************************************************************

            If Not devlist.Contains(dv.MacAddress) Then
                devlist.Add(dv, dv.MacAddress)
            Else
                devToCheck.Add(dv.MacAddress)
            End If

            sno += 1
        Next

        ' Marks every row with a repeated MAC, the first occurrence included. For example, devices
        ' A, B, A put A into devToCheck once. Both A rows then turn red and get
        ' MacAddressDuplicated set, which lvDevices_ItemSelectionChanged also follows.
        For Each st As String In devToCheck
            For Each itm As ListViewItem In lvDevices.Items
                dev = itm.Tag
                If dev.MacAddress = st Then
                    itm.ForeColor = Color.Red
                    itm.Tag.macaddressduplicated = True
                End If
            Next
        Next

        lvDevices.ListViewItemSorter = lvwColumnSorter
        lvDevices.Sort()

    End Sub

    Private Sub DetectIPList(Optional ByVal DefaultIp As String = "")

        Dim hostName As String = Dns.GetHostName()
        Dim ipHostEP As IPHostEntry = Dns.GetHostEntry(hostName)
        Dim ipArray As IPAddress() = ipHostEP.AddressList
        Dim count As Integer
        cmbNetworkInterface.Items.Clear()
        cmbNetworkInterface.Items.Add("0.0.0.0")
        cmbNetworkInterface.Items.Add("127.0.0.1")
        ' This check runs before the host addresses are added, so only the two fixed entries can
        ' match here. The loop below handles the rest.
        If cmbNetworkInterface.Items.Contains(Trim(DefaultIp)) Then cmbNetworkInterface.Text = Trim(DefaultIp)
        For count = 0 To ipArray.GetUpperBound(0)
            If ipArray(count).AddressFamily = Sockets.AddressFamily.InterNetwork Then
                cmbNetworkInterface.Items.Add(ipArray(count).ToString())

                If Len(DefaultIp) Then
                    If Trim(ipArray(count).ToString()) = Trim(DefaultIp) Then
                        cmbNetworkInterface.Text = DefaultIp
                    End If
                End If

            End If
        Next

    End Sub

    ''' <summary>
    ''' Shares the list width among the columns by weight. A numeric Tag is the column's weight, and
    ''' anything else counts as 1. For example, a width of 600 with the first column tagged 2 and
    ''' four untagged columns gives 6 parts of 100, so the widths are 200, 100, 100, 100 and 100.
    ''' </summary>
    Public Sub ResizeHeaders(ByVal Listview As ListView)
        Dim parts As Single
        Dim pixeltoparts As Single
        For Each column As ColumnHeader In Listview.Columns
            If IsNumeric(column.Tag) Then
                parts += column.Tag
            Else
                parts += 1
            End If
        Next
        pixeltoparts = Listview.Width / parts
        For Each column As ColumnHeader In Listview.Columns
            If IsNumeric(column.Tag) Then
                column.Width = pixeltoparts * CSng(column.Tag)
            Else
                column.Width = pixeltoparts
            End If
        Next
    End Sub

#End Region

#Region "Button Handler"

    ''' <summary>
    ''' Single handler for all device commands; inside a loop over the selected rows, the command is
    ''' picked by the sender's Name. The sender's Tag may hold options separated by ';', and
    ''' DISABLEMULTI stops the progress display for that button. blnSingleThread is True only on the
    ''' first pass, so confirmations and file dialogs appear once and their answer applies to every
    ''' device.
    ''' </summary>
    Private Sub FUNCTION_BUTTON_HANDLER(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles cmdInfoRefresh.CheckedChanged, cmdTimeNow.Click, cmdTimeToday.Click, cmdTimeRead.Click, cmdDateWrite.Click,
    cmdReset.Click, cmdShutDown.Click, cmdInfoStatic.Click, cmdTimeWrite.Click, cmdFileList.Click, cmdFileDelete.Click,
    cmdFileWrite.Click, cmdFileRead.Click, cmdTSKRead.Click, cmdTSKSend.Click, cmdFFSFormat.Click, cmdFFSDefrag.Click,
    cmdErrReadNios.Click, cmdErrReset.Click, cmdErrRead.Click, cmdDateRead.Click, cmdOutOff.Click, cmdOutOn.Click,
    cmdInfoSendLinker.Click

        Dim blnSingleThread As Boolean = True
        Dim blnLastDevice As Boolean = False
        Dim lngErrCount As Integer
        Dim prg As Progress = Nothing
        Dim blnSendLinker As Boolean

        '*******************************************************************

        Dim DeviceTag As String
        ' Late-bound Tag read. A button without a Tag has length 0 here, so no options are parsed.
        DeviceTag = sender.tag

        Dim blnDisableMulti As Boolean = False

        If Len(DeviceTag) Then

            Dim par() As String = Split(DeviceTag, ";")
            For Each st As String In par
                st = Trim(UCase(st))
                Select Case st
                    Case "DISABLEMULTI"
                        blnDisableMulti = True
                End Select
            Next

        End If

        '*******************************************************************

        MultiOperationAborted()

        If lvDevices.SelectedItems.Count > 0 Then

            Dim tmpdev As Ralvinex_Device
            ' tmpdev is always the first selected row. The reading commands (info, file list and
            ' read, TSK read, date, time and error list) use it. The writing commands use dev, the
            ' row of the current pass.
            tmpdev = lvDevices.SelectedItems(0).Tag

            For I As Integer = 0 To lvDevices.SelectedItems.Count - 1

                ' Created on the first pass only, and only when more than one row is selected. For
                ' single-device runs prg stays Nothing, and that decides whether MultiOperationEnd
                ' is raised after the loop.
                If lvDevices.SelectedItems.Count > 1 And blnSingleThread And Not blnDisableMulti Then
                    prg = Progress.ProgressbarPanel(objNaming, Me)
                    RaiseEvent MultiOperationStart("Starting multiple device operation...", lvDevices.SelectedItems.Count)
                End If

                Dim item As ListViewItem = lvDevices.SelectedItems(I)
                Dim devstring As String = ""
                Dim dev As Ralvinex_Device = item.Tag

                ' blnLastDevice lets the reset case run a discovery once, after the final device.
                If I = lvDevices.SelectedItems.Count - 1 Then
                    blnLastDevice = True
                End If

                Select Case sender.name
                    ' The info cases handle only the first device and then leave the loop. The
                    ' static variant shows one snapshot and turns the auto refresh off. The
                    ' refreshed variant keeps tmrUpdateInfo running while its toggle is checked,
                    ' and the timer calls this handler again on each tick.
                    Case cmdInfoStatic.Name ' AS STATIC
                        Dim devinfo As String = ""
                        If objNaming.GetInfo(tmpdev, devinfo) Then
                            ' Tab-separated info is shown with one field per line.
                            ieEditor.Setup(Replace(devinfo, vbTab, vbCrLf))
                            cmdInfoRefresh.Checked = False
                            tmrUpdateInfo.Enabled = False
                        End If
                        Exit For
                    Case cmdInfoRefresh.Name ' UPDATED
                        Dim devinfo As String = ""
                        If objNaming.GetInfo(tmpdev, devinfo) Then
                            ieEditor.Setup(Replace(devinfo, vbTab, vbCrLf))
                            tmrUpdateInfo.Enabled = cmdInfoRefresh.Checked
                        End If
                        Exit For
                    Case cmdReset.Name
                        RaiseEvent MultiOperationProgress("Resetting device [" & dev.MacAddress & "]...", I)
                        If blnAbortMultiOperation Then Exit For
                        ' After the last successful reset, a discovery refreshes the list.
                        If Not objNaming.Reset_Device(dev) Then
                            MsgBox("Error in resetting device " & dev.IP & "!", MsgBoxStyle.OkCancel + MsgBoxStyle.Critical)
                            lngErrCount += 1
                        Else
                            If blnLastDevice Then BUTTON_HANDLER(cmdDiscovery, Nothing)
                        End If
                    Case cmdShutDown.Name
                        RaiseEvent MultiOperationProgress("Shutting down device [" & dev.MacAddress & "]...", I)
                        If blnAbortMultiOperation Then Exit For
                        If Not objNaming.Shutdown_Device(dev) Then
                            MsgBox("Error in shutting down device " & dev.IP & "!", MsgBoxStyle.OkCancel + MsgBoxStyle.Critical)
                            lngErrCount += 1
                        End If
                    Case cmdInfoSendLinker.Name
                        ' The send itself runs later from tmrSendLinker, after this handler has
                        ' finished.
                        blnSendLinker = True
                        Exit For
                    Case cmdFileList.Name
                        Dim resArr() As String = Nothing
                        Dim sizeArr() As String = Nothing
                        ' Builds a fixed-width listing with names padded to 20 characters, sizes
                        ' padded to 12 and a total line. For example, files of 100 and 250 bytes
                        ' give 2 File(s), 350 Bytes. The names also refill cmbFileName, which is
                        ' unsorted while adding and sorted afterwards.
                        If objNaming.File_List(tmpdev, resArr, sizeArr) Then
                            Dim totbyte As Long = 0
                            devstring = "Listing of files on device [" & tmpdev.MacAddress & "]" & vbCrLf & vbCrLf
                            cmbFileName.Items.Clear()
                            cmbFileName.Sorted = False
                            If resArr IsNot Nothing Then
                                For loop1 As Integer = LBound(resArr) To UBound(resArr)
                                    devstring &= " " & String.Format("{0,-20}", resArr(loop1)) & String.Format("{0,-12}", sizeArr(loop1)) & vbCrLf
                                    totbyte += CLng(sizeArr(loop1))
                                    cmbFileName.Items.Add(resArr(loop1))
                                Next
                                ieEditor.Setup(devstring & vbCrLf & String.Format("{0,-21}", " " & resArr.Length & " File(s), ") & String.Format("{0,-12}", totbyte & " Bytes"))
                            Else
                                ieEditor.Setup("")
                            End If
                            cmbFileName.Sorted = True
                        Else
                            MsgBox("Error while reading file [" & cmbFileName.Text & "] from device [" & tmpdev.IP & "!", MsgBoxStyle.Critical)
                        End If
                    Case cmdFileLoad.Name

                    Case cmdFileRead.Name
                        If Len(cmbFileName.Text) Then
                            If objNaming.File_Read(cmbFileName.Text, tmpdev, devstring) Then
                                ' The editor gets a definition name derived from the file, so
                                ' config.ini gives config.def.
                                Dim sr As String = Path.GetFileNameWithoutExtension(cmbFileName.Text) & ".def"
                                ieEditor.Setup(devstring, sr)
                            Else
                                MsgBox("Error while reading file [" & cmbFileName.Text & "] from device [" & tmpdev.IP & "!", MsgBoxStyle.Critical)
                            End If
                        Else
                            MsgBox("No filename specified!", MsgBoxStyle.Critical)
                        End If
                    Case cmdFileWrite.Name
                        If Len(cmbFileName.Text) Then

                            RaiseEvent MultiOperationProgress("Writing file [" & cmbFileName.Text & "] on device [" & dev.MacAddress & "]...", I)
                            If blnAbortMultiOperation Then Exit For

                            If lvDevices.SelectedItems.Count > 0 Then
                                If blnSingleThread Then
                                    ' Asked on the first pass only. Answering No leaves the loop
                                    ' before any device is written.
                                    If MsgBox("This operation will write on all the selected devices the file [" & cmbFileName.Text & "], proceed?", _
                                    MsgBoxStyle.Question + MsgBoxStyle.Critical + MsgBoxStyle.YesNo) = MsgBoxResult.No Then Exit For
                                End If
                            End If

                            ' The editor's current body is written to every selected device under
                            ' the name in cmbFileName.
                            If objNaming.File_Write(cmbFileName.Text, dev, ieEditor.Body) Then
                            Else
                                MsgBox("Error while writing file [" & cmbFileName.Text & "] from device [" & dev.IP & "!", MsgBoxStyle.Critical)
                                lngErrCount += 1
                            End If
                        Else
                            MsgBox("No filename specified!", MsgBoxStyle.Critical)
                            Exit For
                        End If
                    Case cmdFileDelete.Name
                        If Len(cmbFileName.Text) Then

                            RaiseEvent MultiOperationProgress("Deleting file [" & cmbFileName.Text & "] on device [" & dev.MacAddress & "]...", I)
                            If blnAbortMultiOperation Then Exit For

                            If blnSingleThread Then
                                ' The confirmation is asked only on the first iteration. No leaves
                                ' with Exit For, so nothing is deleted and the end-of-operation
                                ' block below still runs.
                                If MsgBox("This operation will permanently remove the file [" & cmbFileName.Text & "] from the device(s), continue?", _
                                MsgBoxStyle.Question + MsgBoxStyle.Critical + MsgBoxStyle.YesNo) = MsgBoxResult.No Then Exit For
                            End If

                            If objNaming.File_Delete(cmbFileName.Text, dev) Then
                            Else
                                MsgBox("Error while deleting file [" & cmbFileName.Text & "] from device [" & dev.IP & "!", MsgBoxStyle.Critical)
                            End If
                        Else
                            MsgBox("No filename specified!", MsgBoxStyle.Critical)
                            Exit For
                        End If

                    Case cmdFileSave.Name
                    Case cmdFileBinaryRead.Name
                        '******************************************************
                        '* Leggere un file binario e formattare il risultato hex
                        '******************************************************
                        If Len(cmbFileName.Text) Then
                            If objNaming.File_Read(cmbFileName.Text, tmpdev, devstring) Then
                                Debug.Print(devstring)
                                ' Prints the last line's length and character indexes to debug
                                ' output; the editor then shows the text as a normal read would.
                                Dim arr() As String = Split(devstring, vbCrLf)
                                For I3 As Integer = LBound(arr) To UBound(arr)
                                    If I3 = UBound(arr) Then
                                        Debug.Print(arr(I3).Length)
                                        For I4 As Integer = LBound(arr(I3).ToCharArray) To UBound(arr(I3).ToCharArray)
                                            Debug.Print(I4.ToString)
                                        Next
                                    End If
                                Next

                                Dim sr As String = Path.GetFileNameWithoutExtension(cmbFileName.Text) & ".def"
                                ieEditor.Setup(devstring, sr)
                            Else
                                MsgBox("Error while reading file [" & cmbFileName.Text & "] from device [" & tmpdev.IP & "!", MsgBoxStyle.Critical)
                            End If
                        Else
                            MsgBox("No filename specified!", MsgBoxStyle.Critical)
                        End If

                    Case cmdFileBinaryWrite.Name
                    Case cmdTSKSend.Name
                        '******************************************************
                        '* TSK SEND
                        '******************************************************
                        With cdFileOpen
                            .Filter = "Ralvinex TSK File|*.tsk"
                            ' The file dialog appears on the first pass only. Later devices reuse
                            ' the file chosen there, and Cancel on it ends the loop.
                            If blnSingleThread Then
                                If Not .ShowDialog = Windows.Forms.DialogResult.OK Then Exit For
                            End If
                            If File.Exists(.FileName) Then
                                Progress.ProgressbarPanel(objNaming, Me)
                                If Not objNaming.TSK_Write(.FileName, dev) Then
                                    MsgBox("Error while sending TSK file to device!", MsgBoxStyle.OkOnly)
                                End If
                            End If
                        End With

                    Case cmdTSKRead.Name
                        '******************************************************
                        '* TSK READ
                        '******************************************************
                        With cdFileSave
                            ' FileName is cleared first, so Cancel leaves it empty and the read is
                            ' skipped.
                            .FileName = ""
                            .Filter = "Ralvinex TSK File|*.tsk"
                            .ShowDialog()
                            If Len(.FileName) Then
                                If objNaming.TSK_Read(.FileName, tmpdev) <> Enum_ITF_ERROR_CODE.ITF_OK Then
                                    MsgBox("Error while reading TSK file from device!", MsgBoxStyle.OkOnly)
                                End If
                            End If
                        End With

                    Case cmdFFSFormat.Name

                        ' Here the confirmation comes before the progress event, so answering No
                        ' leaves before any device is formatted.
                        If blnSingleThread Then
                            If MsgBox("Warning, this operation will destroy permanently all the data on the device's flash. Proceed anyway?" _
                            , MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.YesNo) = MsgBoxResult.No Then Exit For
                        End If

                        RaiseEvent MultiOperationProgress("Formatting the flash of the device [" & dev.MacAddress & "]...", I)
                        If blnAbortMultiOperation Then Exit For

                        '******************************************************
                        '* Formatta flash
                        '******************************************************
                        If objNaming.FFS_Format(dev) Then
                        Else
                            MsgBox("Error while formatting!", MsgBoxStyle.Critical)
                            lngErrCount += 1
                        End If

                    Case cmdFFSDefrag.Name

                        RaiseEvent MultiOperationProgress("Defragging the flash of the device [" & dev.MacAddress & "]...", I)
                        If blnAbortMultiOperation Then Exit For

                        '******************************************************
                        '* Defrag flash
                        '******************************************************
                        If objNaming.FFS_Defrag(dev) Then
                        Else
                            MsgBox("Error while defragmentation!", MsgBoxStyle.Critical)
                            lngErrCount += 1
                        End If


                    Case cmdFFSRead.Name
                    Case cmdFFSWrite.Name
                    Case cmdHDFormat.Name
                    Case cmdDateRead.Name
                        '******************************************************
                        '* Legge data
                        '******************************************************
                        Dim dd As Integer = 1
                        Dim mm As Integer = 1
                        Dim yy As Integer = 2000
                        If objNaming.Date_Read(tmpdev, dd, mm, yy) Then
                            txtDateDay.Text = dd.ToString()
                            txtDateMonth.Text = mm.ToString()
                            txtDateYear.Text = yy.ToString()
                        Else
                            MsgBox("Unable toread date from the device!", MsgBoxStyle.Critical)
                        End If


                    Case cmdDateWrite.Name
                        '******************************************************
                        '* Setta data
                        '******************************************************
                        If IsNumeric(txtDateDay.Text) Then 'Day
                            If IsNumeric(txtDateMonth.Text) Then 'Month
                                If IsNumeric(txtDateYear.Text) Then 'Year
                                    Dim Dd As Integer = txtDateDay.Text
                                    Dim Mm As Integer = txtDateMonth.Text
                                    Dim Yy As Integer = txtDateYear.Text

                                    ' Out-of-range values are replaced, not rejected. Day 0 or 32
                                    ' becomes 1, month 13 becomes 1, and a negative year becomes
                                    ' the current year. Day 31 in a 30-day month is sent
                                    ' unchanged.
                                    If Dd <= 0 Or Dd > 31 Then Dd = 1
                                    If Mm <= 0 Or Mm > 12 Then Mm = 1
                                    If Yy < 0 Then Yy = Now.Year

                                    RaiseEvent MultiOperationProgress("Setting date on device  [" & dev.MacAddress & "]...", I)
                                    If blnAbortMultiOperation Then Exit For

                                    If objNaming.Date_Write(dev, Dd, Mm, Yy) Then
                                    Else
                                        MsgBox("Unable to set date on device!", MsgBoxStyle.Critical)
                                        lngErrCount += 1
                                    End If
                                Else
                                    MsgBox("Invalid year value!", MsgBoxStyle.Critical)
                                End If
                            Else
                                MsgBox("Invalid month value!", MsgBoxStyle.Critical)
                            End If
                        Else
                            MsgBox("Invalid day value!", MsgBoxStyle.Critical)
                        End If

                    Case cmdTimeRead.Name
                        '******************************************************
                        '* Legge ora
                        '******************************************************
                        Dim Th As Integer = 0 : Dim Tm As Integer = 0 : Dim Ts As Integer = 0 : Dim millisec As Integer = 0
                        If objNaming.Time_Read(tmpdev, Th, Tm, Ts, millisec) Then
                            txtTimeHours.Text = Th.ToString()
                            txtTimeMinutes.Text = Tm.ToString()
                            txtTimeSeconds.Text = Ts.ToString()
                        Else
                            MsgBox("Unable toread time from the device!", MsgBoxStyle.Critical)
                        End If

                    Case cmdTimeWrite.Name
                        '******************************************************
                        '* Setta ora
                        '******************************************************
                        If IsNumeric(txtTimeHours.Text) Then 'hours
                            If IsNumeric(txtTimeMinutes.Text) Then 'minutes
                                If IsNumeric(txtTimeSeconds.Text) Then 'seconds
                                    Dim Th As Integer = txtTimeHours.Text
                                    Dim Tm As Integer = txtTimeMinutes.Text
                                    Dim Ts As Integer = txtTimeSeconds.Text

                                    ' Out-of-range parts become 0, so hour 24 and minute 75 are
                                    ' each sent as 0. Milliseconds are always sent as 0.
                                    If Th < 0 Or Th > 23 Then Th = 0
                                    If Tm < 0 Or Tm > 59 Then Tm = 0
                                    If Ts < 0 Or Ts > 59 Then Ts = 0

                                    RaiseEvent MultiOperationProgress("Setting date on device [" & dev.MacAddress & "]...", I)
                                    If blnAbortMultiOperation Then Exit For

                                    If objNaming.Time_Write(dev, Th, Tm, Ts, 0) Then
                                    Else
                                        MsgBox("Unable to set time on device!", MsgBoxStyle.Critical)
                                        lngErrCount += 1
                                    End If
                                Else
                                    MsgBox("Invalid seconds value!", MsgBoxStyle.Critical)
                                End If
                            Else
                                MsgBox("Invalid minutes value!", MsgBoxStyle.Critical)
                            End If
                        Else
                            MsgBox("Invalid hours value!", MsgBoxStyle.Critical)
                        End If

                    ' Fills the time boxes from the PC clock; nothing is sent until Time Write.
                    Case cmdTimeNow.Name
                        '******************************************************
                        '* Configura Date/Time ora del pc
                        '******************************************************
                        txtTimeHours.Text = Now.Hour.ToString()
                        txtTimeMinutes.Text = Now.Minute.ToString()
                        txtTimeSeconds.Text = Now.Second.ToString()

                    ' Fills the date boxes from today's PC date; nothing is sent until Date Write.
                    Case cmdTimeToday.Name
                        '******************************************************
                        '* Configura Date/Time giorno del pc
                        '******************************************************

                        txtDateDay.Text = Now.Day.ToString()
                        txtDateMonth.Text = Now.Month.ToString()
                        txtDateYear.Text = Now.Year.ToString()

                    Case cmdErrReset.Name
                        '******************************************************
                        '* Reset lista errori
                        '******************************************************

                        If blnSingleThread Then
                            If MsgBox("This operation will clear the device's error list, continue anyway?" _
                            , MsgBoxStyle.Critical + MsgBoxStyle.Question Or MsgBoxStyle.YesNo) = MsgBoxResult.No Then Exit For
                        End If

                        RaiseEvent MultiOperationProgress("Resetting error list on device [" & dev.MacAddress & "]...", I)
                        If blnAbortMultiOperation Then Exit For

                        ' A successful reset clears the editor, which may still be showing the old
                        ' list.
                        If objNaming.ErrorList_Reset(dev) Then
                            ieEditor.Setup("")
                        Else
                            MsgBox("Unable to read error list from device!", MsgBoxStyle.Critical)
                            lngErrCount += 1
                        End If

                    Case cmdErrRead.Name
                        '******************************************************
                        '* Legge lista errori
                        '******************************************************
                        If objNaming.ErrorList_Read(tmpdev, devstring, False) Then
                            ieEditor.Setup(devstring)
                        Else
                            MsgBox("Unable to read error list from device!", MsgBoxStyle.Critical)
                        End If
                    ' Differs from the previous case only in passing True as the third argument to
                    ' ErrorList_Read.
                    Case cmdErrReadNios.Name
                        '******************************************************
                        '* Legge lista errori
                        '******************************************************
                        If objNaming.ErrorList_Read(tmpdev, devstring, True) Then
                            ieEditor.Setup(devstring)
                        Else
                            MsgBox("Unable to read error list from device!", MsgBoxStyle.Critical)
                        End If
                    Case cmdOutOff.Name
                        RaiseEvent MultiOperationProgress("Switching off all the UOTPUTS on device [" & dev.MacAddress & "]...", I)
                        If blnAbortMultiOperation Then Exit For

                        ' The values 0 and 1 are passed for all outputs off and all outputs on.
                        If Not objNaming.Outputs_Set(dev, 0) Then
                            MsgBox("Unable to set the outputs on device!", MsgBoxStyle.Critical)
                            lngErrCount += 1
                        End If

                    Case cmdOutOn.Name
                        RaiseEvent MultiOperationProgress("Switching on all the UOTPUTS on device [" & dev.MacAddress & "]...", I)
                        If blnAbortMultiOperation Then Exit For

                        If Not objNaming.Outputs_Set(dev, 1) Then
                            MsgBox("Unable to set the outputs on device!", MsgBoxStyle.Critical)
                        End If

                End Select

                ' From here on the loop is past its first pass. The 200 ms pause spaces out the
                ' commands sent to consecutive devices.
                blnSingleThread = False
                Threading.Thread.Sleep(200)
            Next

        Else
            MsgBox("No devices selected!", MsgBoxStyle.Exclamation)
        End If

        '*************************************************
        'PROBLEMATICA AREA FREEZE
        '*************************************************
        If Not prg Is Nothing Then

            ' The run is closed only when a progress run was opened, with a message that says
            ' whether it was aborted.
            RaiseEvent MultiOperationEnd(IIf(blnAbortMultiOperation, "Operation aborted by the user!", "Operation completed"), -1)

            Me.Enabled = True
        End If

        '*************************************************
        'AREA FREEZE
        '*************************************************

        If blnAbortMultiOperation Then
            MultiOperationAborted()
        End If

        ' Starting the timer here defers the linker send until after this handler returns.
        If blnSendLinker Then
            tmrSendLinker.Enabled = True
        End If

    End Sub

#End Region

#Region "Timer"

    ''' <summary>
    ''' Switching tabs stops the info refresh and clears the editor, so output from one tab does not
    ''' stay under another.
    ''' </summary>
    Private Sub tabFunctions_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tabFunctions.SelectedIndexChanged
        Dim tb As TabPage = tabFunctions.SelectedTab
        tmrUpdateInfo.Enabled = False
        ieEditor.Setup("")
        Select Case UCase(tb.Text)
            Case "FILE"

            Case Else

        End Select
    End Sub

    ''' <summary>
    ''' Each tick rereads the info of the first selected device through the refreshed-info case.
    ''' </summary>
    Private Sub tmrUpdateInfo_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrUpdateInfo.Tick
        FUNCTION_BUTTON_HANDLER(cmdInfoRefresh, Nothing)
    End Sub

#End Region

#Region "NamingObj"

    ''' <summary>
    ''' Runs when the library finishes a discovery. It shows the device count, in red when none were
    ''' found, and rebuilds the list, reselecting strLastDeviceMAC. It also puts the protocol label
    ''' chosen by the triggering button into the title.
    ''' </summary>
    Private Sub objNaming_DiscoveryComplete(ByVal Source As NamingControlLibrary.Naming, ByRef Devices As Collection) Handles objNaming.DiscoveryComplete
        lblDevices.Text = "Found [" & Devices.Count.ToString() & "] devices"
        lblDevices.ForeColor = IIf(Devices.Count = 0, Color.Red, Color.Blue)
        RefreshList(strLastDeviceMAC)
        Me.Text = "Naming (ver." & Application.ProductVersion.ToString & ") " & strDiscoveryProtocol
    End Sub

#End Region

#Region "Sendlinker"

    ''' <summary>
    ''' The timer disables itself first, so each enable from the command handler runs the send once.
    ''' Steps 1 to 3 of 4 are reported as the selected devices are collected, sent through
    ''' SendLinkerMulti and discovered again. With nothing selected the send is skipped, but
    ''' discovery still runs.
    ''' </summary>
    Private Sub tmrSendLinker_Tick(sender As Object, e As EventArgs) Handles tmrSendLinker.Tick
        tmrSendLinker.Enabled = False

        Dim colDevices As New Collection
        Dim dev As Ralvinex_Device

        Dim prg As Progress = Progress.ProgressbarPanel(objNaming, Me)

        RaiseEvent MultiOperationStart("Sendind devices in linker...", 4)
        RaiseEvent MultiOperationProgress("Building devices list...", 1)

        For Each itm As ListViewItem In lvDevices.SelectedItems
            dev = itm.Tag
            colDevices.Add(dev)
        Next

        RaiseEvent MultiOperationProgress("Sending devices in linker...", 2)
        If colDevices.Count > 0 Then objNaming.SendLinkerMulti(colDevices)

        RaiseEvent MultiOperationProgress("Discoverying...", 3)
        ' Discovery also stops tmrUpdateInfo and rebuilds the list, whose selection is then
        ' restored from strLastDeviceMAC.
        BUTTON_HANDLER(cmdDiscovery, Nothing)
        cmdInfoSendLinker.Checked = False

        RaiseEvent MultiOperationEnd("Sendlinker completed!", -1)

        prg.Dispose()
        prg = Nothing

        Me.Enabled = True

    End Sub

#End Region

    ''' <summary>
    ''' A file dropped on the editor puts its bare name into cmbFileName, so a following write
    ''' stores it on the device under that name.
    ''' </summary>
    Private Sub ieEditor_FileDropped(ByVal File As String) Handles ieEditor.FileDropped
        Dim fname As String
        fname = Path.GetFileName(File)
        cmbFileName.Text = fname

    End Sub

#Region "Listview Helper Routines"

    ''' <summary>
    ''' Clicking the sorted column flips the order, and another column sorts ascending. The sorter
    ''' is detached after sorting so later additions are not reordered. RefreshList attaches it
    ''' again and applies the same column and order.
    ''' </summary>
    Private Sub lvDevices_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles lvDevices.ColumnClick

        Dim msListView As ListView = sender

        ' Set the ListViewItemSorter property to the column sorter.
        msListView.ListViewItemSorter = lvwColumnSorter

        ' Determine if clicked column is already the column that is being sorted.
        If e.Column = lvwColumnSorter.SortColumn Then

            ' Reverse the current sort direction for this column.
            If lvwColumnSorter.Order = SortOrder.Ascending Then
                lvwColumnSorter.Order = SortOrder.Descending

            Else
                lvwColumnSorter.Order = SortOrder.Ascending
            End If
        Else
            ' Set the column number that is to be sorted; default to ascending.
            lvwColumnSorter.SortColumn = e.Column
            lvwColumnSorter.Order = SortOrder.Ascending
        End If

        ' Perform the sort with these new sort options.
        sender.Sort()

        msListView.ListViewItemSorter = Nothing

    End Sub

    ''' <summary>
    ''' Copies every column width into the settings after any column changes, except while blnBoot
    ''' is set. This keeps widths applied by LoadCFG and ResizeHeaders during startup from being
    ''' taken as user sizes. Any error, such as fewer columns than settings entries, jumps to L0 and
    ''' the handler ends quietly.
    ''' </summary>
    Private Sub lvDevices_ColumnWidthChanged(sender As Object, e As ColumnWidthChangedEventArgs) Handles lvDevices.ColumnWidthChanged
        On Error GoTo L0
        If Not blnBoot Then
            For I As Integer = LBound(objNamingConfiguration.DeviceListColumnsSize) To UBound(objNamingConfiguration.DeviceListColumnsSize)
                objNamingConfiguration.DeviceListColumnsSize(I) = lvDevices.Columns(I).Width
            Next
        End If
L0:
    End Sub

    '*************************************************************************************
    '************SUPPORTO DISDEGNO LISTVIEW (ELIMINAZIONE BORDO AZZURRO S/N)**************
    '*************************************************************************************

    'Sets the row colours when a row is selected or deselected
    Private Sub lvDevices_ItemSelectionChanged(sender As Object, e As ListViewItemSelectionChangedEventArgs) Handles lvDevices.ItemSelectionChanged
        ' Custom highlight: a grey background with white text when selected, and the list colours
        ' otherwise. Rows with a duplicated MAC keep red text either way.
        Dim TAG As Ralvinex_Device = e.Item.Tag
        e.Item.BackColor = IIf(e.IsSelected, Color.FromArgb(178, 180, 191), lvDevices.BackColor)
        If TAG.MacAddressDuplicated Then
            e.Item.ForeColor = Color.Red
        Else
            e.Item.ForeColor = IIf(e.IsSelected, Color.White, lvDevices.ForeColor)
        End If


    End Sub

    ''' <summary>
    ''' Snapshot of the selection before the click changes it. lvDevices_MouseUp uses it to undo a
    ''' deselect caused by clicking empty space.
    ''' </summary>
    Private Sub lvDevices_MouseDown(sender As Object, e As MouseEventArgs) Handles lvDevices.MouseDown
        colSelection = New Collection
        For Each itm As ListViewItem In lvDevices.SelectedItems
            colSelection.Add(itm)
        Next
    End Sub

    Private Sub lvDevices_MouseUp(sender As Object, e As MouseEventArgs) Handles lvDevices.MouseUp

        ' Hit-tests the cursor position at release time, converted to list coordinates.
        Dim des As Point = New Point(Control.MousePosition.X, Control.MousePosition.Y)
        Dim hit As ListViewHitTestInfo = lvDevices.HitTest(lvDevices.PointToClient(des))

        If Not hit.Item Is Nothing Then
            Dim dev As Ralvinex_Device = hit.Item.Tag
            ' Remembered for reselection after discovery and saved as Last_Device.
            strLastDeviceMAC = dev.MacAddress

            '#AREA PER IL CARICAMENTO IMMEDIATO
            '#DELLA STRUTTURA DEI FILE SUL
            '#DEVICE SELEZIONATO

            If blnCTRL Then
                ' A CTRL-click copies the device into the single-device boxes used by the TCP and
                ' UDP single searches.
                txtDeviceIP.Text = dev.IP
                txtDeviceMac.Text = dev.MacAddress
            End If

            Dim resArr() As String = New String() {""}
            cmbFileName.Items.Clear()
            ' The clicked device's file list fills cmbFileName at once; a failed read leaves it
            ' empty.
            If objNaming.File_List(dev, resArr) Then
                cmbFileName.Sorted = False
                For Each st As String In resArr
                    cmbFileName.Items.Add(st)
                Next
                cmbFileName.Sorted = True
            Else
                cmbFileName.Items.Clear()
            End If
            '#END
        Else


            If blnCTRL Then
                txtDeviceIP.Text = "0.0.0.0"
                txtDeviceMac.Text = "FF:FF:FF:FF:FF:FF"
            End If

            ' Reselects each row captured at MouseDown that is still in the list, so clicking
            ' empty space does not lose the selection.
            For Each itma As ListViewItem In colSelection
                For Each itm As ListViewItem In lvDevices.Items
                    If itma Is itm Then
                        itm.Selected = True
                    End If
                Next
            Next
        End If

    End Sub

#End Region

#Region "UTILITIES"

    ''' <summary>
    ''' Gives the selected devices consecutive IP addresses. The starting address is asked once. For
    ''' each device, device.ini is read, its IP key is replaced, the file is written back and the
    ''' device is reset. The last part advances only after a successful write, and the form stays
    ''' disabled throughout. GoTo L0 skips the final discovery but still re-enables the form.
    ''' </summary>
    Private Sub UTILITIES_BUTTON_HANDLER(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles cmdUtilitiesIpSetter.Click

        Dim blnSingleThread As Boolean = True
        Dim blnLastDevice As Boolean = False
        Dim IpArray() As String = New String() {""}
        Dim LastIp As String = ""
        Dim vLastIpComponent As Integer = 0

        Me.Enabled = False

        For I As Integer = 0 To lvDevices.SelectedItems.Count - 1

            If I = lvDevices.SelectedItems.Count - 1 Then
                blnLastDevice = True
            End If

            Dim item As ListViewItem = lvDevices.SelectedItems(I)
            Dim dev As Ralvinex_Device = item.Tag

            Select Case sender.name
                Case cmdUtilitiesIpSetter.Name 'Sequential IP Set
                    If blnSingleThread Then
                        Do
                            ' Repeats until the address passes both checks or the user answers No,
                            ' which leaves through L0.
                            LastIp = InputBox("Please insert the starting IP", "IP Setter", "192.168.0.1")
                            Dim ip As New ucIP
                            ip.Fields = 4
                            ip.Text = LastIp

                            ' The input is accepted only when it equals the normalized text of a
                            ' 4-field ucIP holding it. SimplifyAddress gives 0.0.0.0 for an empty
                            ' or non-numeric part.
                            If LastIp <> SimplifyAddress(ip.Text, ".") Then
                                If MsgBox("The IP [" & LastIp & "] is invalid, please insert a correct IP!", _
                                MsgBoxStyle.Critical + MsgBoxStyle.YesNo, "Wrong IP") = MsgBoxResult.No Then GoTo L0
                            Else
                                IpArray = Split(LastIp, ".")
                                vLastIpComponent = IpArray(3)
                                ' A last part of 0 or 255 is refused as a start. Any other value
                                ' leaves the loop with IpArray holding the four parts.
                                If vLastIpComponent = 0 Or vLastIpComponent = 255 Then
                                    If MsgBox("Invalid starting IP inserted, please select a valid value for the last IP element!" _
                                    , MsgBoxStyle.Critical + MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                                        GoTo L0
                                    End If
                                Else
                                    Exit Do
                                End If
                            End If
                        Loop
                    End If

                    'Reads the file device.ini from the current device in the list
                    Dim devprop As String = ""
                    ' device.ini is read from each device separately, so every other key in that
                    ' device's file is kept.
                    If objNaming.File_Read("device.ini", dev, devprop) Then

                        Dim backup As String = devprop
                        Debug.Print(devprop.Length)
                        Debug.Print(backup.Length)

                        IpArray(3) = vLastIpComponent

                        ' When device.ini has no IP key, nothing is written and the address does
                        ' not advance.
                        If ChangeKeyValue(devprop, "IP", Functions.StringArrayToString(IpArray, ".")) Then

                            Debug.Print(devprop.Length)
                            Debug.Print(backup.Length)

                            If Not objNaming.File_Write("device.ini", dev, devprop) Then
                                MsgBox("Error while writing IP to device with S/N [" & dev.Info.SerialNumber.ToString & "]!", MsgBoxStyle.Critical)
                            Else
                                vLastIpComponent += 1
                                ' The reset follows only a successful write.
                                objNaming.Reset_Device(dev)

                            End If
                        End If
                    Else
                        MsgBox("Error while downloading [device.ini] from device [" & dev.IP & "]!", MsgBoxStyle.Critical)
                    End If

                    ' Wraps past the top. A start of .254 gives .254 to the first device, the next
                    ' value 255 becomes 1, and the second device gets .1.
                    If vLastIpComponent >= 255 Then vLastIpComponent = 1

            End Select

            blnSingleThread = False
        Next

        ' Discovers again so the list shows the new addresses.
        BUTTON_HANDLER(cmdDiscovery, Nothing)
L0:

        Me.Enabled = True

    End Sub

    ''' <summary>
    ''' Replaces the value on every line whose key matches Key regardless of case, rewriting that
    ''' line as Key = Value. Other lines keep their original text and spacing. Returns True when at
    ''' least one line matched. Lines are split and rejoined on CRLF, so the body is expected to use
    ''' CRLF line ends.
    ''' </summary>
    Private Function ChangeKeyValue(ByRef FileBody As String, Key As String, Value As String) As Boolean
        Dim lines() As String = Split(FileBody, vbCrLf)
        Dim Found As Boolean = False
        For i As Integer = LBound(lines) To UBound(lines)
            Dim el As String = Trim(lines(i))
            Debug.Print("Line [" & i.ToString & "] lenght = " & el.Length.ToString)
            If i = UBound(lines) Then
                Debug.Print("")
            End If
            If Len(el) Then
                Dim par() As String = New String() {""}
                el = Trim(el)
                ' Lines that SplitParametersLine cannot split on = are left as they are.
                If SplitParametersLine(el, par, "=") Then
                    If UCase(par(0)) = UCase(Key) Then
                        Debug.Print("")
                        el = Key & " = " & Value
                        lines(i) = el
                        Found = True
                    End If
                End If
            End If
        Next
        ' FileBody is passed ByRef, so the caller's text is replaced even when no key matched.
        FileBody = StringArrayToString(lines, vbCrLf)
        Debug.Print(FileBody.Length)
        Return Found
    End Function

#End Region

End Class
