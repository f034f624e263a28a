''' <summary>
''' Checks the CSV class by writing text or a table to temporary files and reading them back through
''' ReadCSVintoDataset at table index 0. The tests cover commas, doubled quotes and CRLF line breaks
''' inside cells, and empty cells and DBNull coming back as empty strings. They also check that a
''' header-only file gives columns but no rows, and that a second read into the same DataSet
''' replaces its table rather than adding another.
''' </summary>
Public Class CSVTests

    Private ReadOnly Csv As New CSV

    Private Function TempFile(Text As String) As String
        ' Each call yields a fresh file name, so no two tests share input.
        Dim FileName As String = Path.GetTempFileName()
        File.WriteAllText(FileName, Text)
        Return FileName
    End Function

    <Fact>
    Public Sub RoundTripKeepsCommasQuotesLineBreaksAndEmptyCells()
        Dim Table As New DataTable
        Table.Columns.Add("Short Name")
        Table.Columns.Add("Prompt")
        Table.Columns.Add("Empty")
        ' The first row puts a comma, escaped quotes and a CRLF inside cells and DBNull in the
        ' third; the asserts below expect that DBNull back as an empty string.
        Table.Rows.Add("A, B", "Say ""car""" & vbCrLf & "then stop", DBNull.Value)
        Table.Rows.Add("plain", "", "x")
        Dim FileName As String = Path.GetTempFileName()
        Csv.DataTable2CSV(Table, FileName)

        Dim DSet As New DataSet
        Csv.ReadCSVintoDataset(FileName, DSet, 0)

        Dim Read As DataTable = DSet.Tables(0)
        Assert.Equal({"Short Name", "Prompt", "Empty"}, Read.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
        Assert.Equal(2, Read.Rows.Count)
        Assert.Equal("A, B", CStr(Read.Rows(0)(0)))
        Assert.Equal("Say ""car""" & vbCrLf & "then stop", CStr(Read.Rows(0)(1)))
        Assert.Equal("", CStr(Read.Rows(0)(2)))
        Assert.Equal("", CStr(Read.Rows(1)(1)))
        Assert.Equal("x", CStr(Read.Rows(1)(2)))
    End Sub

    <Fact>
    Public Sub EmptyCellsReadAsEmptyStringsNeverDBNull()
        Dim DSet As New DataSet
        Csv.ReadCSVintoDataset(TempFile("Level,Self_Eval,EndLevel" & vbCrLf & "1,," & vbCrLf), DSet, 0)
        Dim Row As DataRow = DSet.Tables(0).Rows(0)
        Assert.False(IsDBNull(Row("Self_Eval")))
        Assert.Equal("", CStr(Row("Self_Eval")))
        Assert.Equal("", CStr(Row("EndLevel")))
    End Sub

    <Fact>
    Public Sub HeaderOnlyFileGivesColumnsAndNoRows()
        Dim DSet As New DataSet
        Csv.ReadCSVintoDataset(TempFile("Sentence,Word" & vbCrLf), DSet, 0)
        Assert.Equal(2, DSet.Tables(0).Columns.Count)
        Assert.Empty(DSet.Tables(0).Rows)
    End Sub

    <Fact>
    Public Sub SecondReadReplacesTheFirst()
        ' CheckforFoldernameDiscrepancies adds a table first; UpdatelevelsFiles reuses one DataSet.
        Dim DSet As New DataSet
        DSet.Tables.Add()
        Csv.ReadCSVintoDataset(TempFile("Level,StartCategory" & vbCrLf & "1,a" & vbCrLf & "2,b" & vbCrLf), DSet, 0)
        Csv.ReadCSVintoDataset(TempFile("Level" & vbCrLf & "7" & vbCrLf), DSet, 0)
        ' A single table holding only the second file's Level column shows that both the pre-added
        ' table and the first read's StartCategory column are gone.
        Assert.Single(DSet.Tables)
        Assert.Equal({"Level"}, DSet.Tables(0).Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
        Assert.Single(DSet.Tables(0).Rows)
        Assert.Equal("7", CStr(DSet.Tables(0).Rows(0)(0)))
    End Sub

End Class
