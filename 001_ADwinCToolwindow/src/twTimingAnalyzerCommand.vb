' Registers a menu command that opens the timing analyzer tool window. InitializeAsync must be
' awaited when the package loads: it switches to the UI thread, gets the menu command service and
' builds the single Instance. The constructor of that Instance binds Execute to the CommandSet and
' CommandId pair. Execute then finds or creates the window and shows its frame.
Imports System
Imports System.ComponentModel.Design
Imports System.Threading.Tasks
Imports Microsoft.VisualStudio.Shell
Imports Microsoft.VisualStudio.Shell.Interop

Public NotInheritable Class twTimingAnalyzerCommand

    ''' <summary>
    ''' CommandSet and CommandId together form the CommandID the shell uses to route this menu item
    ''' to Execute.
    ''' </summary>
    Public Const CommandId As Integer = 4132
    Public Shared ReadOnly CommandSet As Guid = New Guid("4d0cf7df-0ffd-499e-9265-93c9b5358b00")
    Private ReadOnly package As AsyncPackage
    Private Sub New(package As AsyncPackage, commandService As OleMenuCommandService)
        If package Is Nothing Then
            Throw New ArgumentNullException(NameOf(package))
        End If
        If commandService Is Nothing Then
            Throw New ArgumentNullException(NameOf(commandService))
        End If
        Me.package = package
        Dim menuCommandID As CommandID = New CommandID(twTimingAnalyzerCommand.CommandSet, twTimingAnalyzerCommand.CommandId)
        Dim menuItem As MenuCommand = New MenuCommand(AddressOf Me.Execute, menuCommandID)
        commandService.AddCommand(menuItem)
    End Sub
    Public Shared Property Instance As twTimingAnalyzerCommand
    Private ReadOnly Property ServiceProvider As IAsyncServiceProvider
        Get
            Return Me.package
        End Get
    End Property
    Private Sub Execute(sender As Object, e As EventArgs)
        ThreadHelper.ThrowIfNotOnUIThread(NameOf(Execute))
        ' Instance id 0 with create set to True returns the existing pane or creates one; a
        ' missing pane or frame becomes an exception.
        Dim window As ToolWindowPane = Me.package.FindToolWindow(GetType(twTimingAnalyzer), 0, True)
        If window Is Nothing OrElse window.Frame Is Nothing Then
            Throw New NotSupportedException("Cannot create tool window")
        End If
        Dim windowFrame As IVsWindowFrame = CType(window.Frame, IVsWindowFrame)
        ErrorHandler.ThrowOnFailure(windowFrame.Show())
    End Sub
    Public Shared Async Function InitializeAsync(package As AsyncPackage) As Task
        Await ThreadHelper.JoinableTaskFactory.SwitchToMainThreadAsync(package.DisposalToken)
        ' The returned service is converted to OleMenuCommandService; the constructor throws if it
        ' is Nothing.
        Dim commandService As OleMenuCommandService = Await package.GetServiceAsync(GetType(IMenuCommandService))
        Instance = New twTimingAnalyzerCommand(package, commandService)
    End Function
End Class               '-->twTimingAnalyzerCommand
