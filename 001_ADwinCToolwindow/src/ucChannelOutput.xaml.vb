' Shows one channel's text output under a title label, starting empty, disabled and styled with
' current Visual Studio theme brushes. Its text is read and written as an array of lines, joined
' and split on Environment.NewLine.
Imports System.Windows

Public Class ucChannelOutput

    Public isCleared As Boolean = True

    'Konstruktor
    Public Sub New(title As String)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        lblChannelNo.Content = title
        tbOutput.Text = ""
        Enabled(False)
        Refresh_Colors()
    End Sub

    Public Sub Enabled(ByVal flag As Boolean)
        lblChannelNo.IsEnabled = flag
        tbOutput.IsEnabled = flag
    End Sub

    Public Function GetLines() As String()
        ' Empty entries are kept, so an empty box returns one empty string, and passing that to
        ' SetLines restores the text unchanged.
        GetLines = tbOutput.Text.Split({Environment.NewLine}, StringSplitOptions.None)
    End Function

    Public Sub SetLines(ByVal lines() As String)
        tbOutput.Text = String.Join(Environment.NewLine, lines)
    End Sub

    Public Sub Refresh_Colors()
        ' The constructor fills these four resource keys once; calling this again reloads them
        ' from the current theme.
        Me.Resources("LabelColor") = getThemeMediaBrush(Microsoft.VisualStudio.PlatformUI.EnvironmentColors.CommandBarTextActiveColorKey)
        Me.Resources("LabelColorDisabled") = getThemeMediaBrush(Microsoft.VisualStudio.PlatformUI.EnvironmentColors.CommandBarTextInactiveColorKey)
        Me.Resources("TextBoxBackground") = getThemeMediaBrush(Microsoft.VisualStudio.PlatformUI.EnvironmentColors.ComboBoxBackgroundColorKey)
        Me.Resources("TextBoxTextFarbe") = getThemeMediaBrush(Microsoft.VisualStudio.PlatformUI.EnvironmentColors.CommandBarTextActiveColorKey)
    End Sub

End Class
