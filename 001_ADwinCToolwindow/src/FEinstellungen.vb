''' <summary>
''' Shows a modal settings dialog for a cEinstellungen object. Anzeigen loads the settings into the
''' form, and writes the form back only when the user confirms with OK. If no device entries are
''' loaded, no dialog is shown: the settings are set to not access the device and True is returned.
''' Alt+F1 opens the system help page through the shared help command, if one exists.
''' </summary>
Public Class FEinstellungen

    Private Einst As cEinstellungen
    Public Function Anzeigen(ByVal Einst As cEinstellungen) As Boolean
        ' Needed so the form's KeyDown handler sees Alt+F1 before the focused control does.
        Me.KeyPreview = True
        Me.Einst = Einst
        Me.Einst.Einstellungen_nach_Form(Me)
        If Me.DeviceComboBox1.Items.Count = 0 Then
            Dim Text As String = "No Device No. configured" & vbNewLine _
                            & "Device has been set to 'Do not access'." & vbNewLine & _
                            "(Hint: Create as Device No. using ADconfig.exe and then select it.)"
            MessageBox.Show(Text, "ADwin-C", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Einst.DoNotAccessTheDevice = True
            Return True
        Else
            If Me.ShowDialog = DialogResult.OK Then
                Me.Einst.Form_nach_Einstellungen(Me)
                Me.Close()
                Return True
            Else
                Me.Close()
                Return False
            End If
        End If
    End Function

    Private Sub CBSystem_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBSystem.SelectedIndexChanged
        Einst.Processor_eintragen()
    End Sub

    Private Sub CBDoNotAccess_CheckedChanged(sender As Object, e As EventArgs) Handles CBDoNotAccess.CheckedChanged
        ' Autostart can only be changed while the device may be accessed.
        CBAutostart.Enabled = Not CBDoNotAccess.Checked

    End Sub

    Private Sub FEinstellungen_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        'Query Keys;
        If e.KeyCode = Keys.F1 AndAlso e.Modifiers = Keys.Alt Then
            If Not MGlobal.ADwinHelpCommand Is Nothing Then
                MGlobal.ADwinHelpCommand.Call_System_Help()
            End If
        End If
    End Sub


End Class
