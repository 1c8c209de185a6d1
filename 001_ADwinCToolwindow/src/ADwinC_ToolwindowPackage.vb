Imports System.ComponentModel.Design
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Threading.Tasks
Imports Microsoft.VisualStudio
Imports Microsoft.VisualStudio.Shell
Imports Microsoft.VisualStudio.Shell.Interop


''' <summary>
''' Dies ist die Klasse, die das Paket implementiert.
''' </summary>
<PackageRegistration(UseManagedResourcesOnly:=True, AllowsBackgroundLoading:=True)>
<ProvideAutoLoad("{ADFC4E64-0397-11D1-9F4E-00A0C911004F}", Microsoft.VisualStudio.Shell.PackageAutoLoadFlags.BackgroundLoad)>
<ProvideAutoLoad("{F1536EF8-92EC-443C-9ED7-FDADF150DA82}", Microsoft.VisualStudio.Shell.PackageAutoLoadFlags.BackgroundLoad)>
<Guid(ADwinC_ToolwindowPackage.PackageGuidString)>
<ProvideMenuResource("Menus.ctmenu", 1)>
<ProvideToolWindow(GetType(ToolWindow))>
<ProvideToolWindow(GetType(twProcesses))>
<ProvideToolWindow(GetType(twTimingAnalyzer))>
<ProvideToolWindow(GetType(twDebugMode))>
<ProvideToolWindow(GetType(twOutput))>
Public NotInheritable Class ADwinC_ToolwindowPackage
Inherits AsyncPackage

    ''' <summary>
    ''' Initialisierung des Pakets und der Befehle</summary>
    ''' <param name="cancellationToken">Ein Abbruchtoken zur Verwendung</param>
    ''' <param name="progress">A provider for progress updates.</param>
    ''' <returns>Eine Aufgabe, die die Initialisierung darstellt.</returns>
    Protected Overrides Async Function InitializeAsync(ByVal cancellationToken As CancellationToken, ByVal progress As IProgress(Of ServiceProgressData)) As System.Threading.Tasks.Task
        ' Stored before the first await, so MGlobal.Package already refers to this instance when
        ' Autoload and the command initialisers below run.
        MGlobal.Package = Me

        ' Die Initialisierung von Befehlen muss auf dem Hauptthread (UIThread) ausgeführt werden.
        ' Umschalten auf den UIThread vor dem Zugriff auf Visual Studio-Dienste:
        Await JoinableTaskFactory.SwitchToMainThreadAsync()

        ' Called after the thread switch, so it runs on the UI thread and before any menu command
        ' is registered.
        MGlobal.Autoload()

        ' Befehle initialisieren
        Await ToolWindowCommand.InitializeAsync(Me)
        ' Each command initialiser is awaited in turn on the UI thread, so each one starts only
        ' after the previous one has finished.
        Await twProcessesCommand.InitializeAsync(Me)
        Await twTimingAnalyzerCommand.InitializeAsync(Me)
        Await twDebugModeCommand.InitializeAsync(Me)
        Await CompileCommand.InitializeAsync(Me)
        Await InfoCommand.InitializeAsync(Me)
        Await twOutputCommand.InitializeAsync(Me)
        Await HelpCommand.InitializeAsync(Me)

    End Function

#Region "Paket GUIDs"
    ''' <summary>
    ''' Used by the Guid attribute on this class. Visual Studio identifies the package by this
    ''' value, so changing it registers a different package.
    ''' </summary>
    Public Const PackageGuidString As String = "ef78846f-b646-43f4-b27a-093850221ae5"
#End Region

End Class
