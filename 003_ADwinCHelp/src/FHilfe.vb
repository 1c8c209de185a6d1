' Shows a compiled help file in an embedded browser, with index, contents, search and command tabs
' beside it, and is driven from another process over IPC. The public entry points move onto the UI
' thread with Invoke and store the compiler and system values. They then try lookups in order (ID,
' name or page), falling back to a not-found target when a lookup fails. Every lookup calls Init,
' which loads the info data only when the requested help file differs from the current one, then
' reinitialises the tab controls. Load starts the IPC server, and a watchdog timer ends the
' application once the server stops answering.
Imports IPC_ADwinCHelp.IPC_ADwinCHelp

Public Class FHilfe

    ''' <summary>
    ''' Stays Nothing until Init or InfoDatei_Erzeugen runs. Init treats Nothing as its first call,
    ''' so double buffering is set and the Navigating handler is attached only then.
    ''' </summary>
    Private HilfeInfo As classHilfeInfo = Nothing

    ''' <summary>
    ''' Holds the last 20 lookup descriptions, oldest first, and is shown by the HelpHistory
    ''' handler.
    ''' </summary>
    Private History As New List(Of String)

    ''' <summary>
    ''' Also shows the entry in the browser's status label. On the 21st add, the count reaches 21
    ''' and index 0 is dropped, so the list returns to 20.
    ''' </summary>
    Private Sub Add_History(ByVal s As String)
        UcBrowser1.TSLAufruf.Text = s
        History.Add(s)
        If History.Count > 20 Then
            History.RemoveAt(0)
        End If
    End Sub

    Public Delegate Sub Hilfe_AufrufenDelegate(ByVal ADwinCompiler As eADwinCompiler, ByVal ADwinSystem As eADwinSystem, ByVal Datei As String, ByVal Aufrufe As cAufr())
    ''' <summary>
    ''' Stops at the first entry whose lookup succeeds. ID and search-term entries reach the Integer
    ''' and String overloads of Hilfe_Aufrufen. If every entry fails, or the array is empty, nothing
    ''' is shown.
    ''' </summary>
    Public Sub Hilfe_Aufrufen(ByVal ADwinCompiler As eADwinCompiler, ByVal ADwinSystem As eADwinSystem, ByVal Datei As String, ByVal Aufrufe As cAufr())
        ' Called from another thread, the method re-enters itself on the UI thread with the same
        ' arguments, and there the Else branch does the work.
        If Me.InvokeRequired Then
            Me.Invoke(New Hilfe_AufrufenDelegate(AddressOf Hilfe_Aufrufen), ADwinCompiler, ADwinSystem, Datei, Aufrufe)
        Else
            IPC_ADwinCompiler = ADwinCompiler
            IPC_ADwinSystem = ADwinSystem
            For Each A As cAufr In Aufrufe
                Select Case A.Typ
                    Case cAufr.etyp.ID
                        If Hilfe_Aufrufen(Datei, A.ID) = True Then Exit For
                    Case cAufr.etyp.Site
                        If Hilfeseite_Aufrufen(Datei, A.Text) = True Then Exit For
                    Case cAufr.etyp.Suchbegriff
                        If Hilfe_Aufrufen(Datei, A.Text) = True Then Exit For
                End Select
            Next
        End If
    End Sub

    ''' <remarks>Sollte in einem Thread laufen</remarks>
    Public Delegate Sub InfoDatei_ErzeugenDelegate(ByVal CHMDatei As String)
    ''' <summary>
    ''' Invoke means the new classHilfeInfo is built on the UI thread, whichever thread calls. It
    ''' replaces any info object Init had loaded.
    ''' </summary>
    Public Sub InfoDatei_Erzeugen(ByVal CHMDatei As String)
        If Me.InvokeRequired Then
            Me.Invoke(New InfoDatei_ErzeugenDelegate(AddressOf InfoDatei_Erzeugen), CHMDatei)
        Else
            HilfeInfo = New classHilfeInfo
            HilfeInfo.InfoDatei_erzeugen(CHMDatei)
        End If
    End Sub


#Region "Aufruf der Hilfe"
    Public Event OpenInNewEditor(ByVal Owner As Control, ByVal Text As String, ByVal Parameter As String)

    ''' <summary>
    ''' HelpDebug defaults to False when absent and switches the browser's history function on or
    ''' off.
    ''' </summary>
    Private Sub HelpHistoryAusRegistryLesen()
        Dim Reg As New ClassReg
        Reg.OpenForRead("Software\Jäger Meßtechnik GmbH\ADwin\ETC")
        UcBrowser1.HelpHistoryOnOFF(Reg.getValue("HelpDebug", False))
        Reg.close()
    End Sub

    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        Me.InitializeComponent()
        Me.HelpHistoryAusRegistryLesen()
    End Sub


    ''' <summary>
    ''' Returns True without reloading when the same file is already current. The path is resolved
    ''' against the executable's folder, so "ADwinC_ger.chm" becomes that file inside the
    ''' application directory. On a load failure, Aktuelle_Hilfedatei is reset to an empty string,
    ''' so the next call tries to load again instead of treating the file as current.
    ''' </summary>
    Public Function Init(ByVal Hilfedatei As String) As Boolean
        If HilfeInfo Is Nothing Then
            Me.TC.setDoubleBufferTrue()
            HilfeInfo = New classHilfeInfo
            AddHandler UcBrowser1.Navigating, AddressOf WB_Navigating
        End If
        If Aktuelle_Hilfedatei <> Hilfedatei Then
            Aktuelle_Hilfedatei = Hilfedatei

            ' Old search results refer to the previous file's data, so they are cleared before the
            ' new file is loaded.
            UcSuche1.Suchergebnisse_Loeschen()
            Me.Text = "ADwinC help [" & Hilfedatei & "]"
            Dim CHMDatei As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(Application.ExecutablePath), Aktuelle_Hilfedatei)
            If HilfeInfo.Infodatei_Laden(CHMDatei) Then
                UcIndex1.Init(HilfeInfo.Infos)
                UcInhalt1.Init(HilfeInfo.Infos)
                UcSuche1.Init(HilfeInfo.Infos)
                UcBefehle1.Init()
            Else
                Fehlermeldung("Error loading Help-File" & vbCrLf & Hilfedatei & vbCrLf & vbCrLf & IO.Path.GetDirectoryName(CHMDatei))
                Aktuelle_Hilfedatei = ""
                Return False
            End If
        End If

        Return True
    End Function

    Public Sub InDenVordergrund()
        If Me.WindowState <> FormWindowState.Normal Then
            Me.WindowState = FormWindowState.Normal
        End If
        ' Switching TopMost on and straight off raises the window above others without keeping it
        ' pinned on top.
        TopMost = True
        TopMost = False
        Activate()
    End Sub

    ''' <summary>
    ''' A blank URL from the ID lookup returns False so callers can fall back. Any exception is
    ''' swallowed and also yields False. Unlike the name overload, this one always calls doShow,
    ''' even when the form is already visible.
    ''' </summary>
    Public Function Hilfe_Aufrufen(ByVal Datei As String, ByVal ID As Integer) As Boolean
        Try
            Add_History("ID: " & ID.ToString)
            ' Only the file name is kept, so a directory given by the caller has no effect; Init
            ' looks next to the executable.
            Datei = System.IO.Path.GetFileName(Datei)
            If Init(Datei) Then
                Dim URL As String = HilfeInfo.Suche_Einsprung(ID)
                If URL.Trim = "" Then Return False
                UcBrowser1.Navigate(Webaufruf_zusammenbauen(URL), False)
                ' Selects the tree node matching the page the browser actually loaded.
                Synchronize(New Uri(UcBrowser1.Letzte_URL))
                doShow(Owner)
                If Me.WindowState = Windows.Forms.FormWindowState.Minimized Then
                    Me.WindowState = FormWindowState.Normal
                End If
                InDenVordergrund()
                Return True
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function

    Private Delegate Sub Hilfe_Aufrufen_IDDelegate(ByVal ADwinCompiler As eADwinCompiler, ByVal ADwinSystem As eADwinSystem, ByVal Datei As String, ByVal ID As Integer, ByVal ID_Nicht_Gefunden As Integer)
    ''' <summary>
    ''' Falls back to ID_Nicht_Gefunden when ID yields no page.
    ''' </summary>
    Public Sub Hilfe_Aufrufen_ID(ByVal ADwinCompiler As eADwinCompiler, ByVal ADwinSystem As eADwinSystem, ByVal Datei As String, ByVal ID As Integer, ByVal ID_Nicht_Gefunden As Integer)
        If Me.InvokeRequired Then
            Me.Invoke(New Hilfe_Aufrufen_IDDelegate(AddressOf Hilfe_Aufrufen_ID), ADwinCompiler, ADwinSystem, Datei, ID, ID_Nicht_Gefunden)
        Else
            IPC_ADwinCompiler = ADwinCompiler
            IPC_ADwinSystem = ADwinSystem
            If Not Hilfe_Aufrufen(Datei, ID) Then
                Hilfe_Aufrufen(Datei, ID_Nicht_Gefunden)
            End If
        End If
    End Sub


    Public Function Hilfe_Aufrufen(ByVal Datei As String, ByVal Name As String) As Boolean
        Try
            Add_History("Name: " & Name)
            Datei = System.IO.Path.GetFileName(Datei)
            If Init(Datei) Then
                Dim URL As String = HilfeInfo.Suche_Einsprung(Name)
                If URL.Trim = "" Then Return False
                UcBrowser1.Navigate(Webaufruf_zusammenbauen(URL), False)
                Synchronize(New Uri(UcBrowser1.Letzte_URL))
                If Me.Visible = False Then doShow(Owner)
                If Me.WindowState = Windows.Forms.FormWindowState.Minimized Then
                    Me.WindowState = FormWindowState.Normal
                End If
                InDenVordergrund()
                Return True
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function

    Public Delegate Sub Hilfe_Aufrufen_NameDelegate(ByVal ADwinCompiler As eADwinCompiler, ByVal ADwinSystem As eADwinSystem, ByVal Datei As String, ByVal Name As String, ByVal Name_nicht_gefunden As String, ByVal ID_nicht_gefunden As Integer)
    ''' <summary>
    ''' Tries Name, then Name_nicht_gefunden, then ID_nicht_gefunden, but the last only if it is
    ''' above zero, so 0 disables the ID fallback.
    ''' </summary>
    Public Sub Hilfe_Aufrufen_Name(ByVal ADwinCompiler As eADwinCompiler, ByVal ADwinSystem As eADwinSystem, ByVal Datei As String, ByVal Name As String, ByVal Name_nicht_gefunden As String, ByVal ID_nicht_gefunden As Integer)
        If Me.InvokeRequired Then
            Me.Invoke(New Hilfe_Aufrufen_NameDelegate(AddressOf Hilfe_Aufrufen_Name), ADwinCompiler, ADwinSystem, Datei, Name, Name_nicht_gefunden, ID_nicht_gefunden)
        Else
            IPC_ADwinCompiler = ADwinCompiler
            IPC_ADwinSystem = ADwinSystem
            If Not Hilfe_Aufrufen(Datei, Name) Then
                If Not Hilfe_Aufrufen(Datei, Name_nicht_gefunden) Then
                    If ID_nicht_gefunden > 0 Then
                        Hilfe_Aufrufen(Datei, ID_nicht_gefunden)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Navigates straight to Seite with no lookup and no tree synchronisation. A blank page returns
    ''' False only after Init has already loaded the file.
    ''' </summary>
    Public Function Hilfeseite_Aufrufen(ByVal Datei As String, ByVal Seite As String) As Boolean
        Try
            Add_History("Site: " & Seite)
            Datei = System.IO.Path.GetFileName(Datei)
            If Init(Datei) Then
                If Seite.Trim = "" Then Return False
                UcBrowser1.Navigate(Webaufruf_zusammenbauen(Seite), False)
                If Me.Visible = False Then doShow(Owner)
                If Me.WindowState = Windows.Forms.FormWindowState.Minimized Then
                    Me.WindowState = FormWindowState.Normal
                End If
                InDenVordergrund()
                Return True
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function
    Public Delegate Sub Hilfeseite_AufrufenDelegate(ByVal ADwinCompiler As eADwinCompiler, ByVal AdwinSystem As eADwinSystem, ByVal Datei As String, ByVal Seite As String, ByVal ID_Nicht_Gefunden As Integer)
    ''' <summary>
    ''' A failed page request falls back to the not-found ID.
    ''' </summary>
    Public Sub Hilfeseite_Aufrufen(ByVal ADwinCompiler As eADwinCompiler, ByVal AdwinSystem As eADwinSystem, ByVal Datei As String, ByVal Seite As String, ByVal ID_Nicht_Gefunden As Integer)
        If Me.InvokeRequired Then
            Me.Invoke(New Hilfeseite_AufrufenDelegate(AddressOf Hilfeseite_Aufrufen), ADwinCompiler, AdwinSystem, Datei, Seite, ID_Nicht_Gefunden)
        Else
            IPC_ADwinCompiler = ADwinCompiler
            IPC_ADwinSystem = AdwinSystem
            If Hilfeseite_Aufrufen(Datei, Seite) = False Then
                Hilfe_Aufrufen(Datei, ID_Nicht_Gefunden)
            End If
        End If
    End Sub

    Public Delegate Sub Hilfe_Reiter_AufrufenDelegate(ByVal Datei As String, ByVal Reiter As eReiter)
    ''' <summary>
    ''' eReiter.Functions selects tab 0 and eReiter.Übersicht tab 1; other values leave the selected
    ''' tab unchanged.
    ''' </summary>
    Public Sub Hilfe_Reiter_Aufrufen(ByVal Datei As String, ByVal Reiter As eReiter)
        If Me.InvokeRequired Then
            Me.Invoke(New Hilfe_Reiter_AufrufenDelegate(AddressOf Hilfe_Reiter_Aufrufen), Datei, Reiter)
        Else
            Datei = System.IO.Path.GetFileName(Datei)
            If Init(Datei) Then
                If Me.Visible = False Then doShow(Owner)
                Select Case Reiter
                    Case eReiter.Functions
                        TC.SelectedIndex = 0
                    Case eReiter.Übersicht
                        TC.SelectedIndex = 1
                End Select
                If Me.Visible = False Then doShow(Owner)
                InDenVordergrund()
            End If
        End If
    End Sub

#End Region


    ''' <summary>
    ''' Setting the flag first lets FormClosing allow the close instead of hiding the form.
    ''' </summary>
    Public Sub Hilfe_Beenden()
        IPC_Beenden = True
        Me.Close()
    End Sub

    Private IPC_Beenden As Boolean = False

#Region "Nicht benötigte Funktionen"
    ''' <summary>
    ''' Clears Owner and hides the form before showing it again, so the form always appears unowned.
    ''' </summary>
    Private Sub doShow(ByVal owner As IWin32Window)

        Me.Owner = Nothing
        Me.Hide()
        MyBase.Show()
    End Sub

#Region "Handler"

    ''' <summary>
    ''' A user close is turned into a hide, keeping the form and its loaded help data for the next
    ''' IPC request. Other close reasons, or a prior Hilfe_Beenden, let it close.
    ''' </summary>
    Private Sub FHilfe_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If IPC_Beenden = False Then
            If e.CloseReason = CloseReason.UserClosing Then
                e.Cancel = True
                Me.Hide()
            End If
        End If
    End Sub
#End Region


    ''' <summary>
    ''' Acts only on the browser currently shown. Null URLs and .xml targets navigate normally. A
    ''' URL from which no page can be extracted is handed to Process.Start and cancelled in the help
    ''' view. Otherwise the command tab or the pin-assignment handler may take over and cancel the
    ''' navigation.
    ''' </summary>
    Private Sub WB_Navigating(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserNavigatingEventArgs)
        Dim WB As WebBrowser = UcBrowser1.aktueller_Webbrowser
        If WB Is sender Then
            If e.Url Is Nothing Then Exit Sub
            If e.Url.ToString.ToUpper.EndsWith(".XML") Then Exit Sub
            Dim S As String = Seite_Extrahieren(e.Url)
            If S = "" Then
                Process.Start(e.Url.ToString)
                e.Cancel = True
            Else
                If UcBefehle1.Seite_aufrufen(S) = True Then
                    TC.SelectedTab = TPBefehle
                    e.Cancel = True
                End If
                If UcBefehle1.Pinbelegung(e.Url) Then
                    e.Cancel = True
                End If
            End If
        End If
    End Sub

#End Region


    ''' <summary>
    ''' The contents tree is tried first, then the command list. If neither knows the page, the
    ''' selected tab stays as it was.
    ''' </summary>
    Public Sub Synchronize(ByVal URL As System.Uri) Handles UcBrowser1.Synchronize
        Dim s As String = Seite_Extrahieren(URL)
        If UcInhalt1.Synchronisieren(s) Then
            TC.SelectedTab = TPInhalt
        Else
            If UcBefehle1.Synchronisiere(s) Then
                TC.SelectedTab = TPBefehle
            Else
            End If
        End If
    End Sub


    Private Sub Uc_doNavigate(ByVal UrlString As String, ByVal NewWindow As Boolean) Handles UcBefehle1.doNavigate
        UcBrowser1.Navigate(UrlString, NewWindow)
    End Sub

    ''' <summary>
    ''' Index and contents always navigate in the current window, never in a new one.
    ''' </summary>
    Private Sub Uc_doNavigate2(ByVal UrlString As String) Handles UcInhalt1.doNavigate, UcIndex1.doNavigate
        Uc_doNavigate(UrlString, False)
    End Sub

    ''' <summary>
    ''' Hands the active browser back to the search control through the ByRef argument.
    ''' </summary>
    Private Sub UcSuche1_getWebbrowser(ByRef WB As System.Windows.Forms.WebBrowser) Handles UcSuche1.getWebbrowser
        WB = UcBrowser1.aktueller_Webbrowser
    End Sub

    ''' <summary>
    ''' This handler and the IPC handler below both run for the same event; this one raises the
    ''' local event and then brings the form to the front.
    ''' </summary>
    Private Sub UcBrowser1_OpenInNewEditor(ByVal owner As Object, ByVal S As String, ByVal Parameter As String) Handles UcBrowser1.OpenInNewEditor
        RaiseEvent OpenInNewEditor(Me, S, Parameter)
        Me.BringToFront()
    End Sub


    Private Sub UcBrowser1_HelpHistory(ByVal sender As Object) Handles UcBrowser1.HelpHistory
        Dim S As String = ""
        ' Joins the entries with CRLF, oldest first, into one message box text.
        For Each h As String In History
            S = S & h & vbCrLf
        Next
        MessageBox.Show(S, "History", MessageBoxButtons.OK)
    End Sub

    Private Sub FHilfe_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' With "/R", the help file is opened without IPC and the method returns, so no server or
        ' watchdog is started. The empty page makes Hilfeseite_Aufrufen stop after loading.
        If My.Application.CommandLineArgs.Count > 0 Then
            If My.Application.CommandLineArgs(0).ToUpper = "/R" Then
                Hilfeseite_Aufrufen("ADwinC_ger.chm", "")
                Exit Sub
            End If
        End If
        IPC_Server = New cIPC
        ' Without an argument, or if the server cannot be set up with it, the application exits.
        If My.Application.CommandLineArgs.Count > 0 Then
            If Not IPC_Server.Init_Server(My.Application.CommandLineArgs(0), Me) Then
                Application.Exit()
            Else
                TimerWatchdog.Enabled = True
            End If
        Else
            Application.Exit()
        End If
    End Sub


    ''' <summary>
    ''' Both handlers of OpenInNewEditor run: one raises the local event, this one forwards the
    ''' request over IPC, when there is a server (none with "/R").
    ''' </summary>
    Private Sub UcBrowser1_OpenInNewEditor(ByVal owner As Control, ByVal S As String, ByVal Parameter As String) Handles UcBrowser1.OpenInNewEditor
        If IPC_Server IsNot Nothing Then IPC_Server.IPC_Open_Example(S, Parameter)
    End Sub

    ''' <summary>
    ''' The timer is disabled during the check so ticks cannot overlap. Reading Version throws once
    ''' the IPC connection is gone, which ends the application; otherwise the timer is re-enabled.
    ''' </summary>
    Private Sub TimerWatchdog_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerWatchdog.Tick
        TimerWatchdog.Enabled = False
        Try
            Dim s As String = IPC_Server.IPC_ADwinC_Server.Version
        Catch ex As System.Exception
            Application.Exit()
        End Try
        TimerWatchdog.Enabled = True
    End Sub
End Class
