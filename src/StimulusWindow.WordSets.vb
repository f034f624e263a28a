' Builds the word tables a StimulusWindow session draws from and binds the chosen stimuli to the
' grid. SetupsDataSets reads the session type's word list and creates the stimulus, sentence and
' nine seed-word tables, giving each the word list table's columns through
' CopyDataTableColumnsOnly. In treatment sessions, PopulateDataSets fills and filters the seed
' tables for the current level. In probe sessions, the word list is read straight into the
' stimulus table. Main runs SetupsDataSets, then SetupLevelsDataSet, then SetupStimuli, so the
' level table exists before PopulateDataSets indexes it.
Imports System.Data
Imports System.ComponentModel

Imports System.Windows.Threading
Imports Microsoft.Win32

Partial Public Class StimulusWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Set at the end of SetupStimuli to the stimulus table's row count, which matches the numbered
    ''' copy shown in the grid.
    ''' </summary>
    Dim NumberofRows As Integer
    Dim Length As String
    Dim SelectionRestrictions As String
    Dim Session_Order As String
    Dim ComplexityLevelNo As Integer
    Dim FrequencyLevelNo As Integer
    Dim ModeLevelNo As Integer
    Dim OrderofElicitation As String
    Dim SessionType As String


    Public Sub SetupsDataSets()
        ' SessionType names a folder under AppDataPath, so it must be set (the constructor does
        ' this) before the window loads.
        My.Application.CSV.ReadCSVintoDataset(My.Application.AppDataPath & SessionType & "\" & My.Application.WordlistFile, My.Application.WordsDataSet, 0)
        My.Application.FormatDataSet(My.Application.OutputDataSet)


        My.Application.CreateDataTable(StimulusDataSet)
        My.Application.CopyDataTableColumnsOnly(My.Application.WordsDataSet.Tables(0), StimulusDataSet.Tables(0))


        My.Application.CreateDataTable(SentenceDataSet)
        ' Sentence table holds a single added column, "Sentences".
        SentenceDataSet.Tables(0).Columns.Add("Sentences")


        My.Application.CreateDataTable(SeedWordDataSetNonWord)
        My.Application.CreateDataTable(SeedWordDataSetSyllableOnly)
        My.Application.CreateDataTable(SeedWordDataSet1SylSimp)
        My.Application.CreateDataTable(SeedWordDataSet1SylComp)
        My.Application.CreateDataTable(SeedWordDataSet2SylSimp)
        My.Application.CreateDataTable(SeedWordDataSet2SylComp)
        My.Application.CreateDataTable(SeedWordDataSetAll1)
        My.Application.CreateDataTable(SeedWordDataSetAll2)
        My.Application.CreateDataTable(SeedWordDataSetAll3)


        My.Application.CopyDataTableColumnsOnly(My.Application.WordsDataSet.Tables(0), SeedWordDataSetNonWord.Tables(0))
        My.Application.CopyDataTableColumnsOnly(My.Application.WordsDataSet.Tables(0), SeedWordDataSetSyllableOnly.Tables(0))
        My.Application.CopyDataTableColumnsOnly(My.Application.WordsDataSet.Tables(0), SeedWordDataSet1SylSimp.Tables(0))
        My.Application.CopyDataTableColumnsOnly(My.Application.WordsDataSet.Tables(0), SeedWordDataSet1SylComp.Tables(0))
        My.Application.CopyDataTableColumnsOnly(My.Application.WordsDataSet.Tables(0), SeedWordDataSet2SylSimp.Tables(0))
        My.Application.CopyDataTableColumnsOnly(My.Application.WordsDataSet.Tables(0), SeedWordDataSet2SylComp.Tables(0))
        My.Application.CopyDataTableColumnsOnly(My.Application.WordsDataSet.Tables(0), SeedWordDataSetAll1.Tables(0))
        My.Application.CopyDataTableColumnsOnly(My.Application.WordsDataSet.Tables(0), SeedWordDataSetAll2.Tables(0))
        My.Application.CopyDataTableColumnsOnly(My.Application.WordsDataSet.Tables(0), SeedWordDataSetAll3.Tables(0))

    End Sub
    Public Sub PopulateDataSets()
        Dim SortbyBack As Boolean
        My.Application.GetFreqModeCompLevelNumbers(CurrentLevel, FrequencyLevelNo, ModeLevelNo, ComplexityLevelNo, StimuliLevelsDataSet)

        ' Exact string match: only these two session types sort by backness, and any other
        ' spelling gives False.
        If SessionType = "Alvino Biofeedback" Or SessionType = "Alvino Traditional" Then
            SortbyBack = True
        Else
            SortbyBack = False
        End If

        ' Level 1 reads row 0 of the level table. When this row's Complexity_Type is "all", only
        ' SeedWordDataSetAll1 is filled, and the other eight seed tables keep no rows.
        If StimuliLevelsDataSet.Tables(0).Rows(CurrentLevel - 1)("Complexity_Type") <> "all" Then
            ' Six tables are chosen by syllable length and complexity, then three by R type only.
            RandomlySelectWordsForDataSet("1_syll", "nonword", SeedWordDataSetNonWord, My.Application.WordsDataSet, SortbyBack)
            RandomlySelectWordsForDataSet("1_syll", "syllable", SeedWordDataSetSyllableOnly, My.Application.WordsDataSet, SortbyBack)
            RandomlySelectWordsForDataSet("1_syll", "simple", SeedWordDataSet1SylSimp, My.Application.WordsDataSet, SortbyBack)
            RandomlySelectWordsForDataSet("1_syll", "competing", SeedWordDataSet1SylComp, My.Application.WordsDataSet, SortbyBack)
            RandomlySelectWordsForDataSet("2_syll", "simple", SeedWordDataSet2SylSimp, My.Application.WordsDataSet, SortbyBack)
            RandomlySelectWordsForDataSet("2_syll", "competing", SeedWordDataSet2SylComp, My.Application.WordsDataSet, SortbyBack)
            RandomlySelectWordsForDataSetRTypeonly(SeedWordDataSetAll1, My.Application.WordsDataSet, SortbyBack)
            RandomlySelectWordsForDataSetRTypeonly(SeedWordDataSetAll2, My.Application.WordsDataSet, SortbyBack)
            RandomlySelectWordsForDataSetRTypeonly(SeedWordDataSetAll3, My.Application.WordsDataSet, SortbyBack)
        Else
            RandomlySelectWordsForDataSetRTypeonly_IncludeSyllables(SeedWordDataSetAll1, My.Application.WordsDataSet, SortbyBack)

        End If
    End Sub

    ''' <summary>
    ''' Filtering is skipped when ChooseWords leaves the seed table empty.
    ''' </summary>
    Sub RandomlySelectWordsForDataSet(ByVal Syllables As String, ByVal SimpleCompeting As String, ByRef SeedwordDSet As DataSet, ByRef WordList As DataSet, ByVal SortBackness As Boolean)


        ChooseWords(Syllables, SimpleCompeting, SeedwordDSet, WordList)
        If SeedwordDSet.Tables(0).Rows.Count > 0 Then
            ' Under SELECT_ALL_2 the match string joins length and complexity, for example
            ' "2_syll" and "competing" give "2_syll competing", while "syllable" stays on its own.
            If SelectionRestrictions = "SELECT_ALL_2" Then
                Dim MatchStr As String
                If SimpleCompeting <> "syllable" Then
                    MatchStr = Syllables & " " & SimpleCompeting
                Else
                    MatchStr = SimpleCompeting
                End If
                FilterDataSet(OrderofElicitation, MatchStr, SeedwordDSet, SortBackness)
            Else
                FilterDataSet(OrderofElicitation, SimpleCompeting, SeedwordDSet, SortBackness)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Splits each category at its first space: "1_syll simple" has its space at index 6, giving
    ''' Substring(0,6) = "1_syll" and Substring(7, 13-1-6) = "simple". Stops at the first category
    ''' matching both parts. An empty list leaves Matchfound False. A category without a space keeps
    ''' the previous values. Both target parameters are ByVal, so only Matchfound reaches the
    ''' caller.
    ''' </summary>
    Sub ExtractLengthandComplexity(ByVal LengthofTarget As String, ByVal ComplexityofTarget As String, ByVal Syllable As String, ByVal SimpleCompeting As String, ByVal ListofCategories As List(Of String), ByRef Matchfound As Boolean)
        Matchfound = False
        For Each category As String In ListofCategories
            If SimpleCompeting <> "syllable" Then
                Dim IndexofSpace As Integer = 0
                For Each character As Char In category
                    If character = " " Then
                        LengthofTarget = category.Substring(0, IndexofSpace)
                        ComplexityofTarget = category.Substring(IndexofSpace + 1, category.Length - 1 - IndexofSpace)
                        Exit For
                    End If
                    IndexofSpace += 1
                Next
            Else
                LengthofTarget = "1_syll"
                ComplexityofTarget = "syllable"
            End If
            If Syllable = LengthofTarget And SimpleCompeting = ComplexityofTarget Then
                Matchfound = True
                Exit Sub
            End If
        Next
    End Sub


    Public Sub RandomlySelectWordsForDataSetRTypeonly(ByRef SeedwordDSet As DataSet, ByRef WordList As DataSet, ByVal SortBackness As Boolean)
        ' Passes True to ChoosebyRTypeOnly and filters with "N/A", where the IncludeSyllables
        ' variant below passes False and "All".
        ChoosebyRTypeOnly(SeedwordDSet, WordList, True)
        If SeedwordDSet.Tables(0).Rows.Count > 0 Then
            FilterDataSet(OrderofElicitation, "N/A", SeedwordDSet, SortBackness)
        End If
    End Sub

    Public Sub RandomlySelectWordsForDataSetRTypeonly_IncludeSyllables(ByRef SeedwordDSet As DataSet, ByRef WordList As DataSet, ByVal SortBackness As Boolean)
        ChoosebyRTypeOnly(SeedwordDSet, WordList, False)
        If SeedwordDSet.Tables(0).Rows.Count > 0 Then
            FilterDataSet(OrderofElicitation, "All", SeedwordDSet, SortBackness)
        End If
    End Sub

    Public Sub SetupStimuli()
        Dim StimulusTable As DataTable
        Dim dcSerial As DataColumn
        Dim rowCnt, cnt As Integer
        If ProbeTF = True Then
            ' Probe sessions skip seed selection and read the whole word list into
            ' StimulusDataSet.
            My.Application.CSV.ReadCSVintoDataset(My.Application.AppDataPath & SessionType & "\" & My.Application.WordlistFile, StimulusDataSet, 0)
            RetrieveSessionTypeInfo()
            ' "Random Blocked" uses RandomizeProbe. Otherwise rows are shuffled only when the
            ' RandomProbe setting is on, and keep file order when it is off.
            If Session_Order = "Random Blocked" Then
                RandomizeProbe()
            Else

                If My.Settings.RandomProbe Then
                    ShuffleDataTable(StimulusDataSet.Tables(0))
                End If

            End If
        Else
            ' Treatment sessions run these steps in this order, and PopulateDataSets fills the
            ' seed tables before the stimulus table is built from the level.
            RetrieveSessionTypeInfo()
            PopulateDataSets()
            GetLevel()
            Prompts()
            PopulateStimulusDataSetbasedonComplexityLevel()
            LoadSentenceList()

        End If

        ' A copy is numbered so the serial column added for display never enters StimulusDataSet.
        StimulusTable = StimulusDataSet.Tables(0).Copy()

        ' Unnamed, so the column gets an automatic name.
        dcSerial = New DataColumn()
        StimulusTable.Columns.Add(dcSerial)
        ' Serials run from 1 to the row count; an empty table gives rowCnt -1, and the loop does
        ' not run.
        rowCnt = StimulusTable.Rows.Count - 1

        For cnt = 0 To rowCnt
            StimulusTable.Rows(cnt)(dcSerial) = cnt + 1
        Next

        DGTest.ItemsSource = StimulusTable.DefaultView

        NumberofRows = StimulusDataSet.Tables(0).Rows.Count


    End Sub

End Class
