''' <summary>
''' Paints the browser tab strip. It gives the strip a bold font and a gradient background with a
''' light baseline strip along the bottom. Each ClassBrowserButton gets a tab outline, or a rounded
''' box when it sits in the overflow list, and only checked tabs are filled. Text of unchecked tabs
''' is drawn grey and regular. While drawing images it also copies the image rectangle into the
''' button, which the button's click handling depends on. The plus button gets no background, and
''' the overflow button draws a shared image or a "v".
''' </summary>
Public Class cADwinRendererWebBrowser
    Inherits ToolStripRenderer

    Public Shared OverFlowButton As Image = Nothing

    Protected Overrides Sub Initialize(ByVal ts As System.Windows.Forms.ToolStrip)

        Dim fnt As Font = ts.Font
        ' Every item uses this bold font unless it sets its own; OnRenderItemText switches back to
        ' regular for unchecked tabs.
        ts.Font = New Font(fnt, FontStyle.Bold)

        MyBase.Initialize(ts)
    End Sub

    Protected Overrides Sub OnRenderToolStripBackground(ByVal e As System.Windows.Forms.ToolStripRenderEventArgs)
        ' The gradient ends at twice the strip height. With a height of 25 it runs to 50, so the
        ' visible part only blends halfway from white toward ADwinRenderFarbe.
        Dim brush As System.Drawing.Drawing2D.LinearGradientBrush = New System.Drawing.Drawing2D.LinearGradientBrush(New System.Drawing.PointF(0, 0), New System.Drawing.PointF(0, e.AffectedBounds.Height * 2), System.Drawing.Color.White, ADwinRenderFarbe)
        e.Graphics.FillRectangle(brush, e.AffectedBounds)
        brush.Dispose()

        Dim r As RectangleF = e.AffectedBounds
        ' From Height-3 downward a light strip is filled and topped by a dark line, forming the
        ' baseline the tabs stand on.
        e.Graphics.FillRectangle(SystemBrushes.ControlLightLight, 0, r.Height - 3, r.Width, r.Height)
        e.Graphics.DrawLine(SystemPens.ControlDark, 0, r.Height - 3, r.Width, r.Height - 3)
        MyBase.OnRenderToolStripBackground(e)
    End Sub

    Protected Overrides Sub OnRenderItemImage(ByVal e As System.Windows.Forms.ToolStripItemImageRenderEventArgs)

        If TypeOf (e.Item) Is ClassBrowserButton Then
            Dim btn As ClassBrowserButton = e.Item
            ' This is the only place ImageRect is updated, so the button's close-box test uses the
            ' rectangle from the last paint.
            btn.ImageRect = e.ImageRectangle
        End If

        MyBase.OnRenderItemImage(e)
    End Sub

    Protected Overrides Sub OnRenderButtonBackground(ByVal e As System.Windows.Forms.ToolStripItemRenderEventArgs)
        MyBase.OnRenderButtonBackground(e)

        Dim r As RectangleF = e.Item.Bounds
        ' This direct conversion, like the one in OnRenderItemText, expects every button on the
        ' strip to be a ClassBrowserButton.
        Dim btn As ClassBrowserButton = e.Item

        Dim bru As System.Drawing.Drawing2D.LinearGradientBrush = New System.Drawing.Drawing2D.LinearGradientBrush(New System.Drawing.PointF(0, 0), New System.Drawing.PointF(0, 25), System.Drawing.Color.White, SystemColors.ControlLight)

        Dim StartY As Integer = r.Height

        Dim pth As New System.Drawing.Drawing2D.GraphicsPath


        ''Die Plus Taste nicht beachten
        If CType(e.Item, ClassBrowserButton).isPlusButton Then
            bru.Dispose()
            pth.Dispose()
            Exit Sub
        End If

        ' With r.Height 25, the tab runs through
        ' (0,25),(0,13),(7,6),(12,1),(W-3,1),(W-1,3),(W-1,25). That gives a slanted left shoulder
        ' and a small bevel at top right.
        If e.Item.IsOnOverflow = False Then
            '' Der Browser Reiter
            Dim Reiter() As Point = {New Point(0, StartY), New Point(0, StartY - 12), New Point(7, StartY - 19), New Point(12, 1), _
                                     New Point(CInt(r.Width) - 3, 1), New Point(CInt(r.Width) - 1, 3), New Point(CInt(r.Width) - 1, r.Height)}

            pth.AddPolygon(Reiter)
            pth.AddLine(0, r.Height, r.Width, r.Height)
            Dim reg As Region = New Region(pth)
            ' Every tab gets the outline, but only the checked one is filled. DrawLines leaves the
            ' bottom open, so the tab joins the baseline.
            If btn.Checked Then e.Graphics.FillRegion(bru, reg)
            reg.Dispose()
            e.Graphics.DrawLines(SystemPens.ControlDark, Reiter)
        Else
            '' Die Aufklapp-Liste
            Dim Breite As Integer = r.Width
            ' Inside the overflow list the item is a rectangle with 1-pixel chamfered corners,
            ' closed back at (0,1) so the outline is complete.
            Dim Reiter() As Point = {New Point(0, 1), New Point(0, StartY - 2), New Point(1, StartY - 1), New Point(Breite - 2, StartY - 1), New Point(Breite - 1, StartY - 1), _
                                     New Point(Breite - 1, 1), New Point(Breite - 2, 0), New Point(1, 0), New Point(0, 1)}

            pth.AddPolygon(Reiter)
            Dim reg As Region = New Region(pth)
            If btn.Checked Then e.Graphics.FillRegion(bru, reg)
            reg.Dispose()

            e.Graphics.DrawLines(SystemPens.ControlDark, Reiter)

        End If
        bru.Dispose()
        pth.Dispose()

    End Sub

    Protected Overrides Sub OnRenderItemText(ByVal e As System.Windows.Forms.ToolStripItemTextRenderEventArgs)

        Dim btn As ClassBrowserButton = e.Item
        Dim Schrift As Font = Nothing

        If btn.Checked = False Then
            e.TextColor = Color.FromArgb(0, 100, 100, 100)
            Schrift = New Font(e.TextFont, FontStyle.Regular)
            e.TextFont = Schrift
        Else
        End If


        ' NoPrefix makes an "&" in a page title show literally instead of becoming a mnemonic
        ' underline.
        e.TextFormat = TextFormatFlags.HorizontalCenter Or _
                       TextFormatFlags.NoPrefix Or _
                       TextFormatFlags.VerticalCenter

        MyBase.OnRenderItemText(e)
        ' The regular font is needed only for this base call, so it is disposed right after it.
        If Schrift IsNot Nothing Then Schrift.Dispose()

        Dim r As RectangleF = e.Item.Bounds

    End Sub

    Protected Overrides Sub OnRenderOverflowButtonBackground(ByVal e As System.Windows.Forms.ToolStripItemRenderEventArgs)
        If cADwinRendererWebBrowser.OverFlowButton Is Nothing = False Then
            ' The shared image is drawn at (0,5) when set; otherwise a bold "v" stands in as the
            ' dropdown mark.
            e.Graphics.DrawImage(OverFlowButton, New PointF(0, 5))
        Else
            Using Schrift As New Font("Microsoft Sans Serif", 10, FontStyle.Bold)
                e.Graphics.DrawString("v", Schrift, System.Drawing.Brushes.Black, 0, 0)
            End Using
        End If

        MyBase.OnRenderOverflowButtonBackground(e)
    End Sub
End Class
