Imports System.IO
Imports System.Threading
Imports ADwin.Driver
Imports ADwinC_Toolwindow
Imports Xunit

''' <summary>
''' A stand-in device in a temporary folder, booted as device 1. ADWIN_DEVICE_DIR is one value for
''' the whole test process, so every test class that sets it belongs to this collection.
''' </summary>
Public Class StandInDevice
    Implements IDisposable

    ''' <summary>
    ''' Each instance gets its own folder, so device files written by one test never reach another.
    ''' </summary>
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "ADwinC.Tests." & Guid.NewGuid().ToString("N"))
    Public ReadOnly Adw As ADwinSystem

    Public Sub New(Optional ByVal Typ As ProcessorType = ProcessorType.ADwin9)
        Directory.CreateDirectory(Path.Combine(Root, "1"))
        ' Subfolder "1" is what makes device 1 exist. A device number without a folder counts as
        ' not configured, as the Fehler test shows for device 2.
        Environment.SetEnvironmentVariable("ADWIN_DEVICE_DIR", Root)
        Adw = New ADwinSystem
        Adw.DeviceNumber = 1
        ' Booting is what makes the device answer: a folder without a boot still reads as Fehler,
        ' as the Fehler test shows for device 3.
        Adw.Boot(Typ)
    End Sub

    Public Sub Schreibe_Data(ByVal Nr As Integer, ByVal Werte As IEnumerable(Of Long))
        ' Writes the values as one space-separated line to Data_<Nr>.txt in the device folder.
        File.WriteAllText(Path.Combine(Root, "1", "Data_" & Nr & ".txt"), String.Join(" ", Werte))
    End Sub

    ''' <summary>Loads a process from a dummy image; Extra lines go into its state file.</summary>
    Public Sub Lade_Prozess(ByVal Nr As Integer, ParamArray Extra As String())
        Dim Bild As String = Path.Combine(Root, "Process" & Nr & ".TC1")
        File.WriteAllText(Bild, "")
        Adw.Processes(Nr).Load(Bild)
        ' The leading line break stops the first extra line from joining the last line already in
        ' the state file; lines such as StackSize=4096 then become that process's settings.
        File.AppendAllText(Path.Combine(Root, "1", "Process" & Nr & ".txt"), Environment.NewLine & String.Join(Environment.NewLine, Extra))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Deletes the whole temporary device tree, including any files the driver wrote into it.
        Directory.Delete(Root, True)
    End Sub
End Class

''' <summary>
''' DisableParallelization stops this collection from running at the same time as any other
''' collection, which matters because ADWIN_DEVICE_DIR is process-wide.
''' </summary>
<CollectionDefinition("ADwin device", DisableParallelization:=True)>
Public Class ADwinDeviceCollection
End Class

<Collection("ADwin device")>
Public Class DeviceMonitorTests
    Implements IClassFixture(Of WpfTypeNames)

    ''' <summary>One poll, as the tool window's timer tick starts it.</summary>
    Private Shared Function Lesen(ByVal DeviceNo As Integer) As Tuple(Of ClassADwinTimer.eDatenErgebnis, ClassADwinTimer.ClassADwinDaten)
        ' A new timer is used for each poll, so no state carries over from an earlier read.
        Dim Timer As New ClassADwinTimer
        Dim Ergebnis As Tuple(Of ClassADwinTimer.eDatenErgebnis, ClassADwinTimer.ClassADwinDaten) = Nothing
        Dim Fertig As New ManualResetEventSlim
        ' Ergebnis is assigned before Set, so the handler's result is there to read once Wait
        ' returns.
        AddHandler Timer.Neue_Daten, Sub(s, e, d)
                                         Ergebnis = Tuple.Create(e, d)
                                         Fertig.Set()
                                     End Sub
        Timer.Daten_Lesen(DeviceNo, ProcessorType.ProcessorTiCo40)
        ' The wait is bounded at 20 seconds, so a poll that never raises Neue_Daten fails here
        ' instead of hanging the run.
        Assert.True(Fertig.Wait(20000))
        Return Ergebnis
    End Function

    ''' <summary>Data array 249 with the given values at the given indices, 0 elsewhere.</summary>
    Private Shared Function Systemwerte(ParamArray IndexWert As Integer()) As Long()
        ' The array has 110 entries, indices 0 to 109, and every index not named in the arguments
        ' stays 0.
        Dim W(109) As Long
        ' Arguments come in index,value pairs. For example, Systemwerte(0, 42, 1, 1234) sets
        ' W(0)=42 and W(1)=1234.
        For i = 0 To IndexWert.Length - 1 Step 2
            W(IndexWert(i)) = IndexWert(i + 1)
        Next
        Return W
    End Function

    <Fact>
    Public Sub Monitor_reads_Par_FPar_load_and_memory_from_the_device()
        Using D As New StandInDevice
            ' Par and FPar numbers start at 1 on the device but at 0 in the result: Par 1 is
            ' Parameter(0), Par 80 is Parameter(79), and FPar 3 is FParameterDouble(2).
            D.Adw.Pars(1).Value = 7
            D.Adw.Pars(80).Value = -3
            D.Adw.FPars(3).ValueAsDouble = 2.5
            ' Indices 0, 1 and 2 of the system array give Auslastung 42, Mem_CM 1234 and Mem_UM
            ' 5678.
            D.Schreibe_Data(ClassADwinTimer.DataSystem, Systemwerte(0, 42, 1, 1234, 2, 5678))

            Dim R = Lesen(1)

            Assert.Equal(ClassADwinTimer.eDatenErgebnis.DatenGelesen, R.Item1)
            With R.Item2
                Assert.Equal(7, .Parameter(0))
                Assert.Equal(-3, .Parameter(79))
                ' Par 2 is never set, so it reads 0.
                Assert.Equal(0, .Parameter(1))
                Assert.Equal(2.5, .FParameterDouble(2))
                Assert.Equal(42, .Auslastung)
                Assert.Equal(1234, .Mem_CM)
                Assert.Equal(5678, .Mem_UM)
            End With
        End Using
    End Sub

    <Fact>
    Public Sub Processes_window_gets_status_delay_trigger_and_lost_events()
        Using D As New StandInDevice(ProcessorType.ADwin9)
            ' Process 2 is loaded and started, process 3 is loaded only, and process 1 is never
            ' loaded.
            D.Lade_Prozess(2)
            D.Adw.Processes(2).Start()
            D.Adw.Processes(2).Delay = 1000
            D.Lade_Prozess(3, "TriggerSource=HardwareStarted", "StackSize=4096")
            ' Only indices 20 and 22 are set. The ProcessHigh and T12LostEvents results rest on
            ' them, while load, run state, delay, trigger and stack size come from the process
            ' files.
            D.Schreibe_Data(ClassADwinTimer.DataSystem, Systemwerte(20, 4, 22, 3))

            With Lesen(1).Item2
                Assert.False(.ProcessLoaded(1))
                Assert.True(.ProcessLoaded(2))
                Assert.Equal(ProcessStatus.Processrunning, .ProcessStatus(2))
                Assert.Equal(ProcessStatus.Processstopped, .ProcessStatus(3))
                Assert.Equal(1000, .Globaldelay(2))
                Assert.Equal("1 MHz", .FrequenzText(2))
                Assert.False(.TriggerExtern(2))
                ' For process 3, TriggerExtern and MitStackTest come from its extra state lines
                ' TriggerSource=HardwareStarted and StackSize=4096; process 2 has neither line.
                Assert.True(.TriggerExtern(3))
                Assert.False(.MitStackTest(2))
                Assert.True(.MitStackTest(3))
                Assert.True(.ProcessHigh(2))
                Assert.False(.ProcessHigh(3))
                Assert.Equal(3, .T12LostEvents(2))
            End With
        End Using
    End Sub

    <Fact>
    Public Sub Debug_errors_and_timing_values_of_a_loaded_process()
        Using D As New StandInDevice
            D.Lade_Prozess(2)
            ' Process 2: debug and timing mode, error code 5, timing 10 20 15 2 22 1 4.
            ' Process 4 (not loaded) reports an error code too.
            Dim W As Long() = Systemwerte(20, 3, 21, 5, 23, 10, 24, 20, 25, 15, 26, 2, 27, 22, 28, 1, 29, 4, 40, 1, 41, 9)
            D.Schreibe_Data(ClassADwinTimer.DataSystem, W)

            With Lesen(1).Item2
                Assert.True(.DebugFehlerVorhanden)
                Assert.True(.MitDebugInformation(2))
                Assert.True(.MitTimingInformation(2))
                Assert.Equal(5, .DebugInfo(2))
                Assert.Equal("", .DebugErrorMessage(2))
                ' The seven timing values are compared in one array, in the same order as the
                ' values written at indices 23 to 29.
                Assert.Equal(New Double() {10, 20, 15, 2, 22, 1, 4},
                             New Double() {.Timing_MinLength(2), .Timing_MaxLength(2), .Timing_AvgLength(2), .Timing_MaxLatency(2),
                                           .Timing_MaxLatencyPlusLength(2), .Timing_CountLengthGreaterThanDelay(2), .Timing_CriticalTimings(2)})
            End With

            ' An error code counts only for a loaded process compiled with debug mode.
            W(20) = 2
            ' Only index 20 changes between the two reads. DebugFehlerVorhanden turning False also
            ' shows that process 4's error code does not count, because that process is not
            ' loaded.
            D.Schreibe_Data(ClassADwinTimer.DataSystem, W)
            With Lesen(1).Item2
                Assert.False(.DebugFehlerVorhanden)
                Assert.False(.MitDebugInformation(2))
            End With
        End Using
    End Sub

    <Fact>
    Public Sub Timing_values_cleared_when_monitoring_stops_are_announced_to_the_grid()
        ' Schreibe(1, "10") fills column P1 so that clearing has a value to remove.
        Dim Zeile As New twTimingAnalyzerControl.cDaten("min. Length")
        Zeile.Schreibe(1, "10")
        Dim Namen As New List(Of String)
        ' The handler is attached after Schreibe, so only the notifications raised by Loeschen are
        ' recorded.
        AddHandler Zeile.PropertyChanged, Sub(s, e) Namen.Add(e.PropertyName)

        Zeile.Loeschen()

        Assert.Equal("", Zeile.P1)
        ' An empty name tells a binding that every column changed.
        Assert.Equal({""}, Namen)
    End Sub

    <Fact>
    Public Sub A_device_that_does_not_answer_gives_Fehler()
        ' StandInDevice creates only the folder for device 1 and boots only that device.
        Using D As New StandInDevice
            ' Device 2 is not configured.
            Assert.Equal(ClassADwinTimer.eDatenErgebnis.Fehler, Lesen(2).Item1)
            ' Device 3 is configured but not booted.
            Directory.CreateDirectory(Path.Combine(D.Root, "3"))
            Assert.Equal(ClassADwinTimer.eDatenErgebnis.Fehler, Lesen(3).Item1)
        End Using
    End Sub

    <Fact>
    Public Sub A_device_without_the_system_array_reads_zero_values()
        ' No system array file is written. Pars and the process state still come through, while
        ' the values taken from the system array read as zero.
        Using D As New StandInDevice
            D.Adw.Pars(5).Value = 11
            D.Lade_Prozess(1)

            Dim R = Lesen(1)

            Assert.Equal(ClassADwinTimer.eDatenErgebnis.DatenGelesen, R.Item1)
            Assert.Equal(11, R.Item2.Parameter(4))
            Assert.True(R.Item2.ProcessLoaded(1))
            Assert.Equal(0, R.Item2.Auslastung)
            Assert.False(R.Item2.DebugFehlerVorhanden)
        End Using
    End Sub

End Class
