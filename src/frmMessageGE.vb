''' <summary>
''' Shows a message dialog whose caption comes from msgboxHeadline and whose two labels are filled
''' through setText. SE.bMessageGE is set True on Load and cleared when the form closes, so other
''' code can tell whether the dialog is open.
''' </summary>
Friend Class frmMessageGE

    Private ret As Boolean

    Private Sub frmMessageGE_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        SE.bMessageGE = False
    End Sub


    Private Sub frmMessageGE_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        SE.bMessageGE = True
        
        Call initForm()

    End Sub

    Private Sub initForm()

        Me.Text = msgboxHeadline

        Me.OKButton.Text = lang.getText("txt_OK")

    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click

        ' Close raises FormClosed, which already clears the flag, so the flag ends False either
        ' way.
        Me.Close()
        SE.bMessageGE = False

    End Sub

    Private Sub LinkLabelGearEngineer_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabelGearEngineer.LinkClicked

        'Change the color of the link text by setting LinkVisited
        'to True.
        LinkLabelGearEngineer.LinkVisited = True
        'Call the Process.Start method to open the default browser
        'with a URL:
        System.Diagnostics.Process.Start("http://www.product-site.example")

    End Sub

    ''' <summary>
    ''' The two labels are written directly, so this can be called before or after the form is
    ''' shown.
    ''' </summary>
    Public Sub setText(ByVal text1 As String, ByVal text2 As String)

        Me.lblFertigung.Text = text1
        Me.lblGE.Text = text2

    End Sub

End Class
