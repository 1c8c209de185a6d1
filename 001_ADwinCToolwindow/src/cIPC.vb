''' <summary>
''' Connects the extension and a separate help program through .NET Remoting IPC in both directions.
''' The constructor builds a proxy to the help program and publishes its own event object, and both
''' names carry the Visual Studio process ID so that several IDE instances stay apart. Each
''' IPC_Hilfe_ method first runs IPC_Verbindung_Pruefen, which starts the help program with that ID
''' when the proxy does not answer, and then forwards the request. Calls back from the help program
''' arrive as the Open_Example event.
''' </summary>
Public Class cIPC

    Private IPC_ADwinC_Help_Server As IPC_ADwinCHelp.IPC_ADwinCHelp = New IPC_ADwinCHelp.IPC_ADwinCHelp

    Private IPC_Compiler As IPC_ADwinCHelp.IPC_ADwinCHelp.eADwinCompiler = IPC_ADwinCHelp.IPC_ADwinCHelp.eADwinCompiler.ADwinC
    Private IPC_ID As String = ""
    Public IPC_version_Server As String
    Private WithEvents IPC_ADwin_Server As New IPC_ADwinC.IPC_ADwinC
    Private IPC_ADwin_ObjRef As System.Runtime.Remoting.ObjRef

    Public Sub HilfeProgrammStarten()
        Try
            ' The help program is started only when a WebBrowser control can be created and
            ' disposed here; if that fails, the method returns without starting it or reporting
            ' anything.
            Dim IPC_browser As New System.Windows.Forms.WebBrowser()
            IPC_browser.Dispose()
        Catch

            Exit Sub

        End Try

        Dim path As String = System.IO.Path.Combine(pathADwinC, "ADwinCHelp.exe")

        If System.IO.File.Exists(path) = False Then
            ' This exception reaches the caller, because IPC_Verbindung_Pruefen calls this method
            ' from inside its own Catch block.
            Throw New Exception(path & " cannot be found!")
        End If
        ' die id der visual studio instanz, damit das help programm diese kennt!!
        Dim StartProg = New ProcessStartInfo(path, IPC_ID)
        StartProg.Arguments = IPC_ID

        ' Process.Start can return Nothing, so the null-conditional call disposes only a returned
        ' handle, and the started program keeps running.
        Process.Start(StartProg)?.Dispose()

    End Sub

    Public Sub New(ByVal package As Microsoft.VisualStudio.Shell.AsyncPackage)
        IPC_ID = Process.GetCurrentProcess.Id.ToString
        ' Wir packen die ID vom visual studio fenster in die Remoting URI, damit sich die programme nicht gegenseitig ansprechen!!
        IPC_ADwinC_Help_Server = CType(Activator.GetObject(GetType(IPC_ADwinCHelp.IPC_ADwinCHelp), "ipc://IPC_ADwinC_Help" & IPC_ID & "/Compiler_to_ADwinCHelp"), IPC_ADwinCHelp.IPC_ADwinCHelp)
        Init_Server()
    End Sub

    Public Sub IPC_Verbindung_Pruefen()
        Try
            IPC_version_Server = IPC_ADwinC_Help_Server.Version
        Catch ex As Exception 'Wenn das Programm noch nicht läuft, kommt es zu einer Fehlermeldung. Darum Try/Catch
            HilfeProgrammStarten()
            ' After the help program is started, Version is retried up to five times, 500 ms
            ' apart. After each failure i becomes 2, 3, 4, 5 and then 6, and the loop ends at 6,
            ' which is about 2.5 seconds. Running out of retries is silent, so the server call
            ' that follows can still throw.
            Dim i As Integer = 1
            While True
                Try
                    IPC_version_Server = IPC_ADwinC_Help_Server.Version
                    Exit Sub
                Catch exc As Exception
                    System.Threading.Thread.Sleep(500)
                    i += 1
                    If i > 5 Then
                        Exit Sub
                    End If
                End Try
            End While
        End Try
    End Sub

    ''' <summary>
    ''' The help program's IPC_Open_Example arrives on a remoting thread; the example opens in a new
    ''' text editor on the IDE's main thread. Parameter (the example's anchor name) is not used.
    ''' </summary>
    Private Sub IPC_ADwin_Server_Open_Example(ByVal Text As String, ByVal Parameter As String) Handles IPC_ADwin_Server.Open_Example
        ' Run blocks the remoting thread until the text has been inserted on the main thread.
        Microsoft.VisualStudio.Shell.ThreadHelper.JoinableTaskFactory.Run(
            Async Function()
                Await Microsoft.VisualStudio.Shell.ThreadHelper.JoinableTaskFactory.SwitchToMainThreadAsync()
                Dim Doc As EnvDTE.TextDocument = CType(dte2.ItemOperations.NewFile("General\Text File").Document.Object("TextDocument"), EnvDTE.TextDocument)
                Doc.StartPoint.CreateEditPoint.Insert(Text)
            End Function)
    End Sub

    Public Sub IPC_Hilfe_Beenden()
        IPC_Verbindung_Pruefen()
        IPC_ADwinC_Help_Server.Hilfe_beenden()
    End Sub
    Public Sub IPC_Hilfe_InfoDatei_Erzeugen(ByVal Datei As String)
        IPC_Verbindung_Pruefen()
        IPC_ADwinC_Help_Server.InfoDatei_Erzeugen(Datei)
    End Sub
    Public Sub IPC_Hilfe_Reiter_Index_Aufrufen(ByVal Hilfe As String)
        IPC_Verbindung_Pruefen()
        IPC_ADwinC_Help_Server.Hilfe_Reiter_aktivieren(Hilfe, IPC_ADwinCHelp.IPC_ADwinCHelp.eReiter.Index)
    End Sub
    Public Sub IPC_Hilfe_Reiter_Inhalt_Aufrufen(ByVal Hilfe As String)
        IPC_Verbindung_Pruefen()
        IPC_ADwinC_Help_Server.Hilfe_Reiter_aktivieren(Hilfe, IPC_ADwinCHelp.IPC_ADwinCHelp.eReiter.Inhalt)
    End Sub

    Public Function Get_ADwin_System() As IPC_ADwinCHelp.IPC_ADwinCHelp.eADwinSystem

        ' A System value other than these three leaves the function without a Return, which yields
        ' the enum's default value.
        Select Case Einstellungen.System

            Case cEinstellungen.eSystem.ProII

                Return IPC_ADwinCHelp.IPC_ADwinCHelp.eADwinSystem.ProII

            Case cEinstellungen.eSystem.ADwinX

                Return IPC_ADwinCHelp.IPC_ADwinCHelp.eADwinSystem.ADwinX

            Case cEinstellungen.eSystem.GoldIII

                Return IPC_ADwinCHelp.IPC_ADwinCHelp.eADwinSystem.ADwinGold3

        End Select

    End Function

    Public Sub IPC_Hilfe_Aufrufen(ByVal Hilfe As String, ByVal Aufrufe() As IPC_ADwinCHelp.IPC_ADwinCHelp.cAufr)
        IPC_Verbindung_Pruefen()
        IPC_ADwinC_Help_Server.Hilfe_Aufrufen(IPC_Compiler, Get_ADwin_System, Hilfe, Aufrufe)
    End Sub


    Public Sub myFinalize()
        Try
            ' Errors are ignored because the help program may not be running; no connection check
            ' runs first, so the help program is not started just to be closed.
            IPC_ADwinC_Help_Server.Hilfe_beenden()
        Catch ex As Exception

        End Try

        MyBase.Finalize()
    End Sub

    ''' <summary>
    ''' Verbindung hinzufügen!!! (CreateChannel)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Init_Server() As Boolean
        Try

            Dim channelProps As New System.Collections.Hashtable()
            channelProps("portName") = "IPC_ADwinC_Compiler" & IPC_ID
            ' Nur Prozesse des angemeldeten Benutzers dürfen den Kanal öffnen
            channelProps("authorizedGroup") = System.Security.Principal.WindowsIdentity.GetCurrent().Name
            Dim channel_Compiler As New Runtime.Remoting.Channels.Ipc.IpcChannel(channelProps, Nothing, Nothing)
            Runtime.Remoting.Channels.ChannelServices.RegisterChannel(channel_Compiler, False) 'Kanal registrieren. Mit False wegen Sicherheit

            ' Publishes the event object under ADwinCHelp_to_Compiler so the help program can
            ' raise Open_Example through it.
            IPC_ADwin_ObjRef = Runtime.Remoting.RemotingServices.Marshal(IPC_ADwin_Server, "ADwinCHelp_to_Compiler")

            Return True

        Catch ex As Exception
            ' Any failure while creating, registering or publishing is shown to the user and
            ' reported as False; the constructor ignores that result.
            MessageBox.Show(ex.Message)
        End Try

        Return False

    End Function


End Class
