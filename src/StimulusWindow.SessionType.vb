' Loads the settings for the current session type into the window's fields, splits
' semicolon-separated setting text into lists, and shows the prompt that goes with each change of
' level, pause, break or feedback step. RetrieveSessionTypeInfo reads every column for the row
' keyed by SessionType and then derives values from what it read, so it has to run before anything
' uses those fields. MoveUpDownContinuePause moves CurrentLevel through the rows of
' StimuliLevelsDataSet's first table, draws its prompt text from that row, and reloads the stimuli
' when the row or the level limit requires it. When no message results, it goes straight on
' through ContinueInput.
Imports System.Xaml
Imports System.Windows.Media

Partial Public Class StimulusWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Each call looks up the row whose "Short Name" column equals SessionType and passes the named
    ''' column together with the field meant to receive its value. Some steps below act on fields
    ''' read earlier, so the order of these calls matters.
    ''' </summary>
    Public Sub RetrieveSessionTypeInfo()
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "Selection_Restrictions", SelectionRestrictions)
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "Probe Type", ProbeType)
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "Session_Order", Session_Order)
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "TotalTrials", TotalTrials_Session)
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "Trials_WarningMSG", Trials_WarningMSG)
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "TotalWords", TotalWords_Session)
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "BlockSize", BlockSize)
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "NumberOfBlocks", NumberOfConsecutiveBlocks)
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "Recalculate", RecalculatePoint)
        ' A zero here, including a column left empty, falls back to a recalculate point of 10.
        If RecalculatePoint = 0 Then RecalculatePoint = 10
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "PauseafterBlockPoint", PauseafterBlockPoint)
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "PauseafterBlockPrompt", PauseafterBlockPrompt)

        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "KPFeedbackPoint", KPFeedbackPoint)
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "KPFeedback1", KPFeedback_1)
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "KPFeedback0", KPFeedback_0)
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "KPFeedback5", KPFeedback_5)
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "KRKPFeedbackOFFPrompt", KRKPFeedbackOFFPrompt)

        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "BreakPoint1", BreakPoint1)
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "BreakPoint2", BreakPoint2)
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "BreakPoint3", BreakPoint3)
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "BreakPoint4", BreakPoint4)
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "BreakTime", BreakTime)
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "KRFeedback", KRFeedback)
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "KRFeedback1", KRFeedback_1)
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "KRFeedback0", KRFeedback_0)
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "KRFeedback5", KRFeedback_5)
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "SortColumn", SortBy)

        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "Fully_Blocked", FullyBlockedType)
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "Random_Blocked", RandomBlockedType)

        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "BiofeedbackPromptType", BiofeedbackPromptType)
        ' -1 marks BiofeedbackPrompt as not yet chosen, so a value set before this call is kept
        ' and the file is only consulted otherwise.
        If BiofeedbackPrompt = -1 Then My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "BiofeedbackPrompt", BiofeedbackPrompt)
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "GroupBiofeedbackPrompts", GroupBiofeedbackPrompts)
        ' A value that was read is run through CBool, so the text must be something CBool accepts,
        ' such as TRUE, FALSE or a number. A missing or empty value becomes False.
        If GroupBiofeedbackPrompts <> Nothing Then
            GroupBiofeedbackPrompts = CBool(GroupBiofeedbackPrompts)
        Else
            GroupBiofeedbackPrompts = "FALSE"
            GroupBiofeedbackPrompts = CBool(GroupBiofeedbackPrompts)
        End If
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "BiofeedbackPromptIMG_ON", BiofeedbackPromptIMG_ON)
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "BiofeedbackPromptIMG_OFF", BiofeedbackPromptIMG_OFF)
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "BiofeedbackPromptMSG_ON", BiofeedbackPromptsMSG_ON)
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "BiofeedbackPromptMSG_OFF", BiofeedbackPromptsMSG_OFF)
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "CuePrompt", CuePrompt)
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "PureToneTrial", PureToneTrial)
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "ModelPrompt_Conditions", ModelPrompt_Conditions)
        ' Extract Custom Prompt Conditions
        ExtractModelPromptConditions()
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "ModelPrompt", ModelPrompt)
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "CustomResultsFile", CustomResults)
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "CustomResultsFileName", CustomResultsFileName)
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "CustomResultsFileforCertainTrials", CustomResultsFileforCertainTrials)
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "ReadCustomResultsFromWordlist", ReadCustomResultsFromWordlist)
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "Timer", ShowTimer)
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "Time_Limit", TimeLimit)
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "SyllableCue", SyllableCue)
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "Self_EvalMSG", Self_EvalMSG)
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "Self_Eval_Agree1", Self_Eval_Agree1)
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "Self_Eval_Agree2", Self_Eval_Agree2)
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "Self_Eval_Disagree1", Self_Eval_Disagree1)
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "Self_Eval_Disagree2", Self_Eval_Disagree2)

        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "ExitMSG", ExitMSG)
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "Prompt_EnterInfo", Prompt_EnterInfo)
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "PersistentStimuli", PersistentStimuli)
        ' The product of blocks and words, for example 3 consecutive blocks × 20 words gives
        ' TotalBlocks = 60.
        TotalBlocks = NumberOfConsecutiveBlocks * TotalWords_Session

    End Sub

    ''' <summary>
    ''' Splits ModelPrompt_Conditions on ";" and appends each piece to ModelPromptConditions_List,
    ''' without clearing the list first and without trimming. For example, "A;B" yields "A" at the
    ''' ";" (Substring(0, 1)) and "B" at the last character (Substring(2, 2 - (2 - 1)) =
    ''' Substring(2, 1)). A trailing ";" adds no empty item, but ";;" adds an empty string.
    ''' </summary>
    Public Sub ExtractModelPromptConditions()
        ' An empty string also compares equal to Nothing in VB, so empty text leaves the list
        ' untouched.
        If ModelPrompt_Conditions = Nothing Then Exit Sub
        Dim NameStartIndex As Integer = 0
        Dim NameEndIndex As Integer = 0
        Dim conditionname As String
        For Each c As Char In ModelPrompt_Conditions

            If c = ";" Then
                conditionname = ModelPrompt_Conditions.Substring(NameStartIndex, NameEndIndex - NameStartIndex)
                ModelPromptConditions_List.Add(conditionname)
                NameStartIndex = NameEndIndex + 1
                '  added to catch last item in list
            ElseIf NameEndIndex + 1 = Len(ModelPrompt_Conditions) Then
                conditionname = ModelPrompt_Conditions.Substring(NameStartIndex, NameEndIndex - (NameStartIndex - 1))
                ModelPromptConditions_List.Add(conditionname)

            End If
            NameEndIndex += 1
        Next
    End Sub

    ''' <summary>
    ''' Uses the same splitting as ExtractModelPromptConditions but clears OutputList first and
    ''' trims every piece, so "a ; b" gives "a" and "b". Empty TextString leaves the list empty; a
    ''' Nothing string cannot be enumerated by For Each.
    ''' </summary>
    Public Sub ExtractListfromString(TextString As String, ByRef OutputList As List(Of String))
        Dim NameStartIndex As Integer = 0
        Dim NameEndIndex As Integer = 0
        Dim conditionname As String
        OutputList.Clear()
        For Each c As Char In TextString

            If c = ";" Then
                conditionname = TextString.Substring(NameStartIndex, NameEndIndex - NameStartIndex)
                OutputList.Add(conditionname.Trim)
                NameStartIndex = NameEndIndex + 1
                '  added to catch last item in list
            ElseIf NameEndIndex + 1 = Len(TextString) Then
                ' The length NameEndIndex - (NameStartIndex - 1) is one past the ";" case, so the
                ' last character is included.
                conditionname = TextString.Substring(NameStartIndex, NameEndIndex - (NameStartIndex - 1))
                OutputList.Add(conditionname.Trim)

            End If
            NameEndIndex += 1
        Next
    End Sub

    ''' <summary>
    ''' Runs each prompt randomizer in turn. The cue prompt list is built only when a CuePrompt
    ''' value was loaded.
    ''' </summary>
    Public Sub Prompts()

        RandomizeBiofeedbackPrompts(0)
        RandomizePuretone()
        RandomizeKPFeedbacks()
        RandomizeKRFeedbacks()
        RandomizeSelfEvalPrompt()
        MotivatorPromptList()

        If CuePrompt <> Nothing Then CreateCuePromptList()

    End Sub

    ''' <summary>
    ''' MoveUpDownContinue selects the case: "Up", "Down", "Continue", "KRFeedbackPause",
    ''' "KPFeedbackPause", "Pause", "Break" or "BiofeedbackPrompt". Any other value leaves PromptMSG
    ''' as Nothing and TypeofMSG unchanged, which ends in ContinueInput below.
    ''' </summary>
    Public Sub MoveUpDownContinuePause(MoveUpDownContinue As String)
        'so in the datasets the updown complexity level Up and down is changed then the full database is recopied to the stimulusdatatable
        Dim RepopulateStimulusDatabase As Boolean

        Dim PromptMSG As String = Nothing
        Dim RepopulateUP As String
        Dim RepopulateDOWN As String
        ' Starts with a line break so the space-key hint appears on its own line under the
        ' message.
        Dim Close_Prompts As String = vbCrLf + "(Press the Space key to continue)"
        ' CurrentLevel is 1-based against this row count, which is why every row lookup below uses
        ' CurrentLevel - 1.
        Dim highestlevel As Integer = StimuliLevelsDataSet.Tables(0).Rows.Count
        If MoveUpDownContinue = "Up" Then
            If CurrentLevel < highestlevel Then
                CurrentLevel += 1
                ' The flag is compared with exactly "TRUE", so any other text, including "True",
                ' means no repopulation.
                RepopulateUP = CStr(StimuliLevelsDataSet.Tables(0).Rows(CurrentLevel - 1).Item("Repopulate Up"))
                If RepopulateUP = "TRUE" Then
                    RepopulateStimulusDatabase = True
                Else
                    RepopulateStimulusDatabase = False
                End If
                PromptMSG = CStr(StimuliLevelsDataSet.Tables(0).Rows(CurrentLevel - 1).Item(MoveUpDownContinue)) + Close_Prompts
            ElseIf CurrentLevel = highestlevel Then
                PopulateDataSets()
                PromptMSG = "Continuing at the current level" + Close_Prompts
                RepopulateStimulusDatabase = True
            Else
                PromptMSG = "Continuing at the current level" + Close_Prompts
                RepopulateStimulusDatabase = False
            End If
            ' This replaces any message set above with the current level's "Up" column text, and
            ' an empty column gives an empty message.
            If CStr(StimuliLevelsDataSet.Tables(0).Rows(CurrentLevel - 1).Item(MoveUpDownContinue)) <> Nothing Then
                PromptMSG = CStr(StimuliLevelsDataSet.Tables(0).Rows(CurrentLevel - 1).Item(MoveUpDownContinue)) + Close_Prompts
            Else
                PromptMSG = ""
            End If
            TypeofMSG = "Prompt"

        ElseIf MoveUpDownContinue = "Down" Then
            ' Level 1 is the floor: the level stays at 1 without repopulating, and level 1's
            ' "Down" text is still shown.
            If CurrentLevel > 1 Then
                CurrentLevel -= 1
                RepopulateDOWN = CStr(StimuliLevelsDataSet.Tables(0).Rows(CurrentLevel - 1).Item("Repopulate Down"))
                If RepopulateDOWN = "TRUE" Then
                    RepopulateStimulusDatabase = True
                Else
                    RepopulateStimulusDatabase = False
                End If
            Else
                RepopulateStimulusDatabase = False
            End If

            If CStr(StimuliLevelsDataSet.Tables(0).Rows(CurrentLevel - 1).Item(MoveUpDownContinue)) <> Nothing Then
                PromptMSG = CStr(StimuliLevelsDataSet.Tables(0).Rows(CurrentLevel - 1).Item(MoveUpDownContinue)) + Close_Prompts
            Else
                PromptMSG = ""
            End If
            ' "XX" in the level text is replaced with the current Iteration, so "Round XX" with
            ' Iteration 4 becomes "Round 4".
            PromptMSG = PromptMSG.Replace("XX", CStr(Iteration))
            TypeofMSG = "Prompt"

        ElseIf MoveUpDownContinue = "Continue" Then
            RepopulateStimulusDatabase = False
            If CStr(StimuliLevelsDataSet.Tables(0).Rows(CurrentLevel - 1).Item(MoveUpDownContinue)) <> Nothing Then
                PromptMSG = CStr(StimuliLevelsDataSet.Tables(0).Rows(CurrentLevel - 1).Item(MoveUpDownContinue)) + Close_Prompts
            Else
                PromptMSG = ""
            End If
            TypeofMSG = "Prompt"

        ElseIf MoveUpDownContinue = "KRFeedbackPause" Then
            RepopulateStimulusDatabase = False
            PromptMSG = (KRFeedbackMSG + Close_Prompts)
            TypeofMSG = "Prompt"

        ElseIf MoveUpDownContinue = "KPFeedbackPause" Then
            RepopulateStimulusDatabase = False
            PromptMSG = (KPFeedbackMSG + Close_Prompts)
            TypeofMSG = "Prompt"

        ElseIf MoveUpDownContinue = "Pause" Then
            RepopulateStimulusDatabase = False
            ' Random.Next(0, Count) returns an index from 0 to Count - 1, so each motivator prompt
            ' can be picked. Without any motivator prompts the configured pause prompt is used
            ' instead.
            If MotivatorFeedbackPromptList.Count > 0 Then
                Dim randomNumber As New Random
                Dim randomIteration As Integer = randomNumber.Next(0, MotivatorFeedbackPromptList.Count)
                PromptMSG = MotivatorFeedbackPromptList(randomIteration).Replace("XX", CStr(Iteration)) + Close_Prompts
            Else
                PromptMSG = (PauseafterBlockPrompt.Replace("XX", CStr(Iteration)) + Close_Prompts)
            End If

            TypeofMSG = "Prompt"

        ElseIf MoveUpDownContinue = "Break" Then
            RepopulateStimulusDatabase = False
            PromptMSG = ("Good work! Take a Short break now" + Close_Prompts)
            If BreakTime <> Nothing Then
                ' BreakTime is treated as seconds, and CInt rounds halves to even: 90 s gives 1.5,
                ' shown as 2 minutes, while 150 s gives 2.5, also shown as 2.
                Dim breaktimeinminutes As Integer = CInt(BreakTime / 60)
                ' This timed message has no space-key hint, and InBreak plus the started stopwatch
                ' and timer mark the break as running.
                PromptMSG = ("Good work! Take a " + CStr(breaktimeinminutes) + " minute break now.")
                InBreak = True
                BreakStopWatch.Start()
                BreakTimer.Start()
            End If
            TypeofMSG = "Break"

        ElseIf MoveUpDownContinue = "BiofeedbackPrompt" Then


            RepopulateStimulusDatabase = False
            PromptMSG = (BiofeedbackPromptMSG + Close_Prompts)
            TypeofMSG = "Prompt"
        End If
        FirstTrial = True
        ' Every case shows its message here in blue, including an empty one.
        TextBlock_Word.Text = PromptMSG
        TextBlock_Word.Foreground = Brushes.Blue
        ' Forces a layout pass so the new text is laid out before the slower reloading steps that
        ' follow.
        TextBlock_Word.UpdateLayout()

        ' Level handling and stimulus reloading are skipped during probe trials. Otherwise
        ' repopulation, when flagged, runs before LoadSentenceList so the sentence list comes from
        ' the updated stimuli.
        If ProbeTF = False Then
            GetLevel()

            If RepopulateStimulusDatabase = True Then
                PopulateStimulusDataSetbasedonComplexityLevel()
            End If

            LoadSentenceList()
        End If


        ' An empty string also equals Nothing here, so a level row with no text for the move, or
        ' an unknown case, continues at once without waiting for the space key.
        If PromptMSG = Nothing Then ContinueInput()

    End Sub

End Class
