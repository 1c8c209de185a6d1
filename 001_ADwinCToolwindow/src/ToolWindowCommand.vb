Imports System
Imports System.ComponentModel.Design
Imports System.Threading
Imports Microsoft.VisualStudio.Shell
Imports Microsoft.VisualStudio.Shell.Interop
Imports Task = System.Threading.Tasks.Task

''' <summary>
''' Command handler
''' </summary>
Public NotInheritable Class ToolWindowCommand
    ''' <summary>
    ''' Command ID.
    ''' </summary>
    Public Const CommandId As Integer = &H1022

    ''' <summary>
    ''' Command menu group (command set GUID).
    ''' </summary>
    Public Shared ReadOnly CommandSet As Guid = New Guid("4d0cf7df-0ffd-499e-9265-93c9b5358b00")

    ''' <summary>
    ''' VS Package that provides this command, not null.
    ''' </summary>
    Private ReadOnly package As AsyncPackage

    ''' <summary>
    ''' Initializes a new instance of the <see cref="ToolWindowCommand"/> class.
    ''' Adds our command handlers for menu (commands must exist in the command table file)
    ''' </summary>
    ''' <param name="package">Owner package, not null.</param>
    ''' <param name="commandService">Command service to add command to, not null.</param>
    Private Sub New(ByVal package As AsyncPackage, ByVal commandService As OleMenuCommandService)
        If package Is Nothing Then Throw New ArgumentNullException(NameOf(package))
        If commandService Is Nothing Then Throw New ArgumentNullException(NameOf(commandService))

        Me.package = package

        Dim menuCommandID = New CommandID(CommandSet, CommandId)
        Dim menuItem = New MenuCommand(AddressOf Me.Execute, menuCommandID)
        ' AddCommand needs the UI thread, which InitializeAsync switches to before calling this
        ' constructor.
        commandService.AddCommand(menuItem)
    End Sub

    ''' <summary>
    ''' Gets the instance of the command.
    ''' </summary>
    Public Shared Property Instance As ToolWindowCommand

    ''' <summary>
    ''' Gets the service provider from the owner package.
    ''' </summary>
    Private ReadOnly Property ServiceProvider As IAsyncServiceProvider
        Get
            Return Me.package
        End Get
    End Property

    ''' <summary>
    ''' Shows the tool window when the menu item is clicked.
    ''' </summary>
    ''' <param name="sender">The event sender.</param>
    ''' <param name="e">The event args.</param>
    Private Sub Execute(ByVal sender As Object, ByVal e As EventArgs)
        ThreadHelper.ThrowIfNotOnUIThread(NameOf(Execute))

        ' Get the instance number 0 of this tool window. This window is single instance so this instance
        ' is actually the only one.
        ' The last flag is set to true so that if the tool window does not exists it will be created.
        Dim window As ToolWindowPane = Me.package.FindToolWindow(GetType(ToolWindow), 0, True)
        ' FindToolWindow is asked to create the pane, yet the pane or its frame can still be
        ' Nothing. Failing here gives a clear message instead of a NullReferenceException on the
        ' next line.
        If window Is Nothing OrElse window.Frame Is Nothing Then Throw New NotSupportedException("Cannot create tool window")

        Dim windowFrame As IVsWindowFrame = window.Frame
        ' Show returns an HRESULT. ThrowOnFailure turns a failure code into an exception so it is
        ' not silently ignored.
        ErrorHandler.ThrowOnFailure(windowFrame.Show())
    End Sub

    ''' <summary>
    ''' Initializes the singleton instance of the command.
    ''' </summary>
    ''' <param name="package">Owner package, not null.</param>
    Public Shared Async Function InitializeAsync(ByVal package As AsyncPackage) As Task
        ' Switch to the main thread - the call to AddCommand in ToolWindowCommand's constructor requires
        ' the UI thread.
        Await ThreadHelper.JoinableTaskFactory.SwitchToMainThreadAsync(package.DisposalToken)

        ' GetServiceAsync returns Object, so this line relies on an implicit narrowing conversion.
        ' A service of another type throws InvalidCastException here, and Nothing reaches the
        ' constructor's ArgumentNullException.
        Dim commandService As OleMenuCommandService = Await package.GetServiceAsync((GetType(IMenuCommandService)))
        ' Instance is set only after the constructor has registered the command, so a failed
        ' registration leaves it unchanged.
        Instance = New ToolWindowCommand(package, commandService)
    End Function

End Class
