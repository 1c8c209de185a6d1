Option Strict Off
Imports System.Threading.Tasks
Imports Microsoft.VisualStudio.Shell
Imports System.ComponentModel.Design
Imports Microsoft.VisualStudio
Imports Microsoft.VisualStudio.Shell.Interop

''' <summary>
''' Command handler
''' </summary>
Public NotInheritable Class twDebugModeCommand

    ''' <summary>
    ''' Command ID.
    ''' </summary>
    Public Const CommandId As Integer = 4133

    ''' <summary>
    ''' Command menu group (command set GUID).
    ''' </summary>
    Public Shared ReadOnly CommandSet As Guid = New Guid("4d0cf7df-0ffd-499e-9265-93c9b5358b00")

    ''' <summary>
    ''' VS Package that provides this command, not null.
    ''' </summary>
    Private ReadOnly package As AsyncPackage

    ''' <summary>
    ''' Initializes a new instance of the <see cref="twDebugModeCommand"/> class.
    ''' Adds our command handlers for menu (commands must exist in the command table file)
    ''' </summary>
    ''' <param name="package">Owner package, not null.</param>
    ''' <param name="commandService">Command service to add command to, not null.</param>
    Private Sub New(package As AsyncPackage, commandService As OleMenuCommandService)
        If (package Is Nothing) Then
            Throw New ArgumentNullException("package")
        End If

        If (commandService Is Nothing) Then
            Throw New ArgumentNullException("commandService")
        End If

        Me.package = package

        ' CommandSet and CommandId must match the command table entry, or the menu item never
        ' reaches Execute.
        Dim menuCommandID = New CommandID(CommandSet, CommandId)
        Dim menuItem = New MenuCommand(AddressOf Me.Execute, menuCommandID)
        commandService.AddCommand(menuItem)
    End Sub

    ''' <summary>
    ''' Gets the instance of the command.
    ''' </summary>
    Public Shared Property Instance As twDebugModeCommand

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
    Private Sub Execute(sender As Object, e As EventArgs)
        ThreadHelper.ThrowIfNotOnUIThread()
        ' Instance 0 with create True returns the single pane of this type, creating it on the
        ' first call.
        Dim window As ToolWindowPane = package.FindToolWindow(GetType(twDebugMode), 0, True)
        ' Thrown rather than shown as a message, so the error reaches the menu dispatch or the
        ' caller of Anzeigen.
        If (window Is Nothing) OrElse (window.Frame Is Nothing) Then
            Throw New NotSupportedException("Cannot create tool window")
        End If

        Dim windowFrame = CType(window.Frame, IVsWindowFrame)
        ' Show also brings an already open window to the front; a failing HRESULT becomes an
        ' exception.
        ErrorHandler.ThrowOnFailure(windowFrame.Show())
    End Sub

    ''' <summary>
    ''' Opens the window from code without the menu; it goes through the shared Instance, so
    ''' InitializeAsync must have completed and the call must be made on the UI thread.
    ''' </summary>
    Public Sub Anzeigen()
        Instance.Execute(Me, New EventArgs)
    End Sub

    ''' <summary>
    ''' Initializes the singleton instance of the command.
    ''' </summary>
    ''' <param name="package">Owner package, not null.</param>
    Public Shared Async Function InitializeAsync(package As AsyncPackage) As Task
        'Switch to the main thread - the call to AddCommand in twDebugModeCommand's constructor requires the UI thread.
        Await ThreadHelper.JoinableTaskFactory.SwitchToMainThreadAsync(package.DisposalToken)

        ' Option Strict Off allows the implicit conversion to OleMenuCommandService; a missing
        ' service arrives as Nothing and the constructor throws ArgumentNullException.
        Dim commandService As OleMenuCommandService = Await package.GetServiceAsync(GetType(System.ComponentModel.Design.IMenuCommandService))
        Instance = New twDebugModeCommand(package, commandService)
    End Function

End Class
