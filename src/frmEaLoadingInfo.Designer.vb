<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class FrmEaLoadingInfo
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmEaLoadingInfo))
        Me.Image1 = New System.Windows.Forms.PictureBox()
        Me.LoadingTextLabel = New System.Windows.Forms.Label()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Image1
        '
        Me.Image1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Image1.Image = CType(resources.GetObject("Image1.Image"),System.Drawing.Image)
        Me.Image1.Location = New System.Drawing.Point(166, 12)
        Me.Image1.Name = "Image1"
        Me.Image1.Size = New System.Drawing.Size(168, 100)
        Me.Image1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.Image1.TabIndex = 23
        Me.Image1.TabStop = false
        '
        'LoadingTextLabel
        '
        Me.LoadingTextLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.25!, System.Drawing.FontStyle.Bold)
        Me.LoadingTextLabel.Location = New System.Drawing.Point(25, 130)
        Me.LoadingTextLabel.Name = "LoadingTextLabel"
        Me.LoadingTextLabel.Size = New System.Drawing.Size(450, 31)
        Me.LoadingTextLabel.TabIndex = 24
        Me.LoadingTextLabel.Text = "eAssistant wird gestartet."
        Me.LoadingTextLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'FrmEaLoadingInfo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(494, 194)
        Me.ControlBox = false
        Me.Controls.Add(Me.LoadingTextLabel)
        Me.Controls.Add(Me.Image1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "FrmEaLoadingInfo"
        Me.ShowInTaskbar = false
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(false)

End Sub
    Public WithEvents Image1 As System.Windows.Forms.PictureBox
    Friend WithEvents LoadingTextLabel As System.Windows.Forms.Label
End Class
