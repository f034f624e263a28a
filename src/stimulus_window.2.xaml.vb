Imports System.Data.SqlClient
Imports System.Data.OleDb

Partial Public Class StimulusWindow
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector

    Private _contentLoaded As Boolean

    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.Grid1 = CType(target,System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 2) Then
            Me.Label_Number = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 3) Then
            Me.Label_Trial = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 4) Then
            Me.DG1 = CType(target,System.Windows.Controls.DataGrid)
            Return
        End If
        If (connectionId = 5) Then
            Me.DGTest = CType(target,System.Windows.Controls.DataGrid)
            Return
        End If
        If (connectionId = 6) Then
            Me.Image1 = CType(target,System.Windows.Controls.Image)
            Return
        End If
        If (connectionId = 7) Then
            Me.TextBlock_Word = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 8) Then
            Me.Image2 = CType(target,System.Windows.Controls.Image)
            Return
        End If
        If (connectionId = 9) Then
            Me.Label_Timer = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 10) Then
            Me.LBLCuePrompt = CType(target,System.Windows.Controls.Label)
            Return
        End If
        If (connectionId = 11) Then
            Me.Label_Aux_MSG = CType(target,System.Windows.Controls.Label)
            Return
        End If
        Me._contentLoaded = true
    End Sub
End Class
