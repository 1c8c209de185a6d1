Imports System
Imports System.Windows.Forms
Imports System.ComponentModel.Design
Imports System.Threading
Imports Microsoft.VisualStudio.Shell
Imports Microsoft.VisualStudio.Shell.Interop
Imports System.Runtime.InteropServices
Imports Microsoft.VisualStudio.Text
Imports Microsoft.VisualStudio.Text.Editor
Imports Microsoft.VisualStudio.TextManager.Interop
Imports Microsoft.VisualStudio.Editor
Imports System.IO
Imports Microsoft.Win32
Imports EnvDTE


''' <summary>
''' Command handler
''' </summary>
Public NotInheritable Class HelpCommand
    ''' <summary>
    ''' Command ID.
    ''' </summary>
    Public Const CommandId As Integer = &H100

    ''' <summary>
    ''' Command menu group (command set GUID).
    ''' </summary>
    Public Shared ReadOnly CommandSet As Guid = New Guid("d2c9e03d-626b-48dc-9bdd-8e57badab6dc")

    ''' <summary>
    ''' VS Package that provides this command, not null.
    ''' </summary>
    Private ReadOnly package As AsyncPackage

    ''' <summary>
    ''' Empty until InitializeAsync sets it.
    ''' </summary>
    Private helpFile As String = ""

    ''' <summary>
    ''' Initializes a new instance of the <see cref="HelpCommand"/> class.
    ''' Adds our command handlers for menu (commands must exist in the command table file)
    ''' </summary>
    ''' <param name="package">Owner package, not null.</param>
    ''' <param name="commandService">Command service to add command to, not null.</param>
    Private Sub New(ByVal package As AsyncPackage, ByVal commandService As OleMenuCommandService)
        If package Is Nothing Then
            Throw New ArgumentNullException("package")
        End If
        If commandService Is Nothing Then
            Throw New ArgumentNullException("commandService")
        End If
        Me.package = package

        ' Binds Execute to CommandSet/CommandId; both must match the command table.
        Dim menuCommandID As CommandID = New CommandID(CommandSet, CommandId)
        Dim menuItem As MenuCommand = New MenuCommand(AddressOf Execute, menuCommandID)
        commandService.AddCommand(menuItem)
    End Sub

    ''' <summary>
    ''' Gets the instance of the command.
    ''' </summary>
    Public Shared Property Instance As HelpCommand

    ''' <summary>
    ''' Gets the service provider from the owner package.
    ''' </summary>
    Private ReadOnly Property ServiceProvider As IAsyncServiceProvider
        Get
            Return Me.package
        End Get
    End Property


    ''' <summary>
    ''' This function is the callback used to execute the command when the menu item is clicked.
    ''' See the constructor to see how the menu item is associated with this function using
    ''' OleMenuCommandService service and MenuCommand class.
    ''' </summary>
    ''' <param name="sender">Event sender.</param>
    ''' <param name="e">Event args.</param>
    Private Sub Execute(ByVal sender As Object, ByVal e As EventArgs)
        ThreadHelper.ThrowIfNotOnUIThread()
        Dim textManager As IVsTextManager = ServiceExtensions.GetService(Of SVsTextManager, IVsTextManager)(package, True)
        Dim textView As IVsTextView = Nothing
        Dim userData As IVsUserData = Nothing
        ' A first argument of 1 asks only for a view that has focus. Without such a view userData
        ' stays Nothing and window help is shown instead.
        textManager.GetActiveView(1, Nothing, textView)
        userData = TryCast(textView, IVsUserData)
        If userData Is Nothing Then
            Call FensterHilfe_Aufrufen(IDEStartHilfeSeite)
        Else
            Dim uniqueObjectHolder As Object = Nothing
            Dim wpfViewHostGuid As Guid = DefGuidList.guidIWpfTextViewHost
            userData.GetData(wpfViewHostGuid, uniqueObjectHolder)
            Dim vTextHost As IWpfTextViewHost = TryCast(uniqueObjectHolder, IWpfTextViewHost)
            Dim vSelection As SnapshotSpan = vTextHost.TextView.Selection.StreamSelectionSpan.SnapshotSpan

            ' A non-empty selection is used as it stands; otherwise the word around the selection
            ' start is taken.
            Dim Wort As String = vSelection.GetText
            If Wort Is "" Then
                Dim sText As String = vTextHost.TextView.TextSnapshot.GetText
                Wort = GetWord(sText, vSelection.Start)
            End If
            Prepare_Text_4_Help(Wort)
        End If
    End Sub
    ''' <summary>
    ''' Widens pos left and right over letters, digits and "_". For "x = Par_10 + 1" and pos 6, L
    ''' becomes 4, r becomes 10 and the result is "Par_10". It returns "" when neither neighbour is
    ''' a word character. pos must lie in 0..text.Length.
    ''' </summary>
    Private Function GetWord(ByVal text As String, ByVal pos As Integer) As String
        ' Return a word from a passed text.
        Dim L As Integer = pos
        Dim r As Integer = pos
        While L > 0 AndAlso (Char.IsLetterOrDigit(text(L - 1)) OrElse text(L - 1) = "_")
            L -= 1
        End While
        While r < text.Length AndAlso (Char.IsLetterOrDigit(text(r)) OrElse text(r) = "_")
            r += 1
        End While
        Return text.Substring(L, r - L)
    End Function

    Private Sub Prepare_Text_4_Help(ByVal message As String)
        Dim vorsilbe As String = ""
        Dim Vorhanden As Boolean = False
        Dim Ergebnis As Object = HelpHashtable(message)
        If Ergebnis IsNot Nothing Then
            Vorhanden = Ergebnis
        End If
        ' Converting Nothing to Boolean gives False, so words missing from HelpHashtable get no
        ' prefix. On ProII, for example, "Sleep" becomes "P_Sleep". Other systems get no prefix.
        If CType(HelpHashtable(message), Boolean) Then
            Select Case MGlobal.Einstellungen.System
                Case cEinstellungen.eSystem.ProII
                    vorsilbe = "P_"
                Case cEinstellungen.eSystem.ADwinX
                    vorsilbe = "X_"
                Case cEinstellungen.eSystem.GoldIII
                    vorsilbe = "G3_"
                Case Else
            End Select
        End If
        Dim Suchtext As String = vorsilbe & message
        ' Sends both the prefixed and the plain word, followed by a numeric ID.
        IPC_Help.IPC_Hilfe_Aufrufen(Helpfile, New IPC_ADwinCHelp.IPC_ADwinCHelp.cAufr() _
                              {New IPC_ADwinCHelp.IPC_ADwinCHelp.cAufr(IPC_ADwinCHelp.IPC_ADwinCHelp.cAufr.etyp.pString, _
                                                        Suchtext), _
                               New IPC_ADwinCHelp.IPC_ADwinCHelp.cAufr(IPC_ADwinCHelp.IPC_ADwinCHelp.cAufr.etyp.pString, _
                                                        message), _
                               New IPC_ADwinCHelp.IPC_ADwinCHelp.cAufr(HilfeseiteMD5Ungueltig)})
    End Sub

    Public Sub Call_ProcessOptions_Help()
        Call FensterHilfe_Aufrufen(131178)
    End Sub

    Public Sub Call_System_Help()
        Call FensterHilfe_Aufrufen(131211)
    End Sub
    ''' <summary>
    ''' Every window help call sends the page ID followed by the same second value.
    ''' </summary>
    Private Sub FensterHilfe_Aufrufen(ByVal ID As Integer)
        IPC_Help.IPC_Hilfe_Aufrufen(Helpfile, New IPC_ADwinCHelp.IPC_ADwinCHelp.cAufr() _
                             {New IPC_ADwinCHelp.IPC_ADwinCHelp.cAufr(ID), New IPC_ADwinCHelp.IPC_ADwinCHelp.cAufr(StandardHilfeSeite)})
    End Sub


    Public Sub Close_IPC()
        ' Does nothing if IPC_Help was never created.
        If IPC_Help IsNot Nothing Then
            IPC_Help.myFinalize()
        End If

    End Sub

    ''' <summary>
    ''' Initializes the singleton instance of the command.
    ''' </summary>
    ''' <param name="package">Owner package, not null.</param>
    Public Shared Async Function InitializeAsync(ByVal package As AsyncPackage) As Task
        ' Switch to the main thread - the call to AddCommand in HelpCommand's constructor requires
        ' the UI thread.
        Await ThreadHelper.JoinableTaskFactory.SwitchToMainThreadAsync(package.DisposalToken)

        ' If the service is missing, the constructor throws ArgumentNullException.
        Dim commandService As OleMenuCommandService = Await package.GetServiceAsync(GetType(IMenuCommandService))
        Instance = New HelpCommand(package, commandService)
        ' Must come before the next line, which reads the package through
        ' MGlobal.ADwinHelpCommand.
        MGlobal.ADwinHelpCommand = Instance
        MGlobal.IPC_Help = New cIPC(MGlobal.ADwinHelpCommand.package)

        If VisualStudioLanguage = eVisualStudioLanguage.GERMAN Then
            ADwinHelpCommand.helpFile = Path.Combine(MGlobal.pathADwinC, "ADwinC_ger.chm")
        Else
            ADwinHelpCommand.helpFile = Path.Combine(MGlobal.pathADwinC, "ADwinC_eng.chm")
        End If

    End Function

End Class
