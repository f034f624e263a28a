''' <summary>
''' Asks for the subject and the height of a session; StimulusWindow.EnterInfo reads them from
''' My.Application after the dialog closes.
''' </summary>
Public Class InputText

    Private Sub Button_OK_Click(sender As Object, e As RoutedEventArgs) Handles Button_OK.Click
        My.Application.Subject = TextBox_Subject.Text
        My.Application.SubjectHeight = TextBox_Height.Text
        Me.Close()
    End Sub

End Class
