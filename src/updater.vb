Imports System.Xml
Imports System.IO
Imports System.Net

Public Class Updater


    Dim URL As String = My.Application.Website & "download/version.xml"
    Public URLDownload As String = ""

    Dim UpdaterAppName As String = "\UpdaterApplication2.exe"

    Dim SetupFileName As String = "\CPPSetup.exe"
    Public UpDateAvailable As Boolean

    Public SenderRoutine As String
    Public ConnectedtoInternet As Boolean

    Dim UpdaterDataSet As New DataSet

    Dim VersionNoNew As Version


    Public Sub CheckForUpdatesToolStrip()
        Dim run As New Threading.Thread(Sub() CheckForUpdates())
        SenderRoutine = "ToolStripMenu"
        run.Start()

    End Sub

    Public Sub CheckForUpdatesNotToolStrip()
        Dim run As New Threading.Thread(Sub() CheckForUpdates())
        SenderRoutine = "NotToolStripMenu"
        run.Start()

    End Sub


    Public Sub CheckVersionStatus()
        Dim VersionNoOld As Version

        'Populate current information into Dataset
        CreateUpdaterDataSet()


        'get current Version number before any updates occur
        VersionNoOld = New Version(UpdaterDataSet.Tables(0).Rows(0).Item(0))


        UpDateAvailable = False
        Try
            UpdaterDataSet.Reset()
            UpdaterDataSet.ReadXml(My.Application.AppDataPath & "\version.xml", XmlReadMode.ReadSchema)
            'populate the updater dataset with new information from the XML file
            VersionNoNew = New Version(UpdaterDataSet.Tables(0).Rows(0).Item(0))
            URLDownload = UpdaterDataSet.Tables(0).Rows(2).Item(1) 'Load in the Download URL from the online file
            'compare the current version to the newer version

            If VersionNoNew > VersionNoOld Then

                UpDateAvailable = True
                MergeDataSetWithOnlineInfo()

                'populate the current version of the updater dataset with the path information
                'from the newly download file (URL and Setup File Location)


            Else

                UpDateAvailable = False
            End If
        Catch ex As Exception


        End Try

    End Sub

    Public Sub CheckForUpdates()
        Dim client As New WebClient()


        'delete existing file if already there
        If My.Computer.FileSystem.FileExists(My.Application.AppDataPath & "\version.xml") Then


            Try
                File.Delete(My.Application.AppDataPath & "\version.xml")

                'continue

            Catch ex As Exception

            End Try


        End If


        Try

            'CHECK VERSION FILE
            client.DownloadFile(URL, My.Application.AppDataPath & "\version.xml")
            ConnectedtoInternet = True

        Catch ex As Exception

            ConnectedtoInternet = False
        End Try


        'if connected to the internet...
        If ConnectedtoInternet = True Then


            'get information from version file
            Call CheckVersionStatus()


            If UpDateAvailable = True Then

                Dim result As System.Windows.MessageBoxResult = System.Windows.MessageBox.Show("There is a new version available for download.  Press OK to exit and continue with the update.", "Update Available", System.Windows.MessageBoxButton.OKCancel, System.Windows.MessageBoxImage.Asterisk)
                Select Case result
                    Case System.Windows.MessageBoxResult.OK


                        Try

                            File.Delete(My.Application.AppDataPath & UpdaterAppName)

                            'continue

                        Catch ex As Exception

                        End Try


                        'copy updateapp and launch it
                        Try
                            My.Computer.FileSystem.CopyFile(My.Application.Info.DirectoryPath & UpdaterAppName, My.Application.AppDataPath & UpdaterAppName)

                            ' Start the child process.
                            Dim p As New Process()
                            Dim pi = New ProcessStartInfo(My.Application.AppDataPath & UpdaterAppName)
                            p.StartInfo = pi
                            p.Start()
                            End

                        Catch ex As Exception
                            MsgBox("The update could not be started: " & ex.Message, MsgBoxStyle.Exclamation, My.Application.Info.ProductName)
                        End Try

                    Case System.Windows.MessageBoxResult.Cancel

                        'exit


                End Select

            ElseIf UpDateAvailable = False Then

                Try

                    File.Delete(My.Application.AppDataPath & "\version.xml")

                    'continue

                Catch ex As Exception

                End Try

                If SenderRoutine = "ToolStripMenu" Then
                    MsgBox("There are no new updates to download.", MsgBoxStyle.Information, My.Application.Info.ProductName)
                End If
            End If


        ElseIf ConnectedtoInternet = False Then
            If SenderRoutine = "ToolStripMenu" Then
                MsgBox("No internet connection found.  Please connect to the internet in order to download updates.", MsgBoxStyle.Exclamation, "No Internet Connection Found")
            End If
            Exit Sub
        End If

    End Sub

    Public Sub CreateUpdaterDataSet()

        UpdaterDataSet.Reset()


        Dim VersionTable As New DataTable()

        Dim VersionRow As DataRow = VersionTable.NewRow()
        Dim LocationRow As DataRow = VersionTable.NewRow()
        Dim URLRow As DataRow = VersionTable.NewRow()
        Dim ApplicationName As DataRow = VersionTable.NewRow()
        Dim Var1 As New DataColumn("Var1", Type.GetType("System.String"))
        Dim Var2 As New DataColumn("Var2", Type.GetType("System.String"))

        Dim ID As New DataColumn("ID", Type.GetType("System.String"))
        VersionTable.Columns.Add(Var1)
        VersionTable.Columns.Add(Var2)
        VersionTable.Columns.Add(ID)

        VersionRow.Item(0) = My.Application.Info.Version.ToString
        VersionRow.Item(1) = "1500000"
        VersionRow.Item(2) = 1
        VersionTable.Rows.Add(VersionRow)


        LocationRow.Item(0) = "SetupFileLocation"
        LocationRow.Item(1) = My.Application.AppDataPath & SetupFileName
        LocationRow.Item(2) = 2
        VersionTable.Rows.Add(LocationRow)


        URLRow.Item(0) = "URL"
        URLRow.Item(1) = URLDownload
        URLRow.Item(2) = 3
        VersionTable.Rows.Add(URLRow)


        ApplicationName.Item(0) = "ApplicationName"
        ApplicationName.Item(1) = My.Application.Info.AssemblyName

        ApplicationName.Item(2) = 4
        VersionTable.Rows.Add(ApplicationName)

        'add table to dataset

        UpdaterDataSet.Tables.Add(VersionTable)

        LoadVersionInfoIntoTable(My.Application.Info.Version.ToString)


    End Sub

    Public Sub DumpVersionInfo()

        'delete existing file if already there
        Try

            File.Delete(My.Application.AppDataPath & "\version.xml")
            UpdaterDataSet.WriteXml(My.Application.AppDataPath & "\version.xml", XmlWriteMode.WriteSchema) 'create new version.xml file

        Catch ex As Exception

        End Try

    End Sub

    Public Sub MergeDataSetWithOnlineInfo()

        ' NOW RUN BACK THROUGH AND POPULATE ONLINE INFORMATION INTO DATASET

        UpdaterDataSet.Tables(0).Rows(1).Item(1) = My.Application.AppDataPath & SetupFileName
        'set setup file location row to new setupfile location

        UpdaterDataSet.Tables(0).Rows(2).Item(1) = URLDownload
        'set URL from web file

        'Save a copy of this if necessary
        Try

            File.Delete(My.Application.AppDataPath & "\version.xml")
            UpdaterDataSet.WriteXml(My.Application.AppDataPath & "\version.xml", XmlWriteMode.WriteSchema) 'create new version.xml file

        Catch ex As Exception

        End Try

    End Sub

    Public Sub LoadVersionInfoIntoTable(ByVal VersionString As String)
        'Gets information about Current Version

        'load in Current Version Number, with its dots, so that 1.10 compares as newer than 1.9
        UpdaterDataSet.Tables(0).Rows(0).Item(0) = VersionString

        VersionNoNew = New Version(VersionString)
    End Sub

End Class
