Public Class frmConfig

    Private objNamingConfiguration As ApplicationConfiguration = Nothing
    Private WithEvents objParent As Form = Nothing

    Sub New(ByVal Config As ApplicationConfiguration, ByVal Parent As Form)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.objNamingConfiguration = Config
        Me.objParent = Parent
        ' This overrides the designer's CenterScreen and must come before ShowDialog.
        Me.StartPosition = FormStartPosition.CenterParent

        Me.txtChannelTimeout.Text = objNamingConfiguration.ChannelTimeout
        Me.txtDelayBetweenPackets.Text = objNamingConfiguration.DelayBetweenPackets
        Me.txtDevicePort.Text = objNamingConfiguration.DevicePort
        Me.txtDiscoveryTimeout.Text = objNamingConfiguration.DiscoveryTimeout
        Me.txtLinkerTimeout.Text = objNamingConfiguration.SendLinkerTimeout
        Me.txtMTUPacketSize.Text = objNamingConfiguration.MTUPacketSize
        Me.txtPCPort.Text = objNamingConfiguration.PCPort
        Me.txtBlockWriteRetries.Text = objNamingConfiguration.BlockWriteRetryes
        ' ShowDialog runs inside the constructor, so New blocks until the dialog is hidden and the
        ' caller receives an already-closed form.
        Me.ShowDialog(Me.objParent)

    End Sub
    Private Sub BUTTON_HANDLER(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click, cmdCancel.Click

        ' If any text cannot convert to its setting's type, the handler shows a message and skips
        ' Close, so the dialog stays open for correction.
        On Error GoTo err_handler

        Select Case sender.name

            Case cmdOk.Name

                ' Every text is converted before any setting changes, so a bad one changes none.
                For Each objText As TextBox In New TextBox() {txtChannelTimeout, txtDelayBetweenPackets, txtDevicePort, txtDiscoveryTimeout, txtLinkerTimeout, txtMTUPacketSize, txtPCPort, txtBlockWriteRetries}
                    Dim intValue As Integer = objText.Text
                Next
                With Me.objNamingConfiguration
                    .ChannelTimeout = Me.txtChannelTimeout.Text
                    .DelayBetweenPackets = Me.txtDelayBetweenPackets.Text
                    .DevicePort = Me.txtDevicePort.Text
                    .DiscoveryTimeout = Me.txtDiscoveryTimeout.Text
                    .SendLinkerTimeout = Me.txtLinkerTimeout.Text
                    .MTUPacketSize = Me.txtMTUPacketSize.Text
                    .PCPort = Me.txtPCPort.Text
                    .BlockWriteRetryes = Me.txtBlockWriteRetries.Text
                End With

            ' Cancel only closes the dialog and writes nothing.
            Case cmdCancel.Name

        End Select

        Me.Close()

        Exit Sub

err_handler:

        MsgBox("Error in one or more parameters values!", MsgBoxStyle.Critical)

    End Sub
End Class
