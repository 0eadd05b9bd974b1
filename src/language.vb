''' <summary>
''' The texts of the user interface. language.csv holds one key a line, then one column a language;
''' its first line names the columns (key;de;en), and langtype picks the column.
''' </summary>
Public Class language

    Private ReadOnly texts As New Dictionary(Of String, String)

    Public Sub Init(ByVal path As String, ByVal langtype As String)
        texts.Clear()
        Dim lines As String() = System.IO.File.ReadAllLines(path, System.Text.Encoding.UTF8)
        Dim column As Integer = Array.IndexOf(lines(0).Split(";"c), langtype)
        If column < 1 Then column = 1
        For i As Integer = 1 To lines.Length - 1
            Dim fields As String() = lines(i).Split(";"c)
            If fields.Length > column Then texts(fields(0)) = fields(column)
        Next
    End Sub

    ''' <summary>A key the file lacks comes back as it is.</summary>
    Public Function getText(ByVal key As String) As String
        Dim text As String = Nothing
        If texts.TryGetValue(key, text) Then Return text
        Return key
    End Function

End Class
