Namespace CLRUtility

    Public Class Utilitys

        'A quoted MySQL datetime literal, ready to stand in a VALUES list.
        Public Shared Function FormatDateTime(ByVal value As Date) As String
            Return "'" & value.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "'"
        End Function

        'Appends the time, the title and the message to the log fileName.log in folder.
        Public Shared Sub WriteErrorLogFile(ByVal folder As String, ByVal fileName As String, ByVal message As String, ByVal title As String)
            Directory.CreateDirectory(folder)
            File.AppendAllText(Path.Combine(folder, fileName & ".log"), Date.Now.ToString("s") & " " & title & vbNewLine & message & vbNewLine)
        End Sub

    End Class

End Namespace
