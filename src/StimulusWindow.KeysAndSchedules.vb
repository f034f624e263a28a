Partial Public Class StimulusWindow
    Inherits System.Windows.Window

    'One generator for every draw, so draws made close together are not alike.
    Dim RandomGen As New Random

    Private Sub StimulusWindow_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        'Digits from either row of keys reach KeyPress as "0" to "9"; every other key by its name.
        Dim KeyName As String = e.Key.ToString
        If e.Key >= Key.D0 And e.Key <= Key.D9 Then
            KeyName = CStr(e.Key - Key.D0)
        ElseIf e.Key >= Key.NumPad0 And e.Key <= Key.NumPad9 Then
            KeyName = CStr(e.Key - Key.NumPad0)
        End If
        KeyPress(KeyName)
    End Sub

    Private Sub StimulusWindow_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        Timer1.Stop()
        ELapsedTimer.Stop()
        BreakTimer.Stop()
        UItimer.Stop()
    End Sub

    ''' <summary>
    ''' Acts on a key by what the window shows (TypeofMSG). A key that doesn't apply there does
    ''' nothing, and Advance clears TypeofMSG until the next word shows, so a stray key between
    ''' trials can't skip one.
    ''' </summary>
    Public Sub KeyPress(Key As String)
        If EndTrialsTF Then
            System.Windows.Forms.Cursor.Show()
            Me.Close()
        ElseIf Key = "E" Then
            ExaminerMode = Not ExaminerMode
            ExaminerModeOnOff()
        ElseIf Key = "Back" Then
            Reverse()
        ElseIf Iteration = -1 Then
            If Key = "Space" Then
                Iteration = 0
                Input()
            End If
        ElseIf TypeofMSG = "Prompt" Then
            If Key = "Space" Then Input()
        ElseIf TypeofMSG = "Break" Then
            ' S ends a running break early; a break with no break time ends with Space or S.
            If (Key = "S" And InBreak) Or (BreakTime = 0 And (Key = "Space" Or Key = "S")) Then
                EndBreaktimer()
                Input()
            End If
        ElseIf TypeofMSG = "Word" Then
            If Key = "1" Or Key = "0" Or Key = "5" Then
                ' 5 marks a trial that can't be scored; the accuracy routines skip "X".
                If Key = "5" Then
                    Response = "X"
                Else
                    Response = Key
                End If
                FirstTrial = False
                Input()
            End If
        ElseIf TypeofMSG = "Self_Eval" Then
            If Key = "1" Or Key = "0" Then
                Self_Eval_Response = Key
                Dim Answer As String
                If Response = "1" Then
                    If Key = "1" Then Answer = Self_Eval_Agree1 Else Answer = Self_Eval_Disagree1
                Else
                    If Key = "0" Then Answer = Self_Eval_Agree2 Else Answer = Self_Eval_Disagree2
                End If
                TextBlock_Word.Text = Answer + vbCrLf + "(Press the Space key to continue)"
                TypeofMSG = "Prompt"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Between two trials gives, each once per trial and in this order: KR feedback, KP feedback,
    ''' the level decision, the block's biofeedback prompt, a pause and a break. Each step sets its
    ''' flag before its message, and the key that closes the message comes back here.
    ''' </summary>
    Public Sub ContinueInput()
        If Iteration >= TotalTrials_Session Then Exit Sub

        If Not CompletedFirstFeedback Then
            CompletedFirstFeedback = True
            If KR_Expected = "Y" Then
                KRFeedbackMSG = FeedbackForResponse(KRFeedback_1, KRFeedback_0, KRFeedback_5)
                KRFeedbackList_Random.Remove(Iteration)
                MoveUpDownContinuePause("KRFeedbackPause")
                Exit Sub
            End If
        End If
        If Not CompletedSecondFeedback Then
            CompletedSecondFeedback = True
            If KP_Expected = "Y" Then
                KPFeedbackMSG = FeedbackForResponse(KPFeedback_1, KPFeedback_0, KPFeedback_5)
                KPFeedbackList_Random.Remove(Iteration)
                MoveUpDownContinuePause("KPFeedbackPause")
                Exit Sub
            End If
        End If
        If Not CompletedThirdFeedback Then
            CompletedThirdFeedback = True
            If My.Application.IsMultiple(Iteration, RecalculatePoint) Then
                Dim Result As String = ""
                DetermineAccuracy(Result)
                MoveUpDownContinuePause(Result)
                Exit Sub
            End If
        End If
        If Not CompletedFourthFeedback Then
            CompletedFourthFeedback = True
            If BiofeedbackPromptType = "Block" And My.Application.IsMultiple(Iteration, BlockSize) Then
                RandomizeBiofeedbackPrompts(0)
                MoveUpDownContinuePause("BiofeedbackPrompt")
                Exit Sub
            End If
        End If
        If Not CompletedFifthFeedback Then
            CompletedFifthFeedback = True
            If My.Application.IsMultiple(Iteration, PauseafterBlockPoint) Then
                MoveUpDownContinuePause("Pause")
                Exit Sub
            End If
        End If
        If Not CompletedSixthFeedback Then
            CompletedSixthFeedback = True
            If Iteration = BreakPoint1 Or Iteration = BreakPoint2 Or Iteration = BreakPoint3 Or Iteration = BreakPoint4 Then
                ' EndBreaktimer only stops the stopwatch, so each break starts it from zero.
                BreakStopWatch.Reset()
                MoveUpDownContinuePause("Break")
                Exit Sub
            End If
        End If
        Advance()
    End Sub

    Function FeedbackForResponse(Feedback1 As String, Feedback0 As String, Feedback5 As String) As String
        If Response = "1" Then
            Return Feedback1
        ElseIf Response = "0" Then
            Return Feedback0
        Else
            Return Feedback5
        End If
    End Function

    ''' <summary>
    ''' "Up", "Down" or "Continue" from the accuracy of the last RecalculatePoint trials: 80 and
    ''' over moves up, 50 and under down, as DetermineOrderForNextSession does with the order.
    ''' </summary>
    Public Sub DetermineAccuracy(ByRef Result As String)
        Dim ACC As Decimal
        Dim Number As Decimal = RecalculatePoint
        My.Application.CalculateAccuracyofTrials(My.Application.OutputDataSet, ACC, Number, Iteration - 1, False)
        If ACC >= 80 Then
            Result = "Up"
        ElseIf ACC <= 50 Then
            Result = "Down"
        Else
            Result = "Continue"
        End If
    End Sub

    Public Sub ResetFeedbackSettings()
        CompletedResponseFeedback = False
        CompletedFirstFeedback = False
        CompletedSecondFeedback = False
        CompletedThirdFeedback = False
        CompletedFourthFeedback = False
        CompletedFifthFeedback = False
        CompletedSixthFeedback = False
        SelfEvalMSGPrompt = False
        Self_EvalMSG_YN = "N"
        Self_Eval_Response = ""
        TypeofMSG = ""
    End Sub

    ''' <summary>
    ''' Orders a chosen word set by the order of elicitation, then keeps TotalWords_Session words
    ''' when that is set. Words of one target are those with one value in SortBy (the session
    ''' type's SortColumn), else in Target. Key names the set and doesn't change its order.
    ''' </summary>
    Public Sub FilterDataSet(Order As String, Key As String, DSet As DataSet, SortBackness As Boolean)
        Dim Table As DataTable = DSet.Tables(0)
        Dim GroupColumn As String = SortBy
        If GroupColumn = Nothing Then GroupColumn = My.Application.ColTarget

        If Order = "Fully Random" Then
            ShuffleDataTable(Table)
        ElseIf Order = "Fully Blocked" Then
            ' Shuffled first, so the words within a target come in random order.
            ShuffleDataTable(Table)
            ReplaceRows(Table, Table.Rows.Cast(Of DataRow).OrderBy(Function(r) If(SortBackness, CStr(r(My.Application.ColBackness)), "")).ThenBy(Function(r) CStr(r(GroupColumn))).Select(Function(r) r.ItemArray).ToList())
        ElseIf Order = "Random Blocked" Then
            If RandomBlockedType > 0 Then
                BlockRandomly(Table, GroupColumn, RandomBlockedType)
            Else
                BlockRandomly(Table, GroupColumn, BlockSize)
            End If
        End If

        If TotalWords_Session > 0 Then
            Do While Table.Rows.Count > TotalWords_Session
                Table.Rows.RemoveAt(Table.Rows.Count - 1)
            Loop
            Table.AcceptChanges()
        End If
    End Sub

    Public Sub ShuffleDataTable(Table As DataTable)
        ReplaceRows(Table, Table.Rows.Cast(Of DataRow).OrderBy(Function(r) RandomGen.Next()).Select(Function(r) r.ItemArray).ToList())
    End Sub

    ''' <summary>
    ''' Probe words in blocks of BlockSize words of one target, the blocks in random order.
    ''' </summary>
    Public Sub RandomizeProbe()
        BlockRandomly(StimulusDataSet.Tables(0), My.Application.ColTarget, BlockSize)
    End Sub

    ''' <summary>
    ''' Cuts the words of each value of Column into runs of RunLength (the whole group when it is
    ''' 0) and puts the runs in random order.
    ''' </summary>
    Sub BlockRandomly(Table As DataTable, Column As String, RunLength As Integer)
        Dim Runs As New List(Of List(Of Object()))
        For Each Group In Table.Rows.Cast(Of DataRow).GroupBy(Function(r) CStr(r(Column)))
            Dim Words As List(Of Object()) = Group.Select(Function(r) r.ItemArray).ToList()
            Dim Size As Integer = RunLength
            If Size <= 0 Then Size = Words.Count
            For i As Integer = 0 To Words.Count - 1 Step Size
                Runs.Add(Words.GetRange(i, Math.Min(Size, Words.Count - i)))
            Next
        Next
        ReplaceRows(Table, Runs.OrderBy(Function(r) RandomGen.Next()).SelectMany(Function(r) r).ToList())
    End Sub

    Sub ReplaceRows(Table As DataTable, Rows As List(Of Object()))
        Table.Rows.Clear()
        For Each Items As Object() In Rows
            Table.Rows.Add(Items)
        Next
        Table.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Fills SentenceDataSet with the sentences of a Sentence or Phrase level in random order
    ''' (sentence_multiple levels from the multiple sentences file); a word level leaves it empty.
    ''' </summary>
    Public Sub LoadSentenceList()
        SentenceDataSet.Tables(0).Rows.Clear()
        CurrentSentenceRow = 0
        Dim Level As DataRow = StimuliLevelsDataSet.Tables(0).Rows(CurrentLevel - 1)
        If Level("Type") = "Sentence" Or Level("Type") = "Phrase" Then
            Dim Sentences As DataSet = My.Application.SentencesDataSet
            If CStr(Level("Complexity_Type")).StartsWith("sentence_multiple") Then Sentences = My.Application.SentencesMultipleDataSet
            For Each Row As DataRow In Sentences.Tables(0).Rows.Cast(Of DataRow).OrderBy(Function(r) RandomGen.Next())
                SentenceDataSet.Tables(0).Rows.Add(Row(0))
            Next
        End If
        SentenceDataSet.AcceptChanges()
    End Sub

    ''' <summary>
    ''' The trials of the coming block: 1 to BlockSize before the first trial, else the block that
    ''' the current trial begins or, at its last trial, the next one. None past TotalTrials_Session.
    ''' </summary>
    Function ComingBlockTrials() As List(Of Integer)
        Dim Size As Integer = BlockSize
        If Size <= 0 Then Size = TotalTrials_Session
        Dim First As Integer = (Math.Max(Iteration, 0) \ Size) * Size + 1
        Return Enumerable.Range(First, Size).Where(Function(t) t <= TotalTrials_Session).ToList()
    End Function

    'Percent percent of Trials, drawn at random, in trial order.
    Function DrawTrials(Trials As List(Of Integer), Percent As Decimal) As List(Of Integer)
        Dim Count As Integer = CInt(Math.Round(Trials.Count * Percent / 100))
        Return Trials.OrderBy(Function(t) RandomGen.Next()).Take(Count).OrderBy(Function(t) t).ToList()
    End Function

    ''' <summary>
    ''' The coming block's KR trials, drawn at the level's feedback frequency (the percent its
    ''' frequency descriptive gives). None when the session type has no KRFeedback.
    ''' </summary>
    Public Sub RandomizeKRFeedbacks()
        KRFeedbackList_Random.Clear()
        If KRFeedback <> Nothing Then
            KRFeedbackFreq = Val(FrequencyDescriptive)
            KRFeedbackList_Random.AddRange(DrawTrials(ComingBlockTrials(), KRFeedbackFreq))
        End If
    End Sub

    ''' <summary>
    ''' KPFeedbackPoint 99 puts KP on a random schedule at the level's feedback frequency; any
    ''' other value leaves ChangeWord's every KPFeedbackPoint-th trial.
    ''' </summary>
    Public Sub RandomizeKPFeedbacks()
        KPFeedbackList_Random.Clear()
        FreqKPFeedback = (KPFeedbackPoint = 99)
        If FreqKPFeedback Then
            KPFeedbackList_Random.AddRange(DrawTrials(ComingBlockTrials(), Val(FrequencyDescriptive)))
        End If
    End Sub

    ''' <summary>
    ''' PureToneTrial 99 gives one tone at a random trial of the coming block past its first; N gives
    ''' a tone every Nth trial of the session; 0 none.
    ''' </summary>
    Public Sub RandomizePuretone()
        PureToneList_Random.Clear()
        If PureToneTrial = 99 Then
            Dim Trials As List(Of Integer) = ComingBlockTrials().FindAll(Function(t) t > Math.Max(Iteration, 1))
            If Trials.Count > 0 Then PureToneList_Random.Add(Trials(RandomGen.Next(Trials.Count)))
        ElseIf PureToneTrial > 0 Then
            For Trial As Integer = PureToneTrial To TotalTrials_Session Step PureToneTrial
                PureToneList_Random.Add(Trial)
            Next
        End If
    End Sub

    Public Sub PlayPuretone()
        If PureToneList_Random.Remove(Iteration) Then
            TonePresented = "Tone"
            Console.Beep(1000, 300)
        Else
            TonePresented = ""
        End If
    End Sub

    ''' <summary>
    ''' BioFeedBackPromptList holds the coming block's trials whose biofeedback image is ON, at the
    ''' percentage BiofeedbackPrompt gives (the level's FeedbackFrequency where none): random
    ''' trials for "Trial", evenly spaced for "Trial_Non-Random", consecutive ones when grouped,
    ''' and the whole block on or off for "Block".
    ''' </summary>
    Public Sub RandomizeBiofeedbackPrompts(Start As Integer)
        BioFeedbackPromptList.Clear()
        If BiofeedbackPrompt > 0 Then
            BiofeedbackPromptFreqPercentage = BiofeedbackPrompt
        Else
            BiofeedbackPromptFreqPercentage = FeedbackFrequency
        End If
        Dim Trials As List(Of Integer) = ComingBlockTrials()
        Dim Count As Integer = CInt(Math.Round(Trials.Count * BiofeedbackPromptFreqPercentage / 100))

        If BiofeedbackPromptType = "Block" Then
            If RandomGen.Next(100) < BiofeedbackPromptFreqPercentage Then BioFeedbackPromptList.AddRange(Trials)
            ' The block's prompt tells which way the image will be.
            If BioFeedbackPromptList.Count > 0 Then
                BiofeedbackPromptMSG = BiofeedbackPromptsMSG_ON
            Else
                BiofeedbackPromptMSG = BiofeedbackPromptsMSG_OFF
            End If
        ElseIf BiofeedbackPromptType = "Trial" Or BiofeedbackPromptType = "Trial_Non-Random" Then
            If CBool(GroupBiofeedbackPrompts) Then
                Dim First As Integer = 0
                If BiofeedbackPromptType = "Trial" Then First = RandomGen.Next(Trials.Count - Count + 1)
                BioFeedbackPromptList.AddRange(Trials.GetRange(First, Count))
            ElseIf BiofeedbackPromptType = "Trial" Then
                BioFeedbackPromptList.AddRange(DrawTrials(Trials, BiofeedbackPromptFreqPercentage))
            Else
                For i As Integer = 0 To Count - 1
                    BioFeedbackPromptList.Add(Trials(i * Trials.Count \ Count))
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows this trial's biofeedback image, ON when the trial is in BioFeedBackPromptList, and
    ''' sets BiofeedbackPromptMSG to match.
    ''' </summary>
    Public Sub TurnOnOff_TrialFeedback_Image()
        If BiofeedbackPromptIMG_ON = Nothing Then Exit Sub
        Dim ImageFile As String
        If BioFeedbackPromptList.Remove(Iteration) Then
            ImageFile = BiofeedbackPromptIMG_ON
            BiofeedbackPromptMSG = BiofeedbackPromptsMSG_ON
        Else
            ImageFile = BiofeedbackPromptIMG_OFF
            BiofeedbackPromptMSG = BiofeedbackPromptsMSG_OFF
        End If
        Try
            Image2.Source = New BitmapImage(New Uri(My.Application.ImagesFolder & ImageFile, UriKind.Absolute))
        Catch Ex As Exception
            Image2.Source = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' SelfEvalPromptList by the level's self-evaluation type: the KR trials for "RANDOM_KR", the
    ''' KP trials for "RANDOM_KP", else random trials of the session at the level's frequency.
    ''' </summary>
    Public Sub RandomizeSelfEvalPrompt()
        If Self_EvalType = "RANDOM_KR" Then
            LinkSelfEvaltoKRFeedback()
        ElseIf Self_EvalType = "RANDOM_KP" Then
            RandomizeSelf_Eval_KPFeedback()
        ElseIf Self_Eval Then
            SelfEvalPromptList = DrawTrials(Enumerable.Range(1, TotalTrials_Session).ToList(), Val(FrequencyDescriptive))
        End If
    End Sub

    Public Sub LinkSelfEvaltoKRFeedback()
        If Self_Eval And Self_EvalType = "RANDOM_KR" Then SelfEvalPromptList = New List(Of Integer)(KRFeedbackList_Random)
    End Sub

    Public Sub RandomizeSelf_Eval_KPFeedback()
        If Self_Eval Then SelfEvalPromptList = New List(Of Integer)(KPFeedbackList_Random)
    End Sub

    Public Sub CreateCuePromptList()
        ExtractListfromString(CuePrompt, CuePromptList)
    End Sub

    ''' <summary>
    ''' Picks this trial's cue at random and shows it; a cue listed in ModelPrompt_Conditions
    ''' calls for a model.
    ''' </summary>
    Public Sub ChooseProsodicFeature(Stimulus As String)
        If CuePromptList.Count = 0 Then Exit Sub
        Feature = CuePromptList(RandomGen.Next(CuePromptList.Count))
        LBLCuePrompt.Content = Feature
        If ModelPromptConditions_List.Contains(Feature) Then ModelExpected = "Y"
    End Sub

End Class
