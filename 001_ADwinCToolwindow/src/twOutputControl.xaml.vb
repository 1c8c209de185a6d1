' Shows log output from an ADwin device in a Visual Studio tool window, with one column per
' channel. The State property drives everything. Booted starts a worker that polls
' cLogData.ReadData and a worker that interprets headers. Running starts a worker that launches
' tasks running InterpretPrintData, which move interpreted lines into the locked uiLogs buffer. A
' 500 ms DispatcherTimer on the UI thread drains that buffer into ucChannelOutput controls,
' creating and laying out channels on demand. A finished build, Boot_Refresh or the Clear button
' reset the overflow flag and remove all channels.
Imports ADwin.Driver
Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports System.Windows.Threading

Imports Microsoft.VisualStudio.TextManager.Interop
Imports Microsoft.VisualStudio.Shell.Interop
Imports Microsoft.VisualStudio.Shell

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Imports Microsoft.VisualStudio.PlatformUI

Imports EnvDTE80

''' <summary>
''' The values are ordered, and code compares them with "&gt;=" and as Booleans, so NotBooted
''' must stay 0. It stands outside twOutputControl so that cLogData names no WPF type.
''' </summary>
Public Enum ADwinState
    NotBooted = 0
    Booted = 1
    Running = 3
End Enum

Partial Public Class twOutputControl

#Region "Attributes"
    ''' <summary>
    ''' Assigned from MGlobal.bldevents in the constructor so that the Handles clause on OnBuildDone
    ''' is hooked up.
    ''' </summary>
    Public WithEvents mybldevents As EnvDTE.BuildEvents

    ''' <summary>
    ''' The three workers poll the device, interpret print data and interpret headers. Ui_T is the
    ''' UI-thread timer that shows the results.
    ''' </summary>
    Private ReadData_BW As New BackgroundWorker, InterpretData_BW As New BackgroundWorker, ReadParams_BW As New BackgroundWorker, Ui_T As New DispatcherTimer
    ''' <summary>
    ''' channelOutput is keyed by channel number and only touched on the UI thread. uiLogs and
    ''' printLogs are locked because background tasks fill them. currentThreadsIds orders concurrent
    ''' InterpretPrintData calls.
    ''' </summary>
    Private channelOutput As Dictionary(Of Byte, ucChannelOutput), uiLogs As Dictionary(Of Byte, List(Of String)), printLogs As List(Of String), currentThreadsIds As List(Of Integer)
    Private configuredDevices As Integer()
    ''' <summary>
    ''' Cap on lines kept per channel. For example, 240 shown plus 30 new lines gives 270, so the
    ''' oldest 20 are dropped.
    ''' </summary>
    Private Const maxNumberLogs As Integer = 250
    ''' <summary>
    ''' Count of lines added to uiLogs but not yet shown. WriteLogsToText uses zero as a quick exit.
    ''' </summary>
    Private newUiLogs As Integer = 0
    ''' <summary>
    ''' While empty, WriteLogsToFile writes nothing.
    ''' </summary>
    Private currentLogFile As String = ""


    ''' <summary>
    ''' Records the highest number of InterpretPrintData calls that were in progress at once.
    ''' </summary>
    Private maxThreads As Integer = 0

    ''' <summary>
    ''' Backing field; assign through State so that the workers and the timer follow the change.
    ''' </summary>
    Private _state As ADwinState = ADwinState.NotBooted
#End Region

#Region "Konstruktor/Destruktor und Basiseinstellungen"
    ''' <summary>
    ''' The worker and timer handlers are attached before Init, so any state change from Init onward
    ''' runs with the workers fully wired.
    ''' </summary>
    Public Sub New()
        mybldevents = MGlobal.bldevents

        Tools.SetExtendedDebugPattern("AdWiN_All")

        AddHandler ReadData_BW.DoWork, AddressOf ReadData_BW_DoWork
        AddHandler ReadData_BW.RunWorkerCompleted, AddressOf ReadData_BW_RunWorkerCompleted
        AddHandler InterpretData_BW.DoWork, AddressOf InterpretData_BW_DoWork
        AddHandler ReadParams_BW.DoWork, AddressOf ReadParams_BW_DoWork
        AddHandler Ui_T.Tick, AddressOf Ui_T_Tick

        InitializeComponent()
        ' Needs InitializeComponent first, because it fills cbInterval and gridChannel.
        Init()
    End Sub

    ''' <summary>
    ''' After every build, old channel output is dropped so that output from the new program starts
    ''' in an empty view.
    ''' </summary>
    Private Sub _dispBuildEvents_OnBuildDoneEventHandler(Scope As EnvDTE.vsBuildScope, Action As EnvDTE.vsBuildAction) Handles mybldevents.OnBuildDone
        cLogData.bufferOverflow = False
        Clear_OutputTextboxes()
        ClearChannel()
    End Sub

    Public Sub Boot_Refresh()
        cLogData.bufferOverflow = False
        Clear_OutputTextboxes()
        ClearChannel()
    End Sub

    ''' <summary>
    ''' Setting NotBooted stops the timer. Selecting index 1 (1000) raises SelectionChanged, which
    ''' sets cLogData.readDataSleep to 1000 ms.
    ''' </summary>
    Public Sub Init()
        State = ADwinState.NotBooted
        Resources("ToolBarBackGround") = getThemeMediaBrush(EnvironmentColors.CommandBarGradientBeginColorKey)

        AddHandler VSColorTheme.ThemeChanged, AddressOf Me.VSColorTheme_ThemeChanged
        RefreshColor()

        ' Polling intervals in milliseconds, which ReadData_BW sleeps before each read.
        cbInterval.Items.Add(2000)
        cbInterval.Items.Add(1000)
        cbInterval.Items.Add(500)
        cbInterval.Items.Add(250)
        cbInterval.Items.Add(100)
        cbInterval.SelectedIndex = 1

        gridChannel.Children.Clear()

        channelOutput = New Dictionary(Of Byte, ucChannelOutput)
        uiLogs = New Dictionary(Of Byte, List(Of String))
        printLogs = New List(Of String)
        currentThreadsIds = New List(Of Integer)

        Ui_T.Interval = TimeSpan.FromMilliseconds(500.0)
        cLogData.bufferOverflow = False
    End Sub

    ''' <summary>
    ''' Enabling only moves NotBooted to Booted and leaves Booted or Running alone. Disabling always
    ''' goes to NotBooted, which ends the worker loops that test State. The timer is started here,
    ''' not by the State setter.
    ''' </summary>
    Public Sub Activate(enableFlag As Boolean)
        If (State = ADwinState.NotBooted) And enableFlag Then State = ADwinState.Booted : Debug.WriteLine("Booted") Else If Not enableFlag Then State = ADwinState.NotBooted : Debug.WriteLine("Not Booted")

        Ui_T.IsEnabled = enableFlag

        For Each key In channelOutput
            channelOutput(key.Key).Enabled(enableFlag)
        Next
    End Sub

#End Region

#Region "Farben"

    ''' <summary>
    ''' Copies Visual Studio theme colours into the resource keys used by the XAML styles; it runs
    ''' at Init and on every theme change.
    ''' </summary>
    Public Sub RefreshColor()

        Dim backgroundvscolor As SolidColorBrush = getThemeMediaBrush(EnvironmentColors.CommandBarGradientBeginColorKey)

        Background = backgroundvscolor
        Foreground = getThemeMediaBrush(EnvironmentColors.CommandBarTextActiveColorKey)

        Resources("BMousePressedHintergrund") = getThemeMediaBrush(EnvironmentColors.CommandBarMouseDownBackgroundMiddleColorKey)
        Resources("BMouseOverBorder") = getThemeMediaBrush(EnvironmentColors.CommandBarHoverOverSelectedIconBorderColorKey)
        Resources("BMouseOverHintergrund") = getThemeMediaBrush(EnvironmentColors.CommandBarHoverColorKey)

        Resources("ToolBarBackGround") = getThemeMediaBrush(EnvironmentColors.CommandBarGradientBeginColorKey)

        Resources("LabelColor") = getThemeMediaBrush(EnvironmentColors.CommandBarTextActiveColorKey)
        Resources("LabelColorDisabled") = getThemeMediaBrush(EnvironmentColors.CommandBarTextInactiveColorKey)

        Resources("TextBoxBackground") = getThemeMediaBrush(EnvironmentColors.ComboBoxBackgroundColorKey)
        Resources("TextBoxTextFarbe") = getThemeMediaBrush(EnvironmentColors.CommandBarTextActiveColorKey)

        Resources("SeparatorFarbe") = getThemeMediaBrush(EnvironmentColors.CommandBarToolBarSeparatorHighlightColorKey)

    End Sub

    ' Eventhandler für das Ändern der Farbpallete
    Public Sub VSColorTheme_ThemeChanged(e As ThemeChangedEventArgs)
        ' Channel controls keep their own brushes, so each one is refreshed as well.
        RefreshColor()
        For Each key In channelOutput
            channelOutput(key.Key).Refresh_Colors()
        Next
    End Sub

#End Region

#Region "CBox"

    ''' <summary>
    ''' A parsed value becomes the sleep used by ReadData_BW from its next iteration; otherwise the
    ''' selection is set back to the current sleep.
    ''' </summary>
    Private Sub cbInterval_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cbInterval.SelectionChanged
        Dim val As Integer = 0
        If Integer.TryParse(cbInterval.SelectedValue, val) Then
            cLogData.readDataSleep = val
        Else
            cbInterval.SelectedValue = cLogData.readDataSleep.ToString
        End If
    End Sub

#End Region

#Region "Clear"

    ''' <summary>
    ''' Clears the texts and then removes the channel controls entirely; channels are recreated when
    ''' their next lines arrive.
    ''' </summary>
    Private Sub btnClear_Click(sender As Object, e As RoutedEventArgs) Handles btnClearOutputs.Click
        Clear_OutputTextboxes()
        ClearChannel()
    End Sub

    Private Sub Clear_OutputTextboxes()
        For Each doc In channelOutput
            channelOutput(doc.Key).tbOutput.Text = ""
        Next
    End Sub

#End Region

#Region "Settings"
    ''' <summary>
    ''' Exists as a method so it can be handed to cLogData.InterpretHeader as a delegate. It is
    ''' therefore called on the ReadParams_BW thread.
    ''' </summary>
    Public Sub SetADwinState(value As ADwinState)
        State = value
    End Sub

    ''' <summary>
    ''' The setter starts workers but never stops them: NotBooted only stops the timer, and the
    ''' workers end when their loops see the new state. The IsBusy checks keep a repeated Booted or
    ''' Running from starting a second run.
    ''' </summary>
    Public Property State() As ADwinState
        Get
            Return _state
        End Get
        Set(ByVal value As ADwinState)
            _state = value
            Select Case value
                Case ADwinState.NotBooted
                    Ui_T.Stop()
                Case ADwinState.Booted
                    Ui_T.Interval = TimeSpan.FromMilliseconds(500.0)
                    If Not ReadData_BW.IsBusy Then ReadData_BW.RunWorkerAsync()
                    If Not ReadParams_BW.IsBusy Then ReadParams_BW.RunWorkerAsync()
                Case ADwinState.Running
                    If Not InterpretData_BW.IsBusy Then InterpretData_BW.RunWorkerAsync()
            End Select
        End Set
    End Property


    ''' <summary>
    ''' Several of these calls can run at once. Each call takes an id one above the newest id in the
    ''' list, and after interpreting it waits until id - 1 has left the list. That way, blocks of
    ''' lines reach uiLogs in the order the calls started.
    ''' </summary>
    Private Sub InterpretPrintData()
        Dim currentId As Integer
        'SyncLock son iddarray https://stackoverflow.com/questions/280645/synclock-versus-lock-in-vb-net
        SyncLock currentThreadsIds
            ' For example, [3, 4] gives 5, and an empty list gives 0, so ids restart whenever no
            ' call is active.
            If currentThreadsIds.Count > 0 Then currentId = currentThreadsIds(currentThreadsIds.Count - 1) + 1 Else currentId = 0
            currentThreadsIds.Add(currentId)
            If currentThreadsIds.Count > maxThreads Then
                maxThreads = currentThreadsIds.Count
            End If
        End SyncLock


        Dim logs As Dictionary(Of Integer, List(Of String)) = Nothing
        ' logs is read only when the call returns True.
        Dim interpreted As Boolean = cLogData.InterpretLogs(logs)
        If interpreted Then
            Dim currentSpinwait As New SpinWait
            'wenn ein anderer Thread noch im Zugriff ist während dieser fertig ist, warte so lang, bis dieser fertig ist
            Do
                SyncLock currentThreadsIds
                    ' Exit Do leaves the SyncLock block, which releases the lock before the loop
                    ' ends.
                    If Not currentThreadsIds.Contains(currentId - 1) Then Exit Do
                End SyncLock
                currentSpinwait.SpinOnce()
            Loop
            ' Same lock as WriteLogsToText, so the timer never reads a half-filled list.
            SyncLock uiLogs
                For Each log In logs
                    ' Keys outside 0 to 255 are skipped because uiLogs and channelOutput are keyed
                    ' by Byte.
                    If log.Key < 0 OrElse log.Key > 255 Then Continue For
                    If Not uiLogs.ContainsKey(log.Key) Then uiLogs.Add(log.Key, New List(Of String))
                    uiLogs(log.Key).AddRange(log.Value)
                    newUiLogs += log.Value.Count
                Next
            End SyncLock
        Else
            ' With nothing interpreted, the flag is cleared, so InterpretData_BW spins until new
            ' bytes are reported.
            cLogData.newByteLog = False
        End If

        ' Removing the id always happens, even when nothing was interpreted, and releases a later
        ' call waiting on this one.
        SyncLock currentThreadsIds
            currentThreadsIds.Remove(currentId)
        End SyncLock
    End Sub


    Private Sub DeviceNumber_CB_Click(sender As Object, e As EventArgs)

    End Sub

#End Region

#Region "Ui Update Logs"
    ''' <summary>
    ''' Runs on the UI thread every 500 ms while enabled. newStart is consumed here once, clearing
    ''' all channels before new lines are written.
    ''' </summary>
    Private Sub Ui_T_Tick(sender As Object, e As EventArgs)

        lblOverflow.Visibility = If(cLogData.bufferOverflow, System.Windows.Visibility.Visible, System.Windows.Visibility.Hidden)

        If cLogData.newStart Then
            cLogData.newStart = False
            ClearChannel()
        End If

        WriteLogsToText()
    End Sub

    ''' <summary>
    ''' For each channel with pending lines, the lines already shown are put before the new ones and
    ''' the list is trimmed to the last maxNumberLogs. The result replaces the channel text, and the
    ''' pending list is emptied.
    ''' </summary>
    Private Sub WriteLogsToText()
        If newUiLogs = 0 Then Return

        SyncLock uiLogs

            For Each log In uiLogs
                If log.Value.Count = 0 Then Continue For
                ' AddChannel changes channelOutput, not uiLogs, so the enumeration stays valid.
                If Not channelOutput.ContainsKey(log.Key) Then AddChannel(log.Key)

                Dim lastLines() As String = channelOutput(log.Key).GetLines
                newUiLogs = newUiLogs - log.Value.Count

                ' A channel flagged as cleared takes only the new lines, and the flag is reset so
                ' that later ticks append again.
                If channelOutput(log.Key).isCleared Then
                    channelOutput(log.Key).isCleared = False
                Else
                    log.Value.InsertRange(0, lastLines)
                End If

                If log.Value.Count > maxNumberLogs Then log.Value.RemoveRange(0, log.Value.Count - maxNumberLogs)
                channelOutput(log.Key).SetLines(log.Value.ToArray)

                ' The same list as log.Value; its contents were already copied by ToArray above.
                uiLogs(log.Key).Clear()

                ' The caret is moved to the end before scrolling so the newest line stays in view.
                channelOutput(log.Key).tbOutput.Select(channelOutput(log.Key).tbOutput.Text.Length, 0)
                channelOutput(log.Key).tbOutput.ScrollToEnd()
            Next
        End SyncLock
    End Sub

    ''' <summary>
    ''' Appends buffered print lines to currentLogFile and empties the buffer; the Return inside
    ''' SyncLock still releases the lock.
    ''' </summary>
    Private Sub WriteLogsToFile()
        If currentLogFile = "" Then Return
        SyncLock printLogs
            If printLogs.Count = 0 Then Return
            File.AppendAllLines(currentLogFile, printLogs.ToArray)
            printLogs.Clear()
        End SyncLock
    End Sub


#End Region

#Region "Read/Interpret Data"
    ''' <summary>
    ''' errCode starts at -1 so the loop runs at least once while State is nonzero. It ends when
    ''' ReadData returns 1 or more, or when State becomes NotBooted. The result is the last code.
    ''' </summary>
    Private Sub ReadData_BW_DoWork(sender As Object, e As DoWorkEventArgs)
        Dim errCode As Integer = -1

        While (errCode < 1) AndAlso State
            Thread.Sleep(cLogData.readDataSleep)
            errCode = cLogData.ReadData(myADwin)
        End While

        e.Result = errCode
    End Sub

    ''' <summary>
    ''' Code 2000 drops to NotBooted. Any other code raises an error, but only if the state is still
    ''' nonzero; a loop ended by NotBooted therefore passes silently.
    ''' </summary>
    Private Sub ReadData_BW_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
        'geht auf notbooted weil getconnected false und echt gewollt
        If (CInt(e.Result) = 2000) Then
            State = ADwinState.NotBooted
        ElseIf State Then
            Throw New Exception("Unexpected ADwinSystemException in Read Data: " + ADwinSystemException.GetErrorText(CInt(e.Result)) + " | " + CInt(e.Result).ToString)
        End If
    End Sub

    Private Sub ReadParams_BW_DoWork(sender As Object, e As DoWorkEventArgs)
        ' Runs while Booted or Running. After each header pass it waits in 100 ms steps until
        ' newIntLog is set or the state falls below Booted.
        While State >= ADwinState.Booted

            ' Passing SetADwinState lets header interpretation change State, which starts further
            ' workers through the setter.
            cLogData.InterpretHeader(AddressOf SetADwinState)
            While Not cLogData.newIntLog AndAlso State >= ADwinState.Booted
                Thread.Sleep(100)
            End While
        End While
    End Sub

    ''' <summary>
    ''' Keeps running after Running ends for as long as newByteLog is set, so pending bytes are
    ''' still interpreted. Each pass starts one task without waiting for it, then spins until
    ''' newByteLog is True.
    ''' </summary>
    Private Sub InterpretData_BW_DoWork(sender As Object, e As DoWorkEventArgs)
        Dim currentSpinwait As New SpinWait

        While State = ADwinState.Running OrElse cLogData.newByteLog
            Task.Run(Sub()
                         InterpretPrintData()
                     End Sub)

            While Not cLogData.newByteLog
                currentSpinwait.SpinOnce()
            End While
        End While
    End Sub

    ''' <summary>
    ''' Moves NotBooted to Booted only when a device object exists. In Booted or Running the state
    ''' is treated as an error.
    ''' </summary>
    Private Sub CheckConnection_BW_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
        'bei notbooted war keine geprüft
        '    bei booted war eine geprüfte verbunden 
        '    bei running check: nur die geprüfte verbunden wäre ich fein
        If State = ADwinState.NotBooted AndAlso myADwin IsNot Nothing Then
            State = ADwinState.Booted
        ElseIf State Then
            Throw New Exception("Should only scan while State is NotBooted but State is: " + State.ToString)
        End If
    End Sub

#End Region

#Region "Channel"

    ''' <summary>
    ''' Column definitions are left in place; ArrangeLogChannelLayout rebuilds them when the next
    ''' channel is added.
    ''' </summary>
    Private Sub ClearChannel()
        channelOutput.Clear()
        gridChannel.Children.Clear()
    End Sub

    ''' <summary>
    ''' The whole grid is rebuilt on every new channel so columns stay sorted by channel number.
    ''' </summary>
    Private Sub AddChannel(id As Byte)

        Dim doc As New ucChannelOutput("Channel " + id.ToString + ":")
        channelOutput.Add(id, doc)

        ArrangeLogChannelLayout()
    End Sub


    ''' <summary>
    ''' Each channel gets a 250-pixel column at an even index, followed by an Auto column holding a
    ''' 6-pixel splitter. A final star column fills the rest. For example, channels 5 and 2 give
    ''' channel 2 in column 0, a splitter in 1, channel 5 in 2, a splitter in 3 and the filler in 4.
    ''' </summary>
    Private Sub ArrangeLogChannelLayout()
        ' Required because with a Byte loop variable, a limit of -1 would overflow.
        If channelOutput.Count = 0 Then Return

        Dim sortLayout As New List(Of Byte)

        For Each log In channelOutput
            sortLayout.Add(log.Key)
        Next

        sortLayout.Sort()

        gridChannel.Children.Clear()
        gridChannel.ColumnDefinitions.Clear()

        Dim styleGridSplitter = CType(FindResource("GridsplitterStyle"), Style)

        For n As Byte = 0 To sortLayout.Count - 1
            Dim columnIndex As Integer = n * 2

            Dim cd1 As New ColumnDefinition()
            cd1.Width = New GridLength(250.0)

            gridChannel.ColumnDefinitions.Add(cd1)
            Grid.SetColumn(channelOutput(sortLayout(n)), columnIndex)
            gridChannel.Children.Add(channelOutput(sortLayout(n)))

            Dim cd2 As New ColumnDefinition
            cd2.Width = New GridLength(1.0, GridUnitType.Auto)
            gridChannel.ColumnDefinitions.Add(cd2)

            Dim gridSplitter As New GridSplitter
            gridSplitter.Style = styleGridSplitter

            gridSplitter.Width = 6
            ' Dragging resizes the channel column to the left and the column to the right.
            gridSplitter.ResizeBehavior = GridResizeBehavior.PreviousAndNext

            Grid.SetColumn(gridSplitter, columnIndex + 1)
            gridChannel.Children.Add(gridSplitter)
        Next

        ' A ColumnDefinition defaults to star width, so this column takes the remaining space.
        Dim cd As New ColumnDefinition
        gridChannel.ColumnDefinitions.Add(cd)


    End Sub

#End Region

#Region "CBoxStatus"
    Private Sub cbPrintTime_Checked(sender As Object, e As RoutedEventArgs) Handles cbPrintTime.Checked, cbPrintTime.Unchecked
        cLogData.printTime = cbPrintTime.IsChecked
    End Sub

    Private Sub cbPrintProcNo_Checked(sender As Object, e As RoutedEventArgs) Handles cbPrintProcNo.Checked, cbPrintProcNo.Unchecked
        cLogData.printProcess = cbPrintProcNo.IsChecked
    End Sub

    ''' <summary>
    ''' A double left-click hides the overflow notice. The next tick shows it again only if cLogData
    ''' sets bufferOverflow once more.
    ''' </summary>
    Private Sub lblStatus_MouseDown(sender As Object, e As Input.MouseButtonEventArgs) Handles lblOverflow.MouseDown
        If e.LeftButton = Input.MouseButtonState.Pressed And e.ClickCount = 2 Then
            cLogData.bufferOverflow = False
            lblOverflow.Visibility = System.Windows.Visibility.Hidden
        End If
    End Sub
#End Region
End Class
