''' <summary>
''' Shows the stored user settings in the window's controls and writes them back. On load, Main
''' first fills the two combo boxes with their fixed items, then selects from them, then copies the
''' text and check box values. UpdateData reverses that copy and saves the settings. When the folder
''' box is not empty, it also points the application's ProfilesFolder at the new folder. The probe
''' order is held in RandomProbeTF, which both the load and the selection handler set, and
''' UpdateData stores that flag rather than reading the combo box.
''' </summary>
Public Class SettingsWindow
    ''' <summary>
    ''' True while the probe order combo shows Random Order; UpdateData stores this value as
    ''' RandomProbe.
    ''' </summary>
    Private RandomProbeTF As Boolean

    Private Sub SettingsWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Main()

    End Sub
    Public Sub Main()
        ' The items must exist before LoadCombobox runs, because SelectedItem only takes effect
        ' for an item already in the list.
        SetupCombos()
        LoadCombobox()
        LoadTextANDCheckBoxes()

    End Sub

    Public Sub LoadTextANDCheckBoxes()
        TextBox_ISI.Text = My.Settings.ISI
        If My.Settings.FullScreen Then
            CheckBoxFullScreen.IsChecked = True
        Else
            CheckBoxFullScreen.IsChecked = False
        End If
        If My.Settings.BiofeedbackPromptIMG Then
            CheckBoxBlockPromptIMG.IsChecked = True
        Else
            CheckBoxBlockPromptIMG.IsChecked = False
        End If

        If My.Settings.CuePromptDisplay Then
            CheckBoxCuePrompt.IsChecked = True
        Else
            CheckBoxCuePrompt.IsChecked = False
        End If

        TxtBoxSaveFolder.Text = My.Settings.SaveProfileFolder

    End Sub

    Public Sub SetupCombos()
        Combobox_FontSize.Items.Add("36")
        Combobox_FontSize.Items.Add("48")
        Combobox_FontSize.Items.Add("60")
        Combobox_FontSize.Items.Add("72")
        Combobox_FontSize.Items.Add("84")
        Combobox_FontSize.Items.Add("96")
        Combobox_ProbeOrder.Items.Add("Random Order")
        Combobox_ProbeOrder.Items.Add("Not Random")

    End Sub

    Public Sub LoadCombobox()
        If My.Settings.RandomProbe = True Then
            ' Setting SelectedItem here also raises SelectionChanged, whose handler sets the same
            ' flag again.
            Combobox_ProbeOrder.SelectedItem = "Random Order"
            RandomProbeTF = True
        Else
            Combobox_ProbeOrder.SelectedItem = "Not Random"
            RandomProbeTF = False
        End If

        ' FontSize is stored as a string, as the items are; a stored size not in the list, e.g.
        ' 50, leaves nothing selected.
        Combobox_FontSize.SelectedItem = My.Settings.FontSize
        Combobox_FontSize.Focus()
    End Sub


    Public Sub UpdateData()

        My.Settings.ISI = TextBox_ISI.Text
        ' CInt turns the selected item, such as "60", into the number 60 before it is assigned.
        My.Settings.FontSize = CInt(Combobox_FontSize.SelectedItem)
        My.Settings.RandomProbe = RandomProbeTF


        ' IsChecked is a nullable Boolean, and a Nothing value takes the Else branch, storing
        ' False.
        If CheckBoxFullScreen.IsChecked Then
            My.Settings.FullScreen = True
        Else
            My.Settings.FullScreen = False
        End If
        If CheckBoxBlockPromptIMG.IsChecked Then
            My.Settings.BiofeedbackPromptIMG = True
        Else
            My.Settings.BiofeedbackPromptIMG = False
        End If

        If CheckBoxCuePrompt.IsChecked Then
            My.Settings.CuePromptDisplay = True
        Else
            My.Settings.CuePromptDisplay = False
        End If

        ' An empty box leaves the previous folder unchanged; otherwise ProfilesFolder is updated
        ' to match the stored folder.
        If TxtBoxSaveFolder.Text.Length > 0 Then
            My.Settings.SaveProfileFolder = TxtBoxSaveFolder.Text
            My.Application.ProfilesFolder = My.Settings.SaveProfileFolder
        End If

        ' Without Save, the changed values last only for the current run.
        My.Settings.Save()
    End Sub

    Private Sub Button_Click_2(sender As Object, e As RoutedEventArgs)
        ' Closes without calling UpdateData, so unapplied edits are dropped.
        Me.Close()
    End Sub

    Private Sub Button_Click_3(sender As Object, e As RoutedEventArgs)
        ' Applies and saves but keeps the window open.
        UpdateData()
    End Sub

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        ' Saves first, then closes.
        UpdateData()
        Me.Close()
    End Sub

    Private Sub Combobox_ProbeOrder_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Combobox_ProbeOrder.SelectionChanged
        ' Any other item, including no selection, counts as not random.
        If Combobox_ProbeOrder.SelectedItem = "Random Order" Then
            RandomProbeTF = True
        Else
            RandomProbeTF = False
        End If

    End Sub

    Private Sub Button_Click_1(sender As Object, e As RoutedEventArgs)
        Dim msgboxresult = MessageBox.Show("Are you sure you want to reset to default settings?", "Reest to Default?",
                                           MessageBoxButton.YesNo, MessageBoxImage.Question)

        If msgboxresult = MessageBoxResult.Yes Then
            Dim success As Boolean = False
            Try
                ' The whole data folder is deleted before CreateProgramFolders and
                ' LoadDefaultSetup rebuild it. Any exception in these steps leaves success False,
                ' so the user sees only the failure message.
                If My.Computer.FileSystem.DirectoryExists(My.Application.AppDataPath) Then
                    My.Computer.FileSystem.DeleteDirectory(My.Application.AppDataPath, FileIO.DeleteDirectoryOption.DeleteAllContents)
                End If
                My.Application.CreateProgramFolders()
                My.Application.LoadDefaultSetup()
                success = True
            Catch ex As Exception
                MsgBox("Cannot reset to default. The program folder is being used by another process.", MsgBoxStyle.Exclamation)
            End Try

            If success = True Then
                MsgBox("The program has been reset to default settings.", MsgBoxStyle.Information)
            End If


        ElseIf msgboxresult = MessageBoxResult.Cancel Then
            Exit Sub 'just go back
        Else
            Exit Sub 'just go back
        End If
    End Sub

    Private Sub button_Click_4(sender As Object, e As RoutedEventArgs) Handles button.Click

        Dim updateChecker As New Updater
        ' Update checking is left entirely to Updater.
        updateChecker.CheckForUpdatesToolStrip()
    End Sub

    Private Sub BTNChangeFolder_Click(sender As Object, e As RoutedEventArgs) Handles BTNChangeFolder.Click
        Dim FolderBrowserDialog1 = New Forms.FolderBrowserDialog

        FolderBrowserDialog1.ShowNewFolderButton = True

        If FolderBrowserDialog1.ShowDialog() = Forms.DialogResult.OK Then
            ' A trailing backslash is appended, so a chosen folder Data is stored as Data\.
            TxtBoxSaveFolder.Text = FolderBrowserDialog1.SelectedPath & "\"
        End If
    End Sub
End Class
