Imports System.ComponentModel
Imports System.Windows.Documents
Imports System.IO
Imports System.Data
Imports System.Math

''' <summary>
''' Interaction logic for AccuracyWindows.xaml
''' </summary>
Partial Public Class AccuracyWindows


    Dim Profile As String
    Dim AccDataSet As New System.Data.DataSet
    Dim ACCDataSet2 As New System.Data.DataSet
    Dim ResultsDataSet As New System.Data.DataSet
    Dim TempDataSet As New System.Data.DataSet
    'This window shows the Accuracy Results for the profile selected
    Public Sub New(ProfileString As String)

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Profile = ProfileString

    End Sub

    Private Sub Button_Close_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Button_Close.Click
        'Simply close the current window
        Me.Close()
    End Sub


    Private Sub AccuracyWindows_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        'Call the main procedure on load
        Call Main()

    End Sub
    ''' <summary>
    ''' The labels start hidden and are shown only for a grid with no probe files. Maintenance
    ''' results share the first grid with baseline through the second prefix.
    ''' </summary>
    Public Sub Main()
        'Starts the process of extracting data for display in the datagrids
        'Make the totals label invisible
        Lbl1.Visibility = Windows.Visibility.Hidden
        Lbl2.Visibility = Windows.Visibility.Hidden
        'Fill the first datagrid with Baseline Resuls
        Call PopulateDataGrid(My.Application.BaselineProbeResults, My.Application.ProfilesFolder & Profile, AccDataSet, Lbl1, DG_Acc, My.Application.MaintenanceProbeResults, "")
        'Fill the second datagrid with Treament Results
        Call PopulateDataGrid(My.Application.TreatmentProbeResults, My.Application.ProfilesFolder & Profile, ACCDataSet2, Lbl2, DG_Acc2, My.Application.TreatmentProbeResultsPRE, My.Application.TreatmentProbeResultsPOST)
        'Update the title bar of the window
        Me.Title = "Accuracy - " & Profile
    End Sub

    Public Sub UpdateDataGrid(DG As DataGrid, TBLView As DataView)
        'Update the contents of the datagrid
        DG.ItemsSource = TBLView
        DG.IsReadOnly = True
        ' This selects the last row, which is the total row when there is data. On an empty table
        ' the index is -1, so nothing is selected.
        DG.SelectedIndex = DG.Items.Count - 1
        If DG.SelectedItem IsNot Nothing Then
            DG.ScrollIntoView(DG.SelectedItem)
        End If
        DG.UpdateLayout()
    End Sub

    ''' <summary>
    ''' The total row must be added after all probe rows and before binding, so it ends up last in
    ''' the grid.
    ''' </summary>
    Public Sub PopulateDataGrid(Fname As String, Folder As String, Dset As DataSet, Lbl As Label, DG As DataGrid, Fname2 As String, Fname3 As String)
        'Setups up Temporary data table, calculates accuracy values puts data in the datagrid and
        'calculates total and displays in Label
        'fname  - Filename (or part of) of the probe to be opened
        'Folder - Name of the folder where the files are stored
        'Dset   - Temporary dataset used to store and calculate accuracy values
        'Lbl    - Label that displays the total of the accuracy values
        'DG     - Datagrid to display values in
        'fname2 - Filename PRE (or part of) of the probe to be opened
        'fname3 - Filename POST (or part of) of the probe to be opened
        Call SetupDataSet(Dset)
        Call GetFileInfo(Fname, Fname2, Fname3, My.Application.ProfilesFolder & Profile, Dset)
        Call CalculateTotal(Dset, Lbl)
        ' Accepting changes after the total row is added marks every row as unchanged before
        ' display.
        Dset.AcceptChanges()
        Call UpdateDataGrid(DG, Dset.Tables(0).DefaultView)
    End Sub

    Public Sub GetFileInfo(Fname As String, Fname2 As String, Fname3 As String, Folder As String, Dset As DataSet)
        'Trims the Filename so there are no whitespaces in the front or back of the string
        'Sets up for loop to scan all the files in the directory for files with 'fname'
        'Gets accuracy values and adds them to the dataset
        'Fname - Name of file being searched for or part of
        'Fname2 - Name of file PRE being searched for or part of
        'Fname3 - Name of file POST being searched for or part of
        'Folder - Directory where the files are being stored
        'DSet - Dataset that contains accuracies

        Dim FileName_Trim As String = Fname.TrimStart("\").TrimEnd(" ")
        Dim FileName_Trim2 As String = Fname2.TrimStart("\").TrimEnd(" ")
        Dim FileName_Trim3 As String = Fname3.TrimStart("\").TrimEnd(" ")
        ' An empty prefix would make StartsWith true for every file in the folder, so an empty PRE
        ' or POST name falls back to the main name.
        If FileName_Trim2 = "" Then FileName_Trim2 = Fname.TrimStart("\").TrimEnd(" ") 'This is for backwards compatibility.
        If FileName_Trim3 = "" Then FileName_Trim3 = Fname.TrimStart("\").TrimEnd(" ") 'This is for backwards compatibility.

        Dim di As New IO.DirectoryInfo(Folder)
        Dim Count As Integer = 0
        Dim Find_PRE As String
        Dim TrimFilename As String
        '' make a search query
        Dim probes_ordered_by_date = From File In di.GetFiles
                                     Order By (File.LastWriteTime)
        ' Rows come out in last write order, not in the order of the date in the name.
        For Each fi As IO.FileInfo In probes_ordered_by_date
            Dim F_Size As Integer = fi.Name.Length
            ' Only the first two prefixes are checked against the name length, so a name shorter
            ' than both is skipped even if it would match the POST prefix.
            If F_Size >= FileName_Trim.Length Or F_Size >= FileName_Trim2.Length Then
                Find_PRE = fi.Name
                If Find_PRE.StartsWith(FileName_Trim, StringComparison.Ordinal) Or Find_PRE.StartsWith(FileName_Trim2, StringComparison.Ordinal) Or Find_PRE.StartsWith(FileName_Trim3, StringComparison.Ordinal) Then
                    ' The first prefix that matches wins and sets how much of the name is cut away
                    ' before the date. If Fname is itself a prefix of Fname2, Fname is always
                    ' chosen.
                    If Find_PRE.StartsWith(FileName_Trim, StringComparison.Ordinal) Then
                        TrimFilename = FileName_Trim
                    ElseIf Find_PRE.StartsWith(FileName_Trim2, StringComparison.Ordinal) Then
                        TrimFilename = FileName_Trim2
                    ElseIf Find_PRE.StartsWith(FileName_Trim3, StringComparison.Ordinal) Then
                        TrimFilename = FileName_Trim3
                    End If
                    Dim ACC_vocalic_front As Decimal = 0
                    Dim ACC_vocalic_back As Decimal = 0
                    Dim ACC_vocalic_all As Decimal = 0
                    Dim ACC_consonantal_front As Decimal = 0
                    Dim ACC_consonantal_back As Decimal = 0
                    'read the results of the search dialog result and add the accuracy
                    My.Application.CSV.ReadCSVintoDataset(Folder & "\" & fi.Name, ResultsDataSet, 0)
                    '' Calculate Accuracy for each Category
                    CalculateAccuracy(ResultsDataSet, ACC_vocalic_front, "vocalic_front")
                    CalculateAccuracy(ResultsDataSet, ACC_vocalic_back, "vocalic_back")
                    CalculateAccuracy_2_Variables(ResultsDataSet, ACC_vocalic_all, "vocalic_all", "schwar")
                    CalculateAccuracy(ResultsDataSet, ACC_consonantal_front, "consonantal_front")
                    CalculateAccuracy(ResultsDataSet, ACC_consonantal_back, "consonantal_back")
                    ' The date is the text between the prefix and the 4 character extension. For
                    ' example, a 20 character name with an 8 character prefix gives 8 characters
                    ' of date.
                    Dim FormatedDate As String = fi.Name
                    'File format is FILENAME+dd MM yyyy
                    FormatedDate = FormatedDate.Substring(TrimFilename.Length, F_Size - TrimFilename.Length - 4) ' the 4 denotes the extension .csv

                    'Populating datagrid by using the dataset
                    Dset.Tables(0).Rows.Add()
                    ' Count is the index of the row just added only while table 0 held no rows
                    ' before this loop.
                    Dset.Tables(0).Rows(Count).Item("Vocalic Front") = CStr(ACC_vocalic_front) & "%"
                    Dset.Tables(0).Rows(Count).Item("Vocalic Back") = CStr(ACC_vocalic_back) & "%"
                    Dset.Tables(0).Rows(Count).Item("Syllabic") = CStr(ACC_vocalic_all) & "%"
                    Dset.Tables(0).Rows(Count).Item("Consonantal Front") = CStr(ACC_consonantal_front) & "%"
                    Dset.Tables(0).Rows(Count).Item("Consonantal Back") = CStr(ACC_consonantal_back) & "%"
                    Dset.Tables(0).Rows(Count).Item("Date") = FormatedDate
                    Count += 1
                    End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' RowsNo is read before the total row is added, so the average covers only probe rows. Column
    ''' 0 is Date and is skipped. For example, 50% and 75% give 62.5%.
    ''' </summary>
    Public Sub CalculateTotal(DSet As DataSet, Lbl As Label)
        'Calculates the Total of the accuracy values in the datagrid
        'Dset - Dataset that contains the accuracy values
        'Lbl  - Label where the total value is being displayed
        Dim RowsNo As Integer = DSet.Tables(0).Rows.Count
        Dim ColumnsNo As Integer = DSet.Tables(0).Columns.Count
        Dim Tot As Decimal = 0
        DSet.Tables(0).Rows.Add()
        Dim TotalRowNum As Integer = DSet.Tables(0).Rows.Count - 1
        DSet.Tables(0).Rows(TotalRowNum).Item("Date") = "Total"
        If RowsNo > 0 Then
            For i = 1 To ColumnsNo - 1
                Tot = 0
                For rows = 0 To RowsNo - 1
                    Tot = Tot + CType(DSet.Tables(0).Rows(rows).Item(i).ToString.TrimEnd("%"), Decimal)
                Next
                Tot = Tot / RowsNo
                DSet.Tables(0).Rows(TotalRowNum).Item(i) = CStr(Tot) & "%"
            Next
        ElseIf RowsNo = 0 Then
            DSet.Tables(0).Rows.Clear()
            Lbl.Visibility = Windows.Visibility.Visible
        End If
    End Sub

    ''' <summary>
    ''' CalculateTotal relies on Date being column 0 and every other column holding a "%" value.
    ''' </summary>
    Public Sub SetupDataSet(Dset As DataSet)
        'Set up the temporary dataset table used to display results with 6 columns
        Call My.Application.CreateDataTable(Dset)
        Call My.Application.AddColumns(Dset, 0, 0, "Date")
        Call My.Application.AddColumns(Dset, 0, 1, "Vocalic Front")
        Call My.Application.AddColumns(Dset, 0, 2, "Vocalic Back")
        Call My.Application.AddColumns(Dset, 0, 3, "Syllabic")
        Call My.Application.AddColumns(Dset, 0, 4, "Consonantal Front")
        Call My.Application.AddColumns(Dset, 0, 5, "Consonantal Back")
    End Sub


    ''' <summary>
    ''' Rows answered "X" count in neither the sum nor the divisor. Other responses must convert to
    ''' Decimal. For example, 1, 0, 1 and X give 2 / 3 * 100, about 66.67. A category with no scored
    ''' rows gives 0, which looks the same as all wrong.
    ''' </summary>
    Public Sub CalculateAccuracy(DSet As DataSet, ByRef ACC As Decimal, SearchString As String)
        'Calculates the Accuracy of a specific category
        'DSet - Datasat that contains the accuracy values.
        'ACC - Variable which the accuracy of the category will be stored
        'SearchString - Specific category that will be used to calculate accuracy of
        Dim TotalResults As Integer = 0
        Dim DSetRows As Integer = DSet.Tables(0).Rows.Count
        Dim AccuracyTotal As Decimal
        Dim Response As String
        Dim Counter As Integer = 0

        For i = 0 To DSetRows - 1
            ' Response is read before the category test, so every row needs a Response column.
            Response = DSet.Tables(0).Rows(Counter).Item("Response")
            If DSet.Tables(0).Rows(Counter).Item("Category") = SearchString Then
                If Response <> "X" Then
                    AccuracyTotal = AccuracyTotal + CType(Response, Decimal)
                    TotalResults = TotalResults + 1
                End If
            End If
            Counter = Counter + 1
        Next
        If TotalResults > 0 Then
            ACC = (AccuracyTotal / TotalResults) * 100
        Else
            ACC = 0
        End If
    End Sub
    ''' <summary>
    ''' Both categories are pooled into one average weighted by row count. It is not the mean of two
    ''' separate accuracies.
    ''' </summary>
    Public Sub CalculateAccuracy_2_Variables(DSet As DataSet, ByRef ACC As Decimal, SearchString1 As String, SearchString2 As String)
        'Calculates the Accuracy of 2 categories (used for schwar)
        'DSet - Datasat that contains the accuracy values.
        'ACC - Variable which the accuracy of the 2 categories will be stored
        'SearchString1 - 1st Category that we wish to calculate accuracy of
        'SearchString2 - 2nd Category that we wish to calculate accuracy of
        Dim TotalResults As Integer = 0
        Dim DSetRows As Integer = DSet.Tables(0).Rows.Count
        Dim AccuracyTotal As Decimal
        Dim Response As String
        Dim Counter As Integer = 0

        For i = 0 To DSetRows - 1
            Response = DSet.Tables(0).Rows(Counter).Item("Response")
            If DSet.Tables(0).Rows(Counter).Item("Category") = SearchString1 Or DSet.Tables(0).Rows(Counter).Item("Category") = SearchString2 Then
                If Response <> "X" Then
                    AccuracyTotal = AccuracyTotal + CType(Response, Decimal)
                    TotalResults = TotalResults + 1
                End If
            End If
            Counter = Counter + 1
        Next
        If TotalResults > 0 Then
            ACC = (AccuracyTotal / TotalResults) * 100
        Else
            ACC = 0
        End If
    End Sub

End Class
