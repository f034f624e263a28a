' Stands in for the program's web server at reporting.example, which can't be had:
'   GET  /CPP/download/version.xml      the update check's file (My.Application.Website & "download/version.xml", Updater)
'   POST /reporting/errorreport.php     the error reports (ErrorReportSite, ErrorReport.GenerateReport)
' Run: dotnet run --project stubs/ReportServer -- <version> [port]
'   version       the version on offer, e.g. 1.0.0.1
'   port          default 80, since the program's URLs have none
Module Program

    Sub Main(args As String())
        If args.Length < 1 Then
            Console.WriteLine("usage: ReportServer <version> [port]")
            Return
        End If
        Dim Version As String = args(0)
        Dim Port As String = If(args.Length > 1, args(1), "80")

        Dim Listener As New HttpListener
        Listener.Prefixes.Add("http://+:" & Port & "/")
        Listener.Start()
        Console.WriteLine("Listening on port " & Port & ", offering version " & Version)

        Do
            Dim Context As HttpListenerContext = Listener.GetContext()
            Dim Request As HttpListenerRequest = Context.Request
            Dim Response As HttpListenerResponse = Context.Response
            Console.WriteLine(Request.HttpMethod & " " & Request.Url.AbsolutePath)

            If Request.HttpMethod = "GET" And Request.Url.AbsolutePath = "/CPP/download/version.xml" Then
                Dim URL As String = "http://" & Request.Url.Authority & "/CPP/download/CPPSetup.exe"
                Response.ContentType = "text/xml"
                VersionData(Version, URL).WriteXml(Response.OutputStream, XmlWriteMode.WriteSchema)
            ElseIf Request.HttpMethod = "POST" And Request.Url.AbsolutePath = "/reporting/errorreport.php" Then
                Dim Body As String
                Using Reader As New StreamReader(Request.InputStream, Request.ContentEncoding)
                    Body = Reader.ReadToEnd()
                End Using
                Dim Fields = System.Web.HttpUtility.ParseQueryString(Body)
                For Each Key As String In Fields.AllKeys
                    Console.WriteLine("  " & Key & " = " & Fields(Key))
                Next
            Else
                Response.StatusCode = 404
            End If
            Response.Close()
        Loop
    End Sub

    ' The table Updater.DumpVersionInfo writes: string columns Var1, Var2, ID; row 0 holds the
    ' version with its dots, row 2 the download URL (the two that CheckVersionStatus reads).
    Function VersionData(Version As String, URL As String) As DataSet
        Dim VersionTable As New DataTable()
        VersionTable.Columns.Add("Var1", GetType(String))
        VersionTable.Columns.Add("Var2", GetType(String))
        VersionTable.Columns.Add("ID", GetType(String))
        VersionTable.Rows.Add(Version, "", "1")
        VersionTable.Rows.Add("SetupFileLocation", "", "2")
        VersionTable.Rows.Add("URL", URL, "3")
        VersionTable.Rows.Add("ApplicationName", "ChallengePrerelease", "4")
        Dim Data As New DataSet
        Data.Tables.Add(VersionTable)
        Return Data
    End Function

End Module
