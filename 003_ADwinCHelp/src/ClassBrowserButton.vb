''' <summary>
''' Makes a ToolStrip button act as a browser tab that owns its own WebBrowser. While the tab is
''' checked, the browser is docked in the parent control; when it is unchecked, the browser is
''' detached. Constructing it with no parent instead makes the right-aligned "add new Tab" button,
''' which has no browser. A left click raises doClose when it lands on the close image, and doCheck
''' otherwise. The renderer fills ImageRect while painting so the click can be tested against it.
''' </summary>
Public Class ClassBrowserButton
    Inherits ToolStripButton

    ''' <summary>
    ''' Filled by cADwinRendererWebBrowser.OnRenderItemImage each time the image is painted, so it
    ''' stays empty until the first paint.
    ''' </summary>
    Public ImageRect As Rectangle
    Private _WB As WebBrowser      '' jeder Reiter kann eine WebBrowserInstanz auf sich nehmen zur Anzeige.
    ''' <summary>
    ''' Shared by all tabs; OnMouseUp compares Image by reference against imageEnabled to tell
    ''' whether a close box is showing.
    ''' </summary>
    Public Shared imageEnabled As Image
    Public Shared imageDisabled As Image
    Public MouseOnImage As Boolean = False


    Public Event doClose(ByVal sender As ClassBrowserButton)
    Public Event doCheck(ByVal sender As ClassBrowserButton)

    Private _enable_Closebox As Boolean
    Private BrowserParent As Control

    Public Function isPlusButton() As Boolean
        Return Alignment = ToolStripItemAlignment.Right
    End Function
    ReadOnly Property Webbrowser() As WebBrowser
        Get
            Return _WB
        End Get
    End Property
    Protected Overrides Sub OnCheckedChanged(ByVal e As System.EventArgs)
        MyBase.OnCheckedChanged(e)
        ' Only a checked tab keeps its browser parented and visible, so the parent shows just the
        ' selected page.
        If Checked Then
            _WB.Parent = BrowserParent
            _WB.Visible = True
            _WB.Dock = System.Windows.Forms.DockStyle.Fill
        Else
            _WB.Parent = Nothing
            _WB.Visible = False
        End If
    End Sub

    Property enable_Closebox() As Boolean
        Get
            Return _enable_Closebox
        End Get
        Set(ByVal value As Boolean)
            _enable_Closebox = value
            Image = If(value, imageEnabled, imageDisabled)
        End Set
    End Property

    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = MouseButtons.Left Then
            Dim wasclosebox As Boolean = False
            ' A click on the image closes the tab only when the close box is enabled; any other
            ' left click, including on a disabled image, raises doCheck.
            If ImageRect.Contains(e.X, e.Y) Then
                If Image Is imageEnabled Then
                    wasclosebox = True
                End If
            End If

            If wasclosebox Then
                RaiseEvent doClose(Me)
            Else
                RaiseEvent doCheck(Me)
            End If

        End If
        MyBase.OnMouseUp(e)
    End Sub

    Sub Update_ReiterText()
        If _WB Is Nothing = False Then
            Dim txt As String = "  " & _WB.Document.Title
            ToolTipText = txt

            ' A 30-character title gives a 32-character txt, which is cut to its first 20
            ' characters plus "...", at most 23; the tooltip keeps the full text.
            If txt.Length > 23 Then
                txt = txt.Substring(0, 20).TrimEnd() & "..."
            End If
            Text = txt
        End If
    End Sub

    Public Sub New(ByVal BrowserParent As Control)
        MyBase.New()
        '' plusReiter nicht anlegen
        If BrowserParent Is Nothing Then
            ' The right alignment is what isPlusButton tests; Exit Sub leaves _WB as Nothing.
            Alignment = ToolStripItemAlignment.Right
            Text = ""
            ToolTipText = "add new Tab"
            Image = My.Resources.Plus3
            ImageTransparentColor = Color.Fuchsia
            Exit Sub
        End If

        _WB = New WebBrowser
        ' Tag points back to this tab, so code holding only the browser can reach it.
        _WB.Tag = Me
        AddHandler _WB.Navigated, AddressOf WB_Navigated

        Text = "  >new<"
        ToolTipText = Text
        Me.BrowserParent = BrowserParent

        ' BrowserParent must already be set here, because setting Checked runs OnCheckedChanged,
        ' which parents the browser to it.
        Checked = True

        TextImageRelation = TextImageRelation.TextBeforeImage

    End Sub

    Private Sub WB_Navigated(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserNavigatedEventArgs)
        Update_ReiterText()
    End Sub
End Class
