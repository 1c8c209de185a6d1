''' <summary>
''' TabControl whose setDoubleBufferTrue turns on double-buffered painting done entirely in
''' WM_PAINT, then reapplies the styles.
''' </summary>
Friend Class TabControlEx
    Inherits System.Windows.Forms.TabControl

    Public Sub New()
    End Sub

    Public Sub setDoubleBufferTrue()
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer, True)
        Me.UpdateStyles()
    End Sub
End Class
