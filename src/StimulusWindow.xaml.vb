Imports System.Data
Imports System.Data.OleDb
Imports System.Threading
Imports System.Windows
Imports System.Windows.Threading
Imports System.Windows.Media


Partial Public Class StimulusWindow
    Inherits System.Windows.Window

    'New Dispatch Timer UI component for audio playback
    Friend WithEvents Timer1 As New DispatcherTimer
    'New Dispatch Timer UI component for updating the stimulus window to show the time 
    Friend WithEvents ELapsedTimer As New DispatcherTimer
    'Stopwatch object used to keep track of the time elapsed during the task
    Friend WithEvents SessionStopWatch As New Stopwatch
    'Stopwatch object used to calculate the response time
    Dim StopWtch As New Stopwatch
    'Break timer
    Friend WithEvents BreakTimer As New DispatcherTimer
    'Break Stopwatch
    Friend WithEvents BreakStopWatch As New Stopwatch
    'UItimer
    Friend WithEvents UItimer As New DispatcherTimer
    Dim TypeofMSG As String = ""
    Dim Stimulus As String
    'Global date and time variables. Set using the SetDatetime() sub.
    Dim CurrentDate As String
    Dim CurrentTime As String
    Dim CurrentDateTimeFile As String
    'Global response variable. Modified throughout the trials. Serves as the 
    'basis for marking the trial as correct or incorrect.
    Dim Response As String
    Dim PreviousResponse As Integer = 0
    'Global variable that stores the Number of Rows that a data table have. 
    'Global variable that holds the Elapsed Time of the Session. 
    Dim ElapsedTime As Integer = 0
    'Global variable that holds what Block the program is in. 
    Dim CurrentSentenceRow As Integer
    Dim CurrentLevel As Integer = 1
    'The overall accuracy for the trials
    Dim Accuracy As Decimal
    Dim Accuracy_RecalculatePoint As Decimal
    'Global variable that holds a reference point.
    Dim Iteration As Integer = -1
    'Global variable that holds the previous word displayed on the Stimulus Window.
    Dim PreviousWord As String
    Dim ProbeTF As Boolean = False
    Dim ResponseTime As Integer = 0
    Dim Word As String
    Dim Complexity As String
    Dim Backness As String
    Dim Category As String
    Dim Subcategory As String
    Dim BiofeedbackPromptFreqPercentage As Decimal
    Dim Self_Eval_Response As String
    Dim TonePresented As String
    Dim StartofBlock As Integer = 0
    Dim InBreak As Boolean = False
    Dim SubjectHeight As String = ""
    Dim Subject As String = ""
    Dim SimulatedRunTF As Boolean
    Dim PercentCorrectSim As Integer
    Dim ProbeType As String
    Dim Target_Selection As String
    Dim TotalTrials_Session As Integer
    Dim TotalWords_Session As Integer
    Dim Trials_WarningMSG As Integer
    'The total number of trials in each block
    Dim BlockSize As Integer
    'The total number of consecutive blocks in the session. Block = Level
    Dim NumberOfConsecutiveBlocks As Integer
    Dim RecalculatePoint As Integer
    Dim ReinforcementPoint As Integer

    Dim PauseafterBlockPoint As Integer
    Dim KRFeedbackFreq As Integer
    Dim PauseafterBlockPrompt As String
    Dim KPFeedbackPoint As Integer
    Dim KPFeedback_1 As String
    Dim KPFeedback_0 As String
    Dim KPFeedback_5 As String
    Dim KRFeedbackClinicianCue As String

    Dim KPFeedbackClinicianCue As String

    Dim KRKPFeedbackOFFPrompt As String

    'Break Points. Change these to fit with how many blocks each protocol has.
    Dim BreakPoint1 As Integer
    Dim BreakPoint2 As Integer
    Dim BreakPoint3 As Integer
    Dim BreakPoint4 As Integer
    Dim BreakTime As Integer
    Dim KRFeedback As String
    Dim SortBy As String
    Dim FullyBlockedType As Integer
    Dim RandomBlockedType As Integer
    Dim BiofeedbackPromptType As String
    Dim BiofeedbackPrompt As Integer = -1 'Biofeedback for flicker

    Dim GroupBiofeedbackPrompts As String
    Dim BiofeedbackPromptIMG_ON As String
    Dim BiofeedbackPromptIMG_OFF As String
    Dim BiofeedbackPromptsMSG_ON As String
    Dim BiofeedbackPromptsMSG_OFF As String
    Dim KRFeedback_1 As String
    Dim KRFeedback_0 As String
    Dim KRFeedback_5 As String
    Dim Self_Eval_Agree1 As String
    Dim Self_Eval_Agree2 As String
    Dim Self_Eval_Disagree1 As String
    Dim Self_Eval_Disagree2 As String
    Dim ModelPrompt_Conditions As String
    Dim ModelExpected As String = "Y"
    Dim KR_Expected As String = "N"
    Dim KP_Expected As String = "N"

    Dim ModelPromptConditions_List As List(Of String) = New List(Of String)
    Dim ModelPrompt As String
    Dim PureToneTrial As Integer
    Dim CustomResults As String
    Dim CustomResultsFileName As String
    Dim CustomResultsFileforCertainTrials As String
    Dim ReadCustomResultsFromWordlist As String
    Dim ShowTimer As Boolean
    Dim TimeLimit As Integer
    Dim CuePrompt As String
    Dim SyllableCue As Boolean
    Dim ExitMSG As String

    Dim Prompt_EnterInfo As String
    Dim PersistentStimuli As Boolean
    Dim FreqKPFeedback As Boolean
    Dim FeedbackFrequency As Integer
    Dim EndLevelOverride As Integer
    Dim TotalBlocks As Integer
    Dim BiofeedbackPromptMSG As String = ""
    Dim BioFeedbackPromptList As New List(Of Integer)
    Dim KRFeedbackMSG As String
    Dim KPFeedbackMSG As String

    Dim KRFeedbackList_Random As New List(Of Integer)
    Dim KPFeedbackList_Random As New List(Of Integer)
    Dim PureToneList_Random As New List(Of Integer)
    Dim MotivatorFeedbackPromptList As New List(Of String)
    Dim SelfEvalPromptList As New List(Of Integer)


    Dim Self_Eval As Boolean
    Dim Self_EvalType As String
    Dim Self_EvalTrial As Integer
    Dim Self_EvalMSG As String
    Dim SelfEvalMSGPrompt As Boolean = False
    Dim Self_EvalMSG_YN As String
    'Global variables to hold the column information of Treatment Session Levels
    Dim CurrentSentence As String
    Dim Consonantal As String
    Dim Target As String
    Dim ProfileName As String
    Dim ImageLoc As String
    Dim Rhyme As String
    Dim ComplexityLevelDescriptive As String
    Dim FrequencyDescriptive As String
    Dim ModeDescriptive As String
    Dim RType1 As String
    Dim RType2 As String
    Dim RType3 As String
    Dim RType4 As String
    Dim RType5 As String
    Dim RType6 As String
    Dim RType7 As String
    Dim RType8 As String
    Dim RType9 As String
    Dim RType10 As String
    Dim RType11 As String
    Dim RType12 As String

    Dim SessionNumber As Integer
    Dim TreatmentORProbeNumber As Integer
    Dim OverallSessionNumber As Integer

    'Global variable that controls whether the first trial of a list has been elicited.
    Dim FirstTrial As Boolean = True
    'Global variable that is set when the feedback has been delivered in response to a response.
    Dim CompletedResponseFeedback As Boolean
    Dim CompletedFirstFeedback As Boolean
    Dim CompletedSecondFeedback As Boolean
    Dim CompletedThirdFeedback As Boolean
    Dim CompletedFourthFeedback As Boolean = True
    Dim CompletedFifthFeedback As Boolean
    Dim CompletedSixthFeedback As Boolean


    Dim AnyKey As Boolean = True

    'Global variable that controls the switching from stimulus to stimulus.
    Dim EndTrialsTF As Boolean = False

    'Global variable that stores which Row the Word is displayed from.
    Dim StimulusWordRowNumber As Integer

    'Global variable that stores which Feature to determine what Conditions are applied (if any).
    Dim Feature As String
    'Global variable that sets the time to wait between tasks. If Feedback is delivered at a particular trial, then this value will store the Time to wait until that feedback is delivered.
    Dim WaitTime As Integer = CInt(My.Settings.ISI)

    Dim ExaminerMode As Boolean = False

    'Complete Word List
    Dim WordListDataSet As New DataSet
    Dim TempDataSet As New DataSet
    'DataSet for the NonWords
    Dim SeedWordDataSetNonWord As New DataSet
    Dim SeedWordDataSetSyllableOnly As New DataSet
    'DataSet that stores all of the words with 1 syllable
    Dim SeedWordDataSet1SylSimp As New DataSet
    Dim SeedWordDataSet1SylComp As New DataSet
    'DataSet that stores all of the words with 2 syllables
    Dim SeedWordDataSet2SylSimp As New DataSet
    Dim SeedWordDataSet2SylComp As New DataSet
    'Data set that stores words with Target of 6
    Dim SeedWordDataSetAll1 As New DataSet
    'Data set that stores words with Target of 6 and 7
    Dim SeedWordDataSetAll2 As New DataSet
    'Data set that stores words with Target of 6,7,7(STEP)
    Dim SeedWordDataSetAll3 As New DataSet
    'DataSet that stores all of the words needed for this Body Part(s) seed
    Dim StimulusDataSet As New DataSet
    Dim FullResultsDataSet As New DataSet
    Dim SentenceDataSet As New DataSet
    Dim StimuliLevelsDataSet As New DataSet
    'NEW's DataSet (Has "LevelNumber,Target,ComplexityLevelNo,FrequencyLevelNo,ModeLevelNo,OrderofProjection"  columns)
    Dim StimuliLevelDescriptivesDataSet As New DataSet
    Dim DataSetSeeded As Boolean = False
    Dim PromptList As New List(Of String)
    Dim CuePromptList As New List(Of String)
    'Loading Window object
    Dim LoadingWindow As New LoadingWindow

    Public Sub New(ByVal Name As String, ByVal LevelNumber As Integer, ByVal OrderType As String, ByVal r1 As String, ByVal r2 As String, ByVal r3 As String, ByVal r4 As String, ByVal r5 As String, ByVal r6 As String, ByVal r7 As String, ByVal r8 As String, ByVal r9 As String, ByVal r10 As String, ByVal r11 As String, ByVal r12 As String, ByVal SessionNumberINT As Integer, ByVal TreatmentORProbeNumberINT As Integer, ByVal IsSessionTreatMentORProbe As String, ByVal OverallSessionNumberINT As Integer, ByVal Self_EvalYN As Boolean, ByVal SimulatedRun As Boolean, ByVal PercentCorrectSimulation As Integer, Optional ByVal SessionTypeResult As String = "", Optional ByVal BiofeedbackPromptfreq As String = "-1")


        ' Initialize all variables (from constructor)
        InitializeComponent()

        ' Only the exact, case-sensitive string "Probe" makes this a probe session. Any other
        ' value is treated as treatment.
        If IsSessionTreatMentORProbe = "Probe" Then ProbeTF = True
        ProfileName = Name
        CurrentLevel = LevelNumber
        OrderofElicitation = OrderType

        SessionType = SessionTypeResult
        RType1 = r1
        RType2 = r2
        RType3 = r3
        RType4 = r4
        RType5 = r5
        RType6 = r6
        RType7 = r7
        RType8 = r8
        RType9 = r9
        RType10 = r10
        RType11 = r11
        RType12 = r12
        ' Zero or negative session and treatment/probe numbers become 1.
        If SessionNumberINT > 0 Then
            SessionNumber = SessionNumberINT
        Else
            SessionNumber = 1
        End If
        If TreatmentORProbeNumberINT > 0 Then
            TreatmentORProbeNumber = TreatmentORProbeNumberINT
        Else
            TreatmentORProbeNumber = 1
        End If
        ' Only exactly zero is replaced here. A negative overall session number is kept as given.
        If OverallSessionNumberINT = 0 Then
            OverallSessionNumber = 1
        Else
            OverallSessionNumber = OverallSessionNumberINT
        End If
        Self_Eval = Self_EvalYN
        ' This always overwrites the -1 field default with the converted argument; an omitted
        ' argument is "-1" too, so the session type's value is read.
        BiofeedbackPrompt = BiofeedbackPromptfreq
        SimulatedRunTF = SimulatedRun
        PercentCorrectSim = PercentCorrectSimulation
        LoadingWindow.Show()
    End Sub

    Private Sub StimulusWindow_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        'Code to execute when the window has been fully loaded. This code contains
        'the initialization commands for the stimulus window.

        Main()
        LoadingWindow.Close()
        EnterInfo()
    End Sub

    Public Sub Main()

        ' Both branches maximize. Full screen only locks resizing and keeps the current window
        ' style, while the other branch allows resizing and adds a 3D border.
        If My.Settings.FullScreen = True Then
            WindowState = WindowState.Maximized
            ResizeMode = ResizeMode.NoResize
        Else
            Me.WindowState = WindowState.Maximized
            Me.ResizeMode = ResizeMode.CanResize
            Me.WindowStyle = System.Windows.WindowStyle.ThreeDBorderWindow
        End If

        ' Order matters: SetPromptList reads StimuliLevelsDataSet, so SetupLevelsDataSet must run
        ' before it.
        SetupsDataSets()
        SetupLevelsDataSet()
        SetupStimuli()
        SetLabels()
        SetPromptList()
        SetTimerFunctions()
        SetFontSize()
        ExaminerModeOnOff()
        SetDatetime()
        ' Runs after all setup. KeyPress is called with "Space", the key the start screen asks
        ' for, so a simulated run starts without user input. This happens before EnterInfo, whose
        ' dialog opens only after Main returns.
        If SimulatedRunTF = True Then
            KeyPress("Space")
        End If


    End Sub


    Public Sub EnterInfo()
        ' The cursor is shown for the dialog and hidden again on both paths, so it stays hidden
        ' during the session.
        System.Windows.Forms.Cursor.Show()
        ' Compared as the exact upper-case string "TRUE", so "True" or "true" skips the dialog and
        ' uses the profile name.
        If Prompt_EnterInfo = "TRUE" Then

            Dim Answer_id As New InputText
            Answer_id.ShowDialog()
            SubjectHeight = My.Application.SubjectHeight
            Subject = My.Application.Subject
        Else
            Subject = ProfileName
        End If
        System.Windows.Forms.Cursor.Hide()
    End Sub
    Public Sub SetDatetime()

        My.Application.DateStampString(CurrentDate) '...set global variable for when the file was created.
        My.Application.TimeStampString(CurrentTime) '...set global variable for when the file was created.
        My.Application.TimeStampFile(CurrentDateTimeFile)

    End Sub

    ''' <summary>
    ''' Label_Number shows Iteration, which starts at -1, so the counter reads -1 until trials
    ''' begin.
    ''' </summary>
    Public Sub SetLabels()

        'Label_Number is the Counter for program
        Label_Number.Content = Iteration
        'Set first word to be displayed.
        TextBlock_Word.Text = "Press the Space key to begin"
        'Clear Label_Aux_MSG content
        Label_Aux_MSG.Content = ""
        'Clear Trial label
        Label_Trial.Content = ""
        PreviousWord = ""
        'Set content color to blue by deafult
        TextBlock_Word.Foreground = Brushes.Blue
        'Hide Timer and Cue Prompt label
        Label_Timer.Visibility = Visibility.Hidden
        LBLCuePrompt.Visibility = Visibility.Hidden
    End Sub

    Public Sub StartSessionTimer()
        'This is the code that sets the global session timer
        ELapsedTimer.IsEnabled = True
        SessionStopWatch.Start() '...then start the timer for the session's total duration in the application.
    End Sub

    Public Sub SesionTimerTick() Handles ELapsedTimer.Tick

        'This code displays the global session timer in the minute:seconds format.
        Label_Timer.Content = SessionStopWatch.Elapsed.ToString("mm\:ss")
        ' Forces layout now so the new time is measured before the dispatcher returns.
        Label_Timer.UpdateLayout()

        ' TotalMinutes counts past the hour, so with TimeLimit 5 the prompt comes at 05:00, not
        ' during 04:59, and with 90 after an hour and a half. A TimeLimit of 0 prompts on the first tick.
        If SessionStopWatch.Elapsed.TotalMinutes >= TimeLimit Then
            ' Stop ticking before the message box opens. Its modal loop keeps pumping dispatcher
            ' messages, so later ticks would open more boxes on top of it. Choosing No leaves the
            ' timer off, so the prompt comes only once and the label stops updating. The stopwatch
            ' keeps running either way.
            ELapsedTimer.IsEnabled = False
            Dim Values As System.Windows.Forms.DialogResult = System.Windows.Forms.MessageBox.Show("Your session has exceeded the time limit. Would you to like exit? Press 'Yes' to exit. Press 'No' to continue the session.", "Time Limit Exceeded", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Information)
            If Values = System.Windows.Forms.DialogResult.Yes Then
                ' A trial shown but not yet scored is dropped, so the session ends on its last scored
                ' trial.
                If IsDBNull(My.Application.OutputDataSet.Tables(0).Rows(Iteration - 1).Item(My.Application.ColResponse)) Then
                    Iteration -= 1
                    My.Application.OutputDataSet.Tables(0).Rows.RemoveAt(Iteration)
                End If
                EndTrials()
            End If

        End If

    End Sub

    'Sets the Prompt for the Session
    Public Sub SetPromptList()

        'Get the First Cue Prompt, if applicable
        Dim Prompt As String = Nothing
        My.Application.GetinfoFromSessionTypesFile("Short Name", SessionType, "SessionType", Prompt)

        ' Any value other than "Treatment" or "Probe" leaves PromptList unchanged.
        If Prompt = "Treatment" Then

            ' CurrentLevel is 1-based and the rows are 0-based, so level 1 reads row 0.
            ' CurrentLevel must be between 1 and the row count, or this throws.
            Dim FirstPrompt As String = StimuliLevelsDataSet.Tables(0).Rows.Item(CurrentLevel - 1).Item("Start")
            PromptList.Add(FirstPrompt)

            ' If there is a BiofeedbackPrompt and it is set to Block, then set the prompt
            If BiofeedbackPromptIMG_ON <> Nothing And BiofeedbackPromptType = "Block" Then
                PromptList.Add(BiofeedbackPromptMSG)
            End If

            ' An empty or Nothing ModelPrompt adds no prompt.
            If ModelPrompt <> Nothing Then
                PromptList.Add(ModelPrompt)
            End If

        ElseIf Prompt = "Probe" Then


            If ProbeType = "Sentence" Then 'Title needs to be changed as appropriate
                PromptList.Add("Please read the sentences")
            ElseIf ProbeType = "Syllable" Then 'Title needs to be changed as appropriate
                PromptList.Add("Please read the syllables")

            Else
                PromptList.Add("Please read the words")

            End If
        End If

    End Sub

    Public Sub SetupLevelsDataSet()
        ' ProbeTF is set only in the constructor, so the folder choice is fixed for the life of
        ' the window.
        If Not ProbeTF Then 'For treatment sessions find the specific treatment folder path.
            ' Paths are built by plain concatenation, so AppDataPath must end with a separator.
            ' SessionType names the treatment subfolder.
            My.Application.CSV.ReadCSVintoDataset(My.Application.AppDataPath + SessionType + "\" + My.Application.LevelsFile, StimuliLevelsDataSet, 0)
            My.Application.CSV.ReadCSVintoDataset(My.Application.AppDataPath + SessionType + "\" + My.Application.LevelDescriptivesFile, StimuliLevelDescriptivesDataSet, 0)
        Else 'For probe sessions find the specific probe folder path.
            ' DefaultFolder must end with a separator, since the file name is appended directly.
            My.Application.CSV.ReadCSVintoDataset(My.Application.DefaultFolder + My.Application.LevelsFile, StimuliLevelsDataSet, 0)
            My.Application.CSV.ReadCSVintoDataset(My.Application.DefaultFolder + My.Application.LevelDescriptivesFile, StimuliLevelDescriptivesDataSet, 0)
        End If


    End Sub


End Class
