Imports System
Imports System.ComponentModel.Design
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Threading.Tasks
Imports Microsoft.VisualStudio.Shell

''' <summary>
''' Command handler
''' </summary>
Public NotInheritable Class InfoCommand
    ''' <summary>
    ''' Command ID.
    ''' </summary>
    Public Const CommandId As Integer = &H100

    ''' <summary>
    ''' Command menu group (command set GUID).
    ''' </summary>
    Public Shared ReadOnly CommandSet As Guid = New Guid("cea351c1-f5d3-4dae-b8a3-9ea697c9f086")

    ''' <summary>
    ''' VS Package that provides this command, not null.
    ''' </summary>
    ReadOnly package As AsyncPackage

    ''' <summary>
    ''' Initializes a new instance of the <see cref="InfoCommand"/> class.
    ''' Adds our command handlers for menu (commands must exist in the command table file)
    ''' </summary>
    ''' <param name="package">Owner package, not null.</param>
    ''' <param name="commandService">Command service to add command to, not null.</param>
    Private Sub New(package As AsyncPackage, commandService As OleMenuCommandService)
        ' Both arguments are required. The package is kept as the service provider, and the
        ' command service receives the menu entry.
        If package Is Nothing Then
            Throw New ArgumentNullException("package")
        End If

        If commandService Is Nothing Then
            Throw New ArgumentNullException("commandService")
        End If

        Me.package = package

        ' CommandSet and CommandId must match the entry in the command table, or Execute is never
        ' bound to the menu item.
        Dim menuCommandID As CommandID = New CommandID(CommandSet, CommandId)
        Dim menuItem As MenuCommand = New MenuCommand(AddressOf Me.Execute, menuCommandID)
        commandService.AddCommand(menuItem)
    End Sub

    ''' <summary>
    ''' Gets the instance of the command.
    ''' </summary>
    Public Shared Property Instance As InfoCommand

    ''' <summary>
    ''' Gets the service provider from the owner package.
    ''' </summary>
    Private ReadOnly Property ServiceProvider As IAsyncServiceProvider
        Get
            ' AsyncPackage implements IAsyncServiceProvider, so the package itself is returned.
            Return Me.package
        End Get
    End Property

    ''' <summary>
    ''' Shows the info window when the menu item is clicked.
    ''' </summary>
    ''' <param name="sender">The event sender.</param>
    ''' <param name="e">The event args.</param>
    Private Sub [Execute](sender As Object, e As EventArgs)
        ' Throws if called off the UI thread, since a form is created here.
        ThreadHelper.ThrowIfNotOnUIThread(NameOf([Execute]))


        ' A new fInfo is created on every click, and no reference to it is kept.
        Dim mf As New fInfo
        mf.Anzeigen()

    End Sub

    ''' <summary>
    ''' Initializes the singleton instance of the command.
    ''' </summary>
    ''' <param name="package">Owner package, not null.</param>
    Public Shared Async Function InitializeAsync(package As AsyncPackage) As Task
        ' Switch to the main thread - the call to AddCommand in InfoCommand's constructor requires
        ' the UI thread.
        Await ThreadHelper.JoinableTaskFactory.SwitchToMainThreadAsync(package.DisposalToken)

        ' CType throws if the service is not an OleMenuCommandService. If it is Nothing, the
        ' constructor throws, and Instance stays unset.
        Dim commandService As OleMenuCommandService = CType(Await package.GetServiceAsync(GetType(IMenuCommandService)), OleMenuCommandService)
        Instance = New InfoCommand(package, commandService)
    End Function
End Class
