<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Main
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Main))
        Me.lvDevices = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.cmdSettings = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmbNetworkInterface = New System.Windows.Forms.ComboBox()
        Me.cmdDiscovery = New System.Windows.Forms.Button()
        Me.tabFunctions = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.cmdInfoSendLinker = New System.Windows.Forms.CheckBox()
        Me.cmdInfoRefresh = New System.Windows.Forms.CheckBox()
        Me.cmdShutDown = New System.Windows.Forms.Button()
        Me.cmdReset = New System.Windows.Forms.Button()
        Me.cmdInfoStatic = New System.Windows.Forms.Button()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.cmbFileName = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmdFileList = New System.Windows.Forms.Button()
        Me.cmdFileLoad = New System.Windows.Forms.Button()
        Me.cmdFileSave = New System.Windows.Forms.Button()
        Me.cmdFileDelete = New System.Windows.Forms.Button()
        Me.cmdFileBinaryWrite = New System.Windows.Forms.Button()
        Me.cmdFileBinaryRead = New System.Windows.Forms.Button()
        Me.cmdFileWrite = New System.Windows.Forms.Button()
        Me.cmdFileRead = New System.Windows.Forms.Button()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.cmdTSKRead = New System.Windows.Forms.Button()
        Me.cmdTSKSend = New System.Windows.Forms.Button()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.cmdHDFormat = New System.Windows.Forms.Button()
        Me.cmdFFSWrite = New System.Windows.Forms.Button()
        Me.cmdFFSRead = New System.Windows.Forms.Button()
        Me.cmdFFSDefrag = New System.Windows.Forms.Button()
        Me.cmdFFSFormat = New System.Windows.Forms.Button()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.cmdTimeToday = New System.Windows.Forms.Button()
        Me.cmdTimeNow = New System.Windows.Forms.Button()
        Me.txtTimeSeconds = New System.Windows.Forms.TextBox()
        Me.txtTimeMinutes = New System.Windows.Forms.TextBox()
        Me.txtTimeHours = New System.Windows.Forms.TextBox()
        Me.txtDateYear = New System.Windows.Forms.TextBox()
        Me.txtDateMonth = New System.Windows.Forms.TextBox()
        Me.txtDateDay = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cmdTimeWrite = New System.Windows.Forms.Button()
        Me.cmdTimeRead = New System.Windows.Forms.Button()
        Me.cmdDateWrite = New System.Windows.Forms.Button()
        Me.cmdDateRead = New System.Windows.Forms.Button()
        Me.TabPage6 = New System.Windows.Forms.TabPage()
        Me.cmdErrReadNios = New System.Windows.Forms.Button()
        Me.cmdErrReset = New System.Windows.Forms.Button()
        Me.cmdErrRead = New System.Windows.Forms.Button()
        Me.TabPage7 = New System.Windows.Forms.TabPage()
        Me.cmdOutOff = New System.Windows.Forms.Button()
        Me.cmdOutOn = New System.Windows.Forms.Button()
        Me.TabPage8 = New System.Windows.Forms.TabPage()
        Me.cmdUtilitiesIpSetter = New System.Windows.Forms.Button()
        Me.cdFileOpen = New System.Windows.Forms.OpenFileDialog()
        Me.cdFileSave = New System.Windows.Forms.SaveFileDialog()
        Me.tmrUpdateInfo = New System.Windows.Forms.Timer(Me.components)
        Me.cmdSearchUDP = New System.Windows.Forms.Button()
        Me.cmdSearchTCP = New System.Windows.Forms.Button()
        Me.gbDevice = New System.Windows.Forms.GroupBox()
        Me.txtDeviceMac = New LanveNo.ucIP()
        Me.txtDeviceIP = New LanveNo.ucIP()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblDevices = New System.Windows.Forms.Label()
        Me.tmrSendLinker = New System.Windows.Forms.Timer(Me.components)
        Me.panContainer = New System.Windows.Forms.SplitContainer()
        Me.cmdUpdateIps = New System.Windows.Forms.Button()
        Me.ieEditor = New LanveNo.IniEditor()
        Me.tabFunctions.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.TabPage6.SuspendLayout()
        Me.TabPage7.SuspendLayout()
        Me.TabPage8.SuspendLayout()
        Me.gbDevice.SuspendLayout()
        CType(Me.panContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panContainer.Panel1.SuspendLayout()
        Me.panContainer.Panel2.SuspendLayout()
        Me.panContainer.SuspendLayout()
        Me.SuspendLayout()
        '
        'lvDevices
        '
        Me.lvDevices.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lvDevices.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader4, Me.ColumnHeader5})
        Me.lvDevices.FullRowSelect = True
        Me.lvDevices.Location = New System.Drawing.Point(0, 152)
        Me.lvDevices.Name = "lvDevices"
        Me.lvDevices.Size = New System.Drawing.Size(572, 301)
        Me.lvDevices.TabIndex = 0
        Me.lvDevices.UseCompatibleStateImageBehavior = False
        Me.lvDevices.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Tag = "1"
        Me.ColumnHeader1.Text = "S/N"
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Tag = "1"
        Me.ColumnHeader2.Text = "MAC ADDRS"
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Tag = "1"
        Me.ColumnHeader3.Text = "IP"
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Tag = "3"
        Me.ColumnHeader4.Text = "Description"
        '
        'ColumnHeader5
        '
        Me.ColumnHeader5.Tag = "1"
        Me.ColumnHeader5.Text = "NetBios"
        '
        'cmdSettings
        '
        Me.cmdSettings.Location = New System.Drawing.Point(372, 4)
        Me.cmdSettings.Name = "cmdSettings"
        Me.cmdSettings.Size = New System.Drawing.Size(84, 24)
        Me.cmdSettings.TabIndex = 1
        Me.cmdSettings.Text = "Settings"
        Me.cmdSettings.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(94, 14)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Network Interface"
        '
        'cmbNetworkInterface
        '
        Me.cmbNetworkInterface.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbNetworkInterface.FormattingEnabled = True
        Me.cmbNetworkInterface.Location = New System.Drawing.Point(116, 4)
        Me.cmbNetworkInterface.Name = "cmbNetworkInterface"
        Me.cmbNetworkInterface.Size = New System.Drawing.Size(252, 22)
        Me.cmbNetworkInterface.TabIndex = 3
        '
        'cmdDiscovery
        '
        Me.cmdDiscovery.Location = New System.Drawing.Point(8, 36)
        Me.cmdDiscovery.Name = "cmdDiscovery"
        Me.cmdDiscovery.Size = New System.Drawing.Size(104, 84)
        Me.cmdDiscovery.TabIndex = 4
        Me.cmdDiscovery.Text = "Discovery"
        Me.cmdDiscovery.UseVisualStyleBackColor = True
        '
        'tabFunctions
        '
        Me.tabFunctions.Controls.Add(Me.TabPage1)
        Me.tabFunctions.Controls.Add(Me.TabPage2)
        Me.tabFunctions.Controls.Add(Me.TabPage3)
        Me.tabFunctions.Controls.Add(Me.TabPage4)
        Me.tabFunctions.Controls.Add(Me.TabPage5)
        Me.tabFunctions.Controls.Add(Me.TabPage6)
        Me.tabFunctions.Controls.Add(Me.TabPage7)
        Me.tabFunctions.Controls.Add(Me.TabPage8)
        Me.tabFunctions.Location = New System.Drawing.Point(4, 4)
        Me.tabFunctions.Name = "tabFunctions"
        Me.tabFunctions.SelectedIndex = 0
        Me.tabFunctions.Size = New System.Drawing.Size(492, 128)
        Me.tabFunctions.TabIndex = 5
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.cmdInfoSendLinker)
        Me.TabPage1.Controls.Add(Me.cmdInfoRefresh)
        Me.TabPage1.Controls.Add(Me.cmdShutDown)
        Me.TabPage1.Controls.Add(Me.cmdReset)
        Me.TabPage1.Controls.Add(Me.cmdInfoStatic)
        Me.TabPage1.Location = New System.Drawing.Point(4, 23)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(484, 101)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Device"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'cmdInfoSendLinker
        '
        Me.cmdInfoSendLinker.Appearance = System.Windows.Forms.Appearance.Button
        Me.cmdInfoSendLinker.Location = New System.Drawing.Point(232, 8)
        Me.cmdInfoSendLinker.Name = "cmdInfoSendLinker"
        Me.cmdInfoSendLinker.Size = New System.Drawing.Size(52, 84)
        Me.cmdInfoSendLinker.TabIndex = 10
        Me.cmdInfoSendLinker.Text = "Send Linker"
        Me.cmdInfoSendLinker.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cmdInfoSendLinker.UseVisualStyleBackColor = True
        '
        'cmdInfoRefresh
        '
        Me.cmdInfoRefresh.Appearance = System.Windows.Forms.Appearance.Button
        Me.cmdInfoRefresh.Location = New System.Drawing.Point(64, 8)
        Me.cmdInfoRefresh.Name = "cmdInfoRefresh"
        Me.cmdInfoRefresh.Size = New System.Drawing.Size(52, 84)
        Me.cmdInfoRefresh.TabIndex = 9
        Me.cmdInfoRefresh.Tag = "DisableMulti"
        Me.cmdInfoRefresh.Text = "Device Information (Refresh)"
        Me.cmdInfoRefresh.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cmdInfoRefresh.UseVisualStyleBackColor = True
        '
        'cmdShutDown
        '
        Me.cmdShutDown.Location = New System.Drawing.Point(176, 8)
        Me.cmdShutDown.Name = "cmdShutDown"
        Me.cmdShutDown.Size = New System.Drawing.Size(52, 84)
        Me.cmdShutDown.TabIndex = 8
        Me.cmdShutDown.Text = "Shutdown"
        Me.cmdShutDown.UseVisualStyleBackColor = True
        '
        'cmdReset
        '
        Me.cmdReset.Location = New System.Drawing.Point(120, 8)
        Me.cmdReset.Name = "cmdReset"
        Me.cmdReset.Size = New System.Drawing.Size(52, 84)
        Me.cmdReset.TabIndex = 7
        Me.cmdReset.Text = "Reset"
        Me.cmdReset.UseVisualStyleBackColor = True
        '
        'cmdInfoStatic
        '
        Me.cmdInfoStatic.Location = New System.Drawing.Point(8, 8)
        Me.cmdInfoStatic.Name = "cmdInfoStatic"
        Me.cmdInfoStatic.Size = New System.Drawing.Size(52, 84)
        Me.cmdInfoStatic.TabIndex = 5
        Me.cmdInfoStatic.Tag = "DisableMulti"
        Me.cmdInfoStatic.Text = "Device Information"
        Me.cmdInfoStatic.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.cmbFileName)
        Me.TabPage2.Controls.Add(Me.Label2)
        Me.TabPage2.Controls.Add(Me.cmdFileList)
        Me.TabPage2.Controls.Add(Me.cmdFileLoad)
        Me.TabPage2.Controls.Add(Me.cmdFileSave)
        Me.TabPage2.Controls.Add(Me.cmdFileDelete)
        Me.TabPage2.Controls.Add(Me.cmdFileBinaryWrite)
        Me.TabPage2.Controls.Add(Me.cmdFileBinaryRead)
        Me.TabPage2.Controls.Add(Me.cmdFileWrite)
        Me.TabPage2.Controls.Add(Me.cmdFileRead)
        Me.TabPage2.Location = New System.Drawing.Point(4, 23)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(484, 101)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "File"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'cmbFileName
        '
        Me.cmbFileName.FormattingEnabled = True
        Me.cmbFileName.Location = New System.Drawing.Point(112, 72)
        Me.cmbFileName.Name = "cmbFileName"
        Me.cmbFileName.Size = New System.Drawing.Size(340, 22)
        Me.cmbFileName.TabIndex = 15
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 76)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(49, 14)
        Me.Label2.TabIndex = 14
        Me.Label2.Text = "Filename"
        '
        'cmdFileList
        '
        Me.cmdFileList.Location = New System.Drawing.Point(400, 8)
        Me.cmdFileList.Name = "cmdFileList"
        Me.cmdFileList.Size = New System.Drawing.Size(52, 56)
        Me.cmdFileList.TabIndex = 13
        Me.cmdFileList.Tag = "DisableMulti"
        Me.cmdFileList.Text = "List File"
        Me.cmdFileList.UseVisualStyleBackColor = True
        '
        'cmdFileLoad
        '
        Me.cmdFileLoad.Enabled = False
        Me.cmdFileLoad.Location = New System.Drawing.Point(344, 8)
        Me.cmdFileLoad.Name = "cmdFileLoad"
        Me.cmdFileLoad.Size = New System.Drawing.Size(52, 56)
        Me.cmdFileLoad.TabIndex = 12
        Me.cmdFileLoad.Text = "Load File"
        Me.cmdFileLoad.UseVisualStyleBackColor = True
        '
        'cmdFileSave
        '
        Me.cmdFileSave.Enabled = False
        Me.cmdFileSave.Location = New System.Drawing.Point(288, 8)
        Me.cmdFileSave.Name = "cmdFileSave"
        Me.cmdFileSave.Size = New System.Drawing.Size(52, 56)
        Me.cmdFileSave.TabIndex = 11
        Me.cmdFileSave.Tag = "DisableMulti"
        Me.cmdFileSave.Text = "Save File"
        Me.cmdFileSave.UseVisualStyleBackColor = True
        '
        'cmdFileDelete
        '
        Me.cmdFileDelete.Location = New System.Drawing.Point(232, 8)
        Me.cmdFileDelete.Name = "cmdFileDelete"
        Me.cmdFileDelete.Size = New System.Drawing.Size(52, 56)
        Me.cmdFileDelete.TabIndex = 10
        Me.cmdFileDelete.Text = "Delete File"
        Me.cmdFileDelete.UseVisualStyleBackColor = True
        '
        'cmdFileBinaryWrite
        '
        Me.cmdFileBinaryWrite.Enabled = False
        Me.cmdFileBinaryWrite.Location = New System.Drawing.Point(176, 8)
        Me.cmdFileBinaryWrite.Name = "cmdFileBinaryWrite"
        Me.cmdFileBinaryWrite.Size = New System.Drawing.Size(52, 56)
        Me.cmdFileBinaryWrite.TabIndex = 9
        Me.cmdFileBinaryWrite.Text = "Write File"
        Me.cmdFileBinaryWrite.UseVisualStyleBackColor = True
        '
        'cmdFileBinaryRead
        '
        Me.cmdFileBinaryRead.Enabled = False
        Me.cmdFileBinaryRead.Location = New System.Drawing.Point(120, 8)
        Me.cmdFileBinaryRead.Name = "cmdFileBinaryRead"
        Me.cmdFileBinaryRead.Size = New System.Drawing.Size(52, 56)
        Me.cmdFileBinaryRead.TabIndex = 8
        Me.cmdFileBinaryRead.Tag = "DisableMulti"
        Me.cmdFileBinaryRead.Text = "Read Binary"
        Me.cmdFileBinaryRead.UseVisualStyleBackColor = True
        '
        'cmdFileWrite
        '
        Me.cmdFileWrite.Location = New System.Drawing.Point(64, 8)
        Me.cmdFileWrite.Name = "cmdFileWrite"
        Me.cmdFileWrite.Size = New System.Drawing.Size(52, 56)
        Me.cmdFileWrite.TabIndex = 7
        Me.cmdFileWrite.Text = "Write File"
        Me.cmdFileWrite.UseVisualStyleBackColor = True
        '
        'cmdFileRead
        '
        Me.cmdFileRead.Location = New System.Drawing.Point(8, 8)
        Me.cmdFileRead.Name = "cmdFileRead"
        Me.cmdFileRead.Size = New System.Drawing.Size(52, 56)
        Me.cmdFileRead.TabIndex = 6
        Me.cmdFileRead.Tag = "DisableMulti"
        Me.cmdFileRead.Text = "Read File"
        Me.cmdFileRead.UseVisualStyleBackColor = True
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.cmdTSKRead)
        Me.TabPage3.Controls.Add(Me.cmdTSKSend)
        Me.TabPage3.Location = New System.Drawing.Point(4, 23)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(484, 101)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "TSK"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'cmdTSKRead
        '
        Me.cmdTSKRead.Location = New System.Drawing.Point(64, 8)
        Me.cmdTSKRead.Name = "cmdTSKRead"
        Me.cmdTSKRead.Size = New System.Drawing.Size(52, 84)
        Me.cmdTSKRead.TabIndex = 7
        Me.cmdTSKRead.Tag = "DisableMulti"
        Me.cmdTSKRead.Text = "Read TSK"
        Me.cmdTSKRead.UseVisualStyleBackColor = True
        '
        'cmdTSKSend
        '
        Me.cmdTSKSend.Location = New System.Drawing.Point(8, 8)
        Me.cmdTSKSend.Name = "cmdTSKSend"
        Me.cmdTSKSend.Size = New System.Drawing.Size(52, 84)
        Me.cmdTSKSend.TabIndex = 6
        Me.cmdTSKSend.Text = "Write TSK"
        Me.cmdTSKSend.UseVisualStyleBackColor = True
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.cmdHDFormat)
        Me.TabPage4.Controls.Add(Me.cmdFFSWrite)
        Me.TabPage4.Controls.Add(Me.cmdFFSRead)
        Me.TabPage4.Controls.Add(Me.cmdFFSDefrag)
        Me.TabPage4.Controls.Add(Me.cmdFFSFormat)
        Me.TabPage4.Location = New System.Drawing.Point(4, 23)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(484, 101)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "FFS"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'cmdHDFormat
        '
        Me.cmdHDFormat.Enabled = False
        Me.cmdHDFormat.Location = New System.Drawing.Point(232, 8)
        Me.cmdHDFormat.Name = "cmdHDFormat"
        Me.cmdHDFormat.Size = New System.Drawing.Size(52, 84)
        Me.cmdHDFormat.TabIndex = 10
        Me.cmdHDFormat.Text = "HD Format"
        Me.cmdHDFormat.UseVisualStyleBackColor = True
        '
        'cmdFFSWrite
        '
        Me.cmdFFSWrite.Enabled = False
        Me.cmdFFSWrite.Location = New System.Drawing.Point(176, 8)
        Me.cmdFFSWrite.Name = "cmdFFSWrite"
        Me.cmdFFSWrite.Size = New System.Drawing.Size(52, 84)
        Me.cmdFFSWrite.TabIndex = 9
        Me.cmdFFSWrite.Text = "FFS Write"
        Me.cmdFFSWrite.UseVisualStyleBackColor = True
        '
        'cmdFFSRead
        '
        Me.cmdFFSRead.Enabled = False
        Me.cmdFFSRead.Location = New System.Drawing.Point(120, 8)
        Me.cmdFFSRead.Name = "cmdFFSRead"
        Me.cmdFFSRead.Size = New System.Drawing.Size(52, 84)
        Me.cmdFFSRead.TabIndex = 8
        Me.cmdFFSRead.Tag = "DisableMulti"
        Me.cmdFFSRead.Text = "Read FFS"
        Me.cmdFFSRead.UseVisualStyleBackColor = True
        '
        'cmdFFSDefrag
        '
        Me.cmdFFSDefrag.Location = New System.Drawing.Point(64, 8)
        Me.cmdFFSDefrag.Name = "cmdFFSDefrag"
        Me.cmdFFSDefrag.Size = New System.Drawing.Size(52, 84)
        Me.cmdFFSDefrag.TabIndex = 7
        Me.cmdFFSDefrag.Text = "FFS Defrag"
        Me.cmdFFSDefrag.UseVisualStyleBackColor = True
        '
        'cmdFFSFormat
        '
        Me.cmdFFSFormat.Location = New System.Drawing.Point(8, 8)
        Me.cmdFFSFormat.Name = "cmdFFSFormat"
        Me.cmdFFSFormat.Size = New System.Drawing.Size(52, 84)
        Me.cmdFFSFormat.TabIndex = 6
        Me.cmdFFSFormat.Text = "FFS Format"
        Me.cmdFFSFormat.UseVisualStyleBackColor = True
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.cmdTimeToday)
        Me.TabPage5.Controls.Add(Me.cmdTimeNow)
        Me.TabPage5.Controls.Add(Me.txtTimeSeconds)
        Me.TabPage5.Controls.Add(Me.txtTimeMinutes)
        Me.TabPage5.Controls.Add(Me.txtTimeHours)
        Me.TabPage5.Controls.Add(Me.txtDateYear)
        Me.TabPage5.Controls.Add(Me.txtDateMonth)
        Me.TabPage5.Controls.Add(Me.txtDateDay)
        Me.TabPage5.Controls.Add(Me.Label5)
        Me.TabPage5.Controls.Add(Me.Label4)
        Me.TabPage5.Controls.Add(Me.cmdTimeWrite)
        Me.TabPage5.Controls.Add(Me.cmdTimeRead)
        Me.TabPage5.Controls.Add(Me.cmdDateWrite)
        Me.TabPage5.Controls.Add(Me.cmdDateRead)
        Me.TabPage5.Location = New System.Drawing.Point(4, 23)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Size = New System.Drawing.Size(484, 101)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "Date / Time"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'cmdTimeToday
        '
        Me.cmdTimeToday.Location = New System.Drawing.Point(164, 68)
        Me.cmdTimeToday.Name = "cmdTimeToday"
        Me.cmdTimeToday.Size = New System.Drawing.Size(56, 20)
        Me.cmdTimeToday.TabIndex = 30
        Me.cmdTimeToday.Text = "Today"
        Me.cmdTimeToday.UseVisualStyleBackColor = True
        '
        'cmdTimeNow
        '
        Me.cmdTimeNow.Location = New System.Drawing.Point(380, 68)
        Me.cmdTimeNow.Name = "cmdTimeNow"
        Me.cmdTimeNow.Size = New System.Drawing.Size(56, 20)
        Me.cmdTimeNow.TabIndex = 29
        Me.cmdTimeNow.Text = "Now"
        Me.cmdTimeNow.UseVisualStyleBackColor = True
        '
        'txtTimeSeconds
        '
        Me.txtTimeSeconds.Location = New System.Drawing.Point(340, 68)
        Me.txtTimeSeconds.Name = "txtTimeSeconds"
        Me.txtTimeSeconds.Size = New System.Drawing.Size(32, 20)
        Me.txtTimeSeconds.TabIndex = 28
        '
        'txtTimeMinutes
        '
        Me.txtTimeMinutes.Location = New System.Drawing.Point(304, 68)
        Me.txtTimeMinutes.Name = "txtTimeMinutes"
        Me.txtTimeMinutes.Size = New System.Drawing.Size(32, 20)
        Me.txtTimeMinutes.TabIndex = 27
        '
        'txtTimeHours
        '
        Me.txtTimeHours.Location = New System.Drawing.Point(268, 68)
        Me.txtTimeHours.Name = "txtTimeHours"
        Me.txtTimeHours.Size = New System.Drawing.Size(32, 20)
        Me.txtTimeHours.TabIndex = 26
        '
        'txtDateYear
        '
        Me.txtDateYear.Location = New System.Drawing.Point(124, 68)
        Me.txtDateYear.Name = "txtDateYear"
        Me.txtDateYear.Size = New System.Drawing.Size(36, 20)
        Me.txtDateYear.TabIndex = 24
        '
        'txtDateMonth
        '
        Me.txtDateMonth.Location = New System.Drawing.Point(84, 68)
        Me.txtDateMonth.Name = "txtDateMonth"
        Me.txtDateMonth.Size = New System.Drawing.Size(36, 20)
        Me.txtDateMonth.TabIndex = 23
        '
        'txtDateDay
        '
        Me.txtDateDay.Location = New System.Drawing.Point(44, 68)
        Me.txtDateDay.Name = "txtDateDay"
        Me.txtDateDay.Size = New System.Drawing.Size(36, 20)
        Me.txtDateDay.TabIndex = 22
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(236, 72)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(29, 14)
        Me.Label5.TabIndex = 25
        Me.Label5.Text = "Time"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 72)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(29, 14)
        Me.Label4.TabIndex = 21
        Me.Label4.Text = "Date"
        '
        'cmdTimeWrite
        '
        Me.cmdTimeWrite.Location = New System.Drawing.Point(332, 8)
        Me.cmdTimeWrite.Name = "cmdTimeWrite"
        Me.cmdTimeWrite.Size = New System.Drawing.Size(104, 52)
        Me.cmdTimeWrite.TabIndex = 20
        Me.cmdTimeWrite.Text = "Time Write"
        Me.cmdTimeWrite.UseVisualStyleBackColor = True
        '
        'cmdTimeRead
        '
        Me.cmdTimeRead.Location = New System.Drawing.Point(224, 8)
        Me.cmdTimeRead.Name = "cmdTimeRead"
        Me.cmdTimeRead.Size = New System.Drawing.Size(104, 52)
        Me.cmdTimeRead.TabIndex = 19
        Me.cmdTimeRead.Tag = "DisableMulti"
        Me.cmdTimeRead.Text = "Time Read"
        Me.cmdTimeRead.UseVisualStyleBackColor = True
        '
        'cmdDateWrite
        '
        Me.cmdDateWrite.Location = New System.Drawing.Point(116, 8)
        Me.cmdDateWrite.Name = "cmdDateWrite"
        Me.cmdDateWrite.Size = New System.Drawing.Size(104, 52)
        Me.cmdDateWrite.TabIndex = 18
        Me.cmdDateWrite.Text = "Date Write"
        Me.cmdDateWrite.UseVisualStyleBackColor = True
        '
        'cmdDateRead
        '
        Me.cmdDateRead.Location = New System.Drawing.Point(8, 8)
        Me.cmdDateRead.Name = "cmdDateRead"
        Me.cmdDateRead.Size = New System.Drawing.Size(104, 52)
        Me.cmdDateRead.TabIndex = 17
        Me.cmdDateRead.Tag = "DisableMulti"
        Me.cmdDateRead.Text = "Date Read"
        Me.cmdDateRead.UseVisualStyleBackColor = True
        '
        'TabPage6
        '
        Me.TabPage6.Controls.Add(Me.cmdErrReadNios)
        Me.TabPage6.Controls.Add(Me.cmdErrReset)
        Me.TabPage6.Controls.Add(Me.cmdErrRead)
        Me.TabPage6.Location = New System.Drawing.Point(4, 23)
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.Size = New System.Drawing.Size(484, 101)
        Me.TabPage6.TabIndex = 5
        Me.TabPage6.Text = "Error List"
        Me.TabPage6.UseVisualStyleBackColor = True
        '
        'cmdErrReadNios
        '
        Me.cmdErrReadNios.Location = New System.Drawing.Point(224, 8)
        Me.cmdErrReadNios.Name = "cmdErrReadNios"
        Me.cmdErrReadNios.Size = New System.Drawing.Size(104, 84)
        Me.cmdErrReadNios.TabIndex = 8
        Me.cmdErrReadNios.Tag = "DisableMulti"
        Me.cmdErrReadNios.Text = "Read Errorlist (M12 Nios)"
        Me.cmdErrReadNios.UseVisualStyleBackColor = True
        '
        'cmdErrReset
        '
        Me.cmdErrReset.Location = New System.Drawing.Point(116, 8)
        Me.cmdErrReset.Name = "cmdErrReset"
        Me.cmdErrReset.Size = New System.Drawing.Size(104, 84)
        Me.cmdErrReset.TabIndex = 7
        Me.cmdErrReset.Text = "Reset Errorlist"
        Me.cmdErrReset.UseVisualStyleBackColor = True
        '
        'cmdErrRead
        '
        Me.cmdErrRead.Location = New System.Drawing.Point(8, 8)
        Me.cmdErrRead.Name = "cmdErrRead"
        Me.cmdErrRead.Size = New System.Drawing.Size(104, 84)
        Me.cmdErrRead.TabIndex = 6
        Me.cmdErrRead.Tag = "DisableMulti"
        Me.cmdErrRead.Text = "Read Errorlist"
        Me.cmdErrRead.UseVisualStyleBackColor = True
        '
        'TabPage7
        '
        Me.TabPage7.Controls.Add(Me.cmdOutOff)
        Me.TabPage7.Controls.Add(Me.cmdOutOn)
        Me.TabPage7.Location = New System.Drawing.Point(4, 23)
        Me.TabPage7.Name = "TabPage7"
        Me.TabPage7.Size = New System.Drawing.Size(484, 101)
        Me.TabPage7.TabIndex = 6
        Me.TabPage7.Text = "Outputs"
        Me.TabPage7.UseVisualStyleBackColor = True
        '
        'cmdOutOff
        '
        Me.cmdOutOff.Location = New System.Drawing.Point(116, 8)
        Me.cmdOutOff.Name = "cmdOutOff"
        Me.cmdOutOff.Size = New System.Drawing.Size(104, 84)
        Me.cmdOutOff.TabIndex = 7
        Me.cmdOutOff.Text = "Outputs OFF"
        Me.cmdOutOff.UseVisualStyleBackColor = True
        '
        'cmdOutOn
        '
        Me.cmdOutOn.Location = New System.Drawing.Point(8, 8)
        Me.cmdOutOn.Name = "cmdOutOn"
        Me.cmdOutOn.Size = New System.Drawing.Size(104, 84)
        Me.cmdOutOn.TabIndex = 6
        Me.cmdOutOn.Text = "Outputs ON"
        Me.cmdOutOn.UseVisualStyleBackColor = True
        '
        'TabPage8
        '
        Me.TabPage8.Controls.Add(Me.cmdUtilitiesIpSetter)
        Me.TabPage8.Location = New System.Drawing.Point(4, 23)
        Me.TabPage8.Name = "TabPage8"
        Me.TabPage8.Size = New System.Drawing.Size(484, 101)
        Me.TabPage8.TabIndex = 7
        Me.TabPage8.Text = "Utilities"
        Me.TabPage8.UseVisualStyleBackColor = True
        '
        'cmdUtilitiesIpSetter
        '
        Me.cmdUtilitiesIpSetter.Location = New System.Drawing.Point(8, 8)
        Me.cmdUtilitiesIpSetter.Name = "cmdUtilitiesIpSetter"
        Me.cmdUtilitiesIpSetter.Size = New System.Drawing.Size(104, 84)
        Me.cmdUtilitiesIpSetter.TabIndex = 9
        Me.cmdUtilitiesIpSetter.Text = "Sequential IP Initiation"
        Me.cmdUtilitiesIpSetter.UseVisualStyleBackColor = True
        '
        'cdFileOpen
        '
        Me.cdFileOpen.FileName = "OpenFileDialog1"
        '
        'tmrUpdateInfo
        '
        Me.tmrUpdateInfo.Interval = 250
        '
        'cmdSearchUDP
        '
        Me.cmdSearchUDP.Location = New System.Drawing.Point(116, 36)
        Me.cmdSearchUDP.Name = "cmdSearchUDP"
        Me.cmdSearchUDP.Size = New System.Drawing.Size(104, 40)
        Me.cmdSearchUDP.TabIndex = 8
        Me.cmdSearchUDP.Text = "Search Single (UDP)"
        Me.cmdSearchUDP.UseVisualStyleBackColor = True
        '
        'cmdSearchTCP
        '
        Me.cmdSearchTCP.Location = New System.Drawing.Point(116, 80)
        Me.cmdSearchTCP.Name = "cmdSearchTCP"
        Me.cmdSearchTCP.Size = New System.Drawing.Size(104, 40)
        Me.cmdSearchTCP.TabIndex = 9
        Me.cmdSearchTCP.Text = "Search Single (TCP)"
        Me.cmdSearchTCP.UseVisualStyleBackColor = True
        '
        'gbDevice
        '
        Me.gbDevice.Controls.Add(Me.txtDeviceMac)
        Me.gbDevice.Controls.Add(Me.txtDeviceIP)
        Me.gbDevice.Controls.Add(Me.Label6)
        Me.gbDevice.Controls.Add(Me.Label3)
        Me.gbDevice.Location = New System.Drawing.Point(224, 32)
        Me.gbDevice.Name = "gbDevice"
        Me.gbDevice.Size = New System.Drawing.Size(344, 88)
        Me.gbDevice.TabIndex = 10
        Me.gbDevice.TabStop = False
        '
        'txtDeviceMac
        '
        Me.txtDeviceMac.BackColor = System.Drawing.Color.White
        Me.txtDeviceMac.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDeviceMac.Fields = 6
        Me.txtDeviceMac.HexValues = True
        Me.txtDeviceMac.Location = New System.Drawing.Point(80, 16)
        Me.txtDeviceMac.Max = 255
        Me.txtDeviceMac.Min = 0
        Me.txtDeviceMac.Name = "txtDeviceMac"
        Me.txtDeviceMac.Separator = ":"
        Me.txtDeviceMac.Size = New System.Drawing.Size(248, 24)
        Me.txtDeviceMac.TabIndex = 13
        '
        'txtDeviceIP
        '
        Me.txtDeviceIP.BackColor = System.Drawing.Color.White
        Me.txtDeviceIP.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDeviceIP.Fields = 4
        Me.txtDeviceIP.HexValues = False
        Me.txtDeviceIP.Location = New System.Drawing.Point(80, 48)
        Me.txtDeviceIP.Max = 255
        Me.txtDeviceIP.Min = 0
        Me.txtDeviceIP.Name = "txtDeviceIP"
        Me.txtDeviceIP.Separator = "."
        Me.txtDeviceIP.Size = New System.Drawing.Size(248, 28)
        Me.txtDeviceIP.TabIndex = 12
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(8, 52)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(51, 14)
        Me.Label6.TabIndex = 4
        Me.Label6.Text = "Device IP"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(8, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(59, 14)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Mac Addrs"
        '
        'lblDevices
        '
        Me.lblDevices.AutoSize = True
        Me.lblDevices.Location = New System.Drawing.Point(12, 128)
        Me.lblDevices.Name = "lblDevices"
        Me.lblDevices.Size = New System.Drawing.Size(15, 14)
        Me.lblDevices.TabIndex = 11
        Me.lblDevices.Text = "--"
        '
        'panContainer
        '
        Me.panContainer.Location = New System.Drawing.Point(8, 8)
        Me.panContainer.Name = "panContainer"
        '
        'panContainer.Panel1
        '
        Me.panContainer.Panel1.Controls.Add(Me.cmdUpdateIps)
        Me.panContainer.Panel1.Controls.Add(Me.Label1)
        Me.panContainer.Panel1.Controls.Add(Me.lblDevices)
        Me.panContainer.Panel1.Controls.Add(Me.lvDevices)
        Me.panContainer.Panel1.Controls.Add(Me.gbDevice)
        Me.panContainer.Panel1.Controls.Add(Me.cmdSettings)
        Me.panContainer.Panel1.Controls.Add(Me.cmdSearchTCP)
        Me.panContainer.Panel1.Controls.Add(Me.cmbNetworkInterface)
        Me.panContainer.Panel1.Controls.Add(Me.cmdSearchUDP)
        Me.panContainer.Panel1.Controls.Add(Me.cmdDiscovery)
        '
        'panContainer.Panel2
        '
        Me.panContainer.Panel2.Controls.Add(Me.tabFunctions)
        Me.panContainer.Panel2.Controls.Add(Me.ieEditor)
        Me.panContainer.Size = New System.Drawing.Size(1060, 448)
        Me.panContainer.SplitterDistance = 542
        Me.panContainer.TabIndex = 12
        '
        'cmdUpdateIps
        '
        Me.cmdUpdateIps.Location = New System.Drawing.Point(8, 4)
        Me.cmdUpdateIps.Name = "cmdUpdateIps"
        Me.cmdUpdateIps.Size = New System.Drawing.Size(104, 24)
        Me.cmdUpdateIps.TabIndex = 12
        Me.cmdUpdateIps.Text = "Net Interfaces"
        Me.cmdUpdateIps.UseVisualStyleBackColor = True
        '
        'ieEditor
        '
        Me.ieEditor.AllowDrop = True
        Me.ieEditor.Font = New System.Drawing.Font("Courier New", 12.0!)
        Me.ieEditor.Location = New System.Drawing.Point(8, 136)
        Me.ieEditor.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.ieEditor.Mode = LanveNo.IniEditor.EditMode.SimpleText
        Me.ieEditor.Name = "ieEditor"
        Me.ieEditor.Size = New System.Drawing.Size(484, 316)
        Me.ieEditor.TabIndex = 7
        '
        'Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1084, 464)
        Me.Controls.Add(Me.panContainer)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "Main"
        Me.Text = "Form1"
        Me.tabFunctions.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage5.PerformLayout()
        Me.TabPage6.ResumeLayout(False)
        Me.TabPage7.ResumeLayout(False)
        Me.TabPage8.ResumeLayout(False)
        Me.gbDevice.ResumeLayout(False)
        Me.gbDevice.PerformLayout()
        Me.panContainer.Panel1.ResumeLayout(False)
        Me.panContainer.Panel1.PerformLayout()
        Me.panContainer.Panel2.ResumeLayout(False)
        CType(Me.panContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panContainer.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lvDevices As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents cmdSettings As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmbNetworkInterface As System.Windows.Forms.ComboBox
    Friend WithEvents cmdDiscovery As System.Windows.Forms.Button
    Friend WithEvents tabFunctions As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents cmdShutDown As System.Windows.Forms.Button
    Friend WithEvents cmdReset As System.Windows.Forms.Button
    Friend WithEvents cmdInfoStatic As System.Windows.Forms.Button
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage6 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage7 As System.Windows.Forms.TabPage
    Friend WithEvents cmdFileList As System.Windows.Forms.Button
    Friend WithEvents cmdFileLoad As System.Windows.Forms.Button
    Friend WithEvents cmdFileSave As System.Windows.Forms.Button
    Friend WithEvents cmdFileDelete As System.Windows.Forms.Button
    Friend WithEvents cmdFileBinaryWrite As System.Windows.Forms.Button
    Friend WithEvents cmdFileBinaryRead As System.Windows.Forms.Button
    Friend WithEvents cmdFileWrite As System.Windows.Forms.Button
    Friend WithEvents cmdFileRead As System.Windows.Forms.Button
    Friend WithEvents cmbFileName As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmdTSKRead As System.Windows.Forms.Button
    Friend WithEvents cmdTSKSend As System.Windows.Forms.Button
    Friend WithEvents cdFileOpen As System.Windows.Forms.OpenFileDialog
    Friend WithEvents cdFileSave As System.Windows.Forms.SaveFileDialog
    Friend WithEvents cmdHDFormat As System.Windows.Forms.Button
    Friend WithEvents cmdFFSWrite As System.Windows.Forms.Button
    Friend WithEvents cmdFFSRead As System.Windows.Forms.Button
    Friend WithEvents cmdFFSDefrag As System.Windows.Forms.Button
    Friend WithEvents cmdFFSFormat As System.Windows.Forms.Button
    Friend WithEvents txtTimeSeconds As System.Windows.Forms.TextBox
    Friend WithEvents txtTimeMinutes As System.Windows.Forms.TextBox
    Friend WithEvents txtTimeHours As System.Windows.Forms.TextBox
    Friend WithEvents txtDateYear As System.Windows.Forms.TextBox
    Friend WithEvents txtDateMonth As System.Windows.Forms.TextBox
    Friend WithEvents txtDateDay As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cmdTimeWrite As System.Windows.Forms.Button
    Friend WithEvents cmdTimeRead As System.Windows.Forms.Button
    Friend WithEvents cmdDateWrite As System.Windows.Forms.Button
    Friend WithEvents cmdDateRead As System.Windows.Forms.Button
    Friend WithEvents cmdErrReadNios As System.Windows.Forms.Button
    Friend WithEvents cmdErrReset As System.Windows.Forms.Button
    Friend WithEvents cmdErrRead As System.Windows.Forms.Button
    Friend WithEvents cmdOutOff As System.Windows.Forms.Button
    Friend WithEvents cmdOutOn As System.Windows.Forms.Button
    Friend WithEvents cmdTimeToday As System.Windows.Forms.Button
    Friend WithEvents cmdTimeNow As System.Windows.Forms.Button
    Friend WithEvents tmrUpdateInfo As System.Windows.Forms.Timer
    Friend WithEvents cmdInfoRefresh As System.Windows.Forms.CheckBox
    Friend WithEvents ieEditor As LanveNo.IniEditor
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents cmdSearchUDP As System.Windows.Forms.Button
    Friend WithEvents cmdSearchTCP As System.Windows.Forms.Button
    Friend WithEvents gbDevice As System.Windows.Forms.GroupBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblDevices As System.Windows.Forms.Label
    Friend WithEvents cmdInfoSendLinker As System.Windows.Forms.CheckBox
    Friend WithEvents tmrSendLinker As System.Windows.Forms.Timer
    Friend WithEvents txtDeviceMac As LanveNo.ucIP
    Friend WithEvents txtDeviceIP As LanveNo.ucIP
    Friend WithEvents panContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents cmdUpdateIps As System.Windows.Forms.Button
    Friend WithEvents TabPage8 As System.Windows.Forms.TabPage
    Friend WithEvents cmdUtilitiesIpSetter As System.Windows.Forms.Button

End Class
