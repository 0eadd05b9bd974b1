<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmManufactoringdata
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		Try
			If Disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If
		Finally
			MyBase.Dispose(Disposing)
		End Try
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public WithEvents CancelButton_Renamed As System.Windows.Forms.Button
	Public WithEvents OKButton As System.Windows.Forms.Button
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmManufactoringdata))
        Me.CancelButton_Renamed = New System.Windows.Forms.Button()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.TemplateSelectionComboBox = New System.Windows.Forms.ComboBox()
        Me.ShowManufacturingDataDialogCheckBox = New System.Windows.Forms.CheckBox()
        Me.TemplateSelectionLabel = New System.Windows.Forms.Label()
        Me.SuspendLayout
        '
        'CancelButton_Renamed
        '
        Me.CancelButton_Renamed.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton_Renamed.Cursor = System.Windows.Forms.Cursors.Default
        Me.CancelButton_Renamed.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CancelButton_Renamed.Location = New System.Drawing.Point(388, 52)
        Me.CancelButton_Renamed.Name = "CancelButton_Renamed"
        Me.CancelButton_Renamed.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CancelButton_Renamed.Size = New System.Drawing.Size(100, 25)
        Me.CancelButton_Renamed.TabIndex = 5
        Me.CancelButton_Renamed.Text = "Abbrechen"
        Me.CancelButton_Renamed.UseVisualStyleBackColor = false
        '
        'OKButton
        '
        Me.OKButton.BackColor = System.Drawing.SystemColors.Control
        Me.OKButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.OKButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OKButton.Location = New System.Drawing.Point(282, 52)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OKButton.Size = New System.Drawing.Size(100, 25)
        Me.OKButton.TabIndex = 4
        Me.OKButton.Text = "OK"
        Me.OKButton.UseVisualStyleBackColor = false
        '
        'TemplateSelectionComboBox
        '
        Me.TemplateSelectionComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TemplateSelectionComboBox.FormattingEnabled = true
        Me.TemplateSelectionComboBox.Location = New System.Drawing.Point(78, 10)
        Me.TemplateSelectionComboBox.Name = "TemplateSelectionComboBox"
        Me.TemplateSelectionComboBox.Size = New System.Drawing.Size(410, 21)
        Me.TemplateSelectionComboBox.TabIndex = 2
        '
        'ShowManufacturingDataDialogCheckBox
        '
        Me.ShowManufacturingDataDialogCheckBox.AutoSize = true
        Me.ShowManufacturingDataDialogCheckBox.Location = New System.Drawing.Point(16, 57)
        Me.ShowManufacturingDataDialogCheckBox.Name = "ShowManufacturingDataDialogCheckBox"
        Me.ShowManufacturingDataDialogCheckBox.Size = New System.Drawing.Size(191, 17)
        Me.ShowManufacturingDataDialogCheckBox.TabIndex = 3
        Me.ShowManufacturingDataDialogCheckBox.Text = "txt_ShowManufactoringDataDialog"
        Me.ShowManufacturingDataDialogCheckBox.UseVisualStyleBackColor = true
        '
        'TemplateSelectionLabel
        '
        Me.TemplateSelectionLabel.AutoSize = true
        Me.TemplateSelectionLabel.Location = New System.Drawing.Point(13, 13)
        Me.TemplateSelectionLabel.Name = "TemplateSelectionLabel"
        Me.TemplateSelectionLabel.Size = New System.Drawing.Size(138, 13)
        Me.TemplateSelectionLabel.TabIndex = 1
        Me.TemplateSelectionLabel.Text = "txt_TemplateSelectionLabel"
        '
        'FrmManufactoringdata
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(505, 96)
        Me.Controls.Add(Me.TemplateSelectionLabel)
        Me.Controls.Add(Me.ShowManufacturingDataDialogCheckBox)
        Me.Controls.Add(Me.TemplateSelectionComboBox)
        Me.Controls.Add(Me.CancelButton_Renamed)
        Me.Controls.Add(Me.OKButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"),System.Drawing.Icon)
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "frmManufactoringdata"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmManufactoringdata"
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Friend WithEvents TemplateSelectionComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ShowManufacturingDataDialogCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents TemplateSelectionLabel As System.Windows.Forms.Label
#End Region
End Class
