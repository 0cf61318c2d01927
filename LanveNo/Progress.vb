''' <summary>
''' Shows a progress window that follows one device's tsk send through Naming events, and operations
''' on several devices through events raised by the owning Main form. ProgressbarPanel builds the
''' panel, disables the owner so the panel acts modally, and shows it without blocking the caller.
''' TSKSendBegin and TSKSendStatus fill the bar and message, and TSKSendComplete hides the panel and
''' re-enables the owner. The MultiOperation events drive the bar for multi-device work: Abort
''' forwards to the owner, and End chooses between an Ok button and an exit timer.
''' </summary>
Public Class Progress
    Public Shared Function ProgressbarPanel(ByVal Naming As NamingControlLibrary.Naming, ByVal Parent As System.Windows.Forms.Form) As Progress
        Dim Panel As New Progress(Naming, Parent)
        Parent.Enabled = False
        Panel.Show(Parent)
        Return Panel
    End Function
    Public Sub New(ByVal Naming As NamingControlLibrary.Naming, ByVal Parent As System.Windows.Forms.Form)
        InitializeComponent()
        Me.objNaming = Naming
        ' Parent is stored in a field typed Main, so it must be a Main instance for this
        ' conversion to succeed and for the MultiOperation handlers to be wired.
        Me.objParent = Parent
        ' Both buttons start hidden. Abort is shown while a multi-device operation runs, and Ok only
        ' when MultiOperationEnd receives timeout -1.
        Me.cmdOk.Visible = False
        Me.cmdAbort.Visible = False

    End Sub
    Private WithEvents objNaming As NamingControlLibrary.Naming
    Private WithEvents objParent As Main
    Private Sub objNaming_TSKSendBegin(ByVal Source As NamingControlLibrary.Naming, ByRef TargetDevice As NamingControlLibrary.Ralvinex_Device, ByRef File As String) Handles objNaming.TSKSendBegin
        Me.Text = "Send TSK"
        Me.pbProgress.Value = 0
        Me.pbProgress.Maximum = 100
        Me.lblMessage.Text = "Sending tsk to device with S/N [" & TargetDevice.Info.SerialNumber.ToString & "]..."
        Me.Refresh()

    End Sub

    Private Sub objNaming_TSKSendComplete(ByVal Source As NamingControlLibrary.Naming, ByRef TargetDevice As NamingControlLibrary.Ralvinex_Device, ByRef Result As Boolean) Handles objNaming.TSKSendComplete
        Me.Hide()
        Me.objParent.Enabled = True

    End Sub

    Private Sub objNaming_TSKSendStatus(ByVal Source As NamingControlLibrary.Naming, ByVal TargetDevice As NamingControlLibrary.Ralvinex_Device, ByVal Progress As Integer, ByVal Total As Integer, ByVal Message As String) Handles objNaming.TSKSendStatus
        ' Maximum is set before Value, and Progress must lie between zero and Total, or the
        ' ProgressBar throws.
        Me.pbProgress.Maximum = Total
        Me.pbProgress.Value = Progress
        Me.lblMessage.Text = Message
        Me.Refresh()
    End Sub

    Private Sub objParent_MultiOperationEnd(ByVal Message As String, ByVal timeout As Integer) Handles objParent.MultiOperationEnd
        Me.lblMessage.Text = Message
        Me.pbProgress.Value = Me.pbProgress.Maximum
        ' A timeout of -1 waits for the user's Ok, and a positive value arms tmrExit with it as
        ' the interval; zero or other negatives leave the panel showing with neither.
        If timeout = -1 Then
            Me.cmdOk.Visible = True

        ElseIf timeout > 0 Then
            Me.tmrExit.Interval = timeout
            Me.tmrExit.Enabled = True
        End If
        Me.cmdAbort.Visible = False
        Me.Refresh()

    End Sub

    Private Sub objParent_MultiOperationProgress(ByVal Message As String, ByVal Value As Integer) Handles objParent.MultiOperationProgress
        Me.lblMessage.Text = Message
        Me.pbProgress.Value = Value
        Me.Refresh()
    End Sub

    Private Sub objParent_MultiOperationStart(ByVal Message As String, ByVal Max As Integer) Handles objParent.MultiOperationStart
        Me.Text = "Operation on multiple devices"
        Me.lblMessage.Text = Message
        Me.pbProgress.Maximum = Max
        Me.pbProgress.Value = 0
        Me.cmdOk.Visible = False
        Me.cmdAbort.Visible = True
        Me.Refresh()
    End Sub


    Private Sub BUTTON_HANDLER(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        cmdOk.Click, cmdAbort.Click

        Select Case sender.name
            Case Me.cmdOk.Name
                Me.Hide()
            Case Me.cmdAbort.Name
                Me.objParent.AbortMultiOperation()
                System.Windows.Forms.Application.DoEvents()
        End Select
    End Sub
End Class
