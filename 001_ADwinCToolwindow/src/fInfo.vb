' Shows an info dialog with the extension version, the file version of ADwinCVStool.exe and the
' products the current license enables. Anzeigen fills every label first and then opens the form
' modally. Label texts use '#' as a column separator: the Paint handlers split on it and draw each
' piece at a fixed, DPI-scaled x position in place of the label's normal text drawing. License
' data is read from fLicense.
Imports System.Reflection
Public Class fInfo

    ''' <summary>
    ''' Callers use this rather than ShowDialog, because the labels are filled here before the modal
    ''' loop starts.
    ''' </summary>
    Public Sub Anzeigen()
        lblVersion.Text = VsixVersion
        Set_License_Labels()
        Set_Version_Labels()
        ShowDialog()
    End Sub

    Private Sub Set_Version_Labels()
        Dim InfoText As String = ""
        ' The '#' starts the second column for VersionLabel_Paint. If the file is missing or its
        ' version cannot be parsed, the empty Catch leaves only "ADwinC_VStool:" visible.
        lblADwinC_VStool.Text = "ADwinC_VStool:#"
        Try
            Dim myFile As String = System.IO.Path.Combine(pathADwinC, "ADwinCVStool.exe")
            lblADwinC_VStool.Text += GetFileVersionInfo(myFile).ToString
        Catch ex As Exception
        End Try
    End Sub
    Private Function GetFileVersionInfo(filename As String) As Version
        ' evaluates the file version (not assembly version)
        Dim FileVersion As String = System.Diagnostics.FileVersionInfo.GetVersionInfo(filename).FileVersion
        ' Version.Parse throws when FileVersion is Nothing or not in dotted numeric form.
        ' Set_Version_Labels catches that.
        Return Version.Parse(FileVersion)
    End Function

    Private Sub Set_License_Labels()
        With fLicense
            Dim Textx As String
            LinkLabelOnlineHelp.Visible = False
            ' Padding with spaces keeps Substring(0, 10) from throwing on short keys. For example,
            ' "ABC" becomes "ABC" plus seven spaces, so at most ten key characters are shown.
            LabelLicense.Text = "License key: " & (.Lizenzkey & "           ").Substring(0, 10)
            If Not .Lizenzkey.StartsWith("Demomode") Then LabelLicense.Text += "******"
            Textx = "ADbasic:#"
            If .Gueltig_fuer_ADbasic Then
                Textx &= "Yes"
                If .Version2 Or .Version3 Then
                    ' This adds a third '#' column, which LicenseLabel_Paint draws at the 100
                    ' offset.
                    Textx &= "#limited version " & .Gueltig_fuer_ADbasic_Version
                    With LinkLabelOnlineHelp
                        ' Places the help link inside the ADbasic label's right end, with a
                        ' 2-pixel margin, slightly below its top.
                        .Left = LabelLicenseADbasic.Right - .Width - 2
                        .Top = LabelLicenseADbasic.Top + 2

                        .Visible = True
                    End With
                End If
            Else
                Textx &= "No"
            End If
            LabelLicenseADbasic.Text = Textx
            LabelLicenseTiCobasic.Text = "TiCoBasic:#" & If(.Gueltig_fuer_TiCoBasic, "Yes", "No")
            LabelLicenseMatlab.Text = "ADlab:#" & If(.Gueltig_fuer_ADlab, "Yes", "No")
            LabelLicenseSimulink.Text = "ADsim:#"
            Dim Textx2 As String = ""
            If .Gueltig_fuer_ADsim_T11 Then Textx2 += "T11 "
            If .Gueltig_fuer_ADsim_T12 Then Textx2 += "T12 "
            If .Gueltig_fuer_ADsim_T121 Then Textx2 += "T12.1 "
            ' Trimming the trailing space means Replace only joins the items. For example, "T11
            ' T12 " becomes "T11 T12" and then "T11, T12".
            Textx2 = Textx2.Trim()
            If Textx2 = "" Then
                LabelLicenseSimulink.Text += "No"
            Else
                LabelLicenseSimulink.Text += Textx2.Replace(" ", ", ")
            End If
            LabelLicenseAdwinC.Text = "ADwinC:#" & If(.Gueltig_fuer_ADwinC, "Yes", "No")

            Dim Textx3 As String = ""
            If .Demomode() Then
                Textx3 = "Unlicensed copy (demo mode)"
            Else
                Textx3 = "Non-expiring license"
            End If
            ' When a test key is present, its status replaces the demo or non-expiring text set
            ' above.
            If .Testkey Then
                If .Gueltiger_Testkey Then
                    Textx3 = "Evaluation license. The license key expires " & .Gueltiger_Testkey_Laufzeit
                Else
                    Textx3 = "Evaluation license has expired"
                End If
            End If
            LabelLicenseTestkey.Text = Textx3
        End With
        ActiveControl = btnOK
    End Sub

    Private Sub LicenseLabel_Paint(sender As Object, e As PaintEventArgs) Handles LabelLicenseADbasic.Paint, LabelLicenseAdwinC.Paint, LabelLicenseTestkey.Paint, LabelLicenseTiCobasic.Paint, LabelLicenseMatlab.Paint, LabelLicenseSimulink.Paint
        Dim lbl As Label = CType(sender, Label)
        ' Every label is filled with the ADbasic label's background colour, not its own, before
        ' the text is drawn.
        Using Hintergrund As New SolidBrush(LabelLicenseADbasic.BackColor)
            e.Graphics.FillRectangle(Hintergrund, e.ClipRectangle)
        End Using
        Dim MyStringArray() As String = lbl.Text.Split("#"c)
        Dim StartX As Integer = 2
        Dim IndexVal As Integer = 0
        Dim LabelInhalt As String
        For Each LabelInhalt In MyStringArray
            ' Pieces 0, 1 and 2 start at 2, 60 and 100 before scaling. A fourth piece would keep
            ' the offset of 100 and overlap the third.
            Select Case IndexVal
                Case 0
                    StartX = Mit_DPIFaktor_umrechnen(2)
                Case 1
                    StartX = Mit_DPIFaktor_umrechnen(60)
                Case 2
                    StartX = Mit_DPIFaktor_umrechnen(100)
            End Select
            IndexVal += 1
            e.Graphics.DrawString(LabelInhalt, lbl.Font, Brushes.Black, StartX, 2)
        Next
    End Sub

    Private Sub VersionLabel_Paint(sender As Object, e As PaintEventArgs) Handles lblADwinC_VStool.Paint
        Dim lbl As Label = CType(sender, Label)
        Using Hintergrund As New SolidBrush(LabelLicenseADbasic.BackColor)
            e.Graphics.FillRectangle(Hintergrund, e.ClipRectangle)
        End Using
        Dim MyStringArray() As String = lbl.Text.Split("#"c)
        Dim StartX As Integer = 2
        Dim IndexVal As Integer = 0
        Dim LabelInhalt As String
        For Each LabelInhalt In MyStringArray
            Select Case IndexVal
                Case 0
                    StartX = Mit_DPIFaktor_umrechnen(2)
                Case 1
                    ' The version label has only two columns, so its second column starts at 100
                    ' rather than 60.
                    StartX = Mit_DPIFaktor_umrechnen(100)
            End Select
            IndexVal += 1
            e.Graphics.DrawString(LabelInhalt, lbl.Font, Brushes.Black, StartX, 2)
        Next
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Close()
    End Sub
End Class
