' Tool window pane that hosts the timing analyzer control and stores that control in
' MGlobal.TimingAnalyzer.
Imports System
Imports Microsoft.VisualStudio.Shell
Imports System.Runtime.InteropServices

<Guid("7748665a-3444-4fc6-acf2-04b72c6ab672")>
Public Class twTimingAnalyzer
    Inherits ToolWindowPane

    Public Sub New()
        MyBase.New(Nothing)
        Me.Caption = "ADwinC : Timing Analyzer"
        Me.Content = New twTimingAnalyzerControl()
        MGlobal.TimingAnalyzer = Content
    End Sub
End Class         '-->twTimingAnalyzer
