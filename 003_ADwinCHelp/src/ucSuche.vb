Imports mshtml

''' <summary>
''' Search panel. It lists the entries of Info.SuchInfos that contain every typed word and
''' highlights those words on the page opened from the list.
''' </summary>
Public Class ucSuche
    Private Info As classHilfeInfo.cInfos
    ''' <summary>
    ''' Holt sich den Webbrowser vom Hauptfenster
    ''' </summary>
    ''' <param name="WB"></param>
    ''' <remarks></remarks>
    Event getWebbrowser(ByRef WB As WebBrowser)
    ''' <summary>
    ''' Keeps the trimmed text in its original case for highlighting after the page loads.
    ''' </summary>
    Public Gesuchtes_Wort As String

    ''' <summary>
    ''' Initialisiert das Steuerelement. und übergibt die Infos aus dem Hilfetext.
    ''' </summary>
    ''' <param name="Info"></param>
    ''' <remarks></remarks>
    Public Sub Init(ByVal Info As classHilfeInfo.cInfos)
        Me.Info = Info
    End Sub

    ''' <summary>
    ''' Löscht die Suchergebnisse aus der Liste heraus.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Suchergebnisse_Loeschen()
        LBSuche.Items.Clear()
    End Sub

    ''' <summary>
    ''' Sucht einen String in der Suche.
    ''' </summary>
    ''' <param name="Suchbegriff"></param>
    ''' <remarks></remarks>
    Public Sub Suchen(ByVal Suchbegriff As String)
        LBSuche.Items.Clear()
        ' Both sides are upper-cased, so matching ignores case. Splitting on single spaces yields
        ' empty parts for repeated spaces; these are skipped below.
        Dim Suchbegriff_Gross As String = Suchbegriff.Trim.ToUpper


        Dim AlleSuchbegriffe As String() = Suchbegriff_Gross.Split(" ")
        Gesuchtes_Wort = Suchbegriff.Trim
        ' An entry matches only if all words occur. Example: "motor speed" lists only pages
        ' containing both words.
        For Each HelpIC As classHilfeInfo.cInfos.cSuchInfo In Info.SuchInfos
            Dim alleGefunden As Boolean = True
            For Each Suchstring As String In AlleSuchbegriffe
                If Suchstring = "" Then Continue For
                ' Padding with spaces makes the word match only where Woerter has a space on both
                ' sides of it.
                If CBGanzeWoerter.Checked Then Suchstring = " " & Suchstring & " "
                If HelpIC.Woerter.ToUpper.Contains(Suchstring) = False Then
                    alleGefunden = False
                End If
            Next
            If alleGefunden = True Then



                ' Matching entries with an empty title are not listed.
                If Not HelpIC.Titel.Trim = "" Then
                    LBSuche.Items.Add(HelpIC)
                End If

            End If
        Next

    End Sub


    Private Sub TBSuche_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles TBSuche.KeyDown
        ' The search runs only on Enter, not on every keystroke. Empty input leaves the
        ' previous results in place.
        If e.KeyValue = Keys.Enter Then
            Dim SearchString As String = TBSuche.Text.Trim
            If Not SearchString = "" Then
                Suchen(SearchString)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Highlightet ein Wort auf einer Seite in gelb.
    ''' </summary>
    ''' <param name="fullrange">Kompletter Range vom Text.</param>
    ''' <param name="s">String, der gesucht wird.</param>
    ''' <remarks></remarks>
    Public Sub Markieren(ByVal fullrange As IHTMLTxtRange, ByVal s As String)
        '
        ' we use the findText method to search for the specific text we want
        ' to highlight.  Use a cursor to enumerate all instances
        '
        Dim AlleWoerter As String() = s.Split(" ")
        ' Counts highlights over all words; the total is written to Me.Text.
        Dim z As Integer = 0
        For Each Suchstring As String In AlleWoerter
            ' Repeated spaces give empty parts, which are skipped as in Suchen.
            If Suchstring = "" Then Continue For
            Dim r As IHTMLTxtRange
            Dim found As Boolean

            ' Each word starts from a fresh copy of the full range, so the words are searched
            ' independently.
            r = fullrange.duplicate()
            found = r.findText(Suchstring, 0, If(CBGanzeWoerter.Checked, 2, 0))
            Do While found = True
                ' we need to move our current selection to the returned range
                ' here; by using the "EndToEnd" method we keep the next search
                ' starting at the end of the last
                '
                r.pasteHTML("<span style='background-color: rgb(51, 153,255); color: white'>" & r.text & "</span>")
                r.setEndPoint("EndToEnd", fullrange)
                ' Moving the start one word forward lets the next findText begin after the text
                ' just wrapped.
                r.moveStart("word", 1)

                found = r.findText(Suchstring, 0, If(CBGanzeWoerter.Checked, 2, 0))
                z += 1
            Loop
        Next
        Me.Text = z.ToString
    End Sub

    ''' <summary>
    ''' Fokussiert das gesuchte Wort auf der angezeigten HTML-Seite
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub WebbrowserAnzeige_DocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs)

        Dim WB As WebBrowser = Nothing
        ' The host supplies the browser through this event. Without a handler, nothing is
        ' highlighted.
        RaiseEvent getWebbrowser(WB)
        If WB Is Nothing Then Exit Sub
        Dim doc As IHTMLDocument2 = WB.Document.DomDocument
        Dim body As IHTMLBodyElement = doc.body



        Dim range As IHTMLTxtRange = body.createTextRange()

        Markieren(range, Gesuchtes_Wort.Trim)

        ' Removed after one run, so only the page opened from the list is highlighted, not later
        ' navigations.
        RemoveHandler WB.DocumentCompleted, AddressOf WebbrowserAnzeige_DocumentCompleted
    End Sub

    ''' <summary>
    ''' Laden der HTML-Seite und highlighten des Suchbegriffes.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub LBSuche_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LBSuche.SelectedIndexChanged

        ' Nothing when the list was cleared or has no selection.
        Dim HelpIC As classHilfeInfo.cInfos.cSuchInfo = LBSuche.SelectedItem
        If Not HelpIC Is Nothing Then


            Dim WB As WebBrowser = Nothing
            RaiseEvent getWebbrowser(WB)
            If WB Is Nothing Then Exit Sub
            ' Attached before Navigate so that the completion of this page is caught; once, even
            ' when an earlier page from the list has not completed yet.
            RemoveHandler WB.DocumentCompleted, AddressOf WebbrowserAnzeige_DocumentCompleted
            AddHandler WB.DocumentCompleted, AddressOf WebbrowserAnzeige_DocumentCompleted
            WB.Navigate(Webaufruf_zusammenbauen(HelpIC.HTMLDatei))

        End If

    End Sub

End Class
