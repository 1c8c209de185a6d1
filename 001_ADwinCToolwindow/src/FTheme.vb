' Shows every color exposed as a property of the Visual Studio EnvironmentColors class, with its
' current themed value, in a grid bound through BS. Anzeigen must run first: it fills TF, which
' the text box filter reads to build the subset in TF2. CellFormatting tints one column from
' whichever list BS currently holds.
Imports Microsoft.VisualStudio.PlatformUI

Public Class FTheme
    ''' <summary>
    ''' Full list of name and color pairs; TF2 holds the filtered subset and is cleared and refilled
    ''' on each keystroke.
    ''' </summary>
    Dim TF As cThemeFarben
    Dim TF2 As cThemeFarben
    Public Class cThemeFarben
        Public Property Farben As List(Of cdaten) = New List(Of cdaten)
        Public Sub add(Name As String, Farbe As System.Drawing.Color)
            Farben.Add(New cdaten(Name, Farbe))
        End Sub
        Public Class cdaten
            Public Sub New(Name As String, Farbe As System.Drawing.Color)
                Me.Name = Name
                Me.Farbe = Farbe
            End Sub
            Public Property Name As String
            Public Property Farbe As System.Drawing.Color
            Public Property Nr As String = " "
        End Class
    End Class

    Sub Anzeigen()
        TF = New cThemeFarben
        TF2 = New cThemeFarben

        Dim EnvironmentColorsTyp = GetType(Microsoft.VisualStudio.PlatformUI.EnvironmentColors)
        Dim props = EnvironmentColorsTyp.GetProperties()
        For Each pr In props
            ' Reflection ignores the target argument for static properties; a key that cannot be
            ' turned into a color is skipped, and its text is shown in the caption.
            Dim ItemKey = pr.GetValue(EnvironmentColorsTyp)
            Try

                Dim c = VSColorTheme.GetThemedColor(ItemKey)
                TF.add(pr.Name, c)
            Catch ex As Exception
                Me.Text = ItemKey.ToString
            End Try
        Next

        DGV.AutoGenerateColumns = True

            BS.DataSource = TF.Farben
            DGV.DataSource = BS
        Me.Show()
    End Sub

    Private Sub dataGridView1_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles DGV.CellFormatting
        ' The third generated column gets the row's color as background, looked up by row index in
        ' the currently bound list.
        If e.ColumnIndex = 2 Then
            Dim row As Integer = e.RowIndex

            Dim LF = CType(BS.DataSource, List(Of cThemeFarben.cdaten))
            e.CellStyle.BackColor = LF(row).Farbe
        End If
    End Sub

    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged
        Dim t = TextBox1.Text.Trim
        If t = "" Then
            BS.DataSource = TF.Farben
        Else
            TF2.Farben.Clear()
            For Each ThF In TF.Farben
                Dim RGB = t.Split(CChar(","))
                ' Input such as "255, 0, 0" splits into three trimmed parts that are compared with
                ' R, G and B; a match skips the name test so the entry is not added twice.
                If RGB.GetLength(0) = 3 AndAlso ThF.Farbe.R.ToString = RGB(0).Trim AndAlso ThF.Farbe.G.ToString = RGB(1).Trim AndAlso ThF.Farbe.B.ToString = RGB(2).Trim Then
                    TF2.Farben.Add(ThF)
                    Continue For
                End If

                Dim ii = ThF.Name.ToUpper().IndexOf(t.ToUpper)
                If ii >= 0 Then TF2.Farben.Add(ThF)
            Next
            BS.DataSource = TF2.Farben
        End If

        ' TF2 can be the same list object as before, so the bindings are reset to refresh the
        ' grid; the caption then shows the match count.
        BS.ResetBindings(False)
        Me.Text = BS.Count.ToString
    End Sub
End Class
