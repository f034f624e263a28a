Imports System.IO
Imports System.Windows.Threading
Imports System.ComponentModel
Partial Public Class StimulusWindow
    Inherits System.Windows.Window

    '--------------------------------------------------------
    'Datasets declared as a part of StimulusWindow.xaml.vb
    'These are the datasets used to retrieve.
    '-----------------------------------------------------------------------

    Public Sub GetLevel()
        'Description: Checks the Current Level, and selects values associated with the clinician selected
        FrequencyLevelNo = StimuliLevelsDataSet.Tables(0).Rows(CurrentLevel - 1)(1)
        ModeLevelNo = StimuliLevelsDataSet.Tables(0).Rows(CurrentLevel - 1)(2)
        ComplexityLevelNo = StimuliLevelsDataSet.Tables(0).Rows(CurrentLevel - 1)(3)
        ' Optional fields are assigned only when present, so a level lacking one keeps the value
        ' from an earlier level.
        If StimuliLevelsDataSet.Tables(0).Rows(CurrentLevel - 1)("FREQ_Biofeedback") <> Nothing Then
            FeedbackFrequency = StimuliLevelsDataSet.Tables(0).Rows(CurrentLevel - 1)("FREQ_Biofeedback")
        End If
        If StimuliLevelsDataSet.Tables(0).Rows(CurrentLevel - 1)("Self_Eval") <> Nothing Then
            ' Only these two spellings switch self-evaluation off. Any other value switches it on
            ' and is kept as the self-evaluation type.
            If StimuliLevelsDataSet.Tables(0).Rows(CurrentLevel - 1)("Self_Eval") = "FALSE" Or StimuliLevelsDataSet.Tables(0).Rows(CurrentLevel - 1)("Self_Eval") = "False" Then
                Self_Eval = False
            Else
                Self_Eval = True
                Self_EvalType = CStr(StimuliLevelsDataSet.Tables(0).Rows(CurrentLevel - 1)("Self_Eval"))
            End If
        End If
        If StimuliLevelsDataSet.Tables(0).Rows(CurrentLevel - 1)("KRFeedbackClinicianCue") <> Nothing Then
            KRFeedbackClinicianCue = StimuliLevelsDataSet.Tables(0).Rows(CurrentLevel - 1)("KRFeedbackClinicianCue")
        End If
        If StimuliLevelsDataSet.Tables(0).Rows(CurrentLevel - 1)("KPFeedbackClinicianCue") <> Nothing Then
            KPFeedbackClinicianCue = StimuliLevelsDataSet.Tables(0).Rows(CurrentLevel - 1)("KPFeedbackClinicianCue")
        End If
        If StimuliLevelsDataSet.Tables(0).Rows(CurrentLevel - 1)("EndLevel") <> Nothing Then
            EndLevelOverride = StimuliLevelsDataSet.Tables(0).Rows(CurrentLevel - 1)("EndLevel")
        End If

        My.Application.GetLevelDescriptives(CurrentLevel, FrequencyDescriptive, ModeDescriptive, ComplexityLevelDescriptive, StimuliLevelDescriptivesDataSet, StimuliLevelsDataSet)
    End Sub


    Public Sub PopulateStimulusDataSetbasedonComplexityLevel()
        'DESCRIPTION: 
        '1. Uses GetFreqModeCompLevelNumbers to track the current frequency/ mode/ 
        'complexity level based on CurrentLevelNumber
        'COMPLEXITY_TYPEs:
        '-2_competing
        '-2_simple
        '-phrase competing
        '-sentence competing
        '-sentence_multiple competing
        '-phrase all (simple & competing)
        '-sentence all (simple & competing)
        '-sentence generated all (simple & competing & multiple)
        '-all (simple & competing & multiple & phrases)
        My.Application.GetFreqModeCompLevelNumbers(CurrentLevel, FrequencyLevelNo, ModeLevelNo, ComplexityLevelNo, StimuliLevelsDataSet)
        For Each row As System.Data.DataRow In StimuliLevelsDataSet.Tables(0).Rows
            'dim number= underlying complexity level
            If row("Complexity") = ComplexityLevelNo Then
                '2_syllable competing 'simple and complex
                If row("Complexity_Type") = "nonword" Then
                    StimulusDataSet = SeedWordDataSetNonWord
                    Exit For
                ElseIf row("Complexity_Type") = "syllable" Then
                    StimulusDataSet = SeedWordDataSetSyllableOnly
                    Exit For
                ElseIf row("Complexity_Type") = "1_syll simple" Or row("Complexity_Type") = "1_Syll simple" Then
                    StimulusDataSet = SeedWordDataSet1SylSimp
                    Exit For
                ElseIf row("Complexity_Type") = "1_syll competing" Or row("Complexity_Type") = "1_Syll competing" Then
                    StimulusDataSet = SeedWordDataSet1SylComp
                    Exit For
                ElseIf row("Complexity_Type") = "2_syll simple" Or row("Complexity_Type") = "2_Syll simple" Then
                    StimulusDataSet = SeedWordDataSet2SylSimp
                    Exit For
                ElseIf row("Complexity_Type") = "2_syll competing" Or row("Complexity_Type") = "2_Syll competing" Then
                    StimulusDataSet = SeedWordDataSet2SylComp
                    Exit For
                ElseIf row("Complexity_Type") = "phrase all" Then
                    StimulusDataSet = SeedWordDataSetAll1
                    Exit For
                ElseIf row("Complexity_Type") = "sentence all" Or row("Complexity_Type") = "sentence generated" Then
                    StimulusDataSet = SeedWordDataSetAll2
                    Exit For
                ElseIf row("Complexity_Type") = "sentence_multiple all" Then
                    StimulusDataSet = SeedWordDataSetAll3
                    Exit For
                ElseIf row("Complexity_Type") = "all" Then
                    ' "all" and "phrase all" both draw from SeedWordDataSetAll1.
                    StimulusDataSet = SeedWordDataSetAll1
                    Exit For
                End If
            End If
        Next
        DGTest.ItemsSource = StimulusDataSet.Tables(0).DefaultView
    End Sub


    Public Sub ChooseWords(ByVal Syllables As String, ByVal Complexity As String, ByRef DSet1 As DataSet, ByRef WordsDset As DataSet)
        'Description: Looks at the Syllable and Complexity. If both match, performs a check to verify the target matched is of the correct response type then places the word in a new dataset. 
        DSet1.Tables(0).Rows.Clear()
        Dim Count As Integer = 0
        For Row = 0 To WordsDset.Tables(0).Rows.Count - 1
            Dim WordSyllable As String = WordsDset.Tables(0).Rows(Row)("Length")
            Dim WordComplexity As String = WordsDset.Tables(0).Rows(Row)("Complexity")
            Dim Target As String = WordsDset.Tables(0).Rows(Row)("Target")
            ' Length and Complexity must match exactly as strings.
            If WordSyllable = Syllables And Complexity = WordComplexity Then
                ' A word is kept only when its Target equals one of the twelve selected response
                ' types.
                If Target = RType1 Or Target = RType2 Or Target = RType3 Or Target = RType4 Or Target = RType5 Or Target = RType6 Or Target = RType7 Or Target = RType8 Or Target = RType9 Or Target = RType10 Or Target = RType11 Or Target = RType12 Then

                    My.Application.AddRows(DSet1, 0)
                    For colnumber = 0 To WordsDset.Tables(0).Columns.Count - 1
                        ' Columns are copied by position, so DSet1's table needs the same column
                        ' order as WordsDset and at least as many columns. Rows(Count) relies on
                        ' AddRows leaving the new row at index Count.
                        DSet1.Tables(0).Rows(Count)(colnumber) = WordsDset.Tables(0).Rows(Row)(colnumber)
                    Next colnumber
                    Count = Count + 1
                End If
            End If
        Next Row
        ' Marks the copied rows as Unchanged.
        DSet1.Tables(0).AcceptChanges()

    End Sub

    Public Sub ChoosebyRTypeOnly(ByRef DSet1 As DataSet, ByRef WordsDset As DataSet, ByVal ExcludeSyllable As Boolean)
        'Description: Performs a check to verify the target is of a selected response type (optionally leaving out syllables and nonwords), then places the word in a new dataset. 
        DSet1.Tables(0).Rows.Clear()
        Dim Count As Integer = 0
        For Row = 0 To WordsDset.Tables(0).Rows.Count - 1
            Dim Target As String = WordsDset.Tables(0).Rows(Row)("Target")
            Dim Complexity As String = WordsDset.Tables(0).Rows(Row)("Complexity")
            If ExcludeSyllable = True Then
                ' The comparison is case-sensitive, so only the lowercase "syllable" and "nonword"
                ' are excluded.
                If Complexity <> "syllable" And Complexity <> "nonword" Then
                    If Target = RType1 Or Target = RType2 Or Target = RType3 Or Target = RType4 Or Target = RType5 Or Target = RType6 Or Target = RType7 Or Target = RType8 Or Target = RType9 Or Target = RType10 Or Target = RType11 Or Target = RType12 Then
                        My.Application.AddRows(DSet1, 0)
                        For colnumber = 0 To WordsDset.Tables(0).Columns.Count - 1
                            DSet1.Tables(0).Rows(Count)(colnumber) = WordsDset.Tables(0).Rows(Row)(colnumber)
                        Next colnumber
                        Count = Count + 1
                    End If
                End If
            ElseIf ExcludeSyllable = False Then
                If Target = RType1 Or Target = RType2 Or Target = RType3 Or Target = RType4 Or Target = RType5 Or Target = RType6 Or Target = RType7 Or Target = RType8 Or Target = RType9 Or Target = RType10 Or Target = RType11 Or Target = RType12 Then
                    My.Application.AddRows(DSet1, 0)
                    For colnumber = 0 To WordsDset.Tables(0).Columns.Count - 1
                        DSet1.Tables(0).Rows(Count)(colnumber) = WordsDset.Tables(0).Rows(Row)(colnumber)
                    Next colnumber
                    Count = Count + 1
                End If
            End If
        Next Row
        DSet1.Tables(0).AcceptChanges()

    End Sub

    Public Sub SetFontSize()
        'Description: Takes the user-entered font size in the settings screen and applies it to the TextBlock_Word (the location where stimuli will appear)
        TextBlock_Word.FontSize = My.Settings.FontSize
    End Sub

    Public Sub OutputData()

        'Description: Contains a series of methods that outputs the current session, custom results, total results, and "Tone"(feedback frequency broken down) results 

        'Output Current Session & Add to Total Results
        OutputCurrentSession()
        'ADD CURRENT SESSION TO RESULTS
        OutputTotal()
        'FOR TONE CUE REQUEST
        Dim OutputMethod As String
        If CustomResultsFileName <> Nothing Then
            OutputMethod = "Custom Results " & CustomResultsFileName
        Else
            OutputMethod = "Custom Results"
        End If
        If CustomResults <> Nothing Then
            OutputCustomResultsFile("All", CustomResults, OutputMethod)
        End If


        If CustomResultsFileforCertainTrials <> Nothing Then
            ' The per-trial custom file uses the same CustomResults field list as the full custom
            ' file.
            OutputCustomResultsFile(CustomResultsFileforCertainTrials, CustomResults, "Custom Results Tone")
        End If
    End Sub

    Public Sub OutputCustomResultsFile(ByVal Trials As String, ByVal CustomResultsOutput As String, ByVal OutputfileCustom As String)

        'Description: Outputs Custom Results File. 
        Dim FieldNames As New List(Of String)
        Dim Start As Integer = 0
        Dim FieldIndex As Integer = 0
        ' Splits the semicolon-separated field list. For "Word;Score" (length 10), index 4 gives
        ' Substring(0, 4) = "Word" and index 9 gives Substring(5, 5) = "Score". Two semicolons in
        ' a row give an empty field name. An empty CustomResultsFile cell reads as Nothing, which
        ' splits into no fields and writes no file.
        For Each c In If(CustomResultsOutput, "")
            If c = ";" Then
                Dim FName As String = CustomResultsOutput.Substring(Start, FieldIndex - Start)
                FieldNames.Add(FName)
                Start = FieldIndex + 1
            ElseIf FieldIndex + 1 = Len(CustomResultsOutput) Then
                Dim FName As String = CustomResultsOutput.Substring(Start, FieldIndex - (Start - 1))
                FieldNames.Add(FName)
            End If
            FieldIndex = FieldIndex + 1
        Next c

        If CustomResultsOutput <> Nothing Then
            Dim DSet As New DataSet
            'This is to create the output data table
            My.Application.CreateDataTable(DSet)
            'Add Columns and Names
            Dim FieldListIndex As Integer = 0
            For Each s In FieldNames
                My.Application.AddColumns(DSet, 0, FieldListIndex, s)
                FieldListIndex = FieldListIndex + 1
            Next s
            'This line accepts the new columns as a part of the data table
            DSet.Tables(0).AcceptChanges()
            'Import data into data set from output file 
            For Each row As System.Data.DataRow In My.Application.OutputDataSet.Tables(0).Rows
                ' Only "False" or "FALSE" turns on filtering. Any other value, including Nothing,
                ' imports every row.
                If ReadCustomResultsFromWordlist = "False" Or ReadCustomResultsFromWordlist = "FALSE" Then
                    Dim IncludeRow As Boolean = False
                    If Trials = "All" Then
                        IncludeRow = True
                    ElseIf row(Trials) = Trials Then
                        IncludeRow = True
                    End If
                    If IncludeRow Then
                        ' ImportRow matches columns by name, so output columns not listed in the
                        ' field list are left out of the file.
                        DSet.Tables(0).ImportRow(row)
                    End If
                Else 'READ Custom Results from Wordlist:
                    DSet.Tables(0).ImportRow(row)
                End If
            Next row
            ' The file name ends with CurrentDateTimeFile, so each session writes its own custom
            ' file.
            OutputfileCustom = My.Application.ProfilesFolder & ProfileName & "\" & OutputfileCustom & " - " & CurrentDateTimeFile
            My.Application.CSV.DataTable2CSV(DSet.Tables(0), OutputfileCustom)
        End If

    End Sub

    Public Sub OutputCurrentSession()

        'Description: Outputs Current Session. 
        Dim OutputFileSession As String = ""
        If ProbeTF = True Then
            OutputFileSession = My.Application.ProfilesFolder & ProfileName & "\" & SessionType & " "
        Else
            ' ProfileName is joined to CurrentResultsDate with no separator added here, unlike the
            ' probe path above.
            OutputFileSession = My.Application.ProfilesFolder & ProfileName & My.Application.CurrentResultsDate
        End If
        OutputFileSession = OutputFileSession & CurrentDateTimeFile
        My.Application.CSV.DataTable2CSV(My.Application.OutputDataSet.Tables(0), OutputFileSession)

    End Sub

    Public Sub OutputTotal()
      


        'Description: Outputs Total. 
        Dim OutputFileTotal As String
        OutputFileTotal = My.Application.ProfilesFolder & ProfileName & My.Application.CurrentResults
        If My.Computer.FileSystem.FileExists(OutputFileTotal) Then
            My.Application.CSV.ReadCSVintoDataset(OutputFileTotal, TempDataSet, 0)
            'This adds the Column Fields  If They are not already present
            My.Application.CheckFormatingofDataTable(TempDataSet.Tables(0))
            Dim TempDataSet_Rows As Integer = TempDataSet.Tables(0).Rows.Count
            Dim OutputDataSet_Rows As Integer = My.Application.OutputDataSet.Tables(0).Rows.Count
            If OutputDataSet_Rows > 0 Then
                ' New rows start after the existing total rows. With 40 saved rows and 10 session
                ' rows, indexes 40 to 49 are filled. This relies on AddRows appending exactly one
                ' row at the end.
                Dim Current_End_of_Rows As Integer = TempDataSet_Rows
                Dim y As Integer = 0
                For i = 1 To OutputDataSet_Rows
                    My.Application.AddRows(TempDataSet, 0)
                    'Perform the count going through columns then rows
                    For Each column As System.Data.DataColumn In My.Application.OutputDataSet.Tables(0).Columns
                        ' Values are copied by column name, so every session column must already
                        ' exist in the total table. This is why CheckFormatingofDataTable runs
                        ' first.
                        TempDataSet.Tables(0).Rows(Current_End_of_Rows).Item(column.ColumnName) = My.Application.OutputDataSet.Tables(0).Rows(y)(column.ColumnName)
                    Next column
                    y = y + 1
                    Current_End_of_Rows = Current_End_of_Rows + 1
                Next i
            End If
            ' The whole total file is rewritten with the old rows plus this session.
            My.Application.CSV.DataTable2CSV(TempDataSet.Tables(0), OutputFileTotal)
        Else
            'If the file does not exist it just outputs the results in the outputDataset
            My.Application.CSV.DataTable2CSV(My.Application.OutputDataSet.Tables(0), OutputFileTotal)
        End If

    End Sub


    Public Sub ExaminerModeOnOff()
        'Description: In add--itional to customizing the response window, the clinician can also adjust the appearance of the stimulus (timeline display). The "ExaminerMode" button allows clinicians to toggle the stimulus (time line display) on or off. Typically, with "show stimulus" on, the clinician sees a redundant display of the current stimulus. When turned off, the patient does not see the same as the clinician; allowing the clinician to conduct an assessment 'blind', not knowing if the patient is responding correctly.
        If ExaminerMode Then
            Label_Number.Visibility = Windows.Visibility.Visible
            DG1.Visibility = Windows.Visibility.Visible
            DGTest.Visibility = Windows.Visibility.Visible
            System.Windows.Forms.Cursor.Show()
        ElseIf ExaminerMode = False Then
            Label_Number.Visibility = Windows.Visibility.Hidden
            DG1.Visibility = Windows.Visibility.Hidden
            DGTest.Visibility = Windows.Visibility.Hidden
            ' The cursor is hidden only in full screen. Cursor.Show and Cursor.Hide calls are
            ' counted, so repeated hides need as many shows.
            If My.Settings.FullScreen = True Then
                System.Windows.Forms.Cursor.Hide()
            End If
        End If
    End Sub
    Public Sub Input()
        'Description: Initiates each iteration one patient response cycle. One One iteration contains from presenting one stimulus to displaying correct/incorrect. Certain aspects are included for breaks and producing auditory feedback and other customized options.  
        ' Each call first records the response to the trial before the current one (Iteration -
        ' 1). No row is written while FirstTrial is True.
        If Iteration > 0 And FirstTrial = False Then
            WriteData(Iteration - 1, My.Application.OutputDataSet)
            DG1.ItemsSource = My.Application.OutputDataSet.Tables(0).DefaultView
        End If
        If Iteration = 0 Then
            ' Each call at Iteration 0 shows and consumes one prompt. Trials only start on the
            ' call after PromptList is empty, and FirstTrial is set before Advance.
            If PromptList.Count = 0 Then
                If My.Settings.BiofeedbackPromptIMG = True Then
                    Image2.Visibility = Windows.Visibility.Visible
                End If
                If My.Settings.CuePromptDisplay Then
                    LBLCuePrompt.Visibility = Windows.Visibility.Visible
                End If
                FirstTrial = True
                Advance()
                If ShowTimer = True Then
                    Label_Timer.Visibility = Windows.Visibility.Visible
                    StartSessionTimer()
                Else
                    Label_Timer.Visibility = Windows.Visibility.Hidden
                End If
            Else
                TextBlock_Word.Text = PromptList(0)
                TextBlock_Word.UpdateLayout()
                TypeofMSG = "Prompt"
                PromptList.RemoveAt(0)
            End If
        ElseIf Iteration > 0 And Iteration < TotalTrials_Session Then
            If BreakTimer.IsEnabled Then
                EndBreaktimer()
            End If
            If Not ProbeTF Then
                ' Once SelfEvalMSGPrompt is True, the prompt list is not checked again and every
                ' call goes straight to ContinueInput. When a prompt is shown, ContinueInput is
                ' not called, so that call does not advance the trial.
                If Self_Eval = True And SelfEvalMSGPrompt = False Then
                    Self_EvalMSG_YN = "N"

                    ' Exit For must stay directly after Remove. Going on with the For Each after
                    ' the list has changed throws InvalidOperationException.
                    For Each SelfEvalPrompt In SelfEvalPromptList
                        If SelfEvalPrompt = Iteration Then
                            TextBlock_Word.Text = Self_EvalMSG
                            SelfEvalPromptList.Remove(SelfEvalPrompt)
                            SelfEvalMSGPrompt = True
                            Self_EvalMSG_YN = "Y"
                            TypeofMSG = "Self_Eval"
                            Exit For
                        End If
                    Next SelfEvalPrompt
                    If Self_EvalMSG_YN = "N" Then
                        ContinueInput()
                    End If
                Else
                    ContinueInput()
                End If
            ElseIf ProbeTF Then
                Advance()
            End If
        Else
            EndTrials()
        End If
    End Sub

End Class
