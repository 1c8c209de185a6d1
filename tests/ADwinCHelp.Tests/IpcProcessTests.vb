Imports System.Threading

''' <summary>
''' ADwinCHelp.exe started as the extension starts it, with an ID: ended by Hilfe_beenden, and by its
''' watchdog once no extension answers under that ID.
''' </summary>
<Collection("Hilfe")>
Public Class IpcProcessTests
    Private ReadOnly H As HelpFixture
    Public Sub New(ByVal H As HelpFixture)
        Me.H = H
    End Sub

    Private Shared Function Starten(ByVal ID As String) As Process
        Dim Exe As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ADwinCHelp.exe")
        Return Process.Start(New ProcessStartInfo("mono", """" & Exe & """ " & ID) With {.UseShellExecute = False})
    End Function

    <Fact>
    Public Sub Started_program_ends_on_Hilfe_beenden_and_when_the_extension_is_gone()
        ' The extension's channel under a second ID serves the same IPC_ADwinC object.
        Dim ID As String = H.ID & "b"
        HelpFixture.Kanal("ext2", "IPC_ADwinC_Compiler" & ID)
        Dim P As Process = Starten(ID)
        Dim P2 As Process = Starten(H.ID & "c")
        Try
            Dim Help = CType(Activator.GetObject(GetType(IPC_ADwinCHelp.IPC_ADwinCHelp), "ipc://IPC_ADwinC_Help" & ID & "/Compiler_to_ADwinCHelp"), IPC_ADwinCHelp.IPC_ADwinCHelp)
            Dim Version As String = Nothing
            For i As Integer = 1 To 60
                Try
                    Version = Help.Version
                    Exit For
                Catch
                    Thread.Sleep(500)
                End Try
            Next
            Assert.False(String.IsNullOrEmpty(Version))
            Assert.False(P2.HasExited)
            ' Twice the watchdog's interval: the program with an extension is still running.
            Assert.True(P2.WaitForExit(25000), "the watchdog did not end the program")
            Assert.False(P.HasExited)
            Help.Hilfe_beenden()
            Assert.True(P.WaitForExit(10000), "Hilfe_beenden did not end the program")
        Finally
            If Not P.HasExited Then P.Kill()
            If Not P2.HasExited Then P2.Kill()
            ' Mono serves an IPC port as a socket file, which the ended program leaves behind.
            For Each Port As String In {ID, H.ID & "c"}
                IO.File.Delete(IO.Path.Combine(IO.Path.GetTempPath(), "IPC_ADwinC_Help" & Port))
            Next
        End Try
    End Sub
End Class
