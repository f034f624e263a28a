' The My namespace for a WPF program: My.Application is the running Application, My.Computer the
' machine it runs on.
Namespace My

    <Global.Microsoft.VisualBasic.HideModuleName()>
    Module MyWpfExtension

        Private ReadOnly s_Computer As New Global.Microsoft.VisualBasic.Devices.Computer

        Friend ReadOnly Property Application() As Global.Challenge_Pre_release.Application
            Get
                Return CType(Global.System.Windows.Application.Current, Global.Challenge_Pre_release.Application)
            End Get
        End Property

        Friend ReadOnly Property Computer() As Global.Microsoft.VisualBasic.Devices.Computer
            Get
                Return s_Computer
            End Get
        End Property

    End Module

End Namespace
