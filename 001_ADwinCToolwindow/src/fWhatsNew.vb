' Shows a list of release notes in a rich text box, each entry with a bold version heading and a
' regular description. Anzeigen fills the box first, then waits five seconds on a worker thread
' before showing the form on top, so the caller is not blocked. The fonts must be created before
' any Write_Text call, because Write_Text switches between them.
Imports System.Threading.Thread
Public Class fWhatsNew

    Private Font_Regular As Font
    Private Font_Bold As Font

    Private Sub Waiting()
        Sleep(5000)
    End Sub

    Private Sub Write_Newline()
    End Sub

    ''' <summary>
    ''' Each call appends one entry at the end; the SelectionFont set before AppendText decides the
    ''' font of the appended text, so the version comes out bold and the description regular.
    ''' </summary>
    Private Sub Write_Text(versionTxt As String, descriptionTxt As String)

        'Version-Nr
        RichTextBox1.SelectionFont = Font_Bold
        RichTextBox1.AppendText(versionTxt)

        'Description
        RichTextBox1.SelectionFont = Font_Regular
        ' Each -- starts an indented bullet line: "-- A -- B" becomes a line break, "   - A ",
        ' another line break and "   - B".
        descriptionTxt = descriptionTxt.Replace("--", System.Environment.NewLine & "   -")
        RichTextBox1.AppendText(descriptionTxt)

        'append new line
        RichTextBox1.AppendText(System.Environment.NewLine)
        ' The second line break leaves an empty line between entries.
        RichTextBox1.AppendText(System.Environment.NewLine)

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Async Sub Anzeigen()

        'create fonts
        Font_Regular = New Font(RichTextBox1.Font, FontStyle.Regular)
        Font_Bold = New Font(Font_Regular, FontStyle.Bold)

        ' Entries are written newest first, so the latest version appears at the top.
        Write_Text("V1.0.2.2 (03.05.2024) : ", "-- Little bugfixes")
        Write_Text("V1.0.2.1 (26.04.2024) : ", "-- Added online ADbasic-help (ADwinC-help will coming soon)" &
                   " -- Window for process configuration added" &
                   " -- Button ADwinCompile bug fixed. " &
                   "-- Color bug when changing design now fixed")

        Write_Text("V1.0.1.12 (08.04.2024) : ", "-- License query added.")

        Write_Text("V1.0.1.11 (28.03.2024) : ", "-- Added Licenses in ""About""-window.")

        Write_Text("V1.0.1.10 (28.03.2024) : ", "-- Fixed VS 2022 Crash")

        Write_Text("V1.0.1.9 (27.03.2024) : ", "-- Added ""Print Output""-Toolwindow for Print Mode" &
                   " -- A part of DebugCode in ADwinC libary added (module number for example).")

        Write_Text("V1.0.1.8 (02.02.2024) : ", "-- Includes for ADwin-systems moved to ADwin_Includes.h.")

        Write_Text("V1.0.1.7 (09.01.2024):", "-- Added debug library. The functionalities can be added to detect runtime errors when Debug Mode is enabled.")

        Write_Text("V1.0.1.6 (09.01.2024):", "-- Added Print Mode for better Monitoring.")

        Write_Text("V1.0.1.5 (12.09.2023):", "-- Visual Studio 2022 support" &
                   " -- Input of Processdelay accepts the unit frequency (Hz/kHz/MHz). For example 20kHz" &
                   " -- ADwin-Gold3 support" &
                   " -- Added ""What's new"" window")

        Write_Text("V1.0.1.4 (28.08.2023):", "-- New project template. Will now be installed with vsix-package")

        Write_Text("V1.0.1.3 (25.08.2023):", "-- change project settings for intellisense for correct display (at the latest after compiling)")

        Write_Text("V1.0.1.2 (23.08.2023):", "-- Added ""About"" window " & "-- Seperated projects for Pro2/X are no longer be needed")

        Write_Text("V1.0.0.15 (15.08.2023):", "-- Tooltip on processdelay shows Frequency and time" &
                   " -- Added error message if ADwin system is not bootable." &
                   " --Data Grid for PAR/FPAR optimized (right alligment when clicked)")

        Write_Text("older than V1.0.0.15 (15.08.2023):", "-- General implementation of main functionality")

        ' Test to dilay the messagebox when the vpaxkage is loaded
        Dim myTask = Task.Run(Sub() Waiting())
        Await myTask

        Show()
        TopMost = True
        Focus()
        ' An empty selection at position 0 puts the caret at the start of the text.
        RichTextBox1.Select(0, 0)

    End Sub

End Class
