Imports System.Reflection
Imports ADwinCHelp
Imports Info = ADwinCHelp.classHilfeInfo.cInfos

''' <summary>The help window of the fixture, with the sample help file.</summary>
<Collection("Hilfe")>
Public Class HelpWindowTests
    Private ReadOnly H As HelpFixture
    ''' <summary>
    ''' xUnit hands every instance of this class the collection's single fixture, so all tests share
    ''' one help window; calling Laden here reloads the sample help file before each test, whatever
    ''' file or page an earlier test left behind.
    ''' </summary>
    Public Sub New(ByVal H As HelpFixture)
        Me.H = H
        H.Laden()
    End Sub

    ''' <summary>
    ''' Reads the browser panel's last URL through the fixture, because the form's controls belong
    ''' to the fixture's UI thread.
    ''' </summary>
    Private ReadOnly Property URL As String
        Get
            Return H.UI(Function() H.F.UcBrowser1.Letzte_URL)
        End Get
    End Property

    <Fact>
    Public Sub Contents_click_opens_topic_and_collapses_and_expands_all()
        ' All steps run in one UI call, so the selection, the button clicks and the expanded
        ' states are read on the owning thread with nothing else run in between.
        H.UI(Sub()
                 Dim TV As TreeView = H.F.UcInhalt1.TV
                 ' Only setting SelectedNode, with no click, must be enough to open the first
                 ' topic under the "Funktionen" book, which is par.htm inside the loaded file.
                 TV.SelectedNode = TV.Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = "Funktionen").Nodes(0)
                 Assert.EndsWith("::/par.htm", H.F.UcBrowser1.Letzte_URL)
                 ' ToolStripButton3 is expected to expand every top-level book and
                 ' ToolStripButton2 to collapse them again; only top-level nodes that have
                 ' children are checked.
                 H.F.UcInhalt1.ToolStripButton3.PerformClick()
                 Dim Buecher = TV.Nodes.Cast(Of TreeNode).Where(Function(n) n.Nodes.Count > 0).ToList
                 Assert.True(Buecher.All(Function(n) n.IsExpanded))
                 H.F.UcInhalt1.ToolStripButton2.PerformClick()
                 Assert.False(Buecher.Any(Function(n) n.IsExpanded))
             End Sub)
    End Sub

    <Fact>
    Public Sub Index_types_ahead_and_see_also_jumps_to_its_target()
        ' The selected index entry's title; it must be read through H.UI because the list box
        ' lives on the UI thread.
        Dim Gewaehlt As Func(Of String) = Function() CType(H.F.UcIndex1.LB.SelectedItem, Info.cIndexInfo).Titel
        ' Typing alone, with no Enter, must select the first entry that starts with the text, so
        ' "pin" selects "Pinbelegung" and opens its page.
        H.UI(Sub() H.F.UcIndex1.TBSuche.Text = "pin")
        Assert.Equal("Pinbelegung", H.UI(Gewaehlt))
        Assert.EndsWith("::/ica_pro2.htm", URL)
        ' "FPar" is a See Also entry, so the selection moves on to the entry it names, "Par", and
        ' that entry's page par.htm is opened.
        H.UI(Sub() H.F.UcIndex1.TBSuche.Text = "FPar")
        Assert.Equal("Par", H.UI(Gewaehlt))
        Assert.EndsWith("::/par.htm", URL)
    End Sub

    <Fact>
    Public Sub Index_entries_that_name_each_other_end_the_jump()
        ' Two entries whose See Also targets name each other, A to B and B to A, so following the
        ' targets without a stop would loop.
        Dim I As New Info
        I.IndexInfos.AddRange({New Info.cIndexInfo("A", "B", 1), New Info.cIndexInfo("B", "A", 1)})
        Assert.Equal("A", H.UI(Function()
                                   ' A new index control outside the form; CreateControl gives it
                                   ' a handle so that setting SelectedIndex raises its selection
                                   ' handling, and the jump is expected to end with A still
                                   ' selected.
                                   Using U As New ucIndex
                                       U.CreateControl()
                                       U.Init(I)
                                       U.LB.SelectedIndex = 0
                                       Return CType(U.LB.SelectedItem, Info.cIndexInfo).Titel
                                   End Using
                               End Function))
    End Sub

    <Fact>
    Public Sub Page_in_the_install_folder_is_no_help_page()
        ' The result is upper-cased before the check, so the install-folder marker is caught
        ' however its letters are cased, here "#ADwinDir#".
        Assert.DoesNotContain("#ADWINDIR#", mGlobal.Webaufruf_zusammenbauen("#ADwinDir#Doc\a.pdf").ToUpper)
    End Sub

    <Fact>
    Public Sub Search_lists_pages_with_all_words_and_whole_words_only_on_request()
        ' Sets the whole-words box, types the query and presses Enter, then joins the result
        ' titles with "|" so that a single string comparison also checks their order.
        Dim Suche As Func(Of String, Boolean, String) =
            Function(Text, Ganz) H.UI(Function()
                                          Dim S As ucSuche = H.F.UcSuche1
                                          S.CBGanzeWoerter.Checked = Ganz
                                          S.TBSuche.Text = Text
                                          ' OnKeyDown is called by reflection, as a real key press
                                          ' would reach the text box.
                                          HelpFixture.Taste(S.TBSuche, Keys.Enter)
                                          Return String.Join("|", S.LBSuche.Items.Cast(Of Object))
                                      End Function)
        ' "zeit  PROZESS" has a double space and mixed case: the test expects two words, matched
        ' without regard to case, and only pages that hold both; with whole words on, "Einführung
        ' ADwinC" drops out.
        Assert.Equal("Einführung ADwinC|Sleep|P_Sleep", Suche("zeit  PROZESS", False))
        Assert.Equal("Sleep|P_Sleep", Suche("zeit  PROZESS", True))
        ' "proz" is no whole word anywhere, but as part of words it is found on six pages.
        Assert.Equal("", Suche("proz", True))
        Assert.Equal(6, Suche("proz", False).Split("|"c).Length)
    End Sub

    <Fact>
    Public Sub Commands_tabs_take_their_pages_and_ica_links_open_the_pin_window()
        ' A page inside the help file is addressed as its:, then the file's full path, then ::/
        ' and the page name.
        Dim Basis As String = "its:" & H.Hilfedatei & "::/"
        H.UI(Sub()
                 Dim B As ucBefehle = H.F.UcBefehle1
                 ' Each help file loaded so far: still one handler for the links of the help page.
                 Dim Handler = CType(GetType(ucBrowser).GetField("NavigatingEvent", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(H.F.UcBrowser1), [Delegate])
                 ' Laden has already run once for each test, so a single delegate shows that
                 ' reloading a file does not add another Navigating handler.
                 Assert.Single(Handler.GetInvocationList())
                 Assert.Equal({"Gold II", "Pro"}, B.TC.TabPages.Cast(Of TabPage).Select(Function(t) t.Text))
                 ' Navigieren returns True when the handler cancels: the Pro topic page is not
                 ' shown in the help browser, but the main tabs switch to the commands page with
                 ' its "Pro" tab selected.
                 Assert.True(HelpFixture.Navigieren(H.F.UcBrowser1.aktueller_Webbrowser, Basis & "TiCoBasic_Pro-Thema_ger.htm"))
                 Assert.Same(H.F.TPBefehle, H.F.TC.SelectedTab)
                 Assert.Equal("Pro", B.TC.SelectedTab.Text)
                 ' An ica link in the first commands tab is cancelled as well and opens the pin
                 ' form; the form is hidden again, since it stays open for later tests.
                 Assert.True(HelpFixture.Navigieren(CType(B.TC.TabPages(0).Controls(0), WebBrowser), Basis & "ica_pro2.htm"))
                 Dim Pin As FPinbelegung = Application.OpenForms.OfType(Of FPinbelegung).Single()
                 Assert.True(Pin.Visible)
                 Pin.Hide()
             End Sub)
    End Sub

    <Fact>
    Public Sub Browser_tabs_plus_close_and_overflow()
        H.UI(Sub()
                 Dim B As ucBrowser = H.F.UcBrowser1
                 ' The tab buttons without the plus button; it is a function because the strip's
                 ' items change after every click or close.
                 Dim Reiter As Func(Of List(Of ClassBrowserButton)) = Function() B.TSBrowser.Items.OfType(Of ClassBrowserButton).Where(Function(x) Not x.isPlusButton).ToList
                 Dim Plus As ClassBrowserButton = B.TSBrowser.Items.OfType(Of ClassBrowserButton).Single(Function(x) x.isPlusButton)
                 Dim n As Integer = Reiter().Count
                 ' The new tab becomes current, and only the current tab's browser sits in
                 ' PBrowser, while every other tab's browser has no parent.
                 Plus.PerformClick()
                 Dim Neu As ClassBrowserButton = B.aktueller_Button
                 Assert.Equal(n + 1, Reiter().Count)
                 Assert.Same(B.PBrowser, Neu.Webbrowser.Parent)
                 Assert.True(Reiter().Where(Function(x) x IsNot Neu).All(Function(x) x.Webbrowser.Parent Is Nothing))
                 ' The close box of the checked tab: the tab goes, its neighbour is checked.
                 B.TSBrowser.Refresh()
                 ' After Refresh has laid out the strip, ImageRect holds the close box, and a
                 ' mouse-up 2 pixels inside it closes the tab.
                 Maus(Neu, Neu.ImageRect.X + 2, Neu.ImageRect.Y + 2)
                 Assert.Equal(n, Reiter().Count)
                 Assert.True(B.aktueller_Button IsNot Nothing AndAlso B.aktueller_Button IsNot Neu)
                 ' The first tab the overflow moves to the front lands ahead of the plus button:
                 ' closed there, a tab stays checked.
                 For i As Integer = 1 To 15
                     Plus.PerformClick()
                     If B.TSBrowser.Items(0) Is B.aktueller_Button Then Exit For
                 Next
                 Assert.Same(Plus, B.TSBrowser.Items(1))
                 B.doClose(B.aktueller_Button)
                 Assert.NotNull(B.aktueller_Button)
                 ' More tabs than the strip holds: one picked from the overflow list moves to the front.
                 For i As Integer = 1 To 15
                     Plus.PerformClick()
                 Next
                 ' PerformLayout decides which items overflow, and showing the drop-down is what
                 ' makes IsOnDropDown true for them.
                 B.TSBrowser.PerformLayout()
                 B.TSBrowser.OverflowButton.ShowDropDown()
                 Dim Versteckt As ClassBrowserButton = Reiter().First(Function(x) x.IsOnDropDown)
                 ' A mouse-up at -1, -1 lies outside every close box, so it counts as a plain
                 ' selection of the hidden tab.
                 Maus(Versteckt, -1, -1)
                 B.TSBrowser.OverflowButton.HideDropDown()
                 Assert.Same(Versteckt, B.aktueller_Button)
                 Assert.Same(Versteckt, B.TSBrowser.Items(0))
                 ' Every tab past the first n is closed so that later tests find the strip as they
                 ' expect it.
                 For Each R As ClassBrowserButton In Reiter().Skip(n)
                     B.doClose(R)
                 Next
             End Sub)
    End Sub

    <Fact>
    Public Sub HelpDebug_in_the_ETC_key_shows_the_call_history()
        Dim Pfad As String = "Software\Jäger Meßtechnik GmbH\ADwin\ETC"
        ' CreateSubKey opens the key or creates it; the Finally block removes only the value, so
        ' the key itself can remain.
        Dim Key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(Pfad)
        Key.SetValue("HelpDebug", "True")
        Try
            ' The setting must be in place before a new FHilfe is built, so the history button is
            ' checked on a fresh form, which is disposed at once.
            Assert.True(H.UI(Function()
                                 Using F As New FHilfe
                                     Return F.UcBrowser1.TSBHelpHistory.Available
                                 End Using
                             End Function))
        Finally
            Key.DeleteValue("HelpDebug")
            Key.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Text_box_leaves_keys_but_Escape_to_normal_handling()
        ' ProcessCmdKey is protected, so it is invoked by reflection with an empty Message; its
        ' result tells whether the box took the key itself.
        Dim Taste As MethodInfo = GetType(ToolStripTextBoxEx).GetMethod("ProcessCmdKey", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim Behandelt As Func(Of Keys, Boolean) = Function(K) H.UI(Function() CBool(Taste.Invoke(New ToolStripTextBoxEx, {New Message, K})))
        ' Enter and Ctrl+C return False and go on to normal handling; of the keys tried, only
        ' Escape is taken.
        Assert.False(Behandelt(Keys.Enter))
        Assert.False(Behandelt(Keys.Control Or Keys.C))
        Assert.True(Behandelt(Keys.Escape))
    End Sub

    ''' <summary>
    ''' Raises OnMouseUp directly with a left click at X, Y in the button's own coordinates.
    ''' </summary>
    Private Shared Sub Maus(ByVal Reiter As ClassBrowserButton, ByVal X As Integer, ByVal Y As Integer)
        GetType(ClassBrowserButton).GetMethod("OnMouseUp", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Reiter, {New MouseEventArgs(MouseButtons.Left, 1, X, Y, 0)})
    End Sub

    <Fact>
    Public Sub OpenExample_link_is_not_loaded_and_the_example_goes_to_the_IDE()
        Dim Empfangen As String = Nothing
        ' Records the text and the title that reach the fixture's IPC_ADwinC object, joined with
        ' "|".
        Dim Handler As IPC_ADwinC.IPC_ADwinC.Open_ExampleEventHandler = Sub(T, P) Empfangen = T & "|" & P
        AddHandler H.Ext.Open_Example, Handler
        Try
            ' The OpenExample link is expected to be cancelled, so the page is never loaded.
            Assert.True(H.UI(Function() HelpFixture.Navigieren(H.F.UcBrowser1.aktueller_Webbrowser, "its:" & H.Hilfedatei & "::/beispiel.htm#OpenExample1")))
            ' The example's text comes from the page's DOM, which Mono's browser does not give:
            ' the browser panel's event is raised as OpenExample raises it.
            H.UI(Sub()
                     ' The field behind the OpenInNewEditor event; invoking it runs the form's
                     ' handler as if the browser panel had raised the event.
                     Dim Ereignis = CType(GetType(ucBrowser).GetField("OpenInNewEditorEvent", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(H.F.UcBrowser1), [Delegate])
                     Ereignis.DynamicInvoke(H.F.UcBrowser1, "Par_1 = 1" & vbCrLf, "Beispiel1")
                 End Sub)
            Assert.Equal("Par_1 = 1" & vbCrLf & "|Beispiel1", Empfangen)
        Finally
            ' Removed so that this handler records nothing from later tests.
            RemoveHandler H.Ext.Open_Example, Handler
        End Try
    End Sub

    <Fact>
    Public Sub Example_opened_with_R_start_has_no_server_to_go_to()
        ' Started with "/R", the program has no IPC server.
        H.UI(Sub()
                 ' The server is kept and restored in Finally, because later tests in the
                 ' collection still reach the extension through it.
                 Dim Server As cIPC = mGlobal.IPC_Server
                 mGlobal.IPC_Server = Nothing
                 Try
                     Dim Ereignis = CType(GetType(ucBrowser).GetField("OpenInNewEditorEvent", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(H.F.UcBrowser1), [Delegate])
                     ' The only check is that nothing is thrown: any exception from the handler
                     ' would come back out of DynamicInvoke and the UI call and fail the test.
                     Ereignis.DynamicInvoke(H.F.UcBrowser1, "Par_1 = 1" & vbCrLf, "Beispiel1")
                 Finally
                     mGlobal.IPC_Server = Server
                 End Try
             End Sub)
    End Sub
End Class
