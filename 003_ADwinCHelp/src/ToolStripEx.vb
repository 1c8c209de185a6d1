''' <summary>
''' The tab strip of the browser panel.
''' </summary>
Public Class ToolStripEx
    Inherits ToolStrip

    Public Sub New()
        MyBase.New()
    End Sub
End Class
