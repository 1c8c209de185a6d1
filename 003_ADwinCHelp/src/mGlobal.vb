' Shared state and helpers for the help viewer. It holds the current help file name, the selected
' system and compiler, and a display colour that the compiler property keeps in step.
' Webaufruf_zusammenbauen builds "its:" URLs into the compiled help file beside the executable,
' and Seite_Extrahieren takes the page name back out of such URLs, so the two must agree on the
' "::/" separator. Aktuelle_Hilfedatei must be set before any URL is built. Fehlermeldung and
' FrageDialog wrap MessageBox with one fixed caption.
Imports ADwin.Driver
Imports IPC_ADwinCHelp.IPC_ADwinCHelp

Module mGlobal
    ''' <summary>
    ''' File name relative to the executable's folder, combined into every "its:" URL.
    ''' ucBefehle.Init also reads it to pick the language and the tab set.
    ''' </summary>
    Public Aktuelle_Hilfedatei As String = ""
    Public Prozessor As Integer = 0

    Public ADwinSystem_kurz As String = "SP1"
    ''' <summary>
    ''' Must match a tab title for Synchronisiere to prefer that tab.
    ''' </summary>
    Public ADwinSystem_lang As String = "Gold"
    Public IPC_ADwinSystem As eADwinSystem
    ''' <summary>
    ''' Backing field; assign through IPC_ADwinCompiler so that ADwinRenderFarbe follows it.
    ''' </summary>
    Private _IPC_ADwinCompiler As eADwinCompiler

    Public IPC_Server As cIPC
    Public Reg As New ClassReg

    ''' <summary>
    ''' The setter derives the colour: ADBasic gives green and any other compiler gives yellow.
    ''' Reading the property never changes the colour.
    ''' </summary>
    Public Property IPC_ADwinCompiler() As eADwinCompiler
        Get
            Return _IPC_ADwinCompiler
        End Get
        Set(ByVal value As eADwinCompiler)
            _IPC_ADwinCompiler = value
            If value = eADwinCompiler.ADBasic Then
                ADwinRenderFarbe = Color.Green
            Else
                ADwinRenderFarbe = Color.Yellow
            End If
        End Set
    End Property



    ''' <summary>
    ''' Stays gray until IPC_ADwinCompiler is first assigned through its setter.
    ''' </summary>
    Public ADwinRenderFarbe As Color = Color.Gray

    ''' <summary>
    ''' Returns the text from just after the first "::/" through the end of the first ".htm". For
    ''' example, "::/" at 10 and ".htm" at 17 give Substring(13, 8): the four-character name plus
    ''' ".htm". If either marker is missing, or "::/" is at index 0, the result is an empty string,
    ''' which never passes the callers' "ica" or "fzc" prefix tests.
    ''' </summary>
    Public Function Seite_Extrahieren(ByVal url As Uri) As String
        Dim S As String
        S = url.ToString
        Dim PStart As Integer = S.IndexOf("::/")
        Dim Pend As Integer = S.IndexOf(".htm")
        If PStart > 0 And Pend > 0 Then
            Return S.Substring(PStart + 3, Pend - PStart + 1)
        Else
            Return ""
        End If
    End Function


    ''' <summary>
    ''' Two paths. If the name contains "#ADwinDir#" (in any case), the token is replaced by the
    ''' driver's Btl directory and a file path is returned. Otherwise the result is "its:&lt;exe
    ''' folder&gt;\&lt;help file&gt;::/&lt;Datei&gt;"; for example, with the executable in C:\App,
    ''' help file h.chm and Datei a.htm, it is "its:C:\App\h.chm::/a.htm".
    ''' </summary>
    Public Function Webaufruf_zusammenbauen(ByVal Datei As String) As String
        If Datei.ToUpper.IndexOf("#ADwinDir#".ToUpper) > -1 Then
            Dim dir As String = ADwinSystem.GetBtlDirectory
            ' Ensures a trailing backslash so the directory joins the rest of the name.
            If dir.EndsWith("\") = False Then dir = dir & "\"
            ' The whole string is upper-cased, not only the token, so the returned path comes back
            ' in capitals.
            Datei = Datei.ToUpper.Replace("#ADwinDir#".ToUpper, dir)
            Return Datei

        End If
        Dim S As String
        Dim Pfad As String
        ' Resolves the help file against the executable's folder, not the current working
        ' directory.
        Pfad = System.IO.Path.GetDirectoryName(Application.ExecutablePath)
        S = "its:" & System.IO.Path.Combine(Pfad, Aktuelle_Hilfedatei) & "::/" & Datei
        Return S
    End Function

    Public Sub Fehlermeldung(ByVal Meldung As String)
        MessageBox.Show(Meldung, "ADwin help", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>
    ''' Shows only the exception's message, with no type or stack trace.
    ''' </summary>
    Public Sub Fehlermeldung(ByVal ex As Exception)
        Fehlermeldung(ex.Message)
    End Sub

    ''' <summary>
    ''' Each value selects one message text and button set in FrageDialog.
    ''' </summary>
    Public Enum eFrage
        Speichere_Aenderungen_unter_YN
        Speichere_Aenderungen_unter_YNC
        Existierende_Datei_Ueberschreiben
        Data_Loeschen
        Prozess_Loeschen
        Geaendertes_Projekt_Speichern_YNC
        Ist_eventuell_Kein_ADbasic_File
        Ist_eventuell_Kein_TiCoBasic_File
        Alle_Bookmarks_Loeschen
        ADbasic4_als_ADbasic5_Speichern
        HilfeDemo_FalscheHardware
        HilfeDemo_FalscherProzessor
    End Enum
    ''' <summary>
    ''' Starts from Yes/No and switches to Yes/No/Cancel or OK/Cancel for some questions. P1 fills
    ''' the {0} placeholder. The returned value is the button that was clicked, so callers must test
    ''' OK rather than Yes for the OK/Cancel questions.
    ''' </summary>
    Public Function FrageDialog(ByVal Frage As eFrage, Optional ByVal P1 As String = "") As System.Windows.Forms.DialogResult
        Dim Meldung As String = ""
        Dim Optionen As MessageBoxButtons = MessageBoxButtons.YesNo
        Select Case Frage
            Case eFrage.Speichere_Aenderungen_unter_YN
                Meldung = String.Format("Save changes to {0} ?", P1)
            Case eFrage.Speichere_Aenderungen_unter_YNC
                Meldung = String.Format("Save changes to {0} ?", P1)
                Optionen = MessageBoxButtons.YesNoCancel
            Case eFrage.Existierende_Datei_Ueberschreiben
                Meldung = String.Format("File {0} already exists." & vbCr & "Do you want to replace it?", P1)
            Case eFrage.Data_Loeschen
                Meldung = String.Format("Do you want to delete Data No.: {0} ?", P1)
            Case eFrage.Prozess_Loeschen
                Meldung = String.Format("Do you want to delete Process No.: {0} ?", P1)
            Case eFrage.Geaendertes_Projekt_Speichern_YNC
                Meldung = "Save changed project?"
                Optionen = MessageBoxButtons.YesNoCancel
            Case eFrage.Ist_eventuell_Kein_ADbasic_File
                ' Only the file-name part of P1 is shown; for example, C:\p\a.bas appears as
                ' a.bas.
                Meldung = String.Format("The file " & vbCr & "{0}" & vbCr & "seems not to be an ADbasic file." & vbCr & "Do you want to open this file?", System.IO.Path.GetFileName(P1))
            Case eFrage.Ist_eventuell_Kein_TiCoBasic_File
                Meldung = String.Format("The file" & vbCr & "{0}" & vbCr & "seems not to be a TiCoBasic file." & vbCr & "Do you want to open this file?", System.IO.Path.GetFileName(P1))
            Case eFrage.Alle_Bookmarks_Loeschen
                Meldung = "Do you really want to delete all bookmarks?"
            Case eFrage.ADbasic4_als_ADbasic5_Speichern
                Meldung = "This file was created in a previous version of ADbasic. ADbasic will now convert and save the file to ADbasic 5 file format." & vbCr & vbCr & _
                    "Hint:  You can use 'save as' later on to save the file with ADbasic 4 file format again." & vbCr & vbCr & _
                    "Do you want to convert and save the file to ADbasic 5 file format?"
                Optionen = MessageBoxButtons.OKCancel
            Case eFrage.HilfeDemo_FalscherProzessor
                Meldung = "The example doesn't fit to the set compiler option >Processor<." & vbCr & "You can use the example anyway if you adapt it accordingly."
                Optionen = MessageBoxButtons.OKCancel
            Case eFrage.HilfeDemo_FalscheHardware
                Meldung = "The example doesn't fit to the set compiler option >System<." & vbCr & "You can use the example anyway if you adapt it accordingly."
                Optionen = MessageBoxButtons.OKCancel
        End Select
        Return MessageBox.Show(Meldung, "ADwin help", Optionen, MessageBoxIcon.Question)

    End Function
End Module
