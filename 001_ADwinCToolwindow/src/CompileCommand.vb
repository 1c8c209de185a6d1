Option Strict Off
Imports System.Threading.Tasks
Imports Microsoft.VisualStudio.Shell
Imports System.Windows
Imports System.ComponentModel.Design

''' <summary>
''' Command handler
''' </summary>
Public NotInheritable Class CompileCommand

    ''' <summary>
    ''' Command ID.
    ''' </summary>
    Public Const CommandId As Integer = 256

    ''' <summary>
    ''' Command menu group (command set GUID).
    ''' </summary>
    Public Shared ReadOnly CommandSet As Guid = New Guid("d1f16bf1-7d63-4e92-84f8-63874c334cab")


    ''' <summary>
    ''' VS Package that provides this command, not null.
    ''' </summary>
    Private ReadOnly package As AsyncPackage

    ''' <summary>
    ''' Initializes a new instance of the <see cref="CompileCommand"/> class.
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
    Public Shared Property Instance As CompileCommand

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
        ' The EnvDTE calls below are only valid on the UI thread.
        ThreadHelper.ThrowIfNotOnUIThread()
        Try
            ' The Catch below turns this into a message for the user instead of an error in
            ' the shell.
            If MainToolwindow Is Nothing Then Throw New Exception("Cannot compile project! " & vbCrLf & "ADwinC toolwindow is not open!")

            ' Fetched again on every execution and stored in the shared dte2.
            dte2 = CType(Microsoft.VisualStudio.Shell.Package.GetGlobalService(GetType(EnvDTE.DTE)), EnvDTE80.DTE2)

            Dim selectedItems As EnvDTE.SelectedItems = dte2.SelectedItems()
            Dim selectedItem = selectedItems.Item(1)
            ' From Solution Explorer, any selected project that is not an ADwin project
            ' cancels the whole build; selected items without a project are not checked.
            If IsSolutionExplorerFocused() Then
                For Each item As EnvDTE.SelectedItem In selectedItem.Collection
                    If TypeOf (item.Project) Is EnvDTE.Project Then
                        If Not (isAdwinProject(item.Project)) Then Return
                    End If
                Next
            Else
                If dte2.ActiveDocument Is Nothing Then Return 'Active document does not always return the document currently open, if focus is in toolwindow ADwinC.
                If dte2.ActiveDocument.ProjectItem Is Nothing Then Return 'Active document does not always return the document currently open, if focus is in toolwindow ADwinC.
                Dim ContainingProject As EnvDTE.Project = dte2.ActiveDocument.ProjectItem.ContainingProject
                Dim OpenedFileFullName As String = dte2.ActiveDocument.FullName
                If ContainingProject Is Nothing Then Return
                Dim ProjektFullName As String = ContainingProject.FileName
                'Nur kompilieren, wenn die C-Datei im Editor das ausgewählte Projekt ist.
                For Each item As EnvDTE.SelectedItem In selectedItem.Collection
                    Dim Datei As String = ""
                    If TypeOf (item.ProjectItem) Is EnvDTE.ProjectItem Then
                        ' FileNames is 1-based; index 1 is the item's path, compared with the
                        ' full path of the open document.
                        Dim projectItemName As String = item.ProjectItem.FileNames(1)
                        ' Every selected file item must be the open document, otherwise the
                        ' build is cancelled; items without a ProjectItem are skipped.
                        If OpenedFileFullName = projectItemName Then
                            ' The check uses the project file of the open document, not of the
                            ' selected item.
                            If Not (isAdwinProject(ProjektFullName, Datei, Nothing)) Then Return
                        Else
                            Return
                        End If
                    End If
                Next
            End If

            ' Reached only when every check passed; builds the current selection like the
            ' Build Selection menu entry.
            dte2.ExecuteCommand("Build.BuildSelection", "")

        Catch ex As Exception
            ' Failures of the checks and of the build command are shown as a message and do
            ' not propagate into the shell.
            Fehlermeldung(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Initializes the singleton instance of the command.
    ''' </summary>
    ''' <param name="package">Owner package, not null.</param>
    Public Shared Async Function InitializeAsync(package As AsyncPackage) As Task
        ' Switch to the main thread - the call to AddCommand in CompileCommand's constructor requires
        ' the UI thread.
        Await ThreadHelper.JoinableTaskFactory.SwitchToMainThreadAsync(package.DisposalToken)

        ' Option Strict Off allows the implicit conversion to OleMenuCommandService; a missing
        ' service arrives as Nothing and the constructor throws ArgumentNullException.
        Dim commandService As OleMenuCommandService = Await package.GetServiceAsync(GetType(System.ComponentModel.Design.IMenuCommandService))
        Instance = New CompileCommand(package, commandService)
    End Function

End Class
