' Shows a single error info bar in the Visual Studio main window and reacts to its events.
' Initialize creates the shared Instance, and ShowInfoBar builds the bar from a message and one
' hyperlink. ShowInfoBar also registers this object as the bar's event sink. Clicking the link
' opens the debug tool window through twDebugModeCommand, and OnClosed unsubscribes and clears the
' open flag.
Imports EnvDTE80
Imports Microsoft.VisualStudio.Text.Logic
Imports Microsoft.VisualStudio.Imaging
Imports Microsoft.VisualStudio.Shell
Imports Microsoft.VisualStudio.Shell.Interop

Class InfoBarService
    Implements IVsInfoBarUIEvents
    Private ReadOnly _serviceProvider As IServiceProvider
    ''' <summary>
    ''' Filled by Advise in ShowInfoBar and handed back to Unadvise in OnClosed; it holds only the
    ''' latest subscription.
    ''' </summary>
    Private _cookie As UInteger

    Public Sub New(serviceProvider As IServiceProvider)
        _serviceProvider = serviceProvider
    End Sub

    Public Shared Property Instance As InfoBarService

    ''' <summary>
    ''' Must run before Instance is used; calling it again replaces the shared instance.
    ''' </summary>
    Public Shared Sub Initialize(serviceProvider As IServiceProvider)
        Instance = New InfoBarService(serviceProvider)
    End Sub
    ''' <summary>
    ''' Set by ShowInfoBar once the bar is added and cleared by OnClosed; it decides whether a
    ''' previous bar is closed first.
    ''' </summary>
    Public offen As Boolean = False
    Private element As IVsInfoBarUIElement = Nothing
    Private DebugToolWindow As twDebugModeControl

    Public Sub OnClosed(infoBarUIElement As IVsInfoBarUIElement) Implements IVsInfoBarUIEvents.OnClosed
        infoBarUIElement.Unadvise(_cookie)
        offen = False
    End Sub
    Public Sub OnActionItemClicked(infoBarUIElement As IVsInfoBarUIElement, actionItem As IVsInfoBarActionItem) Implements IVsInfoBarUIEvents.OnActionItemClicked
        ' The context string must equal the second argument of the hyperlink built in ShowInfoBar,
        ' or the click does nothing.
        Select Case CStr(actionItem.ActionContext)
            Case "Show the Debug Error Toolbar"
                twDebugModeCommand.Instance.Anzeigen()
        End Select
    End Sub
    Public Sub Close()

        element.Close()
    End Sub

    Public Sub ShowInfoBar(message As String, DebugToolWindow As twDebugModeControl)
        Me.DebugToolWindow = DebugToolWindow
        If offen = True Then
            If element IsNot Nothing Then
                Close()
            End If

        End If
        Dim shell As IVsShell = TryCast(_serviceProvider.GetService(GetType(SVsShell)), IVsShell)
        Dim oValue As Object = Nothing
        If Not shell Is Nothing Then
            ' If the host is unavailable, oValue stays Nothing and the method returns without
            ' showing anything.
            shell.GetProperty(__VSSPROPID7.VSSPROPID_MainWindowInfoBarHost, oValue)

            Dim host As IVsInfoBarHost = CType(oValue, IVsInfoBarHost)
            If host Is Nothing Then
                Return
            End If
            Dim nachricht As InfoBarTextSpan = New InfoBarTextSpan(message, False)
            Dim ActionItem = New InfoBarHyperlink("Show the Debug Error Toolbar", "Show the Debug Error Toolbar")
            Dim ActionItemYes = New InfoBarHyperlink("Yes", "yes")
            Dim ActionItemNo = New InfoBarHyperlink("No", "no")
            Dim textSpans As InfoBarTextSpan() = {nachricht}
            Dim actionItems As InfoBarActionItem() = {ActionItem}
            ' Only the debug toolbar link is placed in the model; True makes the close button
            ' visible.
            Dim infoBarModel As InfoBarModel = New InfoBarModel(textSpans, actionItems, KnownMonikers.StatusError, True)

            Dim factory As IVsInfoBarUIFactory = TryCast(_serviceProvider.GetService(GetType(SVsInfoBarUIFactory)), IVsInfoBarUIFactory)

            element = factory.CreateInfoBar(infoBarModel)
            element.Advise(Me, _cookie)
            host.AddInfoBar(element)
            offen = True

        End If
    End Sub

End Class
