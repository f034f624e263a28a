Imports System.Windows

Public Class TXTReader

    Private Sub TXTReader_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded

        ' AppendText keeps any text already in the box ahead of the resource text.
        RichTXTBox1.AppendText(My.Resources.Variable_Definitions)
    End Sub
End Class
