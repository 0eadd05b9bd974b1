<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMessageGE
    Inherits System.Windows.Forms.Form

    'Form überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMessageGE))
        Me.LinkLabelGearEngineer = New System.Windows.Forms.LinkLabel()
        Me.lblGE = New System.Windows.Forms.Label()
        Me.lblFertigung = New System.Windows.Forms.Label()
        Me.OKButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'LinkLabelGearEngineer
        '
        Me.LinkLabelGearEngineer.Location = New System.Drawing.Point(13, 105)
        Me.LinkLabelGearEngineer.Name = "LinkLabelGearEngineer"
        Me.LinkLabelGearEngineer.Size = New System.Drawing.Size(390, 20)
        Me.LinkLabelGearEngineer.TabIndex = 11
        Me.LinkLabelGearEngineer.TabStop = True
        Me.LinkLabelGearEngineer.Text = "www.product-site.example"
        Me.LinkLabelGearEngineer.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblGE
        '
        Me.lblGE.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
        Me.lblGE.BackColor = System.Drawing.SystemColors.Control
        Me.lblGE.Location = New System.Drawing.Point(13, 60)
        Me.lblGE.Name = "lblGE"
        Me.lblGE.Size = New System.Drawing.Size(390, 40)
        Me.lblGE.TabIndex = 10
        Me.lblGE.Text = "LblGE: Hinweis auf GE"
        '
        'lblFertigung
        '
        Me.lblFertigung.BackColor = System.Drawing.SystemColors.Control
        Me.lblFertigung.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFertigung.Location = New System.Drawing.Point(13, 13)
        Me.lblFertigung.Name = "lblFertigung"
        Me.lblFertigung.Size = New System.Drawing.Size(390, 40)
        Me.lblFertigung.TabIndex = 9
        Me.lblFertigung.Text = "lblfertigung: Hinweis keine Fertigung"
        '
        'OKButton
        '
        Me.OKButton.Location = New System.Drawing.Point(332, 139)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(75, 23)
        Me.OKButton.TabIndex = 8
        Me.OKButton.Text = "OK"
        Me.OKButton.UseVisualStyleBackColor = True
        '
        'frmMessageGE
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(419, 174)
        Me.Controls.Add(Me.LinkLabelGearEngineer)
        Me.Controls.Add(Me.lblGE)
        Me.Controls.Add(Me.lblFertigung)
        Me.Controls.Add(Me.OKButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMessageGE"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmMessageGE"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LinkLabelGearEngineer As System.Windows.Forms.LinkLabel
    Friend WithEvents lblGE As System.Windows.Forms.Label
    Friend WithEvents lblFertigung As System.Windows.Forms.Label
    Friend WithEvents OKButton As System.Windows.Forms.Button
End Class
