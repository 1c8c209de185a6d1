' Polls a measurement device for a Visual Studio tool window and shows the results in a parameter
' grid, a load label, a memory status bar and any other open tool windows. The Timer ticks every
' 200 ms. Each tick asks ADwinTimer to read data, and its Neue_Daten event carries the result back
' for display. Timer_an is the single switch for polling: turning it off also resets every
' display. Booting through ADwinBoot turns polling on or off when it finishes. Settings from
' Einstellungen decide the device number, which buttons are usable and four compile flags, and
' changed flags are saved at once.
Imports ADwin.Driver
Imports System
Imports System.Diagnostics.CodeAnalysis
Imports System.Drawing
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports Microsoft.VisualStudio.PlatformUI
Imports System.Windows.Forms
Imports Microsoft.VisualStudio.Text
Imports Microsoft.VisualStudio.Text.Operations
Imports EnvDTE
Imports Microsoft.VisualStudio.Text.Editor

Partial Public Class ToolwindowControl : Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Stays Nothing until Init creates it, so anything that touches Timer_an before that would
    ''' fail. WithEvents lets Timer1_Tick handle its Tick.
    ''' </summary>
    Private WithEvents Timer As System.Windows.Forms.Timer

    Dim S As String

    ''' <summary>
    ''' Bussy swaps these two brushes into the "LabelColorBussy" resource. RefreshColor re-reads the
    ''' normal one from the current theme, and the red one is fixed.
    ''' </summary>
    Private LabelColorBussyNormal As System.Windows.Media.Brush
    Private LabelColorBussyRot As System.Windows.Media.Brush


    Dim Test As Int32 = 0


    ''' <summary>
    ''' Raises Neue_Daten once each read that a tick starts has finished.
    ''' </summary>
    Private WithEvents ADwinTimer As New ClassADwinTimer

    ''' <summary>
    ''' Backing fields for the four compile flag properties below, whose setters also update the
    ''' icons and persist the settings.
    ''' </summary>
    Private _Debug_an, _Timing_an, _StackTest_an, _Print_an As Boolean
    ''' <summary>
    ''' Its imBooten flag makes the timer skip reads while a boot runs, and its BootErgebnis event
    ''' decides whether polling restarts.
    ''' </summary>
    Private WithEvents ADwinBoot As New cADwinBooten
    ''' <summary>
    ''' Applies the stored settings to the device and to the toolbar. It is called from Init and
    ''' again after the settings dialog closes.
    ''' </summary>
    Public Sub Einstellungen_setzen()


        ' If the device number cannot be set, the error is shown and the buttons below still get
        ' their enabled state.
        Try
            myADwin.DeviceNumber = Einstellungen.DeviceNo

        Catch ex As Exception
            Fehlermeldung(ex)
        End Try

        Dim erlaubt As Boolean = Not Einstellungen.DoNotAccessTheDevice

        ' Polling is stopped through Timer_an rather than Timer.Enabled, so the grid, status bar
        ' and other windows are reset too.
        If Not erlaubt Then
            If BTimer.IsChecked = True Then
                BTimer.IsChecked = False
                Timer_an = False
            End If
        End If

        BBooten.IsEnabled = erlaubt
        ' The icons inside disabled buttons are dimmed to 25% so the disabled state is visible.
        TBBooten.Opacity = If(erlaubt, 1.0, 0.25)
        BTimer.IsEnabled = erlaubt
        ITimer.Opacity = If(erlaubt, 1.0, 0.25)
        BStackTest.IsEnabled = erlaubt
        IStackTestButton.Opacity = If(erlaubt, 1.0, 0.25)

    End Sub


    ''' <summary>
    ''' Anzeigen edits Einstellungen in place and reports whether anything changed. The info text,
    ''' device state and saved file are refreshed on every close, but project files and the
    ''' hashtable are rebuilt only when something changed.
    ''' </summary>
    Private Sub BEinstellungen_Click(sender As Object, e As RoutedEventArgs) Handles BEinstellungen.Click

        Dim Eins As FEinstellungen

        Eins = New FEinstellungen()

        Dim Changed As Boolean
        Changed = Eins.Anzeigen(Einstellungen)
        TInfo.Text = Einstellungen.Info_als_text
        Einstellungen_setzen()
        Einstellungen.Save_Settings()
        If Changed Then
            Change_All_VCXPROJs()
            Refresh_Hashtable()
        End If


    End Sub


    Private Sub BProcessSettings_Click(sender As Object, e As RoutedEventArgs) Handles BProcessSettings.Click
        ProcConF.ShowMe()
    End Sub

    Public Sub New()
        InitializeComponent()
        Init()
    End Sub

    ''' <summary>
    ''' Order matters: the timer must exist before Einstellungen_setzen, because that method may set
    ''' Timer_an to False. Each flag property below writes its value back and saves the settings
    ''' again. If a step throws, the rest are skipped and the message is shown in a message box.
    ''' </summary>
    Public Sub Init()
        Try
            'Neue Init
            AddHandler VSColorTheme.ThemeChanged, AddressOf VSColorTheme_ThemeChanged
            TInfo.Text = Einstellungen.Info_als_text

            Timer = New System.Windows.Forms.Timer
            Timer.Interval = 200
            Einstellungen_setzen()
            Debug_an = Einstellungen.CompileWithDebugMode
            Timing_an = Einstellungen.CompileWithTimingInformation
            StackTest_an = Einstellungen.CompileWithStackTest
            Print_an = Einstellungen.CompileWithPrintMode
            ' Stays disabled until the first successful read in Neue_Daten enables it.
            StatusbarMemory.IsEnabled = False

            RefreshColor()


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message, "ADwinC", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, 0, True)

        End Try

    End Sub



    ''' <summary>
    ''' initialLoadFinished makes this run only on the first time the control becomes visible. The
    ''' what's-new dialog appears only when the stored extension version differs from VsixVersion.
    ''' </summary>
    Private Sub VisibilityChangedEvent(ByVal sender As Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs) Handles Me.IsVisibleChanged


        If initialLoadFinished = False And Me.Visibility = System.Windows.Visibility.Visible Then

            initialLoadFinished = True
            If Einstellungen.lastVsixVersion <> VsixVersion Then
                Dim w As New fWhatsNew
                w.Anzeigen()
            End If


        End If

    End Sub

    ''' <summary>
    ''' Copies the current theme colours into named resources on this control and on ParFPar, which
    ''' the XAML presumably looks up. The tool window background brush is reused for the grid
    ''' background and cells.
    ''' </summary>
    Public Sub RefreshColor()

        Dim br1 As SolidColorBrush
        br1 = getThemeMediaBrush(EnvironmentColors.ToolWindowBackgroundColorKey)

        Me.Background = br1
        getThemeMediaBrush(EnvironmentColors.ToolWindowBackgroundColorKey)


        ParFPar.Resources("ParFParHintergrund") = br1

        Me.Foreground = getThemeMediaBrush(EnvironmentColors.CommandBarTextActiveColorKey)


        ParFPar.Resources("HeaderHintergrund") = getThemeMediaBrush(EnvironmentColors.CommandBarGradientBeginColorKey)
        ParFPar.Resources("HeaderVordergrund") = getThemeMediaBrush(EnvironmentColors.CommandBarTextActiveColorKey)

        ParFPar.Resources("ZelleHintergrund") = br1
        ParFPar.Resources("ZelleVordergrund") = getThemeMediaBrush(EnvironmentColors.CommandBarTextActiveColorKey)

        ParFPar.Resources("GridLineFarbe") = getThemeMediaBrush(EnvironmentColors.CommandBarTextActiveColorKey)

        ParFPar.Resources("SelectZelleHintergrund") = getThemeMediaBrush(EnvironmentColors.CommandBarSelectedBorderColorKey)
        ParFPar.Resources("SelectZelleVordergrund") = getThemeMediaBrush(EnvironmentColors.CommandBarTextSelectedColorKey)

        ParFPar.Resources("DisabledText") = getThemeMediaBrush(EnvironmentColors.ComboBoxDisabledTextBrushKey)

        Me.Resources("BMouseOverBorder") = getThemeMediaBrush(EnvironmentColors.CommandBarHoverOverSelectedIconBorderColorKey)
        Me.Resources("BMouseOverHintergrund") = getThemeMediaBrush(EnvironmentColors.CommandBarHoverColorKey)
        Me.Resources("BMousePressedHintergrund") = getThemeMediaBrush(EnvironmentColors.CommandBarMouseDownBackgroundMiddleColorKey)

        Me.Resources("ToolBarBackGround") = getThemeMediaBrush(EnvironmentColors.CommandBarGradientBeginColorKey)
        Me.Resources("LabelColor") = getThemeMediaBrush(EnvironmentColors.CommandBarTextActiveColorKey)
        Me.Resources("LabelColorDisabled") = getThemeMediaBrush(EnvironmentColors.CommandBarTextInactiveColorKey)
        Me.Resources("TextBoxBackground") = getThemeMediaBrush(EnvironmentColors.ComboBoxBackgroundColorKey)
        Me.Resources("TextBoxTextFarbe") = getThemeMediaBrush(EnvironmentColors.CommandBarTextActiveColorKey)

        Me.Resources("ToggleButtonDown") = getThemeMediaBrush(EnvironmentColors.CommandBarSelectedBorderColorKey)

        Me.Resources("SeparatorFarbe") = getThemeMediaBrush(EnvironmentColors.CommandBarToolBarSeparatorHighlightColorKey)

        Me.Resources("StatusbarHintergrund") = getThemeMediaBrush(EnvironmentColors.CommandBarGradientBeginColorKey)

        Me.LabelColorBussyNormal = getThemeMediaBrush(EnvironmentColors.CommandBarTextActiveColorKey)
        ' Resets the load label to the normal colour, so a red state from before a theme change
        ' lasts only until the next Bussy call.
        Me.Resources("LabelColorBussy") = Me.LabelColorBussyNormal
        Me.LabelColorBussyRot = System.Windows.Media.Brushes.Red

    End Sub


    Public Sub VSColorTheme_ThemeChanged(e As ThemeChangedEventArgs)
        RefreshColor()
    End Sub

    ''' <summary>
    ''' Nothing is read while a boot is running or while device access is turned off in the
    ''' settings. Processor setting T12 maps to TiCo40, and every other value maps to TiCo80.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As System.EventArgs) Handles Timer.Tick
        If ADwinBoot.imBooten Then Exit Sub
        If Einstellungen.DoNotAccessTheDevice = False Then
            ADwinTimer.Daten_Lesen(
                myADwin.DeviceNumber,
                If(Einstellungen.Processor = cEinstellungen.eProcessor.T12, ProcessorType.ProcessorTiCo40, ProcessorType.ProcessorTiCo80))

        End If


    End Sub

    Public Sub Neue_Daten(Sender As ClassADwinTimer, Ergebnis As ClassADwinTimer.eDatenErgebnis, Daten As ClassADwinTimer.ClassADwinDaten) Handles ADwinTimer.Neue_Daten

        ' Only DatenGelesen goes on to update the displays. Fehler stops polling and resets the
        ' displays, and any other result is ignored while the timer keeps running.
        Select Case Ergebnis
            Case ClassADwinTimer.eDatenErgebnis.DatenGelesen
            Case ClassADwinTimer.eDatenErgebnis.Fehler
                Timer_an = False
                Exit Sub
            Case Else
                Exit Sub
        End Select

        ParFPar.Daten_Anzeigen(Daten)
        Bussy(Daten.Auslastung)
        StatusbarMemory.IsEnabled = True

        ' The format adds group separators, so 12345 becomes "12,345 kB" and 0 becomes "0 kB"; the
        ' separator character follows the current culture.
        TBUM.Text = Daten.Mem_UM.ToString("#,###,###,##0") & " kB"
        TBCM.Text = Daten.Mem_CM.ToString("#,###,###,##0") & " kB"

        If ProcessesControl IsNot Nothing Then ProcessesControl.Anzeigen(True, Daten)


        ' The debug window is opened automatically only when it is not already open and the device
        ' reports debug errors.
        If DebugControl Is Nothing Then
            If Daten.DebugFehlerVorhanden Then twDebugModeCommand.Instance.Anzeigen()
        End If


        If DebugControl IsNot Nothing Then DebugControl.Anzeigen(True, Daten)

        If TimingAnalyzer IsNot Nothing Then TimingAnalyzer.Anzeigen(True, Daten)
        If OutputControl IsNot Nothing Then OutputControl.Activate(True)

    End Sub

    ''' <summary>
    ''' Values of 90 and above turn the label red and everything else uses the normal colour. For
    ''' example, 95 gives a red "95%", 42 gives "42%" and -1 gives "-".
    ''' </summary>
    Public Sub Bussy(Wert As Int32)
        If Wert >= 90 Then
            Me.Resources("LabelColorBussy") = Me.LabelColorBussyRot
        Else
            Me.Resources("LabelColorBussy") = Me.LabelColorBussyNormal
        End If

        TBBussy.Text = If(Wert = -1, "-", Wert.ToString & "%")

    End Sub

    ''' <summary>
    ''' The getter reads Timer.Enabled, so the timer is the source of truth. Turning it on only
    ''' starts the timer, and the displays fill in on the next read. Turning it off clears the load
    ''' label, stops grid editing and tells each open window that there is no data.
    ''' </summary>
    Public Property Timer_an As Boolean
        Set(value As Boolean)
            Timer.Enabled = value
            BTimer.IsChecked = value

            If value = False Then Bussy(-1)

            If value = False Then
                ParFPar.Bearbeitung_setzen(False)
                If ProcessesControl IsNot Nothing Then
                    ProcessesControl.Anzeigen(False, Nothing)
                End If
                StatusbarMemory.IsEnabled = False


                If DebugControl IsNot Nothing Then DebugControl.Anzeigen(False, Nothing)

                If TimingAnalyzer IsNot Nothing Then TimingAnalyzer.Anzeigen(False, Nothing)


                If OutputControl IsNot Nothing Then OutputControl.Activate(False)

            End If
        End Set
        Get
            Return Timer.Enabled
        End Get
    End Property

    ''' <summary>
    ''' Each flag setter dims its icon to 40% when off, rewrites the tooltip and saves the settings
    ''' right away. The same pattern is repeated for Timing_an, StackTest_an and Print_an.
    ''' </summary>
    Public Property Debug_an As Boolean
        Set(value As Boolean)
            _Debug_an = value
            IDebug.Opacity = If(value, 1.0, 0.4)
            IDebug.ToolTip = "Debug Mode is " & If(value, "on", "off") & vbCrLf & "(click to toggle)"
            Einstellungen.CompileWithDebugMode = value
            Einstellungen.Save_Settings()
        End Set
        Get
            Return _Debug_an
        End Get
    End Property

    Public Property Timing_an As Boolean
        Set(value As Boolean)
            _Timing_an = value
            ITiming.Opacity = If(value, 1.0, 0.4)
            ITiming.ToolTip = "Timing Analyser is " & If(value, "on", "off") & vbCrLf & "(click to toggle)"
            Einstellungen.CompileWithTimingInformation = value
            Einstellungen.Save_Settings()
        End Set
        Get
            Return _Timing_an
        End Get
    End Property

    Public Property StackTest_an As Boolean
        Set(value As Boolean)
            _StackTest_an = value
            IStackTest.Opacity = If(value, 1.0, 0.4)
            IStackTest.ToolTip = "Stack Test is " & If(value, "on", "off") & vbCrLf & "(click to toggle)"
            Einstellungen.CompileWithStackTest = value
            Einstellungen.Save_Settings()
        End Set
        Get
            Return _StackTest_an
        End Get
    End Property

    Public Property Print_an As Boolean
        Set(value As Boolean)
            _Print_an = value
            IPrintMode.Opacity = If(value, 1.0, 0.4)
            IPrintMode.ToolTip = "Print Mode is " & If(value, "on", "off") & vbCrLf & "(click to toggle)"
            Einstellungen.CompileWithPrintMode = value
            Einstellungen.Save_Settings()
        End Set
        Get
            Return _Print_an
        End Get
    End Property

    ''' <summary>
    ''' The toggle button has already flipped IsChecked when Click fires, so its new state becomes
    ''' the polling state.
    ''' </summary>
    Private Sub BTimer_Click(sender As Object, e As RoutedEventArgs) Handles BTimer.Click
        Me.Timer_an = BTimer.IsChecked
    End Sub

    Private Sub ITiming_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles ITiming.MouseUp
        Me.Timing_an = Not Timing_an
    End Sub

    Private Sub IDebug_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles IDebug.MouseUp
        Me.Debug_an = Not Debug_an
    End Sub

    Private Sub IStacktest_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles IStackTest.MouseUp
        Me.StackTest_an = Not StackTest_an
    End Sub

    Private Sub IPrintmode_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles IPrintMode.MouseUp
        Me.Print_an = Not Print_an
    End Sub

    ''' <summary>
    ''' A successful boot starts polling, and a failed one stops it and resets the displays.
    ''' </summary>
    Public Sub BootErgebnis(Fehler As Boolean, ex As Exception) Handles ADwinBoot.BootErgebnis
        If Fehler Then
            Timer_an = False
        Else
            Timer_an = True
        End If

    End Sub

    Private Sub BBooten_Click(sender As Object, e As RoutedEventArgs) Handles BBooten.Click

        ' The output window is refreshed even when device access is turned off and no boot
        ' follows.
        If OutputControl IsNot Nothing Then OutputControl.Boot_Refresh()

        If Einstellungen.DoNotAccessTheDevice = False Then

            Try
                ' If Booten throws, the error is shown and polling is stopped. Results that arrive
                ' later come through BootErgebnis.
                ADwinBoot.Booten(myADwin.DeviceNumber, If(Einstellungen.Processor = cEinstellungen.eProcessor.T12, ProcessorType.ProcessorTiCo40, ProcessorType.ProcessorTiCo80))
            Catch ex As Exception
                ADwinFehlermeldung(ex, "Boot")
                Timer_an = False
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Opens the stack test analysis dialog. Its button is enabled only while device access is
    ''' allowed.
    ''' </summary>
    Private Sub BStackTest_Click(sender As Object, e As RoutedEventArgs) Handles BStackTest.Click

        Dim F As FStackTestAnalysis
        F = New FStackTestAnalysis()
        F.Anzeigen()

    End Sub
End Class
