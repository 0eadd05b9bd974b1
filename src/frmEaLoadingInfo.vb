''' <summary>
''' Sets its loading label from translated text when it loads.
''' </summary>
Public Class FrmEaLoadingInfo
    Private Sub FrmEaLoadingInfo_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LoadingTextLabel.Text = lang.getText("txt_eaLoading")
    End Sub
End Class
