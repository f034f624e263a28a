''' <summary>
''' Lets the user view and edit one cell at a time in the first table of the application's
''' session-types dataset. The left list shows each row's Long Name, and the right list shows every
''' column name. The two selection handlers save their choices in the fields. Only when both are set
''' does UpdateLabel find the row and show that cell in the text box. Saving writes the text box
''' back to that cell and then rewrites the session-types file from the table.
''' </summary>
Public Class SessionTypes

    Private SelectedSessionType As String
    Private SelectedVariable As String

    Private Sub SessionTypes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        LoadListbox()
    End Sub

    Public Sub LoadListbox()

        ListboxSessionTypes.Items.Clear()
        ListboxValues.Items.Clear()

        Dim item As String

        For Each row As DataRow In My.Application.SessionTypesDataset.Tables(0).Rows

            item = row("Long Name")
            ListboxSessionTypes.Items.Add(item)

        Next

        For Each col As DataColumn In My.Application.SessionTypesDataset.Tables(0).Columns

            ListboxValues.Items.Add(col.ColumnName)

        Next

        ' An empty table leaves both lists unselected. On first load, the type is selected before
        ' the column, so the second selection change finds a type already chosen and shows the
        ' first column of row 0.
        If ListboxSessionTypes.Items.Count > 0 Then
            ListboxSessionTypes.SelectedIndex = 0
            ListboxValues.SelectedIndex = 0
        End If

        ListboxSessionTypes.Focus()

    End Sub

    Private Sub ListboxSessionTypes_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ListboxSessionTypes.SelectionChanged
        ' Clearing the list (LoadListbox) leaves no selected item.
        If ListboxSessionTypes.SelectedItem Is Nothing Then Exit Sub
        SelectedSessionType = ListboxSessionTypes.SelectedItem.ToString
        LBLSessionType.Content = "Session Type: " & SelectedSessionType

        ' In Visual Basic, comparing a String with Nothing treats Nothing as empty, so this is
        ' true only once a column has been chosen.
        If SelectedVariable <> Nothing Then
            UpdateLabel()
        End If


    End Sub

    Private Sub ListboxValues_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ListboxValues.SelectionChanged
        If ListboxValues.SelectedItem Is Nothing Then Exit Sub
        SelectedVariable = ListboxValues.SelectedItem.ToString
        If SelectedSessionType <> Nothing Then
            UpdateLabel()
        End If
    End Sub

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        LoadListbox()
    End Sub

    Public Sub UpdateLabel()

        ' Finds the row index by counting rows until the Long Name matches. For rows A, B, C with
        ' B selected, count stops at 1. If nothing matches, count ends equal to the row count.
        Dim count As Integer = 0

        For Each row As DataRow In My.Application.SessionTypesDataset.Tables(0).Rows

            If row("Long Name") = SelectedSessionType Then
                Exit For
            End If
            count = count + 1

        Next


        LBLItem.Content = "Variable: " & SelectedVariable
        TXTBoxValue.Text = My.Application.SessionTypesDataset.Tables(0).Rows(count)(SelectedVariable)

    End Sub


    Private Sub Button_Click_1(sender As Object, e As RoutedEventArgs)


        Dim count As Integer = 0

        For Each row As DataRow In My.Application.SessionTypesDataset.Tables(0).Rows

            If row("Long Name") = SelectedSessionType Then
                Exit For
            End If
            count = count + 1

        Next

        My.Application.SessionTypesDataset.Tables(0).Rows(count)(SelectedVariable) = TXTBoxValue.Text
        ' A new Long Name is kept, so the lookups above still find this row.
        SelectedSessionType = My.Application.SessionTypesDataset.Tables(0).Rows(count)("Long Name")
        ' Marks every row as unchanged before the table is written to the session-types file.
        My.Application.SessionTypesDataset.AcceptChanges()

        My.Application.CSV.DataTable2CSV(My.Application.SessionTypesDataset.Tables(0), My.Application.SessionTypesFile)

        MsgBox("Session Types File updated", MsgBoxStyle.Information)


    End Sub

    Private Sub Button_Click_2(sender As Object, e As RoutedEventArgs)
        Me.Close()
    End Sub

    Private Sub Button_Click_3(sender As Object, e As RoutedEventArgs)

        Dim openTXTReader As New TXTReader
        openTXTReader.Owner = Me
        openTXTReader.ShowDialog()

    End Sub
End Class
