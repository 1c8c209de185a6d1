' User control that shows the command reference as one tab per hardware family, each tab holding a
' WebBrowser. Init rebuilds the tabs from Aktuelle_Hilfedatei, and Tab_Anlegen registers up to
' three page names (cEintrag) that share a tab's browser. Navigation inside the browsers is
' filtered. "ica" pages open in one shared FPinbelegung window, registered pages and "fzc" pages
' stay, and any other page is cancelled and handed out through doNavigate. Seite_aufrufen and
' Synchronisiere let outside code select a tab by page name or by text in a loaded document.
Imports ADwin.Driver

Public Class ucBefehle
    Private Pfad As String
    ''' <summary>
    ''' Created on the first "ica" page and reused afterwards; FPinbelegung hides rather than
    ''' closes, so the instance survives.
    ''' </summary>
    Private FPinout As FPinbelegung = Nothing
    ''' <summary>
    ''' Binds one page name to a tab and its browser; several entries can share the same tab and
    ''' browser.
    ''' </summary>
    Public Class cEintrag
        Public TabPage As TabPage
        Public Seite As String
        Public WB As WebBrowser
        Public Sub Navigate()
            ' Rebuilds the URL on each call, so it follows the current Aktuelle_Hilfedatei.
            WB.Navigate(Webaufruf_zusammenbauen(Seite))
        End Sub
        Public Sub New(ByVal TabPage As TabPage, ByVal Seite As String, ByVal WB As WebBrowser)
            Me.TabPage = TabPage
            Me.Seite = Seite
            Me.WB = WB
        End Sub
    End Class

    ''' <summary>
    ''' NewWindow is True when the link asked for a new window and False for an in-place navigation.
    ''' </summary>
    Public Delegate Sub doNavigateEventHandler(ByVal UrlString As String, ByVal NewWindow As Boolean)
    Event doNavigate As doNavigateEventHandler

    ''' <summary>
    ''' Kept in creation order; every lookup takes the first match.
    ''' </summary>
    Private Eintraege As New List(Of cEintrag)
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub
    ''' <summary>
    ''' Only Seite1 is loaded. Seite2 and Seite3 are registered as known names for Seite_aufrufen
    ''' and for navigation filtering, and an empty string skips them.
    ''' </summary>
    Public Sub Tab_Anlegen(ByVal Titel As String, ByVal Seite1 As String, ByVal Seite2 As String, ByVal Seite3 As String)
        Dim TP As New TabPage(Titel)
        Dim WB As New WebBrowser
        WB.Parent = TP
        WB.Dock = DockStyle.Fill
        Me.TC.TabPages.Add(TP)

        WB.Navigate(Webaufruf_zusammenbauen(Seite1))
        AddHandler WB.Navigating, AddressOf Me.WB_Navigating
        AddHandler WB.NewWindow, AddressOf Me.WB_NewWindow
        Me.Eintraege.Add(New cEintrag(TP, Seite1, WB))
        If Seite2 <> "" Then
            Eintraege.Add(New cEintrag(TP, Seite2, WB))
        End If
        If Seite3 <> "" Then
            Me.Eintraege.Add(New cEintrag(TP, Seite3, WB))
        End If
    End Sub


    ''' <summary>
    ''' "fzc" pages load directly into the first tab whose title starts with "Pro". Any other name,
    ''' or an "fzc" name when no such tab exists, is matched case-insensitively against the
    ''' registered names, and that entry's tab is selected and loaded. Returns False when nothing
    ''' matches.
    ''' </summary>
    Public Function Seite_aufrufen(ByVal Seite As String) As Boolean
        If Seite.StartsWith("fzc") Then
            For Each E As cEintrag In Me.Eintraege
                If E.TabPage.Text.StartsWith("Pro") Then
                    Me.TC.SelectedTab = E.TabPage
                    E.WB.Navigate(Webaufruf_zusammenbauen(Seite))
                    Return True
                End If
            Next
        End If

        For Each E As cEintrag In Me.Eintraege
            If E.Seite.ToUpper = Seite.ToUpper Then
                Me.TC.SelectedTab = E.TabPage
                E.Navigate()
                Return True
            End If
        Next
        Return False
    End Function

    Private Function Seite_Suchen(ByVal Seite As String) As Boolean
        ' Matches the way Seite_aufrufen does but without navigating. "fzc" always counts as
        ' known, even when no "Pro" tab exists.
        If Seite.StartsWith("fzc") Then
            Return True
        Else
            For Each E As cEintrag In Me.Eintraege
                If E.Seite.ToUpper = Seite.ToUpper Then
                    Return True
                End If
            Next
        End If

        Return False
    End Function
    ''' <summary>
    ''' Returns True and shows the shared pinout window for "ica" pages; the caller then cancels its
    ''' own navigation.
    ''' </summary>
    Public Function Pinbelegung(ByVal Url As Uri) As Boolean
        Dim Seite As String
        Seite = Seite_Extrahieren(Url)
        If Seite.StartsWith("ica") Then
            If FPinout Is Nothing Then
                FPinout = New FPinbelegung
            End If
            Me.FPinout.Anzeigen(Url, FHilfe)
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub WB_Navigating(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserNavigatingEventArgs)
        ' Navigations without a URL are left alone.
        If e.Url Is Nothing Then
            Return
        End If

        Dim Seite As String
        Seite = Seite_Extrahieren(e.Url)
        ' The pinout check runs first. Unknown pages are then cancelled in this browser and passed
        ' on with NewWindow False.
        If Me.Pinbelegung(e.Url) Then
            e.Cancel = True
        Else
            If Me.Seite_Suchen(Seite) = False Then
                e.Cancel = True
                RaiseEvent doNavigate(e.Url.ToString, False)
            End If
        End If

    End Sub

    Private Sub WB_NewWindow(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        ' Any failure, such as an active element that is not an anchor, is swallowed, leaving
        ' e.Cancel as it stood.
        Try

            Dim x As mshtml.DispHTMLAnchorElement
            ' The NewWindow event carries no URL, so it is read from the href of the focused
            ' anchor.
            x = CType(CType(sender, WebBrowser).Document.ActiveElement.DomElement, mshtml.DispHTMLAnchorElement)
            Dim url As String
            url = x.href.ToString

            ' Only "its" links are handled. Each one is cancelled, and of those only unknown pages
            ' are raised with NewWindow True; other schemes open their window as usual.
            If url.StartsWith("its") = True Then
                e.Cancel = True
                Dim UrlClass As New Uri(url)
                Dim Seite As String
                Seite = Seite_Extrahieren(UrlClass)
                If Pinbelegung(UrlClass) Then
                    Return
                End If

                If Me.Seite_Suchen(Seite) = False Then
                    e.Cancel = True
                    RaiseEvent doNavigate(UrlClass.ToString, True)
                End If
            End If

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' The language is "ger.htm" when the help file name contains "GER" and "eng.htm" otherwise. A
    ''' name starting with "ADBASIC" builds six tabs; any other name builds two. Call this again
    ''' whenever Aktuelle_Hilfedatei changes.
    ''' </summary>
    Public Sub Init()
        Dim AH As String = mGlobal.Aktuelle_Hilfedatei
        Dim Sprache As String
        If AH.ToUpper.IndexOf("GER") > -1 Then
            Sprache = "ger.htm"
        Else
            Sprache = "eng.htm"
        End If
        TC.TabPages.Clear()
        ' The removed tabs go with their browsers.
        For Each E As cEintrag In Eintraege
            E.TabPage.Dispose()
        Next
        ' Clears the entries so that no lookup reaches a disposed browser.
        Eintraege.Clear()
        If AH.ToUpper.StartsWith("ADBASIC") Then
            Me.Tab_Anlegen("Gold", "ADbasic_Gold-Alpha_" & Sprache, "ADbasic_Gold-Thema_" & Sprache, "")
            Me.Tab_Anlegen("Gold II", "ADbasic_Gold2-Alpha_" & Sprache, "ADbasic_Gold2-Thema_" & Sprache, "")
            Me.Tab_Anlegen("Gold III", "ADbasic_Gold3-Alpha_" & Sprache, "ADbasic_Gold3-Thema_" & Sprache, "")
            Me.Tab_Anlegen("Pro I / II", "ADbasic_Pro-Alpha_" & Sprache, "ADbasic_Pro-Thema_" & Sprache, "ADbasic_Pro-ModulUebers_" & Sprache)
            Me.Tab_Anlegen("L16", "ADbasic_L16-Alpha_" & Sprache, "ADbasic_L16-Thema_" & Sprache, "")
            Me.Tab_Anlegen("X", "ADbasic_X-Alpha_" & Sprache, "ADbasic_X-Thema_" & Sprache, "")
        Else
            Me.Tab_Anlegen("Gold II", "TiCoBasic_Gold2-Alpha_" & Sprache, "TiCoBasic_Gold2-Thema_" & Sprache, "")
            Me.Tab_Anlegen("Pro", "TiCoBasic_Pro-Alpha_" & Sprache, "TiCoBasic_Pro-Thema_" & Sprache, "TiCobasic_Pro-ModulUebers_" & Sprache)
        End If

        TC.setDoubleBufferTrue()
    End Sub

    ''' <summary>
    ''' Two passes. The first checks only the tab whose title equals ADwinSystem_lang exactly; the
    ''' second checks all tabs in order. A tab matches when Datei appears, case-sensitively, in its
    ''' browser's current document text. If no tab matches, the selection is left unchanged and
    ''' False is returned.
    ''' </summary>
    Public Function Synchronisiere(ByVal Datei As String) As Boolean

        Dim HGDatei As String = mGlobal.ADwinSystem_lang

        For Each E As cEintrag In Eintraege
            If E.TabPage.Text = HGDatei Then
                If E.WB.DocumentText.IndexOf(Datei) >= 0 Then
                    TC.SelectedTab = E.TabPage
                    Return True
                End If
            End If
        Next

        For Each E As cEintrag In Eintraege
            If E.WB.DocumentText.IndexOf(Datei) >= 0 Then
                TC.SelectedTab = E.TabPage
                Return True
            End If
        Next

        Return False
    End Function


End Class
