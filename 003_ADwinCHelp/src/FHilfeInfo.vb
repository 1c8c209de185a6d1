''' <summary>
''' Form exposing a public Abbruch flag that its cancel button sets to True.
''' </summary>
Public Class FHilfeInfo
    Public Abbruch As Boolean = False

    Private Sub BAbbruch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BAbbruch.Click
        Abbruch = True
    End Sub

End Class
