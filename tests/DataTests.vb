' The shipped data, read from the repository with the program's own CSV class.
Public Class DataTests

    Private ReadOnly Csv As New CSV
    ''' <summary>
    ''' FindSrc runs as each instance is built, so every test reads the repository's src folder
    ''' rather than a copy beside the test assembly.
    ''' </summary>
    Private ReadOnly Src As String = FindSrc()
    Private ReadOnly Files As String = Path.Combine(Src, "Files")

    ''' <summary>
    ''' The first ten columns every wordlist.csv must start with, in this order; Take(10) lets any
    ''' further columns follow.
    ''' </summary>
    Private Shared ReadOnly WordlistColumns As String() = {"Word", "C_or_V", "Length", "Complexity", "Backness", "Category", "Target", "Subcategory", "Image", "Rhyme"}
    ''' <summary>
    ''' Every value a wordlist's Target column may hold; the levels test also needs words of each
    ''' one per complexity set.
    ''' </summary>
    Private Shared ReadOnly RTypes As String() = {"Dar", "Dor", "Dir", "Der", "VS", "VU", "Ra", "Ro", "Ru", "Ri", "Re", "Ry"}

    Private Shared Function FindSrc() As String
        Dim Dir As New DirectoryInfo(Path.GetDirectoryName(GetType(DataTests).Assembly.Location))
        ' Climbs from the test assembly's folder until a directory holding src is found; at the
        ' drive root Parent is Nothing, so a tree without src ends in an exception on
        ' Dir.FullName.
        Do Until Directory.Exists(Path.Combine(Dir.FullName, "src"))
            Dir = Dir.Parent
        Loop
        Return Path.Combine(Dir.FullName, "src")
    End Function

    ''' <summary>
    ''' Reads through the program's own parser, so empty cells arrive as empty strings and CStr on
    ''' them never meets DBNull.
    ''' </summary>
    Private Function Read(FileName As String) As DataTable
        Dim DSet As New DataSet
        Csv.ReadCSVintoDataset(FileName, DSet, 0)
        Return DSet.Tables(0)
    End Function

    Private Function SessionTypes() As DataTable
        Return Read(Path.Combine(Src, "Resources", "session_types.csv"))
    End Function

    ' Default/ and every session type folder.
    Private Function DataFolders() As IEnumerable(Of String)
        ' Default comes first, then one folder per Short Name row in session_types.csv, in file
        ' order; a repeated Short Name is checked twice.
        Return {"Default"}.Concat(SessionTypes.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Short Name"))))
    End Function

    <Fact>
    Public Sub SessionTypesHoldEveryColumnTheCodeReadsWithTrueOrFalseWhereItConvertsToBoolean()
        Dim Table As DataTable = SessionTypes()
        ' Each missing column fails with its own name as the message.
        For Each Col As String In {"Long Name", "Short Name", "SessionType", "Selection_Restrictions", "Probe Type", "Session_Order",
                                   "TotalTrials", "Trials_WarningMSG", "TotalWords", "BlockSize", "NumberOfBlocks", "Recalculate",
                                   "PauseafterBlockPoint", "PauseafterBlockPrompt", "KPFeedbackPoint", "KPFeedback1", "KPFeedback0", "KPFeedback5",
                                   "KRKPFeedbackOFFPrompt", "BreakPoint1", "BreakPoint2", "BreakPoint3", "BreakPoint4", "BreakTime",
                                   "KRFeedback", "KRFeedback1", "KRFeedback0", "KRFeedback5", "SortColumn", "Fully_Blocked", "Random_Blocked",
                                   "BiofeedbackPromptType", "BiofeedbackPrompt", "GroupBiofeedbackPrompts", "BiofeedbackPromptIMG_ON",
                                   "BiofeedbackPromptIMG_OFF", "BiofeedbackPromptMSG_ON", "BiofeedbackPromptMSG_OFF", "CuePrompt", "PureToneTrial",
                                   "ModelPrompt_Conditions", "ModelPrompt", "CustomResultsFile", "CustomResultsFileName",
                                   "CustomResultsFileforCertainTrials", "ReadCustomResultsFromWordlist", "Timer", "Time_Limit", "SyllableCue",
                                   "Self_EvalMSG", "Self_Eval_Agree1", "Self_Eval_Agree2", "Self_Eval_Disagree1", "Self_Eval_Disagree2",
                                   "ExitMSG", "Prompt_EnterInfo", "PersistentStimuli"}
            Assert.True(Table.Columns.Contains(Col), Col)
        Next
        ' Read into Boolean fields: an empty cell would throw there.
        For Each Row As DataRow In Table.Rows
            For Each Col As String In {"Timer", "SyllableCue", "PersistentStimuli"}
                ' Only the exact upper-case strings TRUE and FALSE pass; a blank cell, or one in
                ' another case, fails.
                Assert.Contains(CStr(Row(Col)), {"TRUE", "FALSE"})
            Next
        Next
    End Sub

    <Fact>
    Public Sub EveryShortNameHasItsFolderAndFilesAndProbesDoNotRunPastTheirWords()
        Dim Names = SessionTypes.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Short Name"))).ToList()
        ' Both Alvino names are the exact strings PopulateDataSets compares to turn on sorting by
        ' backness, so renaming either row would silently turn that sorting off.
        For Each Name As String In {"Alvino Biofeedback", "Alvino Traditional", "Baseline probe", "Maintenance probe", "Treatment probe"}
            Assert.Contains(Name, Names)
        Next
        For Each Row As DataRow In SessionTypes.Rows
            Dim Folder As String = Path.Combine(Files, CStr(Row("Short Name")))
            Assert.True(File.Exists(Path.Combine(Folder, "wordlist.csv")), Folder)
            ' Blank image names are skipped; any other must exist under Files/Images.
            For Each Image As String In {CStr(Row("BiofeedbackPromptIMG_ON")), CStr(Row("BiofeedbackPromptIMG_OFF"))}.Where(Function(i) i <> "")
                Assert.True(File.Exists(Path.Combine(Files, "Images", Image)), Image)
            Next
            ' Any session that is not Treatment must be Probe. A treatment folder needs levels.csv
            ' and level descriptives.csv, while a probe's TotalTrials must lie from 1 to its
            ' wordlist's row count, so 40 trials need at least 40 words.
            If CStr(Row("SessionType")) = "Treatment" Then
                Assert.True(File.Exists(Path.Combine(Folder, "levels.csv")), Folder)
                Assert.True(File.Exists(Path.Combine(Folder, "level descriptives.csv")), Folder)
            Else
                Assert.Equal("Probe", CStr(Row("SessionType")))
                Assert.InRange(CInt(Row("TotalTrials")), 1, Read(Path.Combine(Folder, "wordlist.csv")).Rows.Count)
            End If
        Next
    End Sub

    <Fact>
    Public Sub WordlistsBeginWithTheResultColumnsAndHoldKnownTargets()
        For Each Folder As String In DataFolders()
            Dim Words As DataTable = Read(Path.Combine(Files, Folder, "wordlist.csv"))
            ' Compares names and order of the first ten columns only.
            Assert.Equal(WordlistColumns, Words.Columns.Cast(Of DataColumn).Take(10).Select(Function(c) c.ColumnName))
            For Each Row As DataRow In Words.Rows
                Assert.Contains(CStr(Row("Target")), RTypes)
                ' Blank Image cells are allowed; a named image must exist under Files/Images.
                If CStr(Row("Image")) <> "" Then Assert.True(File.Exists(Path.Combine(Files, "Images", CStr(Row("Image")))), CStr(Row("Image")))
            Next
        Next
    End Sub

    <Fact>
    Public Sub EveryLevelsComplexityTypeIsMappedAndFindsWordsOfEachRType()
        ' Complexity_Type -> the words PopulateDataSets puts in the set it names; a session with any one R type chosen
        ' needs a word of it there (unstressed vocalic R, VU, has no one-syllable word).
        Dim Plain As Func(Of DataRow, Boolean) = Function(w) CStr(w("Complexity")) <> "syllable" And CStr(w("Complexity")) <> "nonword"
        ' Keys are the Complexity_Type values a levels.csv may use. Each maps to a test of a
        ' wordlist row's Length and Complexity, and the level passes for an R type only if some
        ' row meets that test with that Target. "all" accepts every row, and the phrase and
        ' sentence types accept any row whose Complexity is neither syllable nor nonword.
        Dim Sets As New Dictionary(Of String, Func(Of DataRow, Boolean)) From {
            {"nonword", Function(w) CStr(w("Length")) = "1_syll" And CStr(w("Complexity")) = "nonword"},
            {"syllable", Function(w) CStr(w("Length")) = "1_syll" And CStr(w("Complexity")) = "syllable"},
            {"1_syll simple", Function(w) CStr(w("Length")) = "1_syll" And CStr(w("Complexity")) = "simple"},
            {"1_syll competing", Function(w) CStr(w("Length")) = "1_syll" And CStr(w("Complexity")) = "competing"},
            {"2_syll simple", Function(w) CStr(w("Length")) = "2_syll" And CStr(w("Complexity")) = "simple"},
            {"2_syll competing", Function(w) CStr(w("Length")) = "2_syll" And CStr(w("Complexity")) = "competing"},
            {"phrase all", Plain}, {"sentence all", Plain}, {"sentence generated", Plain}, {"sentence_multiple all", Plain},
            {"all", Function(w) True}}
        Dim Sentences As Integer = Read(Path.Combine(Files, "Default", "sentences.csv")).Rows.Count
        ' Only folders holding a levels.csv are checked here.
        For Each Folder As String In DataFolders().Where(Function(f) File.Exists(Path.Combine(Files, f, "levels.csv")))
            Dim Words As DataTable = Read(Path.Combine(Files, Folder, "wordlist.csv"))
            Dim Levels As DataTable = Read(Path.Combine(Files, Folder, "levels.csv"))
            For i As Integer = 0 To Levels.Rows.Count - 1
                Dim Level As DataRow = Levels.Rows(i)
                ' Levels must read 1, 2, 3 and so on in row order, because PopulateDataSets reads
                ' the row at CurrentLevel - 1.
                Assert.Equal(CStr(i + 1), CStr(Level("Level")))
                Dim ComplexityType As String = CStr(Level("Complexity_Type"))
                ' An unmapped Complexity_Type fails with the folder and the type as the message.
                Assert.True(Sets.ContainsKey(ComplexityType), Folder & ": " & ComplexityType)
                Dim OneSyllable As Boolean = {"nonword", "syllable", "1_syll simple", "1_syll competing"}.Contains(ComplexityType)
                ' VU is skipped only for the four one-syllable sets, so a "2_syll simple" level
                ' still needs a VU word.
                For Each RType As String In RTypes.Where(Function(r) r <> "VU" Or Not OneSyllable)
                    Assert.True(Words.Rows.Cast(Of DataRow).Any(Function(w) Sets(ComplexityType).Invoke(w) And CStr(w("Target")) = RType), Folder & ": " & ComplexityType & ", " & RType)
                Next
                ' Sentence and Phrase levels need at least one row in Default/sentences.csv.
                If CStr(Level("Type")) = "Sentence" Or CStr(Level("Type")) = "Phrase" Then Assert.True(Sentences > 0)
                For Each Col As String In {"Start", "Up", "Down", "Continue"}
                    ' Start, Up, Down and Continue may not be blank on any level.
                    Assert.NotEqual("", CStr(Level(Col)))
                Next
            Next
        Next
    End Sub

    <Fact>
    Public Sub TheProgramEmbedsTheDataZipThatStartUpExtracts()
        ' SaveToDisk takes the first resource whose name holds "files.zip"; ExtractFiles unzips it into AppData.
        Dim Program As Reflection.Assembly = GetType(CSV).Assembly
        ' The match ignores case; First throws if no resource name holds files.zip.
        Dim Name As String = Program.GetManifestResourceNames().First(Function(n) n.ToLower.Contains("files.zip"))
        Using Zip As New IO.Compression.ZipArchive(Program.GetManifestResourceStream(Name))
            ' Backslashes become slashes, so entries stored with either separator match the checks
            ' below.
            Dim Entries = Zip.Entries.Select(Function(e) e.FullName.Replace("\", "/")).ToList()
            For Each Folder As String In DataFolders()
                Assert.Contains(Folder & "/wordlist.csv", Entries)
            Next
            ' Default/levels.csv must be in the zip even where the levels test above would not
            ' look for it.
            Assert.Contains("Default/levels.csv", Entries)
        End Using
    End Sub

End Class
