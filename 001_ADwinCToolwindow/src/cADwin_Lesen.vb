Imports System.ComponentModel
Imports ADwin.Driver

''' <summary>
''' Runs one poll of the device per Lesen call on a background thread and reports problems
''' through DatenErgebnis.
''' </summary>
Friend Class cADwin_Lesen

    Private WithEvents Worker As New BackgroundWorker
    Private DeviceNo As Integer
    Private ProzessorTyp As ProcessorType
    Private Prozessinfo As Boolean
    Enum eErgebnis
        TimerAusmachen
        FalscherProzessor
    End Enum


    Private Teiler1 As Integer = 0
    Private Teiler2 As Integer = 0
    Private Teiler3 As Integer = 0
    Private Teiler4 As Integer = 0

    Event DatenErgebnis(ByVal Ergebnis As eErgebnis)

    Private Sub Worker_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles Worker.DoWork
        Dim Adw As New ADwinSystem
        Adw.DeviceNumber = DeviceNo
        ' Processor types 7 and 8 end the poll before the communication test.
        If (myADwin.ProcessorType = CType(7, ProcessorType)) Or (myADwin.ProcessorType = CType(8, ProcessorType)) Then
            ' DatenErgebnis is raised on the worker thread, not in RunWorkerCompleted, so
            ' handlers must switch to the UI thread themselves.
            RaiseEvent DatenErgebnis(eErgebnis.FalscherProzessor)
            Return
        End If

        If myADwin.TestCommunication <> 0 Then
            RaiseEvent DatenErgebnis(eErgebnis.TimerAusmachen)
            Return
        End If

        ' Teiler1 counts down by one per poll and is set back to 5 at zero, so this branch
        ' runs on the first poll and then every sixth.
        If Teiler1 <= 0 Then
            If (Prozessinfo) Then

            End If
            Teiler1 += 5
        Else
            Teiler1 -= 1
        End If
    End Sub

    Private Sub Worker_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles Worker.RunWorkerCompleted

    End Sub

    ''' <summary>
    ''' After a reset the next poll takes the Teiler1 branch immediately.
    ''' </summary>
    Sub init()
        Teiler1 = 0
        Teiler2 = 0
        Teiler3 = 0
        Teiler4 = 0
    End Sub

    Public Sub Lesen(ByVal DeviceNo As Integer, ByVal ProzessorTyp As ProcessorType, ByVal Prozessinfo As Boolean)
        ' A call that overlaps a running poll is dropped, including its new arguments.
        If Worker.IsBusy = False Then
            Me.DeviceNo = DeviceNo
            Me.ProzessorTyp = ProzessorTyp
            Me.Prozessinfo = Prozessinfo
            Worker.RunWorkerAsync()
        End If
    End Sub

End Class
