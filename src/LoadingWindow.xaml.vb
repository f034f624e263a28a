''' <summary>
''' Declares the window class with no members or behavior of its own.
''' </summary>
Public Class LoadingWindow
End Class
