Imports System.ComponentModel.Design
Imports Microsoft.VisualStudio
Imports Microsoft.VisualStudio.Shell
Imports Microsoft.VisualStudio.Shell.Interop

''' <summary>
''' Command handler
''' </summary>
Public NotInheritable Class twOutputCommand
    ''' <summary>
    ''' Command ID.
    ''' </summary>
    Public Const CommandId As Integer = &H1006

    ''' <summary>
    ''' Command menu group (command set GUID).
    ''' </summary>
    Public Shared ReadOnly CommandSet As New Guid("4d0cf7df-0ffd-499e-9265-93c9b5358b00")

    ''' <summary>
    ''' VS Package that provides this command, not null.
    ''' </summary>
    Private ReadOnly package As AsyncPackage

    ''' <summary>
    ''' Initializes a new instance of the <see cref="twOutputCommand"/> class.
    ''' Adds our command handlers for menu (commands must exist in the command table file)
    ''' </summary>
    ''' <param name="package">Owner package, not null.</param>
    ''' <param name="commandService">Command service to add command to, not null.</param>
    Private Sub New(package As AsyncPackage, commandService As OleMenuCommandService)
        ' Both are required; GetServiceAsync yields Nothing when no menu command service is
        ' available.
        If package Is Nothing Then
            Throw New ArgumentNullException("package")
        End If
        If commandService Is Nothing Then
            Throw New ArgumentNullException("commandService")
        End If
        Me.package = package

        ' CommandSet and CommandId must match the entry in the command table, otherwise the
        ' menu item never invokes Execute.
        Dim menuCommandID As New CommandID(CommandSet, CommandId)
        Dim menuItem As New MenuCommand(AddressOf Me.Execute, menuCommandID)
        commandService.AddCommand(menuItem)
    End Sub

    ''' <summary>
    ''' Gets the instance of the command.
    ''' </summary>
    Public Shared Property Instance As twOutputCommand

    ''' <summary>
    ''' Gets the service provider from the owner package.
    ''' </summary>
    Private ReadOnly Property ServiceProvider As Microsoft.VisualStudio.Shell.IAsyncServiceProvider
        Get
            Return Me.package
        End Get
    End Property

    ''' <summary>
    ''' Shows the tool window when the menu item is clicked.
    ''' </summary>
    ''' <param name="sender">The event sender.</param>
    ''' <param name="e">The event args.</param>
    Private Sub Execute(sender As Object, e As EventArgs)
        ' FindToolWindow and the frame calls must run on the UI thread.
        ThreadHelper.ThrowIfNotOnUIThread()
        ' Instance 0 with create True means the single pane is created on first use and reused
        ' afterwards.
        Dim window As ToolWindowPane = Me.package.FindToolWindow(GetType(twOutput), 0, True)
        If (window Is Nothing) OrElse (window.Frame Is Nothing) Then
            Throw New NotSupportedException("Cannot create tool window")
        End If

        Dim windowFrame As IVsWindowFrame = DirectCast(window.Frame, IVsWindowFrame)
        ' A failing HRESULT from Show is turned into an exception.
        ErrorHandler.ThrowOnFailure(windowFrame.Show())
    End Sub

    ''' <summary>
    ''' Initializes the singleton instance of the command.
    ''' </summary>
    ''' <param name="package">Owner package, not null.</param>
    Public Shared Async Function InitializeAsync(package As AsyncPackage) As System.Threading.Tasks.Task
        ' Verify the current thread is the UI thread - the call to AddCommand in the command's constructor requires
        ' the UI thread.
        Await ThreadHelper.JoinableTaskFactory.SwitchToMainThreadAsync(package.DisposalToken)

        ' This runs on the main thread after the switch above, because the constructor calls
        ' AddCommand.
        Dim commandService As OleMenuCommandService = DirectCast(Await package.GetServiceAsync(GetType(IMenuCommandService)), OleMenuCommandService)
        Instance = New twOutputCommand(package, commandService)
    End Function
End Class
