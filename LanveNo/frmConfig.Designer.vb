<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfig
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
        Me.cmdOk = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.txtDevicePort = New System.Windows.Forms.TextBox
        Me.txtPCPort = New System.Windows.Forms.TextBox
        Me.txtDiscoveryTimeout = New System.Windows.Forms.TextBox
        Me.txtChannelTimeout = New System.Windows.Forms.TextBox
        Me.txtDelayBetweenPackets = New System.Windows.Forms.TextBox
        Me.txtMTUPacketSize = New System.Windows.Forms.TextBox
        Me.txtLinkerTimeout = New System.Windows.Forms.TextBox
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.Label8 = New System.Windows.Forms.Label
        Me.txtBlockWriteRetries = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'cmdOk
        '
        Me.cmdOk.Location = New System.Drawing.Point(200, 276)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(116, 52)
        Me.cmdOk.TabIndex = 2
        Me.cmdOk.Text = "Ok"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(109, 14)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Device Ethernet Porrt"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(121, 14)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "PC Local  Ethernet Porrt"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 68)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(96, 14)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Discovery Timeout"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 100)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(86, 14)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Channel Timeout"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 132)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(182, 14)
        Me.Label5.TabIndex = 7
        Me.Label5.Text = "Delay between packets (microsecs)"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 164)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(87, 14)
        Me.Label6.TabIndex = 8
        Me.Label6.Text = "MTU Packet Size"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(12, 196)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(104, 14)
        Me.Label7.TabIndex = 9
        Me.Label7.Text = "Send Linker Timeout"
        '
        'txtDevicePort
        '
        Me.txtDevicePort.Location = New System.Drawing.Point(204, 12)
        Me.txtDevicePort.Name = "txtDevicePort"
        Me.txtDevicePort.Size = New System.Drawing.Size(108, 20)
        Me.txtDevicePort.TabIndex = 10
        '
        'txtPCPort
        '
        Me.txtPCPort.Location = New System.Drawing.Point(204, 36)
        Me.txtPCPort.Name = "txtPCPort"
        Me.txtPCPort.Size = New System.Drawing.Size(108, 20)
        Me.txtPCPort.TabIndex = 11
        '
        'txtDiscoveryTimeout
        '
        Me.txtDiscoveryTimeout.Location = New System.Drawing.Point(204, 64)
        Me.txtDiscoveryTimeout.Name = "txtDiscoveryTimeout"
        Me.txtDiscoveryTimeout.Size = New System.Drawing.Size(108, 20)
        Me.txtDiscoveryTimeout.TabIndex = 12
        '
        'txtChannelTimeout
        '
        Me.txtChannelTimeout.Location = New System.Drawing.Point(204, 96)
        Me.txtChannelTimeout.Name = "txtChannelTimeout"
        Me.txtChannelTimeout.Size = New System.Drawing.Size(108, 20)
        Me.txtChannelTimeout.TabIndex = 13
        '
        'txtDelayBetweenPackets
        '
        Me.txtDelayBetweenPackets.Location = New System.Drawing.Point(204, 128)
        Me.txtDelayBetweenPackets.Name = "txtDelayBetweenPackets"
        Me.txtDelayBetweenPackets.Size = New System.Drawing.Size(108, 20)
        Me.txtDelayBetweenPackets.TabIndex = 14
        '
        'txtMTUPacketSize
        '
        Me.txtMTUPacketSize.Location = New System.Drawing.Point(204, 160)
        Me.txtMTUPacketSize.Name = "txtMTUPacketSize"
        Me.txtMTUPacketSize.Size = New System.Drawing.Size(108, 20)
        Me.txtMTUPacketSize.TabIndex = 15
        '
        'txtLinkerTimeout
        '
        Me.txtLinkerTimeout.Location = New System.Drawing.Point(204, 192)
        Me.txtLinkerTimeout.Name = "txtLinkerTimeout"
        Me.txtLinkerTimeout.Size = New System.Drawing.Size(108, 20)
        Me.txtLinkerTimeout.TabIndex = 16
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(16, 276)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(116, 52)
        Me.cmdCancel.TabIndex = 17
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(12, 228)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(98, 14)
        Me.Label8.TabIndex = 18
        Me.Label8.Text = "Block Write Retries"
        '
        'txtBlockWriteRetries
        '
        Me.txtBlockWriteRetries.Location = New System.Drawing.Point(204, 224)
        Me.txtBlockWriteRetries.Name = "txtBlockWriteRetries"
        Me.txtBlockWriteRetries.Size = New System.Drawing.Size(108, 20)
        Me.txtBlockWriteRetries.TabIndex = 19
        '
        'frmConfig
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(329, 343)
        Me.ControlBox = False
        Me.Controls.Add(Me.txtBlockWriteRetries)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.txtLinkerTimeout)
        Me.Controls.Add(Me.txtMTUPacketSize)
        Me.Controls.Add(Me.txtDelayBetweenPackets)
        Me.Controls.Add(Me.txtChannelTimeout)
        Me.Controls.Add(Me.txtDiscoveryTimeout)
        Me.Controls.Add(Me.txtPCPort)
        Me.Controls.Add(Me.txtDevicePort)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdOk)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmConfig"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Configuration"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtDevicePort As System.Windows.Forms.TextBox
    Friend WithEvents txtPCPort As System.Windows.Forms.TextBox
    Friend WithEvents txtDiscoveryTimeout As System.Windows.Forms.TextBox
    Friend WithEvents txtChannelTimeout As System.Windows.Forms.TextBox
    Friend WithEvents txtDelayBetweenPackets As System.Windows.Forms.TextBox
    Friend WithEvents txtMTUPacketSize As System.Windows.Forms.TextBox
    Friend WithEvents txtLinkerTimeout As System.Windows.Forms.TextBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtBlockWriteRetries As System.Windows.Forms.TextBox
End Class
