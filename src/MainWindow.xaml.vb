''' <summary>
''' Hub window for choosing a profile and session settings and starting a session. On load it fills
''' the order, percent and R type lists, the session types combo from
''' My.Application.SessionTypesDataset, and the profile list from the profiles folder's subfolders.
''' Creating a profile makes its folder and writes a client file named after it. Starting a session
''' checks the choices, limits the level by the session's levels file, and takes the next session
''' numbers from the profile's results file. It then opens a StimulusWindow with them. The settings
''' and session types dialogs are modal, and the lists are reloaded once they close.
''' </summary>
Public Class MainWindow

    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        My.Application.ShowSplash()
        SetupCombos()
        LoadSessionTypes()
        ' Passing "" selects no profile, because setting SelectedItem to a value that isn't in the
        ' list leaves the selection empty.
        LoadProfiles("")

    End Sub

    ''' <summary>
    ''' The order texts are matched word for word by FilterDataSet ("Fully Random", "Fully Blocked",
    ''' "Random Blocked"), and the percent texts go through CInt, so any edit here must keep both
    ''' readable.
    ''' </summary>
    Public Sub SetupCombos()
        ComboboxOrder.Items.Add("Fully Blocked")
        ComboboxOrder.Items.Add("Random Blocked")
        ComboboxOrder.Items.Add("Fully Random")
        ComboboxOrder.SelectedIndex = 0

        ComboboxPercent.Items.Add("100")
        ComboboxPercent.Items.Add("50")
        ComboboxPercent.Items.Add("0")
        ComboboxPercent.SelectedIndex = 0

        ' The twelve items must stay in this order, because BTNStart passes Items(0) to Items(11)
        ' by position as the twelve R type arguments of StimulusWindow.
        ListboxRTypes.Items.Add(My.Application.RCategory_Dar)
        ListboxRTypes.Items.Add(My.Application.RCategory_Dor)
        ListboxRTypes.Items.Add(My.Application.RCategory_Dir)
        ListboxRTypes.Items.Add(My.Application.RCategory_Der)
        ListboxRTypes.Items.Add(My.Application.RCategory_VS)
        ListboxRTypes.Items.Add(My.Application.RCategory_VU)
        ListboxRTypes.Items.Add(My.Application.RCategory_Ra)
        ListboxRTypes.Items.Add(My.Application.RCategory_Ro)
        ListboxRTypes.Items.Add(My.Application.RCategory_Ru)
        ListboxRTypes.Items.Add(My.Application.RCategory_Ri)
        ListboxRTypes.Items.Add(My.Application.RCategory_Re)
        ListboxRTypes.Items.Add(My.Application.RCategory_Ry)

    End Sub

    ''' <summary>
    ''' The items keep the order of the session types table, so the selected index is the row.
    ''' </summary>
    Public Sub LoadSessionTypes()
        ComboboxSessionType.Items.Clear()
        For Each row As DataRow In My.Application.SessionTypesDataset.Tables(0).Rows
            ComboboxSessionType.Items.Add(row("Long Name"))
        Next

    End Sub

    Public Sub LoadProfiles(Selected As String)
        ListboxProfiles.Items.Clear()
        My.Application.CheckforFoldernameDiscrepancies()

        Dim dir As New IO.DirectoryInfo(My.Application.ProfilesFolder)
        ' Only subfolders count as profiles; files in the profiles folder are not listed.
        For Each Folder As IO.DirectoryInfo In dir.GetDirectories
            ListboxProfiles.Items.Add(Folder.Name)
        Next
        ' A name that is Nothing or no longer a folder leaves nothing selected.
        ListboxProfiles.SelectedItem = Selected

    End Sub

    Private Sub BTNNewProfile_Click(sender As Object, e As RoutedEventArgs) Handles BTNNewProfile.Click
        Dim ProfileName As String = TXTBoxProfileName.Text
        If ProfileName = "" Then
            MsgBox("Please enter a profile name.", MsgBoxStyle.Information)
            Exit Sub
        End If

        Dim Exists As Boolean
        My.Application.CreateProfileFolder(ProfileName, Exists)
        ' The client file is written only when the call reports that the folder wasn't there, so
        ' an existing profile's file is left untouched.
        If Not Exists Then
            My.Application.CreatClientTable()
            ' Rows(0) throws if CreatClientTable leaves the client table with no rows.
            My.Application.ClientInfoDataSet.Tables(0).Rows(0)("Name") = ProfileName
            ' Nothing is added between ProfilesFolder and the name, so ProfilesFolder must end
            ' with a separator.
            My.Application.CSV.DataTable2CSV(My.Application.ClientInfoDataSet.Tables(0), My.Application.ProfilesFolder & ProfileName & "\" & My.Application.CurrentClientInfo)
            LoadProfiles(ProfileName)
        End If

    End Sub

    Private Sub BTNStart_Click(sender As Object, e As RoutedEventArgs) Handles BTNStart.Click
        If ListboxProfiles.SelectedItem Is Nothing Then
            MsgBox("Please select a profile.", MsgBoxStyle.Information)
            Exit Sub
        End If
        If ComboboxSessionType.SelectedIndex < 0 Then
            MsgBox("Please select a session type.", MsgBoxStyle.Information)
            Exit Sub
        End If

        Dim Profile As String = ListboxProfiles.SelectedItem
        ' This depends on LoadSessionTypes adding items in table order, so the combo index is the
        ' row index.
        Dim SessionTypeRow As DataRow = My.Application.SessionTypesDataset.Tables(0).Rows(ComboboxSessionType.SelectedIndex)
        Dim ShortName As String = SessionTypeRow("Short Name")
        Dim TreatmentORProbe As String = SessionTypeRow("SessionType")
        ' WriteData stores ProbeTF, so probe rows read "True" and treatment rows "False".
        Dim ProbeText As String = If(TreatmentORProbe = "Probe", "True", "False")
        ' A probe session may start with no R type selected.
        If TreatmentORProbe <> "Probe" And ListboxRTypes.SelectedItems.Count = 0 Then
            MsgBox("Please select at least one R type.", MsgBoxStyle.Information)
            Exit Sub
        End If
        ' The session reads levels 1 to the row count of its levels file.
        Dim LevelsFile As String = My.Application.DefaultFolder & My.Application.LevelsFile
        ' A treatment session reads the levels file in the AppDataPath subfolder named after the
        ' Short Name; a probe session reads the default one.
        If TreatmentORProbe <> "Probe" Then LevelsFile = My.Application.AppDataPath & ShortName & "\" & My.Application.LevelsFile
        Dim LevelsDataSet As New DataSet
        My.Application.CSV.ReadCSVintoDataset(LevelsFile, LevelsDataSet, 0)
        Dim Level As Integer
        ' When the text doesn't parse, Level is 0 and the range test fails too. With a 10-row
        ' levels file, "10" passes, while "11" and "abc" both show the message.
        If Not Integer.TryParse(TXTBoxLevel.Text, Level) Or Level < 1 Or Level > LevelsDataSet.Tables(0).Rows.Count Then
            MsgBox("Please enter a level from 1 to " & LevelsDataSet.Tables(0).Rows.Count & ".", MsgBoxStyle.Information)
            Exit Sub
        End If

        ' Each number is one more than the highest already in Results.csv. Val of an empty cell is
        ' 0, so empty cells leave the number at 1.
        Dim OverallSessionNumber As Integer = 1
        Dim SessionNumber As Integer = 1
        Dim TreatmentORProbeNumber As Integer = 1
        Dim ResultsFile As String = My.Application.ProfilesFolder & Profile & My.Application.CurrentResults
        If My.Computer.FileSystem.FileExists(ResultsFile) Then
            Dim ResultsDataSet As New DataSet
            My.Application.CSV.ReadCSVintoDataset(ResultsFile, ResultsDataSet, 0)
            For Each row As DataRow In ResultsDataSet.Tables(0).Rows
                ' If the rows hold overall numbers 3 and 5, the next one is 6. SessionNumber
                ' counts only rows with this Short Name, and TreatmentORProbeNumber only rows with
                ' the same probe flag.
                OverallSessionNumber = Math.Max(OverallSessionNumber, CInt(Val(row(My.Application.ColOverallSessionNumber))) + 1)
                If row(My.Application.ColSessionType) = ShortName Then
                    SessionNumber = Math.Max(SessionNumber, CInt(Val(row(My.Application.ColSessionNumber))) + 1)
                End If
                If row(My.Application.ColProbe) = ProbeText Then
                    TreatmentORProbeNumber = Math.Max(TreatmentORProbeNumber, CInt(Val(row(My.Application.ColTreatmentORProbeNumber))) + 1)
                End If
            Next
        End If

        ' Unselected R types are passed as "".
        Dim r(11) As String
        For i As Integer = 0 To 11
            ' Selecting the first and fifth items fills r(0) and r(4) and leaves the other ten "".
            If ListboxRTypes.SelectedItems.Contains(ListboxRTypes.Items(i)) Then
                r(i) = ListboxRTypes.Items(i)
            Else
                r(i) = ""
            End If
        Next

        ' "-1" leaves BiofeedbackPrompt to be read from the session type.
        Dim Stimulus As New StimulusWindow(Profile, Level, ComboboxOrder.SelectedItem,
                                           r(0), r(1), r(2), r(3), r(4), r(5), r(6), r(7), r(8), r(9), r(10), r(11),
                                           SessionNumber, TreatmentORProbeNumber, TreatmentORProbe, OverallSessionNumber,
                                           CheckBoxSelfEval.IsChecked, CheckBoxSimulated.IsChecked, CInt(ComboboxPercent.SelectedItem),
                                           ShortName, "-1")
        ' Show is non-modal, so this window stays usable while the session runs.
        Stimulus.Show()

    End Sub

    Private Sub BTNAccuracy_Click(sender As Object, e As RoutedEventArgs) Handles BTNAccuracy.Click
        If ListboxProfiles.SelectedItem Is Nothing Then
            MsgBox("Please select a profile.", MsgBoxStyle.Information)
            Exit Sub
        End If

        ' The accuracy window receives only the selected profile's name.
        Dim Accuracy As New AccuracyWindows(ListboxProfiles.SelectedItem)
        Accuracy.Owner = Me
        Accuracy.Show()

    End Sub

    Private Sub BTNSettings_Click(sender As Object, e As RoutedEventArgs) Handles BTNSettings.Click
        Dim Settings As New SettingsWindow
        Settings.Owner = Me
        ' The save folder may have changed, so the profiles are read again.
        ' Reset to default reloads the session types too.
        Settings.ShowDialog()
        LoadSessionTypes()
        ' Passing the earlier selection keeps it selected if that profile folder still exists.
        LoadProfiles(ListboxProfiles.SelectedItem)

    End Sub

    Private Sub BTNSessionTypes_Click(sender As Object, e As RoutedEventArgs) Handles BTNSessionTypes.Click
        Dim Types As New SessionTypes
        Types.Owner = Me
        ' A Long Name may have been edited, so the combo is filled again.
        Types.ShowDialog()
        LoadSessionTypes()

    End Sub
End Class
