' Runs the trial cycle of the stimulus window. Advance moves Iteration and StimulusWordRowNumber
' forward, copies the next stimulus row into the output table and blanks the screen through
' ChangeLabel. Timer1 then calls ChangeWord, which reads that row back, decides whether model, KR
' and KP feedback are expected, builds the word, sentence or phrase, shows it and starts the
' response stopwatch. WriteData later fills in the result columns of a row, Reverse removes the
' last trial, and EndTrials builds the closing summary. Iteration and StimulusWordRowNumber are
' 1-based and are turned into 0-based row indexes with -1. UItimer drives simulated key presses
' according to TypeofMSG, and BreakTimer updates the break clock.
Imports System.Windows
Imports System.Windows.Documents
Imports System.Windows.Ink
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Media.Animation
Imports System.Xaml


Partial Public Class StimulusWindow
    Inherits System.Windows.Window


    ''' <summary>
    ''' Splits PauseafterBlockPrompt on ";" and appends each piece to MotivatorFeedbackPromptList.
    ''' The list is not cleared first, so calling this twice adds the pieces twice. EndIdx is the
    ''' index of the current character and StartIdx is the start of the current piece. For example,
    ''' "A;BC" adds "A" when it reaches the semicolon, then adds "BC" at the last character. A
    ''' trailing ";" adds no empty piece, but two semicolons in a row add an empty string between
    ''' them.
    ''' </summary>
    Sub MotivatorPromptList()
        If Not PauseafterBlockPrompt = Nothing Then
            Dim StartIdx = 0, EndIdx = 0
            Dim Word As String
            For Each c In PauseafterBlockPrompt
                If c = ";" Then
                    Word = PauseafterBlockPrompt.Substring(StartIdx, EndIdx - StartIdx)
                    MotivatorFeedbackPromptList.Add(Word)
                    StartIdx = EndIdx + 1
                ElseIf EndIdx + 1 = Len(PauseafterBlockPrompt) Then
                    ' The last character is not a separator, so the length runs one past EndIdx to
                    ' include it. For "A;BC" this gives Substring(2, 3 - 1) = "BC".
                    Word = PauseafterBlockPrompt.Substring(StartIdx, EndIdx - (StartIdx - 1))
                    MotivatorFeedbackPromptList.Add(Word)
                End If
                EndIdx = EndIdx + 1
            Next
        End If
    End Sub

    ''' <summary>
    ''' Moves on to the next trial. The output row has to exist before ChangeLabel starts Timer1,
    ''' because ChangeWord later reads that row through Iteration - 1.
    ''' </summary>
    Sub Advance()                        'Counts +1 for number of trial and rownumber in stimulusdataset

        Dim StimType As String
        ResetFeedbackSettings()
        Iteration += 1
        StimulusWordRowNumber += 1

        ' The code treats IsMultiple(Iteration - 1, BlockSize) as the start of a block, and the
        ' same test gates every re-randomisation below. It is evaluated after Iteration has been
        ' incremented.
        If My.Application.IsMultiple(Iteration - 1, BlockSize) Then
            StartofBlock = Iteration
        End If

        If Not ProbeTF Then                                                                                 'Only if not probe and end of word list, reset. This prevent this from occuring during probes.
            If StimulusWordRowNumber > StimulusDataSet.Tables(0).Rows.Count Then                            'If StimulusWordRow goes beyond number of words, reset. Only if last scheduled change is Pause after block (Random contains No_Change) because need to presenbt all words before random
                ' The row number is reset here, before WriteInitialDatatoOutputDataSet reads row
                ' StimulusWordRowNumber - 1, so the copy never indexes past the end of the table.
                StimulusWordRowNumber = 1
                PopulateStimulusDataSetbasedonComplexityLevel()
            End If
        End If

        WriteInitialDatatoOutputDataSet()                                                                   'Writes to output data set
        PlayPuretone()


        ChangeLabel()


        My.Application.GetinfoFromLevelsDataSet(StimuliLevelsDataSet, "Level", CurrentLevel, "Type", StimType)          'If stimulus type is sentence, cycle through sentence dataset. IF last row, reset to 0 to cycle again


        If StimType = "Sentence" Or StimType = "Phrase" Then
            ' Wraps the sentence row in a cycle. With 3 sentence rows the row goes 0, 1, 2, then
            ' back to 0.
            If CurrentSentenceRow < SentenceDataSet.Tables(0).Rows.Count - 1 Then
                CurrentSentenceRow += 1
            Else
                CurrentSentenceRow = 0
            End If
        End If

        If BiofeedbackPromptType = "Trial" Or BiofeedbackPromptType = "Trial_Non-Random" Then
            ' A new random prompt schedule is drawn only at a block start and only once the
            ' previous schedule has been used up.
            If My.Application.IsMultiple(Iteration - 1, BlockSize) And BioFeedbackPromptList.Count = 0 Then
                RandomizeBiofeedbackPrompts(0)
            End If
        End If

        If PureToneList_Random.Count = 0 And My.Application.IsMultiple(Iteration - 1, BlockSize) Then
            If PureToneTrial <> Nothing Then
                If PureToneTrial = 99 Then
                    RandomizePuretone()
                End If
            End If
        End If

        If My.Application.IsMultiple(Iteration - 1, BlockSize) And KPFeedbackList_Random.Count = 0 Then
            RandomizeKPFeedbacks()
            ' CurrentLevel is 1-based, so row CurrentLevel - 1 of the levels table holds this
            ' level's settings. The self-evaluation schedule is redrawn only when that level marks
            ' Self_Eval as RANDOM_KP, and only after the KP schedule has been drawn.
            If StimuliLevelsDataSet.Tables(0).Rows(CurrentLevel - 1).Item("Self_Eval") = "RANDOM_KP" Then
                RandomizeSelf_Eval_KPFeedback()
            End If

        End If

        If My.Application.IsMultiple(Iteration - 1, BlockSize) And KRFeedbackList_Random.Count = 0 Then
            RandomizeKRFeedbacks()
            ' Self-evaluation is linked to the KR schedule that has just been drawn, so it has to
            ' run after RandomizeKRFeedbacks.
            LinkSelfEvaltoKRFeedback()
        End If

    End Sub

    Sub EndTrials()

        Dim OrderNextSession As String
        Dim Result As String

        ' Clearing this first stops UITimer_Tick from pressing keys on the end screen. The session
        ' timer and a running break stop here too, so neither can end the session again or show a
        ' word over the summary.
        SimulatedRunTF = False
        ELapsedTimer.Stop()
        If BreakTimer.IsEnabled Then EndBreaktimer()

        AnyKey = True
        ' The order for the next session depends on Accuracy, which WriteData set on the last
        ' recorded trial.
        DetermineOrderForNextSession(OrderNextSession)
        DetermineAccuracy(Result)
        ' This runs after DetermineAccuracy because it takes the Result computed there.
        MoveUpDownContinuePause(Result)

        Label_Trial.Content = ""                                                        'Reset Trial Number
        DG1.Visibility = Visibility.Hidden
        DGTest.Visibility = Visibility.Hidden                                                            'Hide datagrid
        TextBlock_Word.Foreground = Brushes.Blue
        ' OutputData runs before DG1 is rebound, so the grid shows the final table.
        OutputData()
        DG1.ItemsSource = My.Application.OutputDataSet.Tables(0).DefaultView
        If Not ProbeTF Then
            If ExitMSG = Nothing Then
                TextBlock_Word.FontSize = 40
                TextBlock_Word.UpdateLayout()

                ' The "Mode" line is added only when a mode level is set. Otherwise the same
                ' summary is shown without it.
                If Not ModeLevelNo = Nothing Then
                    TextBlock_Word.Text = "Good work! You have completed " & Iteration & " trials" & vbCrLf & "The Next session will feature the following:" & vbCrLf & "Order: " & OrderNextSession & vbCrLf & "Feedback Frequency: " & FrequencyDescriptive & vbCrLf & "Mode: " & ModeDescriptive & vbCrLf & "Complexity: " & ComplexityLevelDescriptive & vbCrLf & "(Press any key to exit)"
                ElseIf ModeLevelNo = Nothing Then
                    TextBlock_Word.Text = "Good work! You have completed " & Iteration & " trials" & vbCrLf & "The next session will feature the following:" & vbCrLf & "Order: " & OrderNextSession & vbCrLf & "Feedback Frequency: " & FrequencyDescriptive & vbCrLf & "Complexity: " & ComplexityLevelDescriptive & vbCrLf & "(Press any key to exit)"
                End If
            Else
                TextBlock_Word.Text = ExitMSG
            End If
        Else
            ' Probe sessions always get the short message, whatever ExitMSG holds. Iteration is
            ' shown as the number of completed trials.
            TextBlock_Word.Text = "Good work! You have completed " & Iteration & " trials" & vbCrLf & "(Press any key to exit)"
        End If
        ' Set last, once the end screen text is in place.
        EndTrialsTF = True
    End Sub

    ''' <summary>
    ''' OrderNextSession is untyped and ByRef, so the result goes back to the caller's variable. At
    ''' 80 or above, the order moves one step toward Fully Random. At 50 or below, it moves one step
    ''' back toward Fully Blocked. Anything in between keeps the current order. For example, 85 with
    ''' Random Blocked gives Fully Random, and 40 with Fully Random gives Random Blocked. If the
    ''' order is none of the three names and accuracy is outside 51 to 79, the variable is left as
    ''' passed in.
    ''' </summary>
    Sub DetermineOrderForNextSession(ByRef OrderNextSession)
        If Accuracy >= 80 Then
            If OrderofElicitation = "Fully Blocked" Then
                OrderNextSession = "Random Blocked"
            ElseIf OrderofElicitation = "Random Blocked" Then
                OrderNextSession = "Fully Random"
            ElseIf OrderofElicitation = "Fully Random" Then
                OrderNextSession = "Fully Random"
            End If
        ElseIf Accuracy <= 50 Then
            If OrderofElicitation = "Fully Blocked" Then
                OrderNextSession = "Fully Blocked"
            ElseIf OrderofElicitation = "Random Blocked" Then
                OrderNextSession = "Fully Blocked"
            ElseIf OrderofElicitation = "Fully Random" Then
                OrderNextSession = "Random Blocked"
            End If
        Else
            OrderNextSession = OrderofElicitation

        End If
    End Sub


    ''' <summary>
    ''' Rebinds the output grid and selects and scrolls to its last row, which is the row of the
    ''' current trial.
    ''' </summary>
    Sub UpdateDG1()
        DG1.ItemsSource = My.Application.OutputDataSet.Tables(0).DefaultView                           'This DG displayed what was learned
        DG1.SelectedIndex = DG1.Items.Count - 1                                                        'Shows last item
        DG1.ScrollIntoView(DG1.SelectedItem)                                                           'Keeps at the bottom
        DG1.UpdateLayout()
    End Sub

    Sub UpdateDGTest()
        ' StimulusWordRowNumber is 1-based, so this selects the stimulus row in use now, not
        ' necessarily the last row of the grid.
        DGTest.SelectedIndex = StimulusWordRowNumber - 1                                                        'Shows last item
        DGTest.ScrollIntoView(DGTest.SelectedItem)                                                           'Keeps at the bottom
        DGTest.UpdateLayout()
    End Sub

    ''' <summary>
    ''' Undoes the most recent trial. At Iteration 5 it drops back to 4, removes the fifth output
    ''' row, and reloads CurrentLevel from row index 3, which is the trial now current. Both grids
    ''' are refreshed, and ChangeLabel shows that trial's word again.
    ''' </summary>
    Sub Reverse()                                                                            'Gets rid of changes

        If Iteration > 1 Then                                                                                           'Do not reverse if no trials are displayed
            Iteration -= 1
            StimulusWordRowNumber -= 1
            ' Removing the last row keeps the output table's row count in step with the lowered
            ' Iteration.
            My.Application.OutputDataSet.Tables(0).Rows.RemoveAt(My.Application.OutputDataSet.Tables(0).Rows.Count - 1) 'Removes last row of output dataset
            UpdateDG1()
            UpdateDGTest()
            CurrentLevel = My.Application.OutputDataSet.Tables(0).Rows(Iteration - 1).Item("Current Level")
            ChangeLabel()
        End If
    End Sub

    ''' <summary>
    ''' Adds a row to the output table and copies the current stimulus row into it, column by
    ''' column. Because the copy is by column position, the first columns of the output table must
    ''' match the stimulus table's columns in the same order.
    ''' </summary>
    Sub WriteInitialDatatoOutputDataSet()

        My.Application.AddRows(My.Application.OutputDataSet, 0)
        ' Once Iteration passes TotalTrials_Session, the row is still added but left without
        ' stimulus values.
        If Iteration <= TotalTrials_Session Then                                                                 'Give buffer so if elicit finishes on last round, does not add words screwing up DG1
            For I = 0 To StimulusDataSet.Tables(0).Columns.Count - 1
                My.Application.OutputDataSet.Tables(0).Rows(Iteration - 1).Item(I) = StimulusDataSet.Tables(0).Rows(StimulusWordRowNumber - 1).Item(I)   'NEED THIS or writing begins on next iteration
            Next
        End If
        My.Application.OutputDataSet.AcceptChanges()                                                        'NEED THIS
        UpdateDG1()
        UpdateDGTest()

    End Sub

    ''' <summary>
    ''' Fills row RowNumber of DSet with the response and the session state for the current trial,
    ''' then commits it. RecordTime runs first, so ResponseTime holds this response's time.
    ''' </summary>
    Sub WriteData(ByVal RowNumber As Integer, ByVal DSet As DataSet)


        RecordTime()
        DSet.Tables(0).Rows(RowNumber).Item(My.Application.ColWord) = Word
        DSet.Tables(0).Rows(RowNumber).Item(My.Application.ColCV) = Consonantal
        DSet.Tables(0).Rows(RowNumber).Item(My.Application.ColLength) = Length
        DSet.Tables(0).Rows(RowNumber).Item(My.Application.ColComplexity) = Complexity
        DSet.Tables(0).Rows(RowNumber).Item(My.Application.ColBackness) = Backness
        DSet.Tables(0).Rows(RowNumber).Item(My.Application.ColCategory) = Category
        DSet.Tables(0).Rows(RowNumber).Item(My.Application.ColTarget) = Target
        DSet.Tables(0).Rows(RowNumber).Item(My.Application.ColSubCategory) = Subcategory
        DSet.Tables(0).Rows(RowNumber).Item(My.Application.ColImage) = ImageLoc
        DSet.Tables(0).Rows(RowNumber).Item(My.Application.ColTrial) = Iteration
        DSet.Tables(0).Rows(RowNumber).Item(My.Application.ColResponse) = Response
        DSet.Tables(0).Rows(RowNumber).Item(My.Application.ColResponseTime) = ResponseTime
        DSet.Tables(0).Rows(RowNumber).Item(My.Application.ColProbe) = ProbeTF
        DSet.Tables(0).Rows(RowNumber).Item(My.Application.ColSentence) = CurrentSentence
        DSet.Tables(0).Rows(RowNumber).Item(My.Application.ColCurrentLevel) = CurrentLevel
        DSet.Tables(0).Rows(RowNumber).Item(My.Application.ColFrequency) = FrequencyLevelNo
        DSet.Tables(0).Rows(RowNumber).Item(My.Application.ColMode) = ModeLevelNo
        DSet.Tables(0).Rows(RowNumber).Item(My.Application.ColComplexityLevel) = ComplexityLevelNo
        DSet.Tables(0).Rows(RowNumber).Item(My.Application.ColOrder) = OrderofElicitation
        ' Total accuracy is always computed from My.Application.OutputDataSet up to row Iteration
        ' - 1, even when DSet is another dataset.
        My.Application.CalculateTotalAccuracy(My.Application.OutputDataSet, Accuracy, Iteration - 1)
        DSet.Tables(0).Rows(RowNumber).Item(My.Application.ColAccuracy) = Accuracy
        ' Only on trials where IsMultiple(Iteration, RecalculatePoint) holds is the accuracy of
        ' the last RecalculatePoint trials computed and stored. On other rows that column is not
        ' written.
        If My.Application.IsMultiple(Iteration, RecalculatePoint) Then
            My.Application.CalculateAccuracyofTrials(My.Application.OutputDataSet, Accuracy_RecalculatePoint, RecalculatePoint, Iteration - 1, False)
            DSet.Tables(0).Rows(RowNumber).Item(My.Application.ColAccuracy10Trials) = Accuracy_RecalculatePoint
        End If
        DSet.Tables(0).Rows(RowNumber).Item(My.Application.ColSessionType) = SessionType
        DSet.Tables(0).Rows(RowNumber).Item(My.Application.ColDate) = CurrentDate
        DSet.Tables(0).Rows(RowNumber).Item(My.Application.ColTime) = CurrentTime
        ' The prompt message column is written only when a message is set, so an earlier value in
        ' the row stays otherwise.
        If Not BiofeedbackPromptMSG = Nothing Then
            DSet.Tables(0).Rows(RowNumber).Item(My.Application.ColUse) = BiofeedbackPromptMSG
        End If
        DSet.Tables(0).Rows(RowNumber).Item(My.Application.ColSessionNumber) = SessionNumber
        DSet.Tables(0).Rows(RowNumber).Item(My.Application.ColTreatmentORProbeNumber) = TreatmentORProbeNumber
        DSet.Tables(0).Rows(RowNumber).Item(My.Application.ColOverallSessionNumber) = OverallSessionNumber
        DSet.Tables(0).Rows(RowNumber).Item(My.Application.ColSubject) = Subject
        DSet.Tables(0).Rows(RowNumber).Item(My.Application.ColModelExpected) = ModelExpected
        DSet.Tables(0).Rows(RowNumber).Item(My.Application.ColKRExpected) = KR_Expected
        DSet.Tables(0).Rows(RowNumber).Item(My.Application.ColKPExpected) = KP_Expected

        DSet.Tables(0).Rows(RowNumber).Item(My.Application.ColPrePracticeDuration) = "Y"
        DSet.Tables(0).Rows(RowNumber).Item(My.Application.ColPrePracticeMRI1) = ""
        DSet.Tables(0).Rows(RowNumber).Item(My.Application.ColPrePracticeMRI2) = ""

        ' The self-evaluation is scored 1 when the clinician's Response matches
        ' Self_Eval_Response, for example "1" and "1", and 0 otherwise.
        If Self_Eval = True Then
            DSet.Tables(0).Rows(RowNumber).Item(My.Application.ColSelf_Eval) = Self_EvalMSG_YN
            If Response = Self_Eval_Response Then
                DSet.Tables(0).Rows(RowNumber).Item(My.Application.Col_SelfEvalAccuracy) = 1
            Else : DSet.Tables(0).Rows(RowNumber).Item(My.Application.Col_SelfEvalAccuracy) = 0
            End If
        End If
        ' The fraction is dropped, so 66.7 is stored as 66.
        DSet.Tables(0).Rows(RowNumber).Item(My.Application.Col_BiofeedbackPromptFreq) = Math.Truncate(BiofeedbackPromptFreqPercentage)

        DSet.Tables(0).Rows(RowNumber).Item(My.Application.Col_TonePresented) = TonePresented
        DSet.Tables(0).Rows(RowNumber).Item(My.Application.Col_Height) = SubjectHeight

        DSet.AcceptChanges()

    End Sub

    Sub ChangeNumberLabel(ByVal Lbl As String)
        Label_Number.Content = Lbl                      'Changes the Label_Number
        Label_Trial.Content = Iteration
    End Sub

    ''' <summary>
    ''' Clears the word and image and starts Timer1. The next stimulus appears only when Timer1_Tick
    ''' calls ChangeWord.
    ''' </summary>
    Sub ChangeLabel()              'Hide word and image, start timer on a delay
        TextBlock_Word.Text = ""
        Image1.Source = Nothing
        Timer1.Start()
    End Sub

    ''' <summary>
    ''' ResponseTime is taken only while the stopwatch runs, and Reset both stops it and zeroes it.
    ''' A second key press before the next word therefore leaves the earlier ResponseTime unchanged.
    ''' </summary>
    Sub RecordTime()      'Stop stop for response time when key is pressed
        If StopWtch.IsRunning = True Then
            ResponseTime = StopWtch.ElapsedMilliseconds
            StopWtch.Reset()
        End If
    End Sub

    Sub ChangeWord()

        ' The percentage is concatenated as it is, without the truncation WriteData applies.
        Dim FeedbackFrequencyText As String = "Feedback Frequency - " & BiofeedbackPromptFreqPercentage

        ChangeNumberLabel("Current Profile - " & ProfileName & vbCrLf & "Previous Word - " & PreviousWord & vbCrLf & "Response - " & Response & vbCrLf & "--------------------" & vbCrLf & "Current Word # - " & Iteration & vbCrLf & "Order of Elicitation - " & OrderofElicitation & vbCrLf & "Frequency - " & FrequencyDescriptive & vbCrLf & "Mode - " & ModeDescriptive & vbCrLf &
         "Complexity - " & ComplexityLevelDescriptive & vbCrLf & FeedbackFrequencyText)

        ' These values come from the output row that WriteInitialDatatoOutputDataSet filled for
        ' this Iteration.
        Word = My.Application.OutputDataSet.Tables(0).Rows(Iteration - 1).Item(My.Application.ColWord)
        Consonantal = My.Application.OutputDataSet.Tables(0).Rows(Iteration - 1).Item(My.Application.ColCV)
        Target = My.Application.OutputDataSet.Tables(0).Rows(Iteration - 1).Item(My.Application.ColTarget)
        Length = My.Application.OutputDataSet.Tables(0).Rows(Iteration - 1).Item(My.Application.ColLength)
        Complexity = My.Application.OutputDataSet.Tables(0).Rows(Iteration - 1).Item(My.Application.ColComplexity)
        Backness = My.Application.OutputDataSet.Tables(0).Rows(Iteration - 1).Item(My.Application.ColBackness)
        Category = My.Application.OutputDataSet.Tables(0).Rows(Iteration - 1).Item(My.Application.ColCategory)
        Subcategory = My.Application.OutputDataSet.Tables(0).Rows(Iteration - 1).Item(My.Application.ColSubCategory)

        Label_Aux_MSG.Content = ""

        Dim Next_KRFeedback As Integer = Nothing

        ' KR is expected only when the first entry in the random KR schedule equals this trial
        ' number. The entry is only read here and is not removed.
        If KRFeedbackList_Random.Count > 0 Then
            Next_KRFeedback = KRFeedbackList_Random(0)
        End If

        If Not KRFeedback = Nothing And KRFeedbackList_Random.Count > 0 And Next_KRFeedback = Iteration Then
            KR_Expected = "Y"
            If Not KRFeedbackClinicianCue = Nothing Then
                Label_Aux_MSG.Content = KRFeedbackClinicianCue
            End If
        Else
            KR_Expected = "N"
        End If

        If FreqKPFeedback = True Then
            Dim Next_KPFeedback As Integer = Nothing
            If KPFeedbackList_Random.Count > 0 Then
                Next_KPFeedback = KPFeedbackList_Random(0)
            End If

            ' KP uses the same rule. Its clinician cue is set after the KR cue, so when both are
            ' expected the KP cue is the one shown.
            If KPFeedbackList_Random.Count > 0 And Next_KPFeedback = Iteration Then
                KP_Expected = "Y"
                If Not KPFeedbackClinicianCue = Nothing Then
                    Label_Aux_MSG.Content = KPFeedbackClinicianCue
                End If
            Else
                KP_Expected = "N"
            End If
        Else
            ' Without a random KP schedule, KP is expected every KPFeedbackPoint trials, as
            ' IsMultiple(Iteration, KPFeedbackPoint) decides.
            If My.Application.IsMultiple(Iteration, KPFeedbackPoint) Then
                KP_Expected = "Y"
            Else : KP_Expected = "N"
            End If
        End If

        ' A model is expected on trial 1 and on every trial that passes the block-start test used
        ' in Advance.
        If Iteration = 1 Or My.Application.IsMultiple(Iteration - 1, BlockSize) Then
            ModelExpected = "Y"
        Else : ModelExpected = "N"
        End If


        If Not KRKPFeedbackOFFPrompt = Nothing Then
            ' The "feedback off" prompt replaces the auxiliary label only when neither KR nor KP
            ' is expected, so it never hides a cue.
            If KP_Expected = "N" And KR_Expected = "N" Then
                Label_Aux_MSG.Content = KRKPFeedbackOFFPrompt
            End If
        End If

        'Writes type of stimulus to local variables
        If IsDBNull(My.Application.OutputDataSet.Tables(0).Rows(Iteration - 1).Item(My.Application.ColImage)) Then
            ImageLoc = ""
        Else
            ImageLoc = My.Application.OutputDataSet.Tables(0).Rows(Iteration - 1).Item(My.Application.ColImage)
        End If

        Dim StimType As String

        ' Probe trials always show the bare word. Other trials take the stimulus type from the
        ' current level's row.
        If ProbeTF = False Then
            StimType = StimuliLevelsDataSet.Tables(0).Rows(CurrentLevel - 1).Item("Type")
        Else : StimType = "Word"
        End If

        If StimType = "Sentence" Then
            CurrentSentence = SentenceDataSet.Tables(0).Rows(CurrentSentenceRow).Item(0)
            ' The word is put in quotes in place of [WORD]. When the word opens the sentence, its
            ' first letter is capitalised. For "[WORD] is red" with "apple", the text "\"apple\"
            ' is red" becomes "\"Apple\" is red": the quote and the first letter are removed, then
            ' put back with the letter upper-cased.
            Stimulus = CurrentSentence.Replace("[WORD]", ControlChars.Quote & Word & ControlChars.Quote)

            If Stimulus.First = ControlChars.Quote Then
                Dim SecondChar As String = Stimulus.ElementAt(1)
                Stimulus = Stimulus.Remove(0, 2)
                Stimulus = ControlChars.Quote & SecondChar.ToUpper() & Stimulus
            End If

        ElseIf StimType = "Phrase" Then
            CurrentSentence = SentenceDataSet.Tables(0).Rows(CurrentSentenceRow).Item(0)
            ' Phrases use the same substitution, but no capital letter is applied.
            Stimulus = CurrentSentence.Replace("[WORD]", ControlChars.Quote & Word & ControlChars.Quote)
        Else : CurrentSentence = ""
            Stimulus = Word
        End If

        ChooseProsodicFeature(Stimulus)
        ChangeText(Stimulus)             'Sub to change word
        ChangeImage(ImageLoc)
        TurnOnOff_TrialFeedback_Image()
        ' Response time is measured from the moment the stimulus is shown.
        StopWtch.Start()                'Starts timer when word is dispalyed
        ' Stopping Timer1 keeps later ticks from replacing the word before the next Advance.
        Timer1.Stop()
    End Sub

    Sub ChangeText(ByVal Stimulus As String)
        If SyllableCue = False Then
            TextBlock_Word.Text = Stimulus
        ElseIf SyllableCue = True And Complexity = "syllable" Then
            Rhyme = My.Application.OutputDataSet.Tables(0).Rows(Iteration - 1).Item(My.Application.ColRhyme)
            TextBlock_Word.Text = Stimulus & vbCrLf & Rhyme
        Else : TextBlock_Word.Text = Stimulus
        End If
        TextBlock_Word.Foreground = Brushes.Black       'Needed in case reset had changed color to blue
        ' PreviousWord holds the text exactly as shown, including any rhyme line, for the info
        ' panel of the next trial.
        PreviousWord = TextBlock_Word.Text
        TextBlock_Word.UpdateLayout()
        ' UITimer_Tick reads this to decide which simulated key to press.
        TypeofMSG = "Word"          'Shows the type of message currently displayed

    End Sub

    Sub ChangeImage(ByVal Source As String)
        ' The emptiness check reads the ImageLoc field, which ChangeWord passes in as Source. The
        ' full path is ImagesFolder followed by the file name, and a load failure leaves no image
        ' instead of stopping the trial.
        If ImageLoc <> "" Then
            Try

                Image1.Source = New BitmapImage(New Uri(My.Application.ImagesFolder & Source, UriKind.Absolute))
            Catch Ex As Exception
                Image1.Source = Nothing
            End Try
            Image1.UpdateLayout()
        End If
    End Sub

    'Timer1 for Changing words and BreakTimer for displaying the break timer

    Sub SetTimerFunctions()     'set up the two timers
        ' WaitTime is the length of one Timer1 tick. ChangeWord runs on the second tick, so with
        ' WaitTime 500 the word appears about 1000 ms after ChangeLabel. BreakTimer ticks twice a
        ' second, and UItimer runs only in simulated runs, every 300 ms.
        Timer1.Interval = TimeSpan.FromMilliseconds(WaitTime)
        BreakTimer.Interval = TimeSpan.FromMilliseconds(500)
        If SimulatedRunTF = True Then
            UItimer.Interval = TimeSpan.FromMilliseconds(300)
            UItimer.Start()
        End If
    End Sub

    Public Sub Timer1_Tick() Handles Timer1.Tick
        ' ElapsedTime counts ticks since ChangeLabel. The first tick goes from 0 to 1, and the
        ' second shows the word and resets the count to 0 for the next trial.
        If ElapsedTime >= 1 Then
            ChangeWord()
            ElapsedTime = 0
        Else
            ElapsedTime += 1
        End If
    End Sub

    Public Sub UITimer_Tick() Handles UItimer.Tick
        If SimulatedRunTF = True Then
            If TypeofMSG = "Word" Then
                ' Only 100, 0 and 50 are handled, and on word screens any other setting presses
                ' nothing. At 50 the answers alternate, so starting from PreviousResponse 0 the
                ' presses go "1", "0", "1".
                If PercentCorrectSim = 100 Then
                    KeyPress("1")
                ElseIf PercentCorrectSim = 0 Then
                    KeyPress("0")
                ElseIf PercentCorrectSim = 50 Then
                    If PreviousResponse = 0 Then
                        PreviousResponse = 1
                        KeyPress("1")
                    ElseIf PreviousResponse = 1 Then
                        PreviousResponse = 0
                        KeyPress("0")
                    End If
                End If
            ElseIf TypeofMSG = "Prompt" Then


                ' Each screen type gets the key that moves past it: Space for prompts, S for
                ' breaks and 1 for self-evaluation.
                KeyPress("Space")
            ElseIf TypeofMSG = "Break" Then
                KeyPress("S")

            ElseIf TypeofMSG = "Self_Eval" Then
                KeyPress("1")

            End If
        End If
    End Sub

    Public Sub BreakTimer_Tick() Handles BreakTimer.Tick
        'This is called every half second when the break timer is on
        Label_Timer.Visibility = Visibility.Visible             'Makes the break timer appear. Important to do this if continuing sup to end next 60 seconds
        ' The clock counts up from the break stopwatch in minutes and seconds.
        Label_Timer.Content = BreakStopWatch.Elapsed.ToString("mm\:ss")

        ' With BreakTime 60 the break ends once 61 seconds have passed.
        If BreakStopWatch.Elapsed.TotalSeconds >= BreakTime + 1 Then        '+1 required of display goes to -1 sec the runs the ENDBreaktimer simulatanelous to Timer1_Tick which then makes break timer disappear in mid word.
            'This is called when reach end of break
            EndBreaktimer()
            ' The timers are stopped before Input runs, so no further tick can end the break a
            ' second time.
            Input()
        End If
    End Sub

    ''' <summary>
    ''' Ends a break. This is used both when time runs out and from EndTrials.
    ''' </summary>
    Sub EndBreaktimer()

        Label_Timer.Content = ""            'Important to keep here so when press again, has fresh start at 00:00
        BreakTimer.Stop()
        ' Both the tick timer and the stopwatch must stop, or the clock would keep counting or
        ' ticking after the break.
        BreakStopWatch.Stop()
        InBreak = False
        Label_Timer.Visibility = Visibility.Hidden

    End Sub

End Class
