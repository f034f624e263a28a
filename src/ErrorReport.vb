''' <summary>
''' Sends an error report to the reporting site. It runs inside catch blocks and in the
''' last-chance handler, so it never throws: a failed send is dropped.
''' </summary>
Public Class ErrorReport

    ''' <summary>
    ''' Posts the two texts and the line as form fields (error, details, line) to Site, together
    ''' with the program's name and version (program, version) and the Windows version (windows).
    ''' Callers pass the exception's text and message in either order.
    ''' </summary>
    Public Shared Sub GenerateReport(ByVal ErrorText As String, ByVal Details As String, ByVal Site As String, ByVal Line As String)
        Try
            Dim Program As System.Reflection.AssemblyName = System.Reflection.Assembly.GetExecutingAssembly().GetName()
            Dim Fields As New System.Collections.Specialized.NameValueCollection
            Fields.Add("error", ErrorText)
            Fields.Add("details", Details)
            Fields.Add("line", Line)
            Fields.Add("program", Program.Name)
            Fields.Add("version", Program.Version.ToString)
            Fields.Add("windows", Environment.OSVersion.ToString)

            Using client As New System.Net.WebClient()
                client.UploadValues(Site, "POST", Fields)
            End Using
        Catch ex As Exception

        End Try
    End Sub

End Class
