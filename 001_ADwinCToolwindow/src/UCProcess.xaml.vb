' Shows one numbered ADwin process as a row in a WPF control and lets the user start it, stop it
' and set its delay. A timer calls Update with a data snapshot, and Update drives Enabled and
' LostEvents to set the indicators, buttons and lost-event counter. Init must run first, because
' Nr indexes both the snapshot and myADwin.Processes. The field oldProcessdelay caches the delay
' already shown, so the text is only rewritten when it changes. A yellow background marks the
' delay box as being edited, and Update then leaves its text alone.
Imports ADwin
Imports ADwin.Driver
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Public Class UCProcess
    Private Nr As Integer = 0
    ''' <summary>
    ''' Baseline set by Reset_Lost_Events; LostEvents compares the latest count against it to decide
    ''' whether the counter is shown at full or dimmed opacity.
    ''' </summary>
    Private OldLostEventCount As Integer = 0
    Private LastLostEventCount As Integer = 0
    Private newProcessdelayChangedByInput As Integer = 0
    Private resetDelayText As Boolean = False
    ''' <summary>
    ''' -1 matches no real delay, so the next Update rewrites the delay text and tooltip.
    ''' </summary>
    Private oldProcessdelay As Integer = -1

    Public Sub Init(ByVal Nr As Integer)
        Me.Nr = Nr
        Me.LNummer.Content = Nr.ToString & ":"

        Me.LZustand.Content = "---"

        Me.Enabled(False)

    End Sub

    ''' <summary>
    ''' Passing False also clears the lost-event baseline and the delay cache, so the next enabled
    ''' Update redraws everything from scratch.
    ''' </summary>
    Public Sub Enabled(ByVal ja As Boolean)
        Me.IRun.Opacity = If(ja, 1, 0)
        Me.IPlay.Opacity = If(ja, 1, 0.25)
        Me.IStop.Opacity = If(ja, 1, 0.25)

        If ja = False Then
            Me.IDebug.Visibility = Visibility.Hidden
            Me.ITiming.Visibility = Visibility.Hidden
            Me.IStacktest.Visibility = Visibility.Hidden
            Me.IPrint.Visibility = Visibility.Hidden
            Me.BLostEvents.Visibility = Visibility.Hidden
            Me.LLostEvents.Visibility = Visibility.Hidden
            OldLostEventCount = 0
            oldProcessdelay = -1
        End If

        Me.LZustand.IsEnabled = ja
        Me.LNummer.IsEnabled = ja

        If ja = False Then
            Me.LZustand.Content = "---"
            Me.LNummer.IsEnabled = False
        End If

        Me.IsEnabled = ja
    End Sub

    ''' <summary>
    ''' Enabled is called first with the timer flag and again once the loaded check is known. Any
    ''' exception while reading the snapshot is swallowed, which can leave the row partly updated
    ''' until the next tick.
    ''' </summary>
    Public Sub Update(ByVal TimerAn As Boolean, ByVal Daten As ClassADwinTimer.ClassADwinDaten)

        Enabled(TimerAn)

        If TimerAn = False Then Return

        Try

            With Daten

                ' A process that is not loaded gets cleared text, Tag -1 and LostEvents(0), which
                ' hides the counter.
                If .ProcessLoaded(Nr) = False Then
                    Me.LZustand.Content = "---"
                    Me.TBDelay.Text = ""

                    Me.LNummer.Tag = -1

                    Enabled(False)
                    LostEvents(0)
                    Return
                End If

                Enabled(True)

                ' In the stop-condition state both buttons stay enabled. Status values not listed
                ' here keep the previous button states.
                Select Case .ProcessStatus(Nr)
                    Case ADwin.Driver.ProcessStatus.Processrunning

                        Me.IRun.Visibility = Visibility.Visible
                        Me.BRun.IsEnabled = False
                        Me.BStop.IsEnabled = True
                        Me.IPlay.Opacity = 0.25
                        Me.IStop.Opacity = 1
                        Me.LZustand.Content = "running"

                    Case ADwin.Driver.ProcessStatus.Processstopped

                        Me.IRun.Visibility = Visibility.Hidden
                        Me.BRun.IsEnabled = True
                        Me.BStop.IsEnabled = False
                        Me.IPlay.Opacity = 1
                        Me.IStop.Opacity = 0.25
                        Me.LZustand.Content = "stopped"

                    Case ADwin.Driver.ProcessStatus.Processstopcondition

                        Me.IRun.Visibility = Visibility.Visible
                        Me.BRun.IsEnabled = True
                        Me.BStop.IsEnabled = True
                        Me.IPlay.Opacity = 1.0
                        Me.IStop.Opacity = 1.0
                        Me.LZustand.Content = "???"

                End Select

                ' Tag holds "1" for high priority, "0" for low and -1 when nothing is loaded.
                Me.LNummer.Tag = If(.ProcessHigh(Nr), "1", "0")
                Me.LNummer.ToolTip = If(.ProcessHigh(Nr), "The Priority is High", "The Priority is Low")

                ' GotFocus sets this exact brush while the user types, so this reference check
                ' keeps each tick from overwriting the input.
                If Me.TBDelay.Background Is Brushes.Yellow = False Then
                    If .TriggerExtern(Nr) Then
                        Me.TBDelay.Text = "EXTERN"
                        Me.TBDelay.ToolTip = ""
                        Me.TBDelay.IsReadOnly = True
                        ' Resetting the cache means that switching back to internal triggering
                        ' forces the numeric delay to be shown again.
                        oldProcessdelay = -1
                    Else

                        If .Globaldelay(Nr) <> oldProcessdelay Then
                            Me.TBDelay.Text = .Globaldelay(Nr).ToString
                            Me.TBDelay.ToolTip = .FrequenzText(Nr).ToString
                            oldProcessdelay = .Globaldelay(Nr)
                        End If

                        Me.TBDelay.IsReadOnly = False
                    End If
                End If

                Me.IDebug.Visibility = If(.MitDebugInformation(Nr), Visibility.Visible, Visibility.Hidden)
                Me.ITiming.Visibility = If(.MitTimingInformation(Nr), Visibility.Visible, Visibility.Hidden)
                Me.IStacktest.Visibility = If(.MitStackTest(Nr), Visibility.Visible, Visibility.Hidden)

                LostEvents(.T12LostEvents(Nr))
            End With

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Last is the cumulative count. For example, after a reset at 5, a count of 5 gives a
    ''' difference of 0 and the row stays dimmed, while 7 gives 2 and restores full opacity. Zero
    ''' hides the counter and clears the baseline.
    ''' </summary>
    Public Sub LostEvents(ByVal Last As Integer)

        If Last = 0 Then
            Me.OldLostEventCount = 0
        End If

        LastLostEventCount = Last

        Dim DiffLostEvents As Integer = LastLostEventCount - OldLostEventCount

        If Last = 0 Then
            Me.BLostEvents.Visibility = Visibility.Hidden
            Me.LLostEvents.Visibility = Visibility.Hidden

            Me.LLostEvents.Opacity = 1
            Me.BLostEvents.Opacity = 1

        Else
            Me.BLostEvents.Visibility = Visibility.Visible
            Me.LLostEvents.Visibility = Visibility.Visible

            If DiffLostEvents <> 0 Then
                Me.LLostEvents.Opacity = 1
                Me.BLostEvents.Opacity = 1
            End If

        End If

        Me.LLostEvents.Content = Last.ToString

    End Sub

    ''' <summary>
    ''' Driver errors are reported with the action name, and any other error goes to the general
    ''' handler.
    ''' </summary>
    Private Sub BRun_Click(sender As Object, e As RoutedEventArgs) Handles BRun.Click

        Try
            myADwin.Processes.Item(Nr).Start()

        Catch ex As ADwinSystemException
            ADwinFehlermeldung(ex, "Start Process")
        Catch ex As Exception
            Fehlermeldung(ex)
        End Try

    End Sub

    Private Sub BStop_Click(sender As Object, e As RoutedEventArgs) Handles BStop.Click

        Try
            myADwin.Processes.Item(Nr).Stop()

        Catch ex As ADwinSystemException
            ADwinFehlermeldung(ex, "Stop Process")
        Catch ex As Exception
            Fehlermeldung(ex)
        End Try

    End Sub

    Private Sub TBDelay_GotFocus(sender As Object, e As RoutedEventArgs) Handles TBDelay.GotFocus

        Me.TBDelay.Background = Brushes.Yellow

    End Sub

    Private Sub TBDelay_LostFocus(sender As Object, e As RoutedEventArgs) Handles TBDelay.LostFocus

        Me.TBDelay.Background = Nothing
    End Sub

    ''' <summary>
    ''' On Enter, a value with MHz, kHz or Hz is converted from a frequency into delay ticks; a bare
    ''' number is used as the tick count directly. MHZ is tested before KHZ and HZ because "HZ" is
    ''' contained in both. For example, "10 kHz" on ADwin9 gives 1/(10000·1e-9) = 100000, and on
    ''' ADwin12 it gives 1/(10000·1.5e-9) ≈ 66667.
    ''' </summary>
    Private Sub TBDelay_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles TBDelay.PreviewKeyDown
        Dim Frequenz As Long

        If e.Key = Key.Enter Then
            Try
                Dim Multiplikator As Integer = 0

                Dim Text As String = TBDelay.Text.ToUpper

                Select Case True

                    Case Text.Contains("MHZ")
                        Text = Text.Remove(Text.IndexOf("MHZ")).Trim
                        Multiplikator = 1000 * 1000

                    Case Text.Contains("KHZ")
                        Text = Text.Remove(Text.IndexOf("KHZ")).Trim
                        Multiplikator = 1000

                    Case Text.Contains("HZ")
                        Text = Text.Remove(Text.IndexOf("HZ")).Trim
                        Multiplikator = 1

                End Select

                If Multiplikator > 0 Then
                    Dim doub As Double = Double.Parse(Text)

                    If myADwin.ProcessorType = ADwin.Driver.ProcessorType.ADwin9 Then Frequenz = CLng(1.0 / (doub * Multiplikator * (1.0 / 1000 / 1000 / 1000)))
                    If myADwin.ProcessorType = ADwin.Driver.ProcessorType.ADwin12 Then Frequenz = CLng(1.0 / (doub * Multiplikator * (1.5 / 1000 / 1000 / 1000)))

                    ' Low frequencies can exceed the Integer range, for example 0.1 Hz on ADwin9
                    ' gives 1e10 ticks, so the value is capped. An input of 0 makes the division
                    ' infinite, CLng then throws, and the error is reported.
                    If Frequenz > Int32.MaxValue Then Frequenz = Int32.MaxValue

                Else
                    Frequenz = Integer.Parse(Text)

                End If


                myADwin.Processes.Item(Nr).Delay = Frequenz


                newProcessdelayChangedByInput = Frequenz

                ' The box is rewritten with the tick value, so the unit text disappears.
                TBDelay.Text = Frequenz.ToString

                e.Handled = True

                ' Moving focus raises LostFocus, which clears the yellow background so that Update
                ' resumes refreshing the box.
                TBDelay.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

            Catch ex As Exception
                Fehlermeldung(ex)
            End Try
        End If

        If e.Key = Key.Escape Then
            e.Handled = True
            ' Clearing the cache makes the next Update, after focus leaves, put the device's delay
            ' back over the discarded input.
            oldProcessdelay = -1

            Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

        End If

    End Sub

    ''' <summary>
    ''' Takes the current count as the new baseline and dims the counter until the count changes
    ''' again.
    ''' </summary>
    Public Sub Reset_Lost_Events()
        OldLostEventCount = LastLostEventCount

        Me.LLostEvents.Opacity = 0.25
        Me.BLostEvents.Opacity = 0.25

    End Sub

    Private Sub BLostEvents_Click(sender As Object, e As RoutedEventArgs) Handles BLostEvents.Click

        Reset_Lost_Events()


    End Sub
End Class
