Imports System.ComponentModel.Design
Imports System.Threading
Imports Microsoft.VisualStudio.Shell
Imports Microsoft.VisualStudio.Shell.Interop
Imports Task = System.Threading.Tasks.Task

''' <summary>
''' Command handler
''' </summary>
Public NotInheritable Class twProcessesCommand

    ''' <summary>
    ''' Command ID. 
    ''' </summary>
    Public Const CommandId As Integer = 4131

    ''' <summary>
    ''' Command set Guid.
    ''' </summary>
    Public Shared ReadOnly CommandSet As Guid = New Guid("4d0cf7df-0ffd-499e-9265-93c9b5358b00")

    ''' <summary>
    ''' VS Package that provides this command, not null.
    ''' </summary>
    Private ReadOnly package As AsyncPackage


    ''' <summary>
    ''' Initializes a new instance of the <see cref=" twProcessesCommand"/> class.
    ''' Adds our command handlers for menu (commands must exist in the command table file)
    ''' </summary>
    ''' <param name="package">Owner package, not null.</param>
    ''' <param name="commandService">Command service to add command to, not null.</param>
    Private Sub New(package As AsyncPackage, commandService As OleMenuCommandService)
        ' Both arguments are checked before any state is set, so a failed call leaves no
        ' half-built command behind.
        If package Is Nothing Then Throw New ArgumentNullException("package")
        If commandService Is Nothing Then Throw New ArgumentNullException("commandService")

        Me.package = package

        ' CommandSet and CommandId must match the entry in the command table, or the menu item
        ' is never bound to this handler.
        Dim menuCommandID = New CommandID(CommandSet, CommandId)
        Dim menuItem = New MenuCommand(New EventHandler(AddressOf Execute), menuCommandID)
        commandService.AddCommand(menuItem)
    End Sub


    ''' <summary>
    ''' Gets the instance of the command.
    ''' </summary>
    Public Shared Property Instance As twProcessesCommand


    ''' <summary>
    ''' Gets the service provider from the owner package.
    ''' </summary>
    Private ReadOnly Property ServiceProvider As IAsyncServiceProvider
        Get
            ' AsyncPackage implements IAsyncServiceProvider, so the owner package itself
            ' serves as the provider.
            Return Me.package
        End Get
    End Property


    ''' <summary>
    ''' Shows the tool window when the menu item is clicked.
    ''' </summary>
    ''' <param name="sender">Event sender.</param>
    ''' <param name="e">Event args.</param>
    Private Sub Execute(sender As Object, e As EventArgs)
        ' FindToolWindow and the frame's Show must run on the UI thread; this throws early
        ' instead of failing inside the shell.
        ThreadHelper.ThrowIfNotOnUIThread()

        ' Get the instance number 0 of this tool window. This window is single instance so this instance
        ' is actually the only one.
        ' The last flag is set to true so that if the tool window does not exists it will be created.
        Dim window As ToolWindowPane = Me.package.FindToolWindow(GetType(twProcesses), 0, True)
        ' A pane without a frame cannot be shown, so both cases are treated as failure to
        ' create the window.
        If (window Is Nothing) OrElse (window.Frame Is Nothing) Then Throw New NotSupportedException("Cannot create tool window")

        Dim windowFrame = DirectCast(window.Frame, IVsWindowFrame)
        ' Show returns an HRESULT; a failure code becomes an exception instead of being
        ' silently ignored.
        Microsoft.VisualStudio.ErrorHandler.ThrowOnFailure(windowFrame.Show())
    End Sub


    ''' <summary>
    ''' Initializes the singleton instance of the command.
    ''' </summary>
    ''' <param name="package">Owner package, not null.</param>
    Public Shared Async Function InitializeAsync(package As AsyncPackage) As Task

        ' Switch to the main thread - the call to AddCommand in this command's constructor requires
        ' the UI thread.
        Await ThreadHelper.JoinableTaskFactory.SwitchToMainThreadAsync(package.DisposalToken)

        ' If the service is unavailable this yields Nothing and the constructor throws
        ' ArgumentNullException.
        Dim commandService As OleMenuCommandService = Await package.GetServiceAsync(GetType(IMenuCommandService))
        ' Instance is only set once construction and AddCommand have succeeded.
        Instance = New twProcessesCommand(package, commandService)
    End Function

End Class
