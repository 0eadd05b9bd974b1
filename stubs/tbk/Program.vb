' Stand-in for the calculation program TBK2014.exe that the TBK variant starts: it prints what it
' was started with, and the calculation file it was given. Where TBK2014_LOG names a file, it
' writes the same there.
Module Program
    Sub Main(ByVal args As String())
        Dim text As String = "[TBK2014] started with " + String.Join(" ", args)
        For Each arg As String In args
            If arg.StartsWith("-calculationFile=") Then
                Dim file As String = arg.Substring("-calculationFile=".Length).Trim(""""c)
                text += Environment.NewLine + If(IO.File.Exists(file), IO.File.ReadAllText(file), "(no file " + file + ")")
            End If
        Next
        Console.WriteLine(text)
        Dim log As String = Environment.GetEnvironmentVariable("TBK2014_LOG")
        If Not String.IsNullOrEmpty(log) Then IO.File.AppendAllText(log, text + Environment.NewLine)
    End Sub
End Module
