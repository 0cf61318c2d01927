<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class IniEditor
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'Required by the Windows Control Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Control Designer
    'It can be modified using the Windows Control Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.txtValue = New System.Windows.Forms.TextBox()
        Me.cmbValues = New System.Windows.Forms.ComboBox()
        Me.lvKeys = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.txtText = New System.Windows.Forms.TextBox()
        Me.cmdMode = New System.Windows.Forms.Button()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.dlgSave = New System.Windows.Forms.SaveFileDialog()
        Me.SuspendLayout()
        '
        'txtValue
        '
        Me.txtValue.Location = New System.Drawing.Point(13, 504)
        Me.txtValue.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.txtValue.Name = "txtValue"
        Me.txtValue.Size = New System.Drawing.Size(384, 26)
        Me.txtValue.TabIndex = 5
        Me.txtValue.Visible = False
        '
        'cmbValues
        '
        Me.cmbValues.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbValues.FormattingEnabled = True
        Me.cmbValues.Location = New System.Drawing.Point(13, 460)
        Me.cmbValues.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.cmbValues.Name = "cmbValues"
        Me.cmbValues.Size = New System.Drawing.Size(384, 26)
        Me.cmbValues.TabIndex = 4
        Me.cmbValues.Visible = False
        '
        'lvKeys
        '
        Me.lvKeys.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        Me.lvKeys.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvKeys.FullRowSelect = True
        Me.lvKeys.Location = New System.Drawing.Point(8, 4)
        Me.lvKeys.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.lvKeys.MultiSelect = False
        Me.lvKeys.Name = "lvKeys"
        Me.lvKeys.Size = New System.Drawing.Size(584, 419)
        Me.lvKeys.TabIndex = 3
        Me.lvKeys.UseCompatibleStateImageBehavior = False
        Me.lvKeys.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Tag = "2"
        Me.ColumnHeader1.Text = "Key"
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Tag = "1"
        Me.ColumnHeader2.Text = "Value"
        '
        'txtText
        '
        Me.txtText.Font = New System.Drawing.Font("Courier New", 9.75!)
        Me.txtText.Location = New System.Drawing.Point(13, 543)
        Me.txtText.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.txtText.Multiline = True
        Me.txtText.Name = "txtText"
        Me.txtText.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtText.Size = New System.Drawing.Size(384, 26)
        Me.txtText.TabIndex = 6
        Me.txtText.Visible = False
        Me.txtText.WordWrap = False
        '
        'cmdMode
        '
        Me.cmdMode.Location = New System.Drawing.Point(508, 436)
        Me.cmdMode.Name = "cmdMode"
        Me.cmdMode.Size = New System.Drawing.Size(84, 24)
        Me.cmdMode.TabIndex = 7
        Me.cmdMode.Text = "M"
        Me.cmdMode.UseVisualStyleBackColor = True
        '
        'cmdSave
        '
        Me.cmdSave.Location = New System.Drawing.Point(420, 436)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(84, 24)
        Me.cmdSave.TabIndex = 8
        Me.cmdSave.Text = "Save"
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'IniEditor
        '
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(10.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.cmdMode)
        Me.Controls.Add(Me.txtText)
        Me.Controls.Add(Me.txtValue)
        Me.Controls.Add(Me.cmbValues)
        Me.Controls.Add(Me.lvKeys)
        Me.Font = New System.Drawing.Font("Courier New", 12.0!)
        Me.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.Name = "IniEditor"
        Me.Size = New System.Drawing.Size(655, 602)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtValue As System.Windows.Forms.TextBox
    Friend WithEvents cmbValues As System.Windows.Forms.ComboBox
    Friend WithEvents lvKeys As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents txtText As System.Windows.Forms.TextBox
    Friend WithEvents cmdMode As System.Windows.Forms.Button
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents dlgSave As System.Windows.Forms.SaveFileDialog

End Class
