Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Ipc
Imports IPC_ADwinCHelp.IPC_ADwinCHelp

''' <summary>
''' Serves the help window to the extension and calls the extension back. The ID the extension
''' starts the program with is part of both port names, so each IDE instance has its own pair.
''' </summary>
Public Class cIPC

    Private WithEvents IPC_ADwinCHelp_Server As New IPC_ADwinCHelp.IPC_ADwinCHelp
    Public IPC_ADwinC_Server As IPC_ADwinC.IPC_ADwinC
    Private F As FHilfe

    ''' <summary>
    ''' Registers the channel "IPC_ADwinC_Help" &amp; ID, publishes the help object and connects to
    ''' the extension's object. False when the channel cannot be registered.
    ''' </summary>
    Public Function Init_Server(ByVal ID As String, ByVal F As FHilfe) As Boolean
        Try
            Me.F = F
            Dim channelProps As New System.Collections.Hashtable()
            channelProps("portName") = "IPC_ADwinC_Help" & ID
            ' Nur Prozesse des angemeldeten Benutzers dürfen den Kanal öffnen
            channelProps("authorizedGroup") = System.Security.Principal.WindowsIdentity.GetCurrent().Name
            Dim channel_Help As New IpcChannel(channelProps, Nothing, Nothing)
            ChannelServices.RegisterChannel(channel_Help, False)
            RemotingServices.Marshal(IPC_ADwinCHelp_Server, "Compiler_to_ADwinCHelp")

            IPC_ADwinC_Server = CType(Activator.GetObject(GetType(IPC_ADwinC.IPC_ADwinC), "ipc://IPC_ADwinC_Compiler" & ID & "/ADwinCHelp_to_Compiler"), IPC_ADwinC.IPC_ADwinC)
            Return True
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Asks the extension to open the example's text in a new editor.
    ''' </summary>
    Public Sub IPC_Open_Example(ByVal Text As String, ByVal Parameter As String)
        IPC_ADwinC_Server.IPC_Open_Example(Text, Parameter)
    End Sub

    Private Sub Server_Aufrufen(ByVal ADwinCompiler As eADwinCompiler, ByVal ADwinSystem As eADwinSystem, ByVal Datei As String, ByVal Aufrufe As cAufr()) Handles IPC_ADwinCHelp_Server.Aufrufen
        F.Hilfe_Aufrufen(ADwinCompiler, ADwinSystem, Datei, Aufrufe)
    End Sub

    Private Sub Server_Reiter_Aktivieren(ByVal Datei As String, ByVal Reiter As eReiter) Handles IPC_ADwinCHelp_Server.Reiter_Aktivieren
        F.Hilfe_Reiter_Aufrufen(Datei, Reiter)
    End Sub

    Private Sub Server_InfoDatei(ByVal Datei As String) Handles IPC_ADwinCHelp_Server.InfoDatei
        F.InfoDatei_Erzeugen(Datei)
    End Sub

    ''' <summary>
    ''' Hilfe_Beenden does not switch to the UI thread itself. BeginInvoke lets the call return to
    ''' the extension before the program ends.
    ''' </summary>
    Private Sub Server_Beenden() Handles IPC_ADwinCHelp_Server.Beenden
        F.BeginInvoke(New MethodInvoker(AddressOf F.Hilfe_Beenden))
    End Sub
End Class
