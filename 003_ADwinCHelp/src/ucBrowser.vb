' Hosts several WebBrowser tabs in one control. Each tab is a ClassBrowserButton in the TSBrowser
' tool strip that carries its own WebBrowser, and a plus button next to them adds new tabs.
' doCheck selects a tab and doClose removes one, choosing a neighbour when the selected tab goes;
' both keep the back/forward buttons and close boxes in step. Every navigation passes through
' WB_Navigating, which turns #OpenExample links into OpenInNewEditor events, lets the parent
' cancel through Navigating, switches to a tab already showing the URL, or moves the request into
' an empty tab. Every item in TSBrowser must be a ClassBrowserButton, because the loops cast each
' item to that type.
Imports System.Windows.Forms
Imports mshtml
Imports ADwin.Driver

Partial Public Class ucBrowser



#Region " Start-Informationen aus Parent "
    Public Sub New()
        Me.InitializeComponent()
        Me.TSBrowser.Renderer = New cADwinRendererWebBrowser
        ' The images are assigned on the ClassBrowserButton type and on the renderer type, not on
        ' one instance, and this happens before the first buttons are built.
        ClassBrowserButton.imageEnabled = Me.ILReiter.Images(0)
        ClassBrowserButton.imageDisabled = Me.ILReiter.Images(1)
        cADwinRendererWebBrowser.OverFlowButton = Me.ILReiter.Images(2)
        ' The plus button is added first, so it starts at index 0 and the first tab follows it.
        ' doCheck and WB_Navigated can later move a tab in front of it.
        Me.PlusButton_erzeugen()
        BrowserButton_erzeugen()
    End Sub

    Public Event OpenInNewEditor(ByVal owner As Control, ByVal S As String, ByVal Parameter As String)
    Public Letzte_URL As String = ""
#End Region

#Region " PlusToolStrip erzeugen "


    Private Sub PlusButton_erzeugen()
        ' Built with Nothing instead of PBrowser, unlike the tabs made in BrowserButton_erzeugen.
        Dim ClassBrowserButton As New ClassBrowserButton(Nothing)
        AddHandler ClassBrowserButton.Click, AddressOf Plus_Click
        Me.TSBrowser.Items.Add(ClassBrowserButton)
    End Sub

    Private Sub Plus_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        BrowserButton_erzeugen()
    End Sub

#End Region

#Region " WebBrowser Control erzeugen "
    Public Sub BrowserButton_erzeugen()
        Dim ClassBrowserButton As New ClassBrowserButton(Me.PBrowser)

        Me.TSBrowser.Items.Add(ClassBrowserButton)
        ' doCheck on the next lines reapplies this with Count > 2. Because the plus button is
        ' counted, that means close boxes appear only when at least two tabs exist.
        ClassBrowserButton.enable_Closebox = Me.TSBrowser.Items.Count > 1

        AddHandler ClassBrowserButton.doCheck, AddressOf doCheck
        AddHandler ClassBrowserButton.doClose, AddressOf doClose

        ' Selects the new tab before its browser events are wired, so a freshly created tab is
        ' always the current one.
        doCheck(ClassBrowserButton)

        AddHandler ClassBrowserButton.Webbrowser.Navigated, AddressOf WB_Navigated
        AddHandler ClassBrowserButton.Webbrowser.Navigating, AddressOf WB_Navigating
        AddHandler ClassBrowserButton.Webbrowser.NewWindow, AddressOf WB_NewWindow
        AddHandler ClassBrowserButton.Webbrowser.DocumentCompleted, AddressOf WB_DocumentCompleted

    End Sub

    ''' <summary>
    ''' Rewrites every link whose href holds the #ADwinDir# placeholder, using the directory from
    ''' ADwinSystem.GetBtlDirectory. A trailing backslash is ensured, so for "C:\X" the text
    ''' "#ADwinDir#a.bas" becomes "C:\X\a.bas".
    ''' </summary>
    Private Sub WB_DocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs)
        Try
            Dim WB As WebBrowser = CType(sender, WebBrowser)
            Dim HTMLDokument As mshtml.IHTMLDocument2 = CType(WB.Document.DomDocument, mshtml.IHTMLDocument2)

            Dim l As mshtml.HTMLAnchorElement
            For Each l In HTMLDokument.links
                With CType(l, DispHTMLAnchorElement)
                    If .href.IndexOf("#ADwinDir#") > -1 Then
                        Dim strADwinDir As String = ADwinSystem.GetBtlDirectory
                        If strADwinDir.EndsWith("\") = False Then
                            strADwinDir = strADwinDir & "\"
                        End If
                        ' The whole outerHTML of the anchor is replaced, so the placeholder is
                        ' swapped wherever it appears in the tag, not only in href.
                        .outerHTML = CType(l, DispHTMLAnchorElement).outerHTML.Replace("#ADwinDir#", strADwinDir)
                    End If
                End With
            Next

        Catch ex As Exception
            ' Any failure, such as a document without links or DOM access that fails, is shown in
            ' a message box and not passed on.
            MessageBox.Show(ex.Message, "DocumentComplete")
        End Try
    End Sub

    ''' <summary>
    ''' The first pass checks only sender, updates the back/forward buttons for it and refreshes
    ''' every close box. The second pass moves the checked tab to index 0 when it has overflowed
    ''' into the drop-down, so the selected tab stays visible.
    ''' </summary>
    Public Sub doCheck(ByVal sender As ClassBrowserButton)
        Dim ClassBrowserButton As ClassBrowserButton
        For Each ClassBrowserButton In Me.TSBrowser.Items
            If ClassBrowserButton.isPlusButton Then
                Continue For
            End If
            If ClassBrowserButton Is sender Then
                ClassBrowserButton.Checked = True
                Me.VorZurueck_einstellen(ClassBrowserButton)
            Else
                ClassBrowserButton.Checked = False
            End If
            ClassBrowserButton.enable_Closebox = Me.TSBrowser.Items.Count > 2
        Next
        For Each ClassBrowserButton In Me.TSBrowser.Items
            If ClassBrowserButton.isPlusButton Then
                Continue For
            End If
            If ClassBrowserButton.Checked Then
                If ClassBrowserButton.IsOnDropDown Then
                    Me.TSBrowser.Items.Remove(ClassBrowserButton)
                    Me.TSBrowser.Items.Insert(0, ClassBrowserButton)
                End If
                ' Stops right after the move, so the loop does not continue over the reordered
                ' collection.
                Exit For
            End If
        Next
    End Sub

    Private Sub VorZurueck_einstellen(ByVal TSB As ClassBrowserButton)

        Dim WB As WebBrowser = TSB.Webbrowser
        Me.TSBZurueck.Enabled = WB.CanGoBack
        Me.TSBvor.Enabled = WB.CanGoForward
    End Sub

    ''' <summary>
    ''' Returns the first checked tab and skips the plus button. It returns Nothing when no tab is
    ''' checked, for example while the strip is being rebuilt.
    ''' </summary>
    Public Function aktueller_Button() As ClassBrowserButton

        For i As Integer = 0 To Me.TSBrowser.Items.Count - 1

            Dim ClassBrowserButton As ClassBrowserButton = CType(Me.TSBrowser.Items(i), ClassBrowserButton)
            If ClassBrowserButton.isPlusButton Then Continue For
            If ClassBrowserButton.Checked Then
                Return ClassBrowserButton
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Prefers the first tab that has never navigated (Url is Nothing) and otherwise falls back to
    ''' the current tab.
    ''' </summary>
    Public Function neuer_oder_aktueller_Button() As ClassBrowserButton
        For i As Integer = 0 To Me.TSBrowser.Items.Count - 1

            Dim ClassBrowserButton As ClassBrowserButton = CType(Me.TSBrowser.Items(i), ClassBrowserButton)
            If ClassBrowserButton.isPlusButton Then Continue For
            If ClassBrowserButton.Webbrowser.Url Is Nothing Then
                Return ClassBrowserButton
            End If
        Next
        Return Me.aktueller_Button
    End Function

    Public Function aktueller_Webbrowser() As WebBrowser

        Return Me.aktueller_Button.Webbrowser
    End Function

    Public Sub Navigate(ByVal UrlString As String, ByVal NewWindow As Boolean)
        Dim ClassBrowserButton As ClassBrowserButton = Nothing
        Dim neu_erzeugt As Boolean = False
        If NewWindow Then
            ClassBrowserButton = Me.SucheLeerenBrowser

            If ClassBrowserButton Is Nothing Then
                Me.BrowserButton_erzeugen()
                neu_erzeugt = True
            End If
        End If
        ClassBrowserButton = Me.neuer_oder_aktueller_Button
        ' Navigating in a non-empty tab passes through WB_Navigating. Because
        ' neuer_oder_aktueller_Button has already returned any empty tab, no empty tab is left to
        ' redirect to, so the page opens in place unless its URL is already open elsewhere.
        ClassBrowserButton.Webbrowser.Navigate(UrlString)
        Me.Letzte_URL = UrlString
        If NewWindow Then
            If neu_erzeugt Then
                ' A tab created here that still reports no Url right after Navigate is closed
                ' again, for instance after WB_Navigating cancelled the request. Since doCheck
                ' made it the checked tab, doClose takes its neighbour branch.
                If ClassBrowserButton.Webbrowser.Url Is Nothing Then
                    Me.doClose(ClassBrowserButton)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' An unchecked tab is simply detached and removed. A checked tab first picks a neighbour to
    ''' select. Index counts positions in the strip including the plus button, because it grows on
    ''' every item.
    ''' </summary>
    Public Sub doClose(ByVal sender As ClassBrowserButton)
        If sender.Checked = False Then
            sender.Webbrowser.Parent = Nothing
            Me.TSBrowser.Items.Remove(sender)

            Dim ClassBrowserButton As ClassBrowserButton
            For Each ClassBrowserButton In Me.TSBrowser.Items
                If ClassBrowserButton.isPlusButton Then
                    Continue For
                End If
                ClassBrowserButton.enable_Closebox = Me.TSBrowser.Items.Count > 2
            Next

        Else
            Dim Index As Integer = 0
            Dim NewCheckedItem As ClassBrowserButton
            For Each ClassBrowserButton As ClassBrowserButton In Me.TSBrowser.Items
                If Not ClassBrowserButton.isPlusButton Then
                    If ClassBrowserButton Is sender Then
                        If (Index + 1) < Me.TSBrowser.Items.Count Then
                            NewCheckedItem = CType(Me.TSBrowser.Items(Index + 1), ClassBrowserButton)

                        Else
                            NewCheckedItem = CType(Me.TSBrowser.Items(Index - 1), ClassBrowserButton)
                        End If
                        ' The plus button is no tab: the tab past it is taken, or, past the end,
                        ' the tab before the closed one.
                        If NewCheckedItem.isPlusButton Then
                            ' Mirrors the closed position around the plus button. For [A, plus, B,
                            ' C], closing A (Index 0) finds plus at 1, so Nachbar = 2*1-0 = 2,
                            ' which is B. For [A, plus, B], closing B (Index 2) finds plus at 1,
                            ' so Nachbar = 0, which is A.
                            Dim Nachbar As Integer = 2 * Me.TSBrowser.Items.IndexOf(NewCheckedItem) - Index
                            If Nachbar >= Me.TSBrowser.Items.Count Then Nachbar = Index - 1
                            NewCheckedItem = CType(Me.TSBrowser.Items(Nachbar), ClassBrowserButton)
                        End If

                        ClassBrowserButton.Webbrowser.Parent = Nothing
                        Me.TSBrowser.Items.Remove(ClassBrowserButton)
                        Me.doCheck(NewCheckedItem)
                        Exit For
                    End If
                End If
                Index = Index + 1
            Next
        End If
    End Sub
    Public Event Navigated(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserNavigatedEventArgs)

    Private Sub WB_Navigated(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserNavigatedEventArgs)

        ' Refreshes the buttons for the current tab, which need not be the sender, because
        ' background tabs also raise Navigated.
        Me.VorZurueck_einstellen(Me.aktueller_Button)
        Dim ClassBrowserButton As ClassBrowserButton = Me.aktueller_Button
        If ClassBrowserButton.Checked Then
            If ClassBrowserButton.IsOnDropDown Then
                Me.TSBrowser.Items.Remove(ClassBrowserButton)
                Me.TSBrowser.Items.Insert(0, ClassBrowserButton)
            End If
        End If

        ' The parent is told only after the tab order and the back/forward buttons are updated.
        RaiseEvent Navigated(sender, e)
    End Sub

    Public Event Navigating(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserNavigatingEventArgs)

    ''' <summary>
    ''' An empty tab is one whose browser has never navigated (Url is Nothing). The first such tab
    ''' in strip order is returned, or Nothing if there is none.
    ''' </summary>
    Public Function SucheLeerenBrowser() As ClassBrowserButton
        Dim ClassBrowserButton As ClassBrowserButton

        For Each ClassBrowserButton In Me.TSBrowser.Items
            If ClassBrowserButton.isPlusButton Then
                Continue For
            End If
            If ClassBrowserButton.Webbrowser.Url Is Nothing Then
                Return ClassBrowserButton
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Compares with the Uri equality operator and selects the matching tab as a side effect.
    ''' Navigating to the URL a tab already shows, including its own, therefore finds a match.
    ''' </summary>
    Public Function URL_Schon_Offen(ByVal URL As System.Uri) As Boolean
        Dim ClassBrowserButton As ClassBrowserButton

        For Each ClassBrowserButton In Me.TSBrowser.Items
            If ClassBrowserButton.isPlusButton Then
                Continue For
            End If
            If Not ClassBrowserButton.Webbrowser.Url Is Nothing Then
                If ClassBrowserButton.Webbrowser.Url = URL Then
                    Me.doCheck(ClassBrowserButton)
                    Return True
                End If
            End If
        Next
        Return False
    End Function


#Region "OpenExample anch-Funktion"
    ''' <summary>
    ''' anch runs from "#OpenExample" to the end of Link and is found case-insensitively. The href
    ''' search at 273 is case-sensitive, however. Only an anchor inside a div with class "example"
    ''' produces text.
    ''' </summary>
    Public Sub OpenExample(ByVal Link As String, ByVal WB As WebBrowser)
        Dim pos As Integer = Link.ToUpper.IndexOf("#OpenExample".ToUpper)
        Dim anch As String = Link.Substring(pos)
        Try
            Dim HTMLDokument As mshtml.IHTMLDocument2 = CType(WB.Document.DomDocument, mshtml.IHTMLDocument2)

            Dim l As mshtml.HTMLAnchorElement
            For Each l In HTMLDokument.links
                With CType(l, DispHTMLAnchorElement)
                    If .href.IndexOf(anch) > -1 Then
                        Dim n() As String = .name.Split(" "c)
                        Dim parent As mshtml.IHTMLElement = .parentElement
                        Dim DivTest As Boolean = TypeOf parent Is mshtml.HTMLDivElementClass
                        ' Climbs ancestors until one whose type name contains "HTMLDivElement", so
                        ' the anchor may sit deep inside the example block.
                        Do While Not parent.toString.IndexOf("HTMLDivElement") > -1
                            parent = parent.parentElement
                        Loop
                        Dim DIV As mshtml.HTMLDivElement = CType(parent, mshtml.HTMLDivElement)
                        If CType(DIV, mshtml.DispHTMLDivElement).className = "example" Then
                            Dim text As String = ""
                            Dim DivChild As mshtml.IHTMLDOMNode = CType(DIV, mshtml.DispHTMLDivElement).firstChild
                            ' Only direct PRE children of the div are collected, each followed by
                            ' CRLF, in document order.
                            Do While Not DivChild Is Nothing
                                If TypeOf DivChild Is mshtml.HTMLBlockElement Then
                                    Dim preDivChild As mshtml.HTMLBlockElement = CType(DivChild, mshtml.HTMLBlockElement)
                                    If CType(preDivChild, mshtml.DispHTMLBlockElement).nodeName = "PRE" Then
                                        Console.WriteLine(CType(preDivChild, mshtml.DispHTMLBlockElement).innerText)
                                        text += CType(preDivChild, mshtml.DispHTMLBlockElement).innerText & vbCrLf
                                    End If
                                End If
                                DivChild = DivChild.nextSibling
                            Loop

                            ' Blank collections raise no event. The anchor's name is passed as the
                            ' editor parameter.
                            If text.Trim <> "" Then
                                RaiseEvent OpenInNewEditor(Me, text, CType(l, mshtml.DispHTMLAnchorElement).name)
                            End If

                        End If
                    End If
                End With
            Next

        Catch exp As Exception
            MessageBox.Show(exp.Message & vbCrLf & exp.StackTrace, "Exception")
        End Try
    End Sub

#End Region

#Region "Date wird gedownloadet und Pfade ersetzt"
    ''' <summary>
    ''' Example links are cancelled and handed to OpenExample with the browser that raised the
    ''' event.
    ''' </summary>
    Private Sub WB_Navigating(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserNavigatingEventArgs)
        If e.Url.ToString.ToUpper.IndexOf("#OpenExample".ToUpper) > -1 Then
            e.Cancel = True
            Me.OpenExample(e.Url.ToString, CType(sender, WebBrowser))
        Else
            ' Uebergabeparameter an ParentForm
            RaiseEvent Navigating(sender, e)

            If e.Cancel = False Then
                ' A URL already shown in some tab switches to that tab instead of loading twice.
                If Me.URL_Schon_Offen(e.Url) = True Then
                    e.Cancel = True
                ElseIf Not CType(sender, WebBrowser).Url Is Nothing Then
                    Dim WB As ClassBrowserButton = Me.SucheLeerenBrowser()
                    If Not WB Is Nothing Then
                        WB.Webbrowser.Navigate(e.Url)
                        e.Cancel = True
                    End If
                End If
            End If
        End If
    End Sub

    
#End Region

    ''' <summary>
    ''' The print, preview, back and forward handlers all act on aktueller_Webbrowser, the checked
    ''' tab.
    ''' </summary>
    Private Sub TSBPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSBPrint.Click
        Me.aktueller_Webbrowser.ShowPrintDialog()
    End Sub

    Private Sub TSBPrintPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSBPrintPreview.Click
        Me.aktueller_Webbrowser.ShowPrintPreviewDialog()
    End Sub

    Private Sub TSBZurueck_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSBZurueck.Click
        Me.aktueller_Webbrowser.GoBack()
    End Sub

    Private Sub TSBvor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSBvor.Click
        Me.aktueller_Webbrowser.GoForward()
    End Sub

    ''' <summary>
    ''' Raises Synchronize with the URL of the checked tab and returns early if that tab has no Url
    ''' yet.
    ''' </summary>
    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        Dim ClassBrowserButton As ClassBrowserButton
        For Each ClassBrowserButton In Me.TSBrowser.Items
            If ClassBrowserButton.Checked Then
                If ClassBrowserButton.Webbrowser.Url Is Nothing Then Exit Sub
                If ClassBrowserButton.Webbrowser.Url.ToString.Trim <> "" Then
                    RaiseEvent Synchronize(ClassBrowserButton.Webbrowser.Url)
                End If
            End If
        Next
    End Sub
    Public Event Synchronize(ByVal URL As System.Uri)


    ''' <summary>
    ''' When a page asks for a new window, the focused element is read as an anchor. An href
    ''' starting with "its" opens in a tab through Navigate(..., True) and the popup is cancelled.
    ''' </summary>
    Private Sub WB_NewWindow(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)

        Try
            Dim URLAddress As String
            Dim l As HTMLAnchorElement = CType(CType(sender, WebBrowser).Document.ActiveElement.DomElement, HTMLAnchorElement)
            URLAddress = CType(l, DispHTMLAnchorElement).href.ToString
            If URLAddress.StartsWith("its") Then
                Me.Navigate(URLAddress, True)
                e.Cancel = True
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Event HelpHistory(ByVal sender As Object)

#End Region

    ''' <summary>
    ''' Shows or hides the help-history button together with the TSLAufruf label.
    ''' </summary>
    Public Sub HelpHistoryOnOFF(ByVal [on] As Boolean)
        Me.TSBHelpHistory.Visible = [on]
        Me.TSLAufruf.Visible = [on]
    End Sub

    Private Sub TSBHelpHistory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSBHelpHistory.Click
        RaiseEvent HelpHistory(Me)
    End Sub

End Class
