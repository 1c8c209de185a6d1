Imports System.Collections.ObjectModel
Imports System.Reflection
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Ipc
Imports System.Threading
Imports ADwinCHelp

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The help program as the extension starts it (command line: the ID), on its own UI thread, with
''' the test in the extension's place: it serves IPC_ADwinC and calls IPC_ADwinCHelp over IPC.
''' Message boxes are closed at once and their captions kept in Meldungen.
''' </summary>
Public Class HelpFixture
    Implements IDisposable

    Public ReadOnly ID As String = "T" & Process.GetCurrentProcess().Id
    Public ReadOnly Ext As New IPC_ADwinC.IPC_ADwinC
    Public ReadOnly Help As IPC_ADwinCHelp.IPC_ADwinCHelp
    Public F As FHilfe
    Public ReadOnly Meldungen As New List(Of String)
    ''' <summary>The sample help file. The program looks for it beside the running exe, which in a
    ''' test run is the test host, so Laden loads it by full path.</summary>
    Public ReadOnly Hilfedatei As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ADwinC_ger.chm")
    Private ReadOnly UIThread As Thread

    Public Sub New()
        Kanal("ext", "IPC_ADwinC_Compiler" & ID)
        RemotingServices.Marshal(Ext, "ADwinCHelp_to_Compiler")
        Dim Bereit As New ManualResetEvent(False)
        UIThread = New Thread(
            Sub()
                Dim App As Object = Global.ADwinCHelp.My.MyProject.Application
                App.GetType().GetProperty("InternalCommandLine", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(App, New ReadOnlyCollection(Of String)({ID}))
                F = New FHilfe
                Dim T As New System.Windows.Forms.Timer With {.Interval = 100}
                AddHandler T.Tick, AddressOf MeldungenSchliessen
                T.Start()
                AddHandler F.Shown, Sub() Bereit.Set()
                Application.Run(F)
            End Sub)
        UIThread.SetApartmentState(ApartmentState.STA)
        UIThread.IsBackground = True
        UIThread.Start()
        Bereit.WaitOne(30000)
        Help = CType(Activator.GetObject(GetType(IPC_ADwinCHelp.IPC_ADwinCHelp), "ipc://IPC_ADwinC_Help" & ID & "/Compiler_to_ADwinCHelp"), IPC_ADwinCHelp.IPC_ADwinCHelp)
        Laden()
    End Sub

    ''' <summary>
    ''' Loads the sample by full path, then names it as the extension does, by file name only.
    ''' </summary>
    Public Sub Laden()
        UI(Sub()
               F.Init(Hilfedatei)
               mGlobal.Aktuelle_Hilfedatei = IO.Path.GetFileName(Hilfedatei)
           End Sub)
    End Sub

    Public Shared Sub Kanal(ByVal Name As String, ByVal Port As String)
        Dim Props As New Hashtable From {{"name", Name}, {"portName", Port}, {"authorizedGroup", Security.Principal.WindowsIdentity.GetCurrent().Name}}
        ChannelServices.RegisterChannel(New IpcChannel(Props, Nothing, Nothing), False)
    End Sub

    ''' <summary>
    ''' What a browser does when a link is clicked: raises Navigating. True when it was cancelled.
    ''' </summary>
    Public Shared Function Navigieren(ByVal WB As WebBrowser, ByVal Url As String) As Boolean
        Dim e As New WebBrowserNavigatingEventArgs(New Uri(Url), "")
        GetType(WebBrowser).GetMethod("OnNavigating", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(WB, {e})
        Return e.Cancel
    End Function

    Public Shared Sub Taste(ByVal C As Control, ByVal K As Keys)
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(C, {New KeyEventArgs(K)})
    End Sub

    Private Sub MeldungenSchliessen(ByVal sender As Object, ByVal e As EventArgs)
        For Each Fenster As Form In Application.OpenForms.Cast(Of Form).ToList
            If Fenster.GetType().Name.Contains("MessageBox") Then
                SyncLock Meldungen
                    Meldungen.Add(Fenster.Text)
                End SyncLock
                Fenster.Close()
            End If
        Next
    End Sub

    Public Sub UI(ByVal A As Action)
        F.Invoke(A)
    End Sub

    Public Function UI(Of T)(ByVal Fn As Func(Of T)) As T
        Return CType(F.Invoke(Fn), T)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Help.Hilfe_beenden()
        Catch
        End Try
        UIThread.Join(10000)
        For Each K As IChannel In ChannelServices.RegisteredChannels
            ChannelServices.UnregisterChannel(K)
        Next
    End Sub
End Class

<CollectionDefinition("Hilfe")>
Public Class HilfeCollection
    Implements ICollectionFixture(Of HelpFixture)
End Class
