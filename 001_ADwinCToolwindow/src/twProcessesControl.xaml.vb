' Shows ten process panels in the tool window and keeps their colors in step with the Visual
' Studio theme. The constructor builds the XAML, then Init gathers the panels, numbers them,
' subscribes to theme changes and paints once. RefreshColor reapplies every brush on each theme
' change, and Anzeigen passes the timer state and data to all panels.
Imports System.Windows.Media
Imports Microsoft.VisualStudio.PlatformUI

Public Class twProcessesControl
    Private UCs As New List(Of UCProcess)

    Public Sub Init()

        ' The array order sets the numbering, so UCP1 gets 1 and UCP10 gets 10.
        UCs.AddRange(New UCProcess() {UCP1, UCP2, UCP3, UCP4, UCP5, UCP6, UCP7, UCP8, UCP9, UCP10})

        Dim ProcessNumber As Integer = 1
        For Each UC In UCs
            UC.Init(ProcessNumber)
            ProcessNumber += 1
        Next

        Me.Resources("ToolBarBackGround") = getThemeMediaBrush(EnvironmentColors.CommandBarGradientBeginColorKey)
        AddHandler VSColorTheme.ThemeChanged, AddressOf VSColorTheme_ThemeChanged

        RefreshColor()

    End Sub

    Public Sub RefreshColor()

        Dim SolidAlternativGrauAnzeigeBackground As SolidColorBrush = getThemeMediaBrush(EnvironmentColors.CommandBarGradientBeginColorKey)
        MyBase.Background = SolidAlternativGrauAnzeigeBackground


        Me.Foreground = getThemeMediaBrush(EnvironmentColors.CommandBarTextActiveColorKey)


        ' New brushes go into each panel's own resources and replace the previous theme's values
        ' under the same keys.
        For Each UC In UCs
            UC.Resources("BMouseOverHintergrund") = getThemeMediaBrush(EnvironmentColors.CommandBarHoverColorKey)
            UC.Resources("ToolBarBackGround") = getThemeMediaBrush(EnvironmentColors.CommandBarGradientBeginColorKey)
            UC.Resources("LabelColor") = getThemeMediaBrush(EnvironmentColors.CommandBarTextActiveColorKey)
            UC.Resources("LabelColorDisabled") = getThemeMediaBrush(EnvironmentColors.CommandBarTextInactiveColorKey)
            UC.Resources("TextBoxBackground") = getThemeMediaBrush(EnvironmentColors.ComboBoxBackgroundColorKey)
            UC.Resources("TextBoxTextFarbe") = getThemeMediaBrush(EnvironmentColors.CommandBarTextActiveColorKey)
        Next


    End Sub

    Public Sub VSColorTheme_ThemeChanged(e As ThemeChangedEventArgs)
        RefreshColor()
    End Sub

    ''' <summary>
    ''' Init must follow InitializeComponent, since that creates the UCP1 to UCP10 elements Init
    ''' collects.
    ''' </summary>
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Init()
    End Sub

    Public Sub Anzeigen(TimerAn As Boolean, Daten As ClassADwinTimer.ClassADwinDaten)
        For Each UC In UCs
            UC.Update(TimerAn, Daten)
        Next
    End Sub

End Class
