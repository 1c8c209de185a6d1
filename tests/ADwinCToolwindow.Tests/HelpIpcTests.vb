Imports ADwinC_Toolwindow
Imports Xunit

Public Class HelpIpcTests

    ''' <summary>
    ''' The help program is started with the IDE's ID and calls back on "IPC_ADwinC_Compiler" &amp;
    ''' ID: each IDE process serves its own port.
    ''' </summary>
    <Fact>
    Public Sub The_help_program_reaches_the_IDE_object_of_this_process()
        Dim IPC As New cIPC(Nothing)
        Dim ID As String = Process.GetCurrentProcess.Id.ToString
        Dim IDE = CType(Activator.GetObject(GetType(IPC_ADwinC.IPC_ADwinC), "ipc://IPC_ADwinC_Compiler" & ID & "/ADwinCHelp_to_Compiler"), IPC_ADwinC.IPC_ADwinC)
        Assert.Equal(GetType(IPC_ADwinC.IPC_ADwinC).Assembly.GetName.Version.ToString, IDE.Version)
    End Sub

End Class
