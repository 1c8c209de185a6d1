' Shows the debug errors of processes 1 to 10 in the grid DG and raises an info bar when errors
' exist while the window is hidden. Each process number owns one cFehler at index number - 1,
' which keeps the last error code and one reusable cEintrag row. Anzeigen updates all ten from a
' ClassADwinTimer.ClassADwinDaten snapshot and, only when some code changed, rebuilds the bound
' collection, recolours the cells and shows or closes the info bar. RefreshColor copies theme
' brushes into the resources and runs again on every Visual Studio theme change.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Public Class twDebugModeControl

    ''' <summary>
    ''' Created on the first info bar that has to be shown.
    ''' </summary>
    Private myInfoBarService As InfoBarService = Nothing

    Private Fehler As New List(Of cFehler)
    ''' <summary>
    ''' Bound as ItemsSource of DG; it holds only the rows whose process has a nonzero error code.
    ''' </summary>
    Private Eintraege As New ObjectModel.ObservableCollection(Of cEintrag)

    ''' <summary>
    ''' The theme cell colours are remembered so that Anzeigen can restore them once all errors are
    ''' gone.
    ''' </summary>
    Private ZelleHG As Media.Brush
    Private ZelleVG As Media.Brush

    Public Sub New()
        InitializeComponent()
        Init()
    End Sub

    ''' <summary>
    ''' Hiding the window while errors are listed raises the info bar.
    ''' </summary>
    Private Sub TW_DebugControl_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.IsVisibleChanged
        If Me.IsVisible = False Then
            If Eintraege.Count > 0 Then
                If myInfoBarService Is Nothing Then myInfoBarService = New InfoBarService(MGlobal.Package)
                myInfoBarService.ShowInfoBar("ADwinC: Debug Errors have occurred!", Me)
            End If
        End If
    End Sub

    '======================================================================================================================================================================
    Sub Init()
        ' Must run before Anzeigen, which indexes Fehler 0 to 9 without checks.
        For i = 1 To 10
            Fehler.Add(New cFehler(i))
        Next

        Try
            ' Items must be empty before ItemsSource is set, otherwise WPF throws.
            DG.Items.Clear()
            DG.ItemsSource = Eintraege

            AddHandler Microsoft.VisualStudio.PlatformUI.VSColorTheme.ThemeChanged, AddressOf VSColorTheme_ThemeChanged
            RefreshColor()
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message, "ADwinC", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error, System.Windows.Forms.MessageBoxDefaultButton.Button1, CType(0, System.Windows.Forms.MessageBoxOptions), True)
        End Try

    End Sub

    '======================================================================================================================================================================
    Sub RefreshColor()
        Dim HG As Media.SolidColorBrush
        Dim VG As Media.Brush

        HG = CType(getThemeMediaBrush(Microsoft.VisualStudio.PlatformUI.EnvironmentColors.ToolWindowBackgroundColorKey), Media.SolidColorBrush)
        Me.Background = HG
        Resources.Item("TimingHintergrund") = HG
        VG = getThemeMediaBrush(Microsoft.VisualStudio.PlatformUI.EnvironmentColors.CommandBarTextActiveColorKey)
        Me.Foreground = VG

        Resources.Item("HeaderHintergrund") = getThemeMediaBrush(Microsoft.VisualStudio.PlatformUI.EnvironmentColors.CommandBarGradientBeginColorKey)
        VG = getThemeMediaBrush(Microsoft.VisualStudio.PlatformUI.EnvironmentColors.CommandBarTextActiveColorKey)
        Resources.Item("HeaderVordergrund") = VG

        ZelleHG = HG
        ' Cell colours are replaced only while no errors are listed, so a theme change keeps the
        ' pink error highlight; ZelleHG and ZelleVG are still updated for later restoring.
        If Eintraege.Count = 0 Then Resources.Item("ZelleHintergrund") = ZelleHG
        ZelleVG = getThemeMediaBrush(Microsoft.VisualStudio.PlatformUI.EnvironmentColors.CommandBarTextActiveColorKey)
        If Eintraege.Count = 0 Then Resources.Item("ZelleVordergrund") = ZelleVG

        Resources.Item("GridLineFarbe") = getThemeMediaBrush(Microsoft.VisualStudio.PlatformUI.EnvironmentColors.CommandBarTextActiveColorKey)

        Resources.Item("SelectZelleHintergrund") = getThemeMediaBrush(Microsoft.VisualStudio.PlatformUI.EnvironmentColors.CommandBarSelectedBorderColorKey)
        Resources.Item("SelectZelleVordergrund") = getThemeMediaBrush(Microsoft.VisualStudio.PlatformUI.EnvironmentColors.CommandBarTextSelectedColorKey)

        Resources.Item("DisabledText") = getThemeMediaBrush(Microsoft.VisualStudio.PlatformUI.EnvironmentColors.ComboBoxDisabledTextBrushKey)
    End Sub
    '======================================================================================================================================================================
    Sub VSColorTheme_ThemeChanged(e As Microsoft.VisualStudio.PlatformUI.ThemeChangedEventArgs)
        RefreshColor()
    End Sub
    '======================================================================================================================================================================
    Sub Anzeigen(TimerAn As Boolean, ByVal Daten As ClassADwinTimer.ClassADwinDaten)
        ' Every cFehler call takes Geaendert ByRef and sets it to True when that slot's code
        ' changes. A slot is cleared when the timer is off, its process is not loaded, or it has
        ' no debug information.
        Dim Geaendert As Boolean = False
        If TimerAn = False Then
            For i = 1 To 10
                Fehler(i - 1).Fehler_Loeschen(Geaendert)
            Next
            DG.IsEnabled = False
        Else
            DG.IsEnabled = True
            For i = 1 To 10
                With Daten
                    If .ProcessLoaded(i) = False Then
                        Fehler(i - 1).Fehler_Loeschen(Geaendert)
                    Else
                        If .MitDebugInformation(i) = True Then
                            Fehler(i - 1).Fehler_eintragen(i, Daten, Geaendert)
                        Else
                            Fehler(i - 1).Fehler_Loeschen(Geaendert)
                        End If
                    End If
                End With
            Next
        End If

        ' The rows are the same cEintrag instances each time; the collection is rebuilt because
        ' cEintrag declares no change notification.
        If Geaendert Then
            Eintraege.Clear()
            For i = 1 To 10
                Fehler(i - 1).Eintrag_erzeugen(Eintraege)
            Next
            ' Any listed error turns all cells light pink with black text; when no error is
            ' listed, the theme colours return.
            If Eintraege.Count > 0 Then
                Resources.Item("ZelleHintergrund") = Media.Brushes.LightPink
                Resources.Item("ZelleVordergrund") = Media.Brushes.Black
            Else
                Resources.Item("ZelleHintergrund") = ZelleHG
                Resources.Item("ZelleVordergrund") = ZelleVG
            End If

            ' Errors while the window is hidden raise the info bar; when the last error
            ' disappears, an open info bar is closed.
            If Eintraege.Count > 0 Then
                If Me.IsVisible = False Then
                    If myInfoBarService Is Nothing Then myInfoBarService = New InfoBarService(MGlobal.Package)
                    myInfoBarService.ShowInfoBar("ADwinC: Debug Errors have occurred!", Me)
                End If
            Else
                If Not myInfoBarService Is Nothing Then
                    If myInfoBarService.offen = True Then
                        myInfoBarService.Close()
                    End If
                End If
            End If

        End If
        ' An open info bar is closed whenever the window is visible, whether or not anything
        ' changed.
        If Me.IsVisible = True Then
            If Not myInfoBarService Is Nothing Then
                If myInfoBarService.offen = True Then
                    myInfoBarService.Close()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Code 0 means no error. For one process, DebugInfo 0, 5, 5, 0 over four calls gives no
    ''' change, then a row with time and message, then no change (the first time stays), then a
    ''' cleared row.
    ''' </summary>
    Public Class cFehler
        Public Nr As Integer
        Public Code As Integer = 0
        Public Eintrag As cEintrag
        '==============================================================================================================================================================================
        Sub Fehler_eintragen(nr As Integer, ByVal Daten As ClassADwinTimer.ClassADwinDaten, ByRef Geaendert As Boolean)
            If Daten.DebugInfo(nr) <> 0 Then
                If Not Code = Daten.DebugInfo(nr) Then
                    Geaendert = True
                    Code = Daten.DebugInfo(nr)
                    Eintrag.Datum = Now.ToString
                    Eintrag.Meldung = Daten.DebugErrorMessage(nr)
                    ' When no message text is known, the number is used instead, e.g. "Error No.:
                    ' 5  - unknown".
                    If Eintrag.Meldung = "" Then
                        Eintrag.Meldung = "Error No.: " & Code & "  - unknown"
                    End If
                End If
            Else
                Fehler_Loeschen(Geaendert)
            End If

        End Sub
        '==============================================================================================================================================================================
        Sub Fehler_Loeschen(ByRef Geaendert As Boolean)
            If Not Code = 0 Then
                Geaendert = True
                Code = 0
                Eintrag.Datum = ""
                Eintrag.Meldung = ""
            End If
        End Sub
        '==============================================================================================================================================================================
        Sub New(nr As Integer)
            Me.Nr = nr
            Eintrag = New cEintrag(nr)
        End Sub
        '==============================================================================================================================================================================
        Sub Eintrag_erzeugen(ByVal Eintraege As ObjectModel.ObservableCollection(Of cEintrag))
            ' Because Anzeigen calls this for slots 1 to 10 in turn, Eintraege lists the active
            ' errors in process order.
            If Code <> 0 Then
                Eintraege.Add(Eintrag)
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Nr is the process number and stays fixed; the owning cFehler overwrites Datum and Meldung.
    ''' </summary>
    Public Class cEintrag
        Public Property Nr As Integer
        Public Property Meldung As String
        Public Property Datum As String

        Sub New(Nr As Integer)
            Me.Nr = Nr
        End Sub
    End Class

End Class
