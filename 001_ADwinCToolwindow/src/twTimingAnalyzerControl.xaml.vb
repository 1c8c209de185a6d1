' Shows per-process timing statistics in a data grid whose seven rows are metrics and whose ten
' value columns stand for process numbers 1 to 10. The constructor builds the rows once, binds
' them to the grid and applies the current theme colors, which are reapplied whenever the Visual
' Studio theme changes. Callers push fresh figures through Anzeigen. Each cell is written through
' cDaten.Schreibe, which notifies the grid only when the text actually changes. When timing is
' switched off, all cells are blanked once and the grid is disabled.
Imports System.ComponentModel

Partial Public Class twTimingAnalyzerControl
    ''' <summary>
    ''' Row list bound to DG. Its order fixes the indexes 0 to 6 that Anzeigen writes to, so adding
    ''' or reordering rows here must be matched there.
    ''' </summary>
    Dim Daten As New List(Of cDaten)

    Sub Init()
        Try
            ' Subscribing to theme changes means later theme switches repaint the control with the
            ' new palette through RefreshColor.
            AddHandler Microsoft.VisualStudio.PlatformUI.VSColorTheme.ThemeChanged, New Microsoft.VisualStudio.PlatformUI.ThemeChangedEventHandler(AddressOf VSColorTheme_ThemeChanged)
            Daten.Add(New cDaten("min. Length"))
            Daten.Add(New cDaten("max. Length"))
            Daten.Add(New cDaten("ø Length"))
            Daten.Add(New cDaten("max. Latency"))
            Daten.Add(New cDaten("max. (Latency + Length)"))
            Daten.Add(New cDaten("count (Length > Delay)"))
            Daten.Add(New cDaten("Critical timings"))
            DG.ItemsSource = Daten
            ' The grid starts disabled. Anzeigen enables it on the first update with timing on,
            ' and the disabled state then marks that the cells have already been cleared.
            DG.IsEnabled = False
            RefreshColor()
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message, "ADwinC", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand, System.Windows.Forms.MessageBoxDefaultButton.Button1, 0, True)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the current theme brushes into Background, Foreground and the named resource keys.
    ''' Reading them fresh on each call is what lets a theme change take effect.
    ''' </summary>
    Sub RefreshColor()
        Dim Brush As System.Windows.Media.SolidColorBrush
        Brush = getThemeMediaBrush(Microsoft.VisualStudio.PlatformUI.EnvironmentColors.ToolWindowBackgroundColorKey)
        Background = Brush
        Resources("TimingHintergrund") = Brush
        Foreground = getThemeMediaBrush(Microsoft.VisualStudio.PlatformUI.EnvironmentColors.CommandBarTextActiveColorKey)
        Resources("HeaderHintergrund") = getThemeMediaBrush(Microsoft.VisualStudio.PlatformUI.EnvironmentColors.CommandBarGradientBeginColorKey)
        Resources("HeaderVordergrund") = getThemeMediaBrush(Microsoft.VisualStudio.PlatformUI.EnvironmentColors.CommandBarTextActiveColorKey)
        Resources("ZelleHintergrund") = Brush
        Resources("ZelleVordergrund") = getThemeMediaBrush(Microsoft.VisualStudio.PlatformUI.EnvironmentColors.CommandBarTextActiveColorKey)
        Resources("GridLineFarbe") = getThemeMediaBrush(Microsoft.VisualStudio.PlatformUI.EnvironmentColors.CommandBarTextActiveColorKey)

        Resources("SelectZelleHintergrund") = getThemeMediaBrush(Microsoft.VisualStudio.PlatformUI.EnvironmentColors.CommandBarSelectedBorderColorKey)
        Resources("SelectZelleVordergrund") = getThemeMediaBrush(Microsoft.VisualStudio.PlatformUI.EnvironmentColors.CommandBarTextSelectedColorKey)

        Resources("DisabledText") = getThemeMediaBrush(Microsoft.VisualStudio.PlatformUI.EnvironmentColors.ComboBoxDisabledTextBrushKey)

    End Sub

    Sub VSColorTheme_ThemeChanged(ByVal e As Microsoft.VisualStudio.PlatformUI.ThemeChangedEventArgs)
        RefreshColor()

    End Sub

    Public Sub New()
        InitializeComponent()
        Init()
    End Sub

    ''' <summary>
    ''' Blanks column nr in every row. Schreibe skips cells that are already empty, so repeated
    ''' calls for an unloaded process cause no grid updates.
    ''' </summary>
    Public Sub Prozessinfo_Loeschen(nr As Integer)
        For Each d In Daten
            d.Schreibe(nr, "")
        Next
    End Sub

    ''' <summary>
    ''' With TimerAn true, each process 1 to 10 gets its column filled or blanked on every call.
    ''' With it false, the clear runs only on the first call after the grid was enabled, because the
    ''' IsEnabled check stops later calls.
    ''' </summary>
    Public Sub Anzeigen(TimerAn As Boolean, ADwinDaten As ClassADwinTimer.ClassADwinDaten)


        If TimerAn Then
            DG.IsEnabled = True
            For i = 1 To 10
                With ADwinDaten
                    If Not .ProcessLoaded(i) Then
                        Prozessinfo_Loeschen(i)
                    ' A loaded process without timing information is shown like an unloaded one,
                    ' with an empty column.
                    ElseIf .MitTimingInformation(i) = False Then
                        Prozessinfo_Loeschen(i)
                    Else
                        Daten(0).Schreibe(i, .Timing_MinLength(i).ToString)
                        Daten(1).Schreibe(i, .Timing_MaxLength(i).ToString)
                        ' The average is shown with one decimal, so 12.34 becomes "12.3", using
                        ' the current culture's decimal separator.
                        Daten(2).Schreibe(i, .Timing_AvgLength(i).ToString("0.0"))
                        Daten(3).Schreibe(i, .Timing_MaxLatency(i).ToString)
                        Daten(4).Schreibe(i, .Timing_MaxLatencyPlusLength(i).ToString)
                        Daten(5).Schreibe(i, .Timing_CountLengthGreaterThanDelay(i).ToString)
                        Daten(6).Schreibe(i, .Timing_CriticalTimings(i).ToString)
                    End If
                End With
            Next
        Else
            If DG.IsEnabled Then
                For Each d In Daten
                    d.Loeschen()
                Next
                DG.IsEnabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' One grid row holds a metric label plus one text cell per process. The auto-properties raise
    ''' no change events themselves, so values must be set through Schreibe or Loeschen for the grid
    ''' to refresh.
    ''' </summary>
    Public Class cDaten
        Implements INotifyPropertyChanged ' MUST implement otherwise binding wont work!

        Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

        Property Beschreibung As String = ""

        Property P1 As String = ""
        Property P2 As String = ""
        Property P3 As String = ""
        Property P4 As String = ""
        Property P5 As String = ""
        Property P6 As String = ""
        Property P7 As String = ""
        Property P8 As String = ""
        Property P9 As String = ""
        Property P10 As String = ""

        Sub New(Beschreibung As String)
            Me.Beschreibung = Beschreibung
        End Sub

        Sub Loeschen()
            P1 = ""
            P2 = ""
            P3 = ""
            P4 = ""
            P5 = ""
            P6 = ""
            P7 = ""
            P8 = ""
            P9 = ""
            P10 = ""
            ' An empty property name tells WPF binding that all properties changed, so one event
            ' refreshes all ten cells.
            OnPropertyChanged(String.Empty)
        End Sub

        ''' <summary>
        ''' nr selects the column 1 to 10, and any other number is ignored. The event fires only
        ''' when the text differs, so writing "5" into a cell that already holds "5" does nothing.
        ''' </summary>
        Sub Schreibe(nr As Integer, Optional Txt As String = "")
            Select Case nr
                Case 1
                    If P1 <> Txt Then
                        P1 = Txt
                        OnPropertyChanged("P1")
                    End If
                Case 2
                    If P2 <> Txt Then
                        P2 = Txt
                        OnPropertyChanged("P2")
                    End If
                Case 3
                    If P3 <> Txt Then
                        P3 = Txt
                        OnPropertyChanged("P3")
                    End If
                Case 4
                    If P4 <> Txt Then
                        P4 = Txt
                        OnPropertyChanged("P4")
                    End If
                Case 5
                    If P5 <> Txt Then
                        P5 = Txt
                        OnPropertyChanged("P5")
                    End If
                Case 6
                    If P6 <> Txt Then
                        P6 = Txt
                        OnPropertyChanged("P6")
                    End If
                Case 7
                    If P7 <> Txt Then
                        P7 = Txt
                        OnPropertyChanged("P7")
                    End If
                Case 8
                    If P8 <> Txt Then
                        P8 = Txt
                        OnPropertyChanged("P8")
                    End If
                Case 9
                    If P9 <> Txt Then
                        P9 = Txt
                        OnPropertyChanged("P9")
                    End If
                Case 10
                    If P10 <> Txt Then
                        P10 = Txt
                        OnPropertyChanged("P10")
                    End If

            End Select
        End Sub

        Protected Sub OnPropertyChanged(ByVal name As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
        End Sub

    End Class

End Class
