' My.Resources: the program's text resources, embedded from the files in Resources\.
Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private Function ReadText(Name As String) As String
            Using s As Global.System.IO.Stream = GetType(Resources).Assembly.GetManifestResourceStream(Name)
                Using r As New Global.System.IO.StreamReader(s)
                    Return r.ReadToEnd()
                End Using
            End Using
        End Function

        ''' <summary>The default session types.csv.</summary>
        Friend ReadOnly Property session_types() As String
            Get
                Return ReadText("session_types.csv")
            End Get
        End Property

        ''' <summary>The client file of a new profile.</summary>
        Friend ReadOnly Property client() As String
            Get
                Return ReadText("client.csv")
            End Get
        End Property

        ''' <summary>What each column of session types.csv does.</summary>
        Friend ReadOnly Property Variable_Definitions() As String
            Get
                Return ReadText("Variable_Definitions.txt")
            End Get
        End Property

    End Module

End Namespace
