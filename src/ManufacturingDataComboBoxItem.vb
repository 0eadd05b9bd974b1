''' <summary>
''' A template of FrmManufactoringdata's list: the combo box shows its name, GetFileName gives its file.
''' </summary>
Public Class ManufacturingDataComboBoxItem
    Private ReadOnly fileName As String

    Public Sub New(ByVal fileName As String)
        Me.fileName = fileName
    End Sub

    Public Function GetFileName() As String
        Return fileName
    End Function

    Public Overrides Function ToString() As String
        Return System.IO.Path.GetFileNameWithoutExtension(fileName)
    End Function
End Class
