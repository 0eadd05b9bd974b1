''' <summary>
''' Dialog for manufacturing-data options. The caller fills the template box with SetTemplates and
''' reads the choice with GetSelectedTemplateFileName. Load sets SE.bManufactoringDataOptions to
''' True, and FormClosed, OK and Cancel all reset it to False, so the flag marks the dialog as open.
''' OK stores the inverse of the checkbox through XML.SetManufactoringdataOptions, so ticking it
''' saves False, and shows a translated error if storing fails. SetTemplates needs a non-empty list,
''' since it selects index 0. The selected item must be a ManufacturingDataComboBoxItem, or TryCast
''' yields Nothing before GetFileName.
''' </summary>
Friend Class FrmManufactoringdata
    Inherits System.Windows.Forms.Form
    Dim templatesList As ArrayList

    Private Sub CancelButton_Renamed_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CancelButton_Renamed.Click
        SE.bManufactoringDataOptions = False
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub OKButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OKButton.Click
        Dim bShowManufactoringData As Boolean = Not ShowManufacturingDataDialogCheckBox.Checked
        If Not XML.SetManufactoringdataOptions(bShowManufactoringData) Then
            MsgBox(lang.getText("err_options"), MsgBoxStyle.OkOnly, msgboxHeadline)
        End If
        SE.bManufactoringDataOptions = False
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub FrmManufactoringdata_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        SE.bManufactoringDataOptions = False
    End Sub

    Private Sub FrmManufactoringdata_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        SE.bManufactoringDataOptions = True
        InitForm()
    End Sub
    Private Sub InitForm()
        Me.Text = lang.getText("txt_ManufactoringDataOptionsDialog")
        TemplateSelectionLabel.Text = lang.getText("txt_TemplateSelectionLabel")
        ShowManufacturingDataDialogCheckBox.Text = lang.getText("txt_ShowManufactoringDataDialog")
        OKButton.Text = lang.getText("txt_OK")
        CancelButton_Renamed.Text = lang.getText("txt_Abbrechen")
    End Sub

    Public Sub SetTemplates(ByRef templatesArrayList As ArrayList)
        templatesList = templatesArrayList
        For i As Integer = 0 To templatesList.Count - 1
            TemplateSelectionComboBox.Items.Add(templatesList.Item(i))
        Next
        TemplateSelectionComboBox.SelectedIndex = 0
    End Sub
    Public Function GetSelectedTemplateFileName() As String
        Return TryCast(Me.TemplateSelectionComboBox.SelectedItem, ManufacturingDataComboBoxItem).GetFileName
    End Function

End Class
