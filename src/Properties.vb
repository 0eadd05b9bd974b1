''' <summary>
''' Java-style .properties file: key=value or key:value lines, # and ! start comments. Values are
''' kept as they stand in the file, escapes included.
''' </summary>
Public Class Properties

    Private ReadOnly values As New Dictionary(Of String, String)

    Public Sub Load(ByVal reader As System.IO.StreamReader)
        Dim line As String = reader.ReadLine()
        Do While line IsNot Nothing
            line = line.Trim()
            If line <> "" And Not line.StartsWith("#") And Not line.StartsWith("!") Then
                Dim i As Integer = 0
                Do While i < line.Length AndAlso Not ((line(i) = "="c Or line(i) = ":"c) And (i = 0 OrElse line(i - 1) <> "\"c))
                    i = i + 1
                Loop
                If i < line.Length Then
                    values(line.Substring(0, i).Trim()) = line.Substring(i + 1).Trim()
                Else
                    values(line) = ""
                End If
            End If
            line = reader.ReadLine()
        Loop
    End Sub

    ''' <summary>Nothing where the key is not in the file.</summary>
    Public Function GetProperty(ByVal key As String) As String
        Dim value As String = Nothing
        values.TryGetValue(key, value)
        Return value
    End Function

End Class
