Imports System.ComponentModel
Imports System.Threading
Imports System.IO
Imports System.Security.AccessControl
Imports System.Data
Imports System.Reflection

Class Application

    ' Folder locations in appdata
    Public MyDocumentsPath As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
    Public ProfilesFolder As String
    ''' <summary>
    ''' All AppData paths derive from ProductName, so renaming the product moves every data folder.
    ''' </summary>
    Public AppDataPath As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\" + My.Application.Info.ProductName + "\"
    Public DefaultFolder As String = AppDataPath + "Default\"
    Public ImagesFolder As String = AppDataPath + "Images\"

    ' file name declarations
    Public WordlistFile As String = "wordlist.csv"
    Public LevelsFile As String = "levels.csv"
    Public SentencesFile As String = "sentences.csv"
    Public SentencesMultipleFile As String = "sentences-multiple.csv"
    Public LevelDescriptivesFile As String = "level descriptives.csv"
    ''' <summary>
    ''' Unlike the names above, this one is a full path.
    ''' </summary>
    Public SessionTypesFile As String = AppDataPath + "session types.csv"

    Public CurrentClientInfo As String = "Client.csv"
    ' Results file names - NOTE:  It's location is passed to CSV control
    Public CurrentResults As String = "\Results.csv"
    Public CurrentResultsDate As String = "\Results "
    Public BaselineProbeResults As String = "\Baseline probe "
    Public MaintenanceProbeResults As String = "\Maintenance probe "
    Public TreatmentProbeResults As String = "\Treatment probe "
    Public TreatmentProbeResultsPRE As String = "\Treatment Probe (PRE)"
    Public TreatmentProbeResultsPOST As String = "\Treatment Probe (POST)"
    Public SentenceProbeResults As String = "\Sentence probe "

    Public ForceClose As Boolean = False
    ' website location
    Public Website As String = "http://reporting.example/CPP/"
    Public ErrorReportSite As String = "http://reporting.example/reporting/errorreport.php"
    Public Ext As String = ".csv"

    '
    ' Declare CSV class
    '
    Public CSV As New CSV


    '
    ' Flag to signal application can/can't run
    '
    Public AppCanRun As Boolean = True
    '
    ' Dataset declarations
    '
    Public WordsDataSet As New DataSet
    Public OutputDataSet As New DataSet
    Public ClientInfoDataSet As New DataSet
    Public TreatmentProbeDataSet As New DataSet
    Public BaselineProbeDataSet As New DataSet
    Public LevelsDataSet As New DataSet
    Public LevelDescriptivesDataSet As New DataSet
    Public SentencesDataSet As New DataSet
    Public SentencesMultipleDataSet As New DataSet
    Public SentencesProbeDataSet As New DataSet
    Public SessionTypesDataset As New DataSet


    Dim WordCol As Integer = 0
    Dim ConsonantalCol As Integer = 1
    Dim TargetCol As Integer = 2
    Dim LevelCol As Integer = 3
    Dim TrialCol As Integer = 4
    Dim ResponseCol As Integer = 5
    Dim ResponseTimeCol As Integer = 6
    Dim ProbeCol As Integer = 7

    ' Validate if a number is divisible by another
    ' 
    Public Function IsMultiple(ByVal Number As Integer, ByVal Multiple As Integer) As Boolean
        ' Return "true" if multiple is a factor of number
        ' Return "false" if multiple is NOT a factor of number.
        If Multiple <> 0 Then
            ' When Multiple is 0 no Return runs, so the function yields the Boolean default,
            ' False.
            If Number Mod Multiple = 0 Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    '   
    ' Function to check if a number is even (returns true) or odd (returns false)
    '
    Public Function IsEven(ByVal Number As Long) As Boolean
        ' A negative odd number gives -1 here, so it still returns False.
        If Number Mod 2 = 0 Then
            Return True
        Else
            Return False
        End If
    End Function


    'Rather than write out a string you can just use a predefined location name
    'C_or_V categories
    Public RCategory_Dar As String = "Dar"
    Public RCategory_Dor As String = "Dor"
    Public RCategory_Dir As String = "Dir"
    Public RCategory_Der As String = "Der"
    Public RCategory_VS As String = "VS"
    Public RCategory_VU As String = "VU"

    'Backness categories
    Public RCategory_Ra As String = "Ra"
    Public RCategory_Ro As String = "Ro"
    Public RCategory_Ru As String = "Ru"
    Public RCategory_Ri As String = "Ri"
    Public RCategory_Re As String = "Re"
    Public RCategory_Ry As String = "Ry"

    Public ColWord As String = "Word"
    Public ColCV As String = "C_or_V"
    Public ColLength As String = "Length"
    Public ColComplexity As String = "Complexity"
    Public ColBackness As String = "Backness"
    Public ColCategory As String = "Category"
    Public ColTarget As String = "Target"
    Public ColSubCategory As String = "Subcategory"
    Public ColRhyme As String = "Rhyme"
    Public ColImage As String = "Image"

    Public ColTrial As String = "Trial"
    Public ColResponse As String = "Response"
    Public ColResponseTime As String = "Response Time"
    Public ColProbe As String = "Probe"

    Public ColSentence As String = "Sentence"
    Public ColCurrentLevel As String = "Current Level"
    Public ColFrequency As String = "Frequency"
    Public ColMode As String = "Mode"
    Public ColComplexityLevel As String = "Complexity Level"
    Public ColOrder As String = "Order"
    Public ColAccuracy As String = "Accuracy"
    Public ColAccuracy10Trials As String = "Accuracy 10 Trials"
    Public ColSessionType As String = "Session Type"
    Public ColDate As String = "Date"
    Public ColUse As String = "FeedbackUse"
    Public ColTime As String = "Time"
    ' Column names for output profile
    Public ColOverallSessionNumber As String = "Overall Session Number"
    Public ColSessionNumber As String = "Session Type Number"
    Public ColTreatmentORProbeNumber As String = "Treatment Probe Number"

    Public ColSubject As String = "Subject"
    Public ColModelExpected As String = "Model Expected"
    Public ColKRExpected As String = "KR Expected"
    Public ColKPExpected As String = "KP Expected"
    Public ColPrePracticeDuration As String = "Prepractice Duration"
    Public ColPrePracticeMRI1 As String = "Prepractice MRI 1"
    Public ColPrePracticeMRI2 As String = "Prepractice MRI 2"
    Public ColSelf_Eval As String = "Self_Eval"

    Public Col_BiofeedbackPromptFreq As String = "Ultrasound Frequency"
    Public Col_SelfEvalAccuracy As String = "Self-eval Accuracy"
    Public Col_TonePresented As String = "Tone"
    Public Col_Height As String = "Height"


    Public SubjectHeight As String
    Public Subject As String
    Public CurrentlySelectedProfile As String

    Private Sub Application_Startup(sender As Object, e As System.Windows.StartupEventArgs) Handles Me.Startup
        ' Application-level events, such as Startup, Exit, and DispatcherUnhandledException 
        ' can be handled in this file.

        CreateProgramFolders()
        LoadDefaultSetup()
        ' The ACL is changed after setup, so a permissions failure here only produces a message
        ' and a report.
        Call ACLControl(AppDataPath)

        CheckForUpdates()


    End Sub
    ''' <summary>
    ''' Walks the subfolders of AppDataPath, not ProfilesFolder. Each levels file gets an empty
    ''' StartCategory column if it lacks one. Every existing levels file is rewritten, even when the
    ''' column is already present.
    ''' </summary>
    Public Sub UpdatelevelsFiles()
        '
        ' Update all the levels files to include a column for the "StartCategory"
        '
        Dim TempDSet As New DataSet
        Dim dir As System.IO.DirectoryInfo = New DirectoryInfo(AppDataPath)
        For Each Folder As DirectoryInfo In dir.GetDirectories
            Dim ProfName As String = Folder.ToString
            Dim levelsfileloc As String = AppDataPath + ProfName + "\" + LevelsFile
            If My.Computer.FileSystem.FileExists(levelsfileloc) Then
                ' TempDSet is shared across folders, so this read must replace the previous
                ' folder's table.
                CSV.ReadCSVintoDataset(levelsfileloc, TempDSet, 0)
                Dim ColExists As Boolean = False
                For Each col As DataColumn In TempDSet.Tables(0).Columns
                    If col.ColumnName = "StartCategory" Then
                        ColExists = True
                    End If
                Next
                If Not ColExists Then

                    TempDSet.Tables(0).Columns.Add("StartCategory") ' need to add a col to the temp one. 
                    For Each row As DataRow In TempDSet.Tables(0).Rows
                        row("StartCategory") = Nothing
                    Next
                End If
                TempDSet.AcceptChanges()
                CSV.DataTable2CSV(TempDSet.Tables(0), levelsfileloc)

            End If
        Next
    End Sub

    '
    '   Function checks for updates and compares the result to what is stored on local computer. 
    '

    Public Sub CheckForUpdates()

        Dim updater As New Updater

        updater.CheckForUpdatesNotToolStrip()

    End Sub
    Public Sub ShowSplash()
        '
        ' Show the splash screen for a fixed time
        '

        ' Show splash screen
        Dim splash As Splash = New Splash
        ' Sleeps the calling thread for two seconds before hiding.
        splash.Show()
        ' Lets the dispatcher render the splash before this thread sleeps.
        splash.Dispatcher.Invoke(New Action(Sub() splash.UpdateLayout()), System.Windows.Threading.DispatcherPriority.Background)

        ' Have the current thread sleep for 2 seconds
        Thread.Sleep(2000)

        ' Dismiss splash screen
        splash.Hide()
    End Sub


    Public Sub ACLControl(Folder As String)
        '
        ' Get directory information and file then modify ACL to all full control to this directory
        '
        Try
            Dim folderInfo As New System.IO.DirectoryInfo(Folder)
            Dim folderACL As System.Security.AccessControl.DirectorySecurity = folderInfo.GetAccessControl
            Dim AccUsr As String = System.Environment.UserDomainName & "\" & System.Environment.UserName
            ' Grants the current Windows user full control of the folder. On failure the app keeps
            ' running after the message and report.
            folderACL.AddAccessRule(New FileSystemAccessRule(AccUsr, FileSystemRights.FullControl, AccessControlType.Allow))
            System.IO.Directory.SetAccessControl(Folder, folderACL)
        Catch er As Exception
            MsgBox("You are running " + My.Application.Info.ProductName + " under a user account with limited permissions.  For best performance, plase restart the application under a less restrictive user account or 'run this program as an Administrator.'", MsgBoxStyle.Information)
            ErrorReport.GenerateReport(er.Message, er.ToString, ErrorReportSite, "")

        End Try

    End Sub
    Private Sub Application_DispatcherUnhandledException(sender As Object, e As System.Windows.Threading.DispatcherUnhandledExceptionEventArgs) Handles Me.DispatcherUnhandledException
        ' Catch application global unhandled exceptions and attemp to report them... LAst line of defence against program crash (will close if unhanlded)
        Dim trace As StackTrace = New StackTrace()
        Dim i = trace.GetFrame(0).GetFileLineNumber
        ' e.Handled is left False, so WPF still shuts the application down after the report.
        ErrorReport.GenerateReport(e.Exception.ToString, e.Exception.Message, ErrorReportSite, i)
    End Sub

    Public Sub LoadDefaultSetup()
        '
        ' Load and fill appropriate data tables with information in AppData Folder
        '       Wordlist, sentencelist, etc
        '

        '
        ' Fill WORDLIST dataset
        '
        CSV.ReadCSVintoDataset(DefaultFolder & WordlistFile, WordsDataSet, 0)

        '
        ' Fill LEVELS dataset
        '
        CSV.ReadCSVintoDataset(DefaultFolder & LevelsFile, LevelsDataSet, 0)

        '
        ' Fill SENTENCES dataset
        '
        CSV.ReadCSVintoDataset(DefaultFolder & SentencesFile, SentencesDataSet, 0)

        '
        ' Fill SENTENCES MULTIPLE PROBE dataset
        '
        ' it's empty in the default file; cannot be copied into baseline/treatment dataset because it will read
        ' baseline/treatment headers which include "Target" (which isn't in multiple). To read, separate dataset
        ' is requied to hold info from default sentence-multiple probe
        CSV.ReadCSVintoDataset(DefaultFolder & SentencesMultipleFile, SentencesMultipleDataSet, 0)


        '
        ' Fill LEVEL DESCRIPTIVES dataset
        '
        CSV.ReadCSVintoDataset(DefaultFolder & LevelDescriptivesFile, LevelDescriptivesDataSet, 0)

        '
        ' Fill SESSION TYPES dataset
        '
        ' First, check if session types file exists. If not, write the default file from resource
        If Not My.Computer.FileSystem.FileExists(SessionTypesFile) Then
            My.Computer.FileSystem.WriteAllText(SessionTypesFile, My.Resources.session_types, False, System.Text.Encoding.UTF8)
        End If
        CSV.ReadCSVintoDataset(SessionTypesFile, SessionTypesDataset, 0)


        ' Check if it is compatible with current program!
        CheckforDiscrepancies_SessionTypesFileFormat()

        ' Create the default client file is one is not present in the application AppData folder
        If Not My.Computer.FileSystem.FileExists(AppDataPath & CurrentClientInfo) Then
            My.Computer.FileSystem.WriteAllText(AppDataPath & CurrentClientInfo, My.Resources.client, False, System.Text.Encoding.UTF8)
        End If
    End Sub

    ''' <summary>
    ''' Compares the session types file against the bundled default by column count, then by column
    ''' name in order. Any difference replaces the user's file with the default, and edits in it are
    ''' lost.
    ''' </summary>
    Public Sub CheckforDiscrepancies_SessionTypesFileFormat()
        Dim TMPDset As New DataSet
        ' The default is written to a temporary file because the CSV reader only reads from a
        ' path.
        My.Computer.FileSystem.WriteAllText(AppDataPath + "sessiontypes_temp.csv", My.Resources.session_types, False, System.Text.Encoding.UTF8)

        CSV.ReadCSVintoDataset(AppDataPath + "sessiontypes_temp.csv", TMPDset, 0)

        ' Check if default file and existing file in appdata directory have same number of columns. 
        '       - Same nubmer: then pass
        '       - Different number: save default file to appdata. This will overwrite existing appdata file
        If Not TMPDset.Tables(0).Columns.Count = SessionTypesDataset.Tables(0).Columns.Count Then
            My.Computer.FileSystem.WriteAllText(SessionTypesFile, My.Resources.session_types, False, System.Text.Encoding.UTF8)
        Else
            For i As Integer = 0 To TMPDset.Tables(0).Columns.Count - 1
                If Not TMPDset.Tables(0).Columns.Item(i).ColumnName = SessionTypesDataset.Tables(0).Columns.Item(i).ColumnName Then
                    My.Computer.FileSystem.WriteAllText(SessionTypesFile, My.Resources.session_types, False, System.Text.Encoding.UTF8)
                    Exit For
                End If
            Next
        End If

        Try
            My.Computer.FileSystem.DeleteFile(AppDataPath + "sessiontypes_temp.csv")
        Catch ex As Exception

        End Try

        ' Once checked reload and reformat
        CSV.ReadCSVintoDataset(SessionTypesFile, SessionTypesDataset, 0)

    End Sub

    Public Sub SetupProbes()
        ' Performs setup work to write profile-specific wordslist data<>probe data formatting
        ' should be formated identically. 
        MatchDataCols(WordsDataSet, TreatmentProbeDataSet)
        MatchDataCols(WordsDataSet, BaselineProbeDataSet)
        MatchDataCols(WordsDataSet, SentencesProbeDataSet)


    End Sub

    Public Sub CreateProgramFolders()
        '
        '   Function validates if ApplicationData folder exists.
        '       if no application data folder: then create it (Folders created with files in Create appdata directory)
        '       if exists, verify it has contents and launches the program, otherwise, it could cause problems
        '                  then reinstall default if empty... 


        ' VERIFY IF APPDATA HAS ANY FILES
        ' If no APPDATA create it
        If Not My.Computer.FileSystem.DirectoryExists(AppDataPath) Then
            Try
                My.Computer.FileSystem.CreateDirectory(AppDataPath)
                ' COPY CONTENTS OF RESOURCES INTO DEFAULT LOCATION HERE (files & levels)
                ExtractFiles()
            Catch ex As Exception
                MsgBox("Error creating Application Data folder. Please restart the program.", MsgBoxStyle.Exclamation)
            End Try

        Else ' Appdata folder exists
            If My.Computer.FileSystem.DirectoryExists(AppDataPath) Then
                ' VERIFY IF IT IS NOT EMPTY
                Dim d As New DirectoryInfo(AppDataPath)
                ' Only subfolders are counted, so a folder holding just loose files is treated as
                ' empty and re-extracted.
                If d.GetDirectories.Count < 1 Then
                    ' Appdata Folder is corrupted/not verified; attempt to create again and copy missing files. 
                    ExtractFiles()
                Else
                    '   If folder structure exists but version file does not match, it needs to be erased and recreated
                    Dim currentversion As Boolean = False
                    CheckVersion(currentversion)

                    If Not currentversion Then

                        Try
                            ' A version mismatch wipes the whole AppData folder, including session
                            ' types.csv and Client.csv. LoadDefaultSetup recreates both from
                            ' resources.
                            My.Computer.FileSystem.DeleteDirectory(My.Application.AppDataPath, FileIO.DeleteDirectoryOption.DeleteAllContents)
                            ' Wait until it is gone before recreating it again.
                            Do Until Not My.Computer.FileSystem.DirectoryExists(AppDataPath)
                                Thread.Sleep(500)
                            Loop

                            ' Now recreate folder and extract files
                            My.Computer.FileSystem.CreateDirectory(My.Application.AppDataPath)
                            ExtractFiles()
                        Catch ex As Exception
                            MsgBox("Error creating Appdata folder. Please restart the program.", MsgBoxStyle.Critical)
                            ErrorReport.GenerateReport(ex.ToString, ex.Message, ErrorReportSite, "")
                            End
                        End Try
                    End If
                End If
            End If
        End If

        ' Create profile folder - set default location in user's documents
        If My.Settings.SaveProfileFolder = Nothing Or My.Settings.SaveProfileFolder = "" Then
            My.Settings.SaveProfileFolder = MyDocumentsPath + "\Challenge Point\"
        Else ' Check if folder still exsits at referenced location.
            If Not My.Computer.FileSystem.DirectoryExists(My.Settings.SaveProfileFolder) Then
                My.Settings.SaveProfileFolder = MyDocumentsPath + "\Challenge Point\"
            End If
        End If

        ProfilesFolder = My.Settings.SaveProfileFolder
        Try
            If Not My.Computer.FileSystem.DirectoryExists(ProfilesFolder) Then
                My.Computer.FileSystem.CreateDirectory(ProfilesFolder)
            End If
        Catch ex As Exception
            MsgBox("Error creating Profiles folder", MsgBoxStyle.Exclamation)
        End Try

    End Sub

    Public Sub ExtractFiles()

        SaveToDisk("Files.zip", AppDataPath + "Files.zip")

        Dim strZipPath As String = AppDataPath + "Files.zip"
        Dim strExtractPath As String = AppDataPath

        ' ExtractToDirectory throws if an entry's target file already exists. Callers therefore
        ' run this on a new or emptied folder.
        System.IO.Compression.ZipFile.ExtractToDirectory(strZipPath, strExtractPath)

        ' Delete ZIP file after extraction finishes
        My.Computer.FileSystem.DeleteFile(strZipPath)

        ' write version file
        My.Computer.FileSystem.WriteAllText(AppDataPath + "version.txt", My.Application.Info.Version.ToString, False)

    End Sub


    Public Sub CheckVersion(ByRef CurrentVersion As Boolean)
        '   Function to verify application version on the user's computer matches
        '   grabs the version files in \AppData
        '   Returns TRUE if version file exists and it matches what is listed in Application
        '   Returns FALSE if file doesn't exist or it doesn't match what is listed in application.version
        '
        '
        If My.Computer.FileSystem.FileExists(AppDataPath + "version.txt") Then
            Dim vers As String = My.Computer.FileSystem.ReadAllText(AppDataPath + "version.txt")

            If vers = My.Application.Info.Version.ToString Then
                CurrentVersion = True
            Else
                CurrentVersion = False
            End If
        Else
            CurrentVersion = False
        End If

    End Sub


    Public Sub SaveToDisk(resourceName As String, fileName As String)
        ' Function to extract files file defined in resources, from within memory and save to the disk.
        ' To create the files.zip directory, add the file directly to the "resources" section of the program
        ' then change the file from "Embedded" to "Inherit" to avoid needing a reference to it on launch
        ' NOTE: Fodler with files should be zipped then added to resources

        Dim assembly As Assembly = Assembly.GetExecutingAssembly
        ' Uses the first manifest resource whose name contains resourceName, ignoring case. If
        ' nothing matches, no file is written.
        For Each res As String In assembly.GetManifestResourceNames()
            If res.ToLower.IndexOf(resourceName.ToLower) <> -1 Then
                Using s As Stream = assembly.GetManifestResourceStream(res)
                    If s IsNot Nothing Then
                        Using br As New BinaryReader(s)
                            ' The whole resource is read into memory. CInt limits it to Int32
                            ' range.
                            Dim streamWrittenByResourceReader = br.ReadBytes(CInt(s.Length))
                            Using fs As New FileStream(fileName, FileMode.Create)
                                Using bw As New BinaryWriter(fs)
                                    bw.Write(streamWrittenByResourceReader)
                                End Using
                            End Using
                        End Using
                    End If
                End Using
                Return
            End If
        Next

    End Sub
    Public Sub CreateDataTable(DSet As DataSet)

        'Empty dataset
        DSet.Reset()

        'Create table and populate with data
        Dim DTable As New DataTable

        DTable.TableName = "Table1"

        'Add table to the dataset
        DSet.Tables.Add(DTable)

    End Sub
    Public Sub AddColumns(ByVal dset As DataSet, ByVal table As Integer, ByVal ColNo As Integer, ByVal Title As String)

        ' Add column with specified title to the end of the dataset
        dset.Tables(table).Columns.Add(Title)

    End Sub

    Public Sub AddRows(ByVal DSet As DataSet, TBL As Integer)
        ' Add rows to dataset (empty)

        ' Create a new datarow
        Dim NewRow As DataRow = DSet.Tables(TBL).NewRow()

        DSet.Tables(TBL).Rows.Add(NewRow)

    End Sub

    Public Sub AddRowsTable(ByVal TBL As DataTable)
        ' Add rows to dataset (empty) uing 
        Dim NewRow As DataRow = TBL.NewRow()
        TBL.Rows.Add(NewRow)

    End Sub

    ''' <summary>
    ''' Exists is True when the name is already taken and a message has been shown. It is False when
    ''' the folder was just created.
    ''' </summary>
    Public Sub CreateProfileFolder(Folder As String, ByRef Exists As Boolean)

        Dim Path As String = My.Application.ProfilesFolder & Folder

        ' Create folder in root directory to hold results and config files
        If Not My.Computer.FileSystem.DirectoryExists(Path) Then
            My.Computer.FileSystem.CreateDirectory(Path)
            Exists = False
        Else
            MsgBox("A profile with the same name already exists. Please choose a different name.", MsgBoxStyle.Information)
            Exists = True
        End If
    End Sub

    ''' <summary>
    ''' Removes the last four characters, whatever they are. A name shorter than four characters
    ''' throws ArgumentOutOfRangeException.
    ''' </summary>
    Public Sub CutExtension(ByRef Name As String)

        ' Cut last four characters (".csv") from string
        Dim Length As Integer = Name.Length
        Name = Name.Remove(Length - 4, 4)

    End Sub

    Public Sub AddExtension(ByRef Name As String)

        ' Append the extension (".csv") to string
        Name = Name & Ext

    End Sub
    Public Sub WriteXMLFile(ByRef DSet As DataSet, FName As String)

        Try
            If My.Computer.FileSystem.FileExists(FName) Then
                IO.File.Delete(FName)
            End If

            DSet.WriteXml(FName, XmlWriteMode.WriteSchema)

        Catch MyError As Exception
            MsgBox("Error Writing File: " & " " & MyError.Message, MsgBoxStyle.Exclamation)

        End Try

    End Sub

    ''' <summary>
    ''' Gives CopyTo the column set and column order of CopyFrom while keeping CopyTo's own rows.
    ''' Values survive only in columns whose names exist in both tables. Columns missing from
    ''' CopyFrom are dropped, and columns new in CopyFrom come out as empty strings. No rows of
    ''' CopyFrom are copied.
    ''' </summary>
    Public Sub MatchDataCols(ByVal CopyFrom As DataSet, ByVal CopyTo As DataSet)
        ' This function reformats the columns of a dataset to match that of another. This function
        ' will only take the contents of the header in "copyTo" and transfer it to "CopyFrom" in a new
        ' dataset, which will show identical formatting after this function is run. See
        ' function "EditorWindowYesEnable" which copies contents of "TreatmentProbe" into "Words"
        ' It will be identically formatted afterwards. Likewise for "ChangeResponseFile";
        ' function "MatchDataCols"

        ' Initialize temporary dataset, which is first filled with contents of CopyTo's format
        ' from the function"Editor Window Yes Enable"
        '
        '       ****IMPORTANT *****: GOTTA DO HEADER FIRST AND OTHERS AFTER, otherwise it won's save the order please. 

        Dim TempDSet As New DataSet
        TempDSet.Reset()

        CreateDataTable(TempDSet)

        '
        ' PART 1:
        ' Save contents of column in the file in "COPYTo" into a temprary dataset (order may change)
        '   Save contents of the original coppied dataset to a temp dataset
        CopyDataTableColumnsOnly(CopyTo.Tables(0), TempDSet.Tables(0))

        For row As Integer = 0 To CopyTo.Tables(0).Rows.Count - 1
            AddRows(TempDSet, 0)
            For col As Integer = 0 To CopyTo.Tables(0).Columns.Count - 1
                TempDSet.Tables(0).Rows(row).Item(col) = CopyTo.Tables(0).Rows(row).Item(col)
            Next
        Next


        ' Delete contents of file in "Copyto"
        CopyTo.Tables(0).Rows.Clear()

        ' PART 2:
        ' Copy contents of File in "CopyFrom" into the one being passed in as "CopyTo" where identical
        ' column names are present.  Do this by:
        '   1: Create a row in "Copyto" dataset
        '   2. Enumerate the header of "TempDSet" and each time there is a match:
        '           2A. Enumerate every row without the header in "CopyTo" dataset
        '           2B. Write the contents of the header of "TempDSet" anywhere it matches the header in the "CopyTo" dataset
        '   3. Repeat until all rows for the file contetns in "CopyFrom" are entered AND for each column
        '      present in both

        ' recopy the previously copied dataset into the original but only where matching collumn names are present
        ' first Copy column names. 
        '   Store column names into the CopyTo dataset - works but only allows you to overwrite conents that match
        '   and of course, the edemporated file.
        CopyDataTableColumnsOnly(CopyFrom.Tables(0), CopyTo.Tables(0))
        CopyTo.Tables(0).Rows.Clear()


        '   3. Repeat until all rows for the file contetns in "CopyFrom" are entered AND for each column
        '  present in both

        ' First add the same number of rows as there were added to the "copy to" DataSET
        ' Find which Col's match in TempDSet and CopyTo
        For row As Integer = 0 To TempDSet.Tables(0).Rows.Count - 1
            ' CopyTo is empty here and AddRows appends, so the new row index equals the snapshot
            ' row index.
            AddRows(CopyTo, 0)

            'Enumerate through the Header's of both SETS and where the header names are equal,
            ' write the contents of the TEMPDSET to the CopyToDSET with same row position
            For Each ODSCol As DataColumn In TempDSet.Tables(0).Columns
                For Each NDSCol As DataColumn In CopyTo.Tables(0).Columns
                    If ODSCol.ColumnName = NDSCol.ColumnName Then
                        CopyTo.Tables(0).Rows(row).Item(NDSCol.ColumnName) = TempDSet.Tables(0).Rows(row).Item(ODSCol.ColumnName)
                    End If
                Next
            Next
        Next

        ' Get rid of DBnull values which will mess with copying profile data and will also mess with session
        ' numbering later on. Easier to deal with empty strings.
        For row As Integer = 0 To CopyTo.Tables(0).Rows.Count - 1
            For col As Integer = 0 To CopyTo.Tables(0).Columns.Count - 1
                If IsDBNull(CopyTo.Tables(0).Rows(row).Item(col)) Then
                    CopyTo.Tables(0).Rows(row).Item(col) = ""
                End If
            Next
        Next

        CopyTo.AcceptChanges()

    End Sub
    ''' <summary>
    ''' Adds any missing standard columns at the end, by name. Existing columns and their order are
    ''' left as they are.
    ''' </summary>
    Public Sub CheckFormatingofDataTable(ByRef DTable As DataTable)

        ' check if DTable is properly formatted by comparing it against a new profile
        Dim DSET As New DataSet
        My.Application.FormatDataSet(DSET)
        ' Compare if new profile DTABLE has more columns than current one. Add them if that's the case
        For Each col As DataColumn In DSET.Tables(0).Columns
            If Not DTable.Columns.Contains(col.ColumnName) Then
                DTable.Columns.Add(col.ColumnName)
            End If
        Next

        DTable.AcceptChanges()

    End Sub

    ''' <summary>
    ''' Copies by position, using CopyTo's column count. CopyFrom needs at least that many columns,
    ''' and in the same order.
    ''' </summary>
    Public Sub CopyDataTable(ByRef CopyFrom As DataTable, ByRef CopyTo As DataTable)
        CopyTo.Rows.Clear()

        'Copy contents of table to new DataTable. Note have to size headers individually
        Dim RowCount As Integer = CopyFrom.Rows.Count
        ' Change header of original table in "originalfile"
        For row As Integer = 1 To RowCount
            ' Add row to other dataset
            CopyTo.Rows.Add()
            Dim ColCount As Integer = CopyTo.Columns.Count
            ' Copy every header in the dset to the new location in "original file"
            For col As Integer = 1 To ColCount
                CopyTo.Rows(row - 1).Item(col - 1) = CopyFrom.Rows(row - 1).Item(col - 1) ' header on the other dataset to save it
            Next
        Next

        CopyTo.AcceptChanges()

    End Sub

    ''' <summary>
    ''' This order defines the standard result table layout. New profiles and
    ''' CheckFormatingofDataTable both depend on it.
    ''' </summary>
    Public Sub FormatDataSet(ByRef DS1 As DataSet)

        ' Reset dataset to new
        DS1.Reset()
        DS1.AcceptChanges()
        My.Application.CreateDataTable(DS1)

        ' Add all columns in SET order
        DS1.Tables(0).Columns.Add(ColWord)
        DS1.Tables(0).Columns.Add(ColCV)
        DS1.Tables(0).Columns.Add(ColLength)
        DS1.Tables(0).Columns.Add(ColComplexity)

        DS1.Tables(0).Columns.Add(ColBackness)
        DS1.Tables(0).Columns.Add(ColCategory)
        DS1.Tables(0).Columns.Add(ColTarget)
        DS1.Tables(0).Columns.Add(ColSubCategory)

        DS1.Tables(0).Columns.Add(ColImage)
        DS1.Tables(0).Columns.Add(ColRhyme)
        DS1.Tables(0).Columns.Add(ColTrial)
        DS1.Tables(0).Columns.Add(ColResponse)

        DS1.Tables(0).Columns.Add(ColResponseTime)
        DS1.Tables(0).Columns.Add(ColProbe)
        DS1.Tables(0).Columns.Add(ColSentence)
        DS1.Tables(0).Columns.Add(ColCurrentLevel)

        DS1.Tables(0).Columns.Add(ColFrequency)
        DS1.Tables(0).Columns.Add(ColMode)
        DS1.Tables(0).Columns.Add(ColComplexityLevel)
        DS1.Tables(0).Columns.Add(ColOrder)

        DS1.Tables(0).Columns.Add(ColAccuracy)
        DS1.Tables(0).Columns.Add(ColAccuracy10Trials)
        DS1.Tables(0).Columns.Add(ColSessionType)
        DS1.Tables(0).Columns.Add(ColDate)
        DS1.Tables(0).Columns.Add(ColTime)

        DS1.Tables(0).Columns.Add(ColUse)

        DS1.Tables(0).Columns.Add(ColOverallSessionNumber)
        DS1.Tables(0).Columns.Add(ColSessionNumber)
        DS1.Tables(0).Columns.Add(ColTreatmentORProbeNumber)

        DS1.Tables(0).Columns.Add(ColSubject)
        DS1.Tables(0).Columns.Add(ColModelExpected)
        DS1.Tables(0).Columns.Add(ColKRExpected)
        DS1.Tables(0).Columns.Add(ColKPExpected)
        DS1.Tables(0).Columns.Add(ColPrePracticeDuration)
        DS1.Tables(0).Columns.Add(ColPrePracticeMRI1)
        DS1.Tables(0).Columns.Add(ColPrePracticeMRI2)
        DS1.Tables(0).Columns.Add(ColSelf_Eval)
        DS1.Tables(0).Columns.Add(Col_SelfEvalAccuracy)
        DS1.Tables(0).Columns.Add(Col_BiofeedbackPromptFreq)
        DS1.Tables(0).Columns.Add(Col_TonePresented)
        DS1.Tables(0).Columns.Add(Col_Height)

        DS1.AcceptChanges()

    End Sub
    ''' <summary>
    ''' Client table: one empty row with Name, Age, Sex and Comments.
    ''' </summary>
    Public Sub CreatClientTable()
        My.Application.CreateDataTable(My.Application.ClientInfoDataSet)

        My.Application.AddColumns(My.Application.ClientInfoDataSet, 0, 0, "Name")
        My.Application.AddColumns(My.Application.ClientInfoDataSet, 0, 1, "Age")
        My.Application.AddColumns(My.Application.ClientInfoDataSet, 0, 2, "Sex")
        My.Application.AddColumns(My.Application.ClientInfoDataSet, 0, 3, "Comments")

        My.Application.AddRows(My.Application.ClientInfoDataSet, 0)
        My.Application.ClientInfoDataSet.AcceptChanges()
    End Sub

    ''' <summary>
    ''' The first matching row wins. With no match, Output keeps its incoming value. An empty result
    ''' becomes Nothing.
    ''' </summary>
    Public Sub GetinfoFromSessionTypesFile(ColName As String, Col_SearchString As String, ByRef ColName_Output As String, ByRef Output As String)

        ' Loop through dataset and check if "Name" match with appropriate string defined in the settings
        ' If it matches, writes the data (time and subject) into "Output"

        For Each row As DataRow In My.Application.SessionTypesDataset.Tables(0).Rows
            If row(ColName) = Col_SearchString Then
                Output = row(ColName_Output)
                Exit For
            End If
        Next

        ' empty strings shouln't exist
        If Output = "" Then
            Output = Nothing
        End If

    End Sub
    ''' <summary>
    ''' Same lookup as GetinfoFromSessionTypesFile, over any dataset.
    ''' </summary>
    Public Sub GetinfoFromLevelsDataSet(DSET As DataSet, ColName As String, Col_SearchString As String, ByRef ColName_Output As String, ByRef Output As String)

        ' Loop through dataset and check if "Name" match with appropriate string defined in the settings
        ' If it matches, writes the data (time and subject) into "Output"

        For Each row As DataRow In DSET.Tables(0).Rows
            If row(ColName) = Col_SearchString Then
                Output = row(ColName_Output)
                Exit For
            End If
        Next

        ' empty strings shouln't exist
        If Output = "" Then
            Output = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Averages Number trials, walking backwards from CurrentRow to CurrentRow - Number + 1. Number
    ''' is ByRef, so the caller sees it reduced when the table has fewer rows. Responses of "X" add
    ''' nothing but still count in the divisor. With MatchDate, rows from another date also add
    ''' nothing and still count.
    ''' </summary>
    Public Sub CalculateAccuracyofTrials(DSet As DataSet, ByRef ACC As Decimal, ByRef Number As Decimal, CurrentRow As Integer, MatchDate As Boolean)
        ' Calculates the average of accuracy for N trials corresponding to current session
        '   MatchDate = true: Then match trials to the same date as the current row
        '   MatchDate = false: Then look at last n trials no mather the session number
        ' CurrentRow is initial row (DSet needs to be in reverse order for this to work properly)
        Dim SUM As Decimal = 0
        Dim Response As String
        Dim CurrentDate As String
        If Not IsDBNull(DSet.Tables(0).Rows(CurrentRow).Item(ColDate)) Then

            CurrentDate = DSet.Tables(0).Rows(CurrentRow).Item(ColDate)
        Else
            CurrentDate = ""
        End If

        ' if there are fewer trials in the first place than requested, just have mumber equal available trials.
        If DSet.Tables(0).Rows.Count < Number Then
            Number = DSet.Tables(0).Rows.Count
        End If

        For i As Integer = 1 To Number

            Response = DSet.Tables(0).Rows(CurrentRow).Item("Response")
            If Response <> "X" Then
                If MatchDate Then
                    If CurrentDate = DSet.Tables(0).Rows(CurrentRow).Item(ColDate) Then
                        SUM = SUM + CDec(Response)
                    End If
                ElseIf Not MatchDate Then
                    SUM = SUM + CDec(Response)
                End If
            End If
            CurrentRow = CurrentRow - 1
        Next
        ' For example, 10 trials with six 1s, three 0s and one "X" give 6 / 10 * 100 = 60.
        ACC = (SUM / Number) * 100
    End Sub


    ''' <summary>
    ''' Averages rows 0 through CurrentRow. "X" and empty responses add nothing but still count in
    ''' the divisor. For example, CurrentRow 3 with responses 1, 0, X, 1 gives 2 / 4 * 100 = 50.
    ''' </summary>
    Public Sub CalculateTotalAccuracy(DSet As DataSet, ByRef ACC As Decimal, CurrentRow As Integer)
        Dim Number As Integer = CurrentRow + 1
        Dim SUM As Decimal
        Dim Start As Integer = 0
        Dim Response As String

        For i As Integer = 0 To CurrentRow
            Response = DSet.Tables(0).Rows(Start).Item("Response")
            If Response <> "X" And Response <> "" Then
                SUM = SUM + CDec(Response)
            End If
            Start = Start + 1
        Next

        ACC = (SUM / Number) * 100

    End Sub

    ''' <summary>
    ''' Unlike the other accuracy routines, "X" rows here are left out of the divisor. For example,
    ''' 1, 1, X, 0 for the matching type gives 2 / 3 * 100, about 66.67.
    ''' </summary>
    Public Sub CalculateTotalAccuracyByString(DSet As DataSet, ByRef ACC As Decimal, SearchString As String)
        ' Calculates total accuracy of every row that matches the string representation to SearchString
        Dim Number As Integer = 0
        Dim RowsCount As Integer = DSet.Tables(0).Rows.Count
        Dim SUM As Decimal

        Dim Start As Integer = 0
        Dim Response As String

        For i As Integer = 0 To RowsCount - 1
            Response = DSet.Tables(0).Rows(Start).Item("Response")
            If DSet.Tables(0).Rows(Start).Item("Session Type") = SearchString Then
                If Response <> "X" Then
                    SUM = SUM + CDec(Response)
                    Number = Number + 1
                End If
            End If
            Start = Start + 1
        Next

        If Number > 0 Then
            ACC = (SUM / Number) * 100
        Else
            ACC = 0
        End If

    End Sub
    ''' <summary>
    ''' First maps the overall level number to its frequency, mode and complexity numbers. Each
    ''' number is then replaced by the text from the row of DSET whose first column equals it.
    ''' </summary>
    Public Sub GetLevelDescriptives(ByRef CurrentLevelNo As Integer, ByRef Frequency As String, ByRef Mode As String, ByRef Complexity As String, DSET As DataSet, LevelsDSET As DataSet)

        ' NOTE:  reference "levels.csv" for this one... levelsCSV should be open.

        ' Enumerate through levels.CSV and get the appropriate descriptives
        GetFreqModeCompLevelNumbers(CurrentLevelNo, Frequency, Mode, Complexity, LevelsDSET)

        'Enumerate through levels.csv and get appropriate frequency descriptive
        For i As Integer = 1 To DSET.Tables(0).Rows.Count
            If Frequency = DSET.Tables(0).Rows(i - 1).Item(0) Then
                Frequency = DSET.Tables(0).Rows(i - 1).Item("Frequency")
            End If
        Next

        'Enumerate through levels.csv and get appropriate mode descriptive
        For i As Integer = 1 To DSET.Tables(0).Rows.Count
            If Mode = DSET.Tables(0).Rows(i - 1).Item(0) Then
                Mode = DSET.Tables(0).Rows(i - 1).Item("Mode")
            End If
        Next

        'Enumerate through levels.csv and get appropriate complexity descriptive
        For i As Integer = 1 To DSET.Tables(0).Rows.Count
            If Complexity = DSET.Tables(0).Rows(i - 1).Item(0) Then
                Complexity = DSET.Tables(0).Rows(i - 1).Item("Complexity")
            End If
        Next

    End Sub
    ''' <summary>
    ''' The first row whose first column equals CurrentLevelNo wins. With no match, the three
    ''' outputs keep their incoming values.
    ''' </summary>
    Public Sub GetFreqModeCompLevelNumbers(ByRef CurrentLevelNo As Integer, ByRef Frequency As String, ByRef Mode As String, ByRef Complexity As String, DSET As DataSet)

        'Enumerate through levels.csv and get appropriate [freq,mode,complexity] level number
        For i As Integer = 1 To DSET.Tables(0).Rows.Count
            If CurrentLevelNo = DSET.Tables(0).Rows(i - 1).Item(0) Then
                Frequency = DSET.Tables(0).Rows(i - 1).Item("Frequency")
                Mode = DSET.Tables(0).Rows(i - 1).Item("Mode")
                Complexity = DSET.Tables(0).Rows(i - 1).Item("Complexity")
                Exit For
            End If
        Next

    End Sub
    ''' <summary>
    ''' Reverse of GetFreqModeCompLevelNumbers. The first row matching all three values sets the
    ''' level, and with no match CurrentLevelNo is unchanged.
    ''' </summary>
    Public Sub GetOverallLevelNumber(ByRef CurrentLevelNo As Integer, ByRef Frequency As String, ByRef Mode As String, ByRef Complexity As String, DSET As DataSet)

        'Enumerate through levels.csv and get appropriate [freq,mode,complexity] level number
        For i As Integer = 1 To DSET.Tables(0).Rows.Count
            If Frequency = DSET.Tables(0).Rows(i - 1).Item("Frequency") And Mode = DSET.Tables(0).Rows(i - 1).Item("Mode") And Complexity = DSET.Tables(0).Rows(i - 1).Item("Complexity") Then
                CurrentLevelNo = DSET.Tables(0).Rows(i - 1).Item(0)
                Exit For
            End If
        Next

    End Sub
    ''' <summary>
    ''' Desc may match the frequency, mode or complexity column. The first row containing it in any
    ''' of the three wins.
    ''' </summary>
    Public Sub GetLevelNumberforDescriptive(Desc As String, ByRef Currentlevel As Integer, DSET As DataSet)
        ' Reads LevelDescriptive dataset and returns the appropriate level number
        Dim FREQ, MODE, COMP As String
        For i As Integer = 0 To DSET.Tables(0).Rows.Count - 1
            ' Assign values of freq, mode comp to temp variables to see if they match
            FREQ = DSET.Tables(0).Rows(i).Item(1)
            MODE = DSET.Tables(0).Rows(i).Item(2)
            COMP = DSET.Tables(0).Rows(i).Item(3)
            If Desc = FREQ Or Desc = MODE Or Desc = COMP Then
                Currentlevel = DSET.Tables(0).Rows(i).Item(0)
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Reads LevelDescriptivesDataSet. With no matching level the three outputs are unchanged.
    ''' </summary>
    Public Sub GetDescriptiveforLevelNumber(ByRef DescFreq As String, ByRef DescMode As String, ByRef DescComp As String, Currentlevel As Integer, DSET As DataSet)
        ' Reads LevelDescriptive dataset and returns the appropriate descriptives
        Dim level As Integer
        For i As Integer = 0 To LevelDescriptivesDataSet.Tables(0).Rows.Count - 1
            level = My.Application.LevelDescriptivesDataSet.Tables(0).Rows(i).Item(0)
            If Currentlevel = level Then
                DescFreq = My.Application.LevelDescriptivesDataSet.Tables(0).Rows(i).Item("Frequency")
                DescMode = My.Application.LevelDescriptivesDataSet.Tables(0).Rows(i).Item("Mode")
                DescComp = My.Application.LevelDescriptivesDataSet.Tables(0).Rows(i).Item("Complexity")
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Columns.Add(name) creates string columns, so source column types are not carried over.
    ''' </summary>
    Public Sub CopyDataTableColumnsOnly(ByRef CopyFrom As DataTable, ByRef CopyTo As DataTable)
        ' Copy column names from one to the other
        CopyTo.Columns.Clear()
        For Each HRow As DataColumn In CopyFrom.Columns
            CopyTo.Columns.Add(HRow.ColumnName)
            CopyTo.AcceptChanges()
        Next
    End Sub

    ' TIMESTAMP A FILE NAME WITH THE CURRENT DATE AND TIME
    Public Sub TimeStampFile(ByRef Input As String)
        ' Replaces Input entirely. The pattern is M-D-YYYY - H-m.csv with no zero padding. Two
        ' stamps in the same minute give the same name.
        Input = DateTime.Now.Month & "-" & DateTime.Now.Day & "-" & DateTime.Now.Year & " - " & DateTime.Now.Hour & "-" & DateTime.Now.Minute & Ext
    End Sub

    ' RETURN DATE AS STRING FORMATED AS MONTH-DAY-YEAR
    Public Sub DateStampString(ByRef Input As String)
        Input = DateTime.Now.Month & "-" & DateTime.Now.Day & "-" & DateTime.Now.Year
    End Sub

    ' RETURN TIME AS STRING FORMATED AS HOUR:MINUTE
    Public Sub TimeStampString(ByRef Input As String)
        ' The colon makes this form unusable inside a Windows file name.
        Input = DateTime.Now.Hour & ":" & DateTime.Now.Minute
    End Sub

    ''' <summary>
    ''' Copies rows whose ColName equals DESC or DESC2. DTableWrite's columns are replaced by
    ''' DTableRead's, so its old layout is lost.
    ''' </summary>
    Public Sub CopyRows(DESC As String, DESC2 As String, ColName As String, ByRef DTableRead As DataTable, ByRef DTableWrite As DataTable)

        ' Take all rows of a DataTable with a specific data and copy rows into another DataTable
        ' DESC is the description of rows we wish to copy (string)
        ' ColName specifies which column to look for "DESC"

        Dim RowsCount = DTableRead.Rows.Count
        ' Clear DTableWrite
        DTableWrite.Rows.Clear()

        'Copy headers from 1 to other
        My.Application.CopyDataTableColumnsOnly(DTableRead, DTableWrite)
        Dim IncrementalRow = 0
        ' Look for specific desciption in the specified column and copy the appropriate rows into new table
        For i As Integer = 0 To RowsCount - 1
            If DTableRead.Rows(i).Item(ColName) = DESC Or DTableRead.Rows(i).Item(ColName) = DESC2 Then
                ' Create new row in DTABLEWRRITE to copy contents of rows with specific desc
                DTableWrite.Rows.Add()
                ' Enumerate through columns and copy appropriate contents into the new table (otherwise will overwrite)
                For j As Integer = 0 To DTableRead.Columns.Count - 1
                    DTableWrite.Rows(IncrementalRow).Item(j) = DTableRead.Rows(i).Item(j)
                Next
                ' DTableWrite rows are appended only on a match, so their index runs separately
                ' from i.
                IncrementalRow = IncrementalRow + 1
            End If
        Next

    End Sub

    ' Check if foldername and the matching clientrow.csv contents match. If not, correct them
    Public Sub CheckforFoldernameDiscrepancies()
        ' Enumerate all folders, check if the client file name matches the folder name

        Dim DSET As New DataSet
        DSET.Tables.Add()
        Dim dir As System.IO.DirectoryInfo = New DirectoryInfo(My.Application.ProfilesFolder)

        For Each folder As DirectoryInfo In dir.GetDirectories
            If My.Computer.FileSystem.FileExists(My.Application.ProfilesFolder + folder.ToString + "\" + CurrentClientInfo) Then
                CSV.ReadCSVintoDataset(My.Application.ProfilesFolder + folder.ToString + "\" + CurrentClientInfo, DSET, 0)
                Dim subfoldername As String = DSET.Tables(0).Rows(0).Item("Name")
                If Not subfoldername = folder.ToString Then
                    DSET.Tables(0).Rows(0).Item("Name") = folder.ToString
                    DSET.AcceptChanges()
                    CSV.DataTable2CSV(DSET.Tables(0), My.Application.ProfilesFolder + folder.ToString + "\" + CurrentClientInfo)
                End If
            Else
                My.Computer.FileSystem.WriteAllText(My.Application.ProfilesFolder + folder.ToString + "\" + CurrentClientInfo, My.Resources.client, False, System.Text.Encoding.UTF8)
                CSV.ReadCSVintoDataset(My.Application.ProfilesFolder + folder.ToString + "\" + CurrentClientInfo, DSET, 0)
                ' A blank row is appended so that Rows(0) exists even if the template holds only a
                ' header.
                DSET.Tables(0).Rows.Add()
                DSET.Tables(0).Rows(0).Item("Name") = folder.ToString
                DSET.AcceptChanges()
                CSV.DataTable2CSV(DSET.Tables(0), My.Application.ProfilesFolder + folder.ToString + "\" + CurrentClientInfo)
            End If
        Next
    End Sub

    Public Function RetrieveLinkerTimestamp(ByVal filePath As String) As DateTime
        Const c_PeHeaderOffset As Integer = 60
        Const c_LinkerTimestampOffset As Integer = 8
        Dim b(2047) As Byte
        Dim s As Stream = Nothing

        Try
            s = New FileStream(filePath, FileMode.Open, FileAccess.Read)
            s.Read(b, 0, 2048)
        Finally
            If (Not s Is Nothing) Then s.Close()
        End Try

        ' Offset 60 of a PE file holds the 32-bit position of the PE header; the linker timestamp
        ' sits 8 bytes past that header start. Only the first 2048 bytes are read, so the header
        ' must begin within that range.
        Dim i As Integer = BitConverter.ToInt32(b, c_PeHeaderOffset)
        ' The timestamp counts seconds since 1970-01-01 UTC. For example, 86400 gives 1970-01-02
        ' 00:00 before the local offset is added.
        Dim secondsSince1970 As Integer = BitConverter.ToInt32(b, i + c_LinkerTimestampOffset)
        Dim dt As New DateTime(1970, 1, 1, 0, 0, 0)
        dt = dt.AddSeconds(secondsSince1970)
        ' Only the whole-hour part of the local UTC offset is added, so a +5:30 zone shifts the
        ' time by 5 hours.
        dt = dt.AddHours(TimeZone.CurrentTimeZone.GetUtcOffset(dt).Hours)
        Return dt
    End Function

    ''' <summary>
    ''' Wraps the executing assembly, whose product name and version drive AppDataPath and
    ''' version.txt.
    ''' </summary>
    Friend ReadOnly Property Info() As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        <DebuggerHidden()>
        Get
            Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(Assembly.GetExecutingAssembly())
        End Get
    End Property


End Class
