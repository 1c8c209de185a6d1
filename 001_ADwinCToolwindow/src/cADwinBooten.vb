Imports System.ComponentModel
Imports ADwin.Driver

''' <summary>
''' Boots one device on a background thread and reports the outcome through BootErgebnis.
''' </summary>
Public Class cADwinBooten

    Private WithEvents Worker As New BackgroundWorker
    Event BootErgebnis(ByVal Fehler As Boolean, ByVal ex As System.Exception)
    Private DeviceNo As Integer
    Private ProzessorTyp As ProcessorType
    Private NetworkTimeout As Boolean

    Private Sub Worker_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles Worker.DoWork
        ' Reset on every run because the same instance can boot more than once.
        NetworkTimeout = False
        Try
            Dim Adw As New ADwinSystem
            Adw.DeviceNumber = DeviceNo
            Adw.Boot(ProzessorTyp)
        Catch ex As ADwinSystemException
            ' A driver exception is caught here, so e.Error stays Nothing and only this flag
            ' reports the failure to RunWorkerCompleted. Any other exception reaches it as e.Error.
            NetworkTimeout = True
            ADwinFehlermeldung(ex, "") 'Im RunWorkerCompleted gibt es keine Fehlermeldung beim Netzwerk-Timeout. daher ADwinFehlermeldung aufrufen, auch wenn beim Abschluss RunWorkerError anstlatt RunWorkerCompleted aufgerufen wird.
        End Try
    End Sub

    Private Sub Worker_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles Worker.RunWorkerCompleted
        If NetworkTimeout Then
            ' The message was already shown in DoWork, so no exception is passed on.
            RaiseEvent BootErgebnis(True, Nothing)
        ElseIf e.Error IsNot Nothing Then
            RaiseEvent BootErgebnis(True, e.Error)
        Else
            RaiseEvent BootErgebnis(False, Nothing)
        End If
    End Sub

    Public Sub Booten(ByVal DeviceNo As Integer, ByVal ProzessorTyp As ProcessorType)
        ' A call while a boot is still running is ignored without notice; imBooten tells the
        ' caller whether that is the case.
        If Worker.IsBusy = False Then
            Me.DeviceNo = DeviceNo
            Me.ProzessorTyp = ProzessorTyp
            Worker.RunWorkerAsync()
        End If
    End Sub

    Public Function imBooten() As Boolean
        imBooten = Worker.IsBusy
    End Function

End Class
