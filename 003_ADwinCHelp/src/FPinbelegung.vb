''' <summary>
''' Reusable window that shows a page in its embedded browser. Anzeigen starts the navigation, then
''' shows the form and raises it to the front. A user close is turned into a hide, so the same
''' instance can be shown again. Every navigation, including the one Anzeigen starts, is cancelled
''' unless the page name taken by Seite_Extrahieren starts with "ica", so the window stays on those
''' pages.
''' </summary>
Public Class FPinbelegung
    Public Sub Anzeigen(ByVal url As Uri, ByVal Owner As System.Windows.Forms.IWin32Window)
        WB1.Navigate(url)
        Me.Show()
        Me.BringToFront()
    End Sub

    Private Sub FPinbelegung_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Me.Hide()
        End If
    End Sub

    Private Sub WB1_Navigating(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserNavigatingEventArgs) Handles WB1.Navigating
        Dim Seite As String
        Seite = Seite_Extrahieren(e.Url)
        If Seite.StartsWith("ica") Then
        Else
            e.Cancel = True
        End If

    End Sub
End Class
