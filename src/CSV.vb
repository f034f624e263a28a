''' <summary>
''' Reads and writes the program's comma-separated files. The first line is the header; every
''' column is a String, and an empty cell reads as "" (never DBNull).
''' </summary>
Public Class CSV

    ''' <summary>
    ''' Replaces whatever DSet held with the file's table at index Table. Quoted fields may hold
    ''' commas, doubled quotes and line breaks. A file with only a header gives no rows.
    ''' </summary>
    Public Sub ReadCSVintoDataset(FileName As String, DSet As DataSet, Table As Integer)
        DSet.Reset()
        Do While DSet.Tables.Count <= Table
            DSet.Tables.Add()
        Loop
        Dim DTable As DataTable = DSet.Tables(Table)

        Using Parser As New FileIO.TextFieldParser(FileName, System.Text.Encoding.UTF8)
            Parser.TextFieldType = FileIO.FieldType.Delimited
            Parser.SetDelimiters(",")
            Parser.HasFieldsEnclosedInQuotes = True
            Parser.TrimWhiteSpace = False
            If Not Parser.EndOfData Then
                For Each ColName As String In Parser.ReadFields()
                    DTable.Columns.Add(ColName)
                Next
            End If
            Do While Not Parser.EndOfData
                Dim Fields As String() = Parser.ReadFields()
                Dim NewRow As DataRow = DTable.NewRow()
                For col As Integer = 0 To DTable.Columns.Count - 1
                    If col < Fields.Length Then
                        NewRow(col) = Fields(col)
                    Else
                        NewRow(col) = ""
                    End If
                Next
                DTable.Rows.Add(NewRow)
            Loop
        End Using
        DSet.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Writes the header and every row, replacing the file. DBNull is written empty.
    ''' </summary>
    Public Sub DataTable2CSV(DTable As DataTable, FileName As String)
        Dim Text As New System.Text.StringBuilder
        Text.AppendLine(String.Join(",", DTable.Columns.Cast(Of DataColumn).Select(Function(col) QuoteField(col.ColumnName))))
        For Each DRow As DataRow In DTable.Rows
            If DRow.RowState <> DataRowState.Deleted Then
                Text.AppendLine(String.Join(",", DRow.ItemArray.Select(Function(Item) QuoteField(If(IsDBNull(Item), "", CStr(Item))))))
            End If
        Next
        IO.File.WriteAllText(FileName, Text.ToString, System.Text.Encoding.UTF8)
    End Sub

    ' A field holding a comma, a quote or a line break is quoted, its quotes doubled.
    Private Function QuoteField(Field As String) As String
        If Field.IndexOfAny({","c, """"c, ControlChars.Cr, ControlChars.Lf}) <> -1 Then
            Return """" & Field.Replace("""", """""") & """"
        End If
        Return Field
    End Function

End Class
