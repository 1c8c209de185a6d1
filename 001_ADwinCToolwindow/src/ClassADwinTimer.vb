Imports System.ComponentModel
Imports ADwin.Driver

''' <summary>
''' Runs one poll of the device per Daten_Lesen call on a background thread and hands the values
''' on through Neue_Daten on the thread that called Daten_Lesen.
''' </summary>
Public Class ClassADwinTimer

    Private WithEvents Worker As New BackgroundWorker
    Private DeviceNo As Integer
    Private ProzessorTyp As ProcessorType
    Private Daten As New ClassADwinDaten

    Enum eDatenErgebnis
        DatenGelesen
        Fehler
        FalscherProzessor
    End Enum

    ''' <summary>
    ''' The driver gives no member for load, memory, debug errors, lost events, timing values or
    ''' the compile modes of a process, so the device keeps them in this Data array: index 0 load
    ''' in %, 1 CM and 2 UM in kB; for process k (1 to 10) the ten values from index 10 * k: modes
    ''' (1 debug, 2 timing, 4 high priority), debug error code, lost events, min. length, max.
    ''' length, average length, max. latency, max. latency + length, count length &gt; delay,
    ''' critical timings. A device without this array gives 0 for all of them.
    ''' </summary>
    Public Const DataSystem As Integer = 249

    Private Teiler1 As Integer = 0
    Private Teiler2 As Integer = 0
    Private Teiler3 As Integer = 0
    Private Teiler4 As Integer = 0

    Event Neue_Daten(ByVal Sender As ClassADwinTimer, ByVal Ergebnis As eDatenErgebnis, ByVal Daten As ClassADwinDaten)

    Private Sub Worker_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles Worker.DoWork
        Try
            Dim Adw As New ADwinSystem
            Adw.DeviceNumber = DeviceNo
            ' Processor types 7 and 8 end the poll before the communication test.
            If (Adw.ProcessorType = CType(7, ProcessorType)) Or (Adw.ProcessorType = CType(8, ProcessorType)) Then
                e.Result = eDatenErgebnis.FalscherProzessor
                Return
            End If

            If Adw.TestCommunication <> 0 Then
                e.Result = eDatenErgebnis.Fehler
                Return
            End If

            With Daten
                For i = 0 To 79
                    .Parameter(i) = Adw.Pars(i + 1).Value
                    .FParameterDouble(i) = Adw.FPars(i + 1).ValueAsDouble
                Next

                Dim S(10 * 10 + 9) As Integer
                Try
                    Dim D As Integer() = Adw.Datas(DataSystem).GetAsInt32()
                    Array.Copy(D, S, Math.Min(D.Length, S.Length))
                Catch ex As ADwinSystemException When ex.ErrorNumber = ADwinSystemException.DataNotDeclared
                End Try
                .Auslastung = S(0)
                .Mem_CM = S(1)
                .Mem_UM = S(2)

                ' Teiler1 counts down by one per poll and is set back to 5 at zero, so the process
                ' info is read on the first poll and then every sixth.
                If Teiler1 <= 0 Then
                    For Nr = 1 To 10
                        Dim Info As ProcessInfo = Adw.Processes(Nr).Info
                        .ProcessStatus(Nr) = Info.Status
                        .ProcessLoaded(Nr) = CBool(Info.Status)
                        If .ProcessLoaded(Nr) Then
                            .TriggerExtern(Nr) = (Info.TriggerSource = ProcessTriggerSource.HardwareStarted)
                            .MitStackTest(Nr) = (Info.GetStackSize <> 0)
                            .Globaldelay(Nr) = Adw.Processes(Nr).Delay
                            .FrequenzText(Nr) = Frequenz_als_Text(.Globaldelay(Nr), Adw.ProcessorType)
                        End If
                    Next
                    Teiler1 += 5
                Else
                    Teiler1 -= 1
                End If

                .DebugFehlerVorhanden = False
                For Nr = 1 To 10
                    Dim P As Integer = 10 * Nr
                    .MitDebugInformation(Nr) = (S(P) And 1) <> 0
                    .MitTimingInformation(Nr) = (S(P) And 2) <> 0
                    .ProcessHigh(Nr) = (S(P) And 4) <> 0
                    .DebugInfo(Nr) = S(P + 1)
                    .DebugErrorMessage(Nr) = ""
                    .T12LostEvents(Nr) = S(P + 2)
                    .Timing_MinLength(Nr) = S(P + 3)
                    .Timing_MaxLength(Nr) = S(P + 4)
                    .Timing_AvgLength(Nr) = S(P + 5)
                    .Timing_MaxLatency(Nr) = S(P + 6)
                    .Timing_MaxLatencyPlusLength(Nr) = S(P + 7)
                    .Timing_CountLengthGreaterThanDelay(Nr) = S(P + 8)
                    .Timing_CriticalTimings(Nr) = S(P + 9)
                    If .ProcessLoaded(Nr) And .MitDebugInformation(Nr) And .DebugInfo(Nr) <> 0 Then .DebugFehlerVorhanden = True
                Next
            End With
            e.Result = eDatenErgebnis.DatenGelesen

        Catch ex As ADwinSystemException
            ' The device does not answer (not booted, not configured).
            e.Result = eDatenErgebnis.Fehler
        End Try
    End Sub

    ''' <summary>
    ''' Raised here, on the thread that started the poll, so the handlers may touch the views.
    ''' </summary>
    Private Sub Worker_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles Worker.RunWorkerCompleted
        RaiseEvent Neue_Daten(Me, If(e.Error Is Nothing, CType(e.Result, eDatenErgebnis), eDatenErgebnis.Fehler), Daten)
    End Sub

    ''' <summary>
    ''' The inverse of the delay entry in UCProcess: one cycle is 1 ns on ADwin9 and 1.5 ns on
    ''' ADwin12; other processors and a delay of 0 give "".
    ''' </summary>
    Private Shared Function Frequenz_als_Text(ByVal Delay As Integer, ByVal Typ As ProcessorType) As String
        Dim Zyklus As Double
        Select Case Typ
            Case ProcessorType.ADwin9 : Zyklus = 1.0
            Case ProcessorType.ADwin12 : Zyklus = 1.5
            Case Else : Return ""
        End Select
        If Delay <= 0 Then Return ""
        Dim Hz As Double = 1.0E+9 / (Delay * Zyklus)
        If Hz >= 1000000.0 Then Return (Hz / 1000000.0).ToString("0.###") & " MHz"
        If Hz >= 1000.0 Then Return (Hz / 1000.0).ToString("0.###") & " kHz"
        Return Hz.ToString("0.###") & " Hz"
    End Function

    ''' <summary>
    ''' After a reset the next poll takes the Teiler1 branch immediately.
    ''' </summary>
    Sub init()
        Teiler1 = 0
        Teiler2 = 0
        Teiler3 = 0
        Teiler4 = 0
    End Sub

    Public Sub Daten_Lesen(ByVal DeviceNo As Integer, ByVal ProzessorTyp As ProcessorType)
        ' A call that overlaps a running poll is dropped, including its new arguments.
        If Worker.IsBusy = False Then
            Me.DeviceNo = DeviceNo
            Me.ProzessorTyp = ProzessorTyp
            Worker.RunWorkerAsync()
        End If
    End Sub

    ''' <summary>
    ''' The values of one poll. Parameter(i) and FParameterDouble(i) hold Par_(i + 1) and
    ''' FPar_(i + 1); the process arrays are indexed by the process number 1 to 10.
    ''' </summary>
    Public Class ClassADwinDaten
        Public Auslastung As Integer
        Public Mem_UM As Integer
        Public Mem_CM As Integer
        Public DebugFehlerVorhanden As Boolean
        Public Parameter(79) As Integer
        Public FParameterDouble(79) As Double

        Public ProcessLoaded(10) As Boolean
        Public ProcessStatus(10) As ADwin.Driver.ProcessStatus
        Public ProcessHigh(10) As Boolean
        Public TriggerExtern(10) As Boolean
        Public Globaldelay(10) As Integer
        Public FrequenzText(10) As String
        Public T12LostEvents(10) As Integer
        Public MitDebugInformation(10) As Boolean
        Public MitTimingInformation(10) As Boolean
        Public MitStackTest(10) As Boolean
        Public DebugInfo(10) As Integer
        Public DebugErrorMessage(10) As String
        Public Timing_MinLength(10) As Integer
        Public Timing_MaxLength(10) As Integer
        Public Timing_AvgLength(10) As Double
        Public Timing_MaxLatency(10) As Integer
        Public Timing_MaxLatencyPlusLength(10) As Integer
        Public Timing_CountLengthGreaterThanDelay(10) As Integer
        Public Timing_CriticalTimings(10) As Integer
    End Class

End Class
