' Tool window pane that shows a twOutputControl and publishes that control through
' MGlobal.OutputControl so other code can reach it.
Imports System.Runtime.InteropServices
Imports Microsoft.VisualStudio.Shell

<Guid("6edb11a6-398b-47d8-a729-bf10930a734a")>
Public Class twOutput
    Inherits ToolWindowPane

    Public Sub New()
        MyBase.New(Nothing)
        Caption = "ADwinC : Print Output"

        Content = New twOutputControl()
        MGlobal.OutputControl = DirectCast(Content, twOutputControl)
    End Sub
End Class
