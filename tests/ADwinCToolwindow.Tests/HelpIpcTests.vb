Imports System.IO
Imports ADwinC_Toolwindow
Imports IPC_ADwinCHelp.IPC_ADwinCHelp
Imports Xunit

<Collection("MGlobal")>
Public Class HelpIpcTests

    ''' <summary>One per process, as in the IDE: a second one could not serve the port again.</summary>
    Private Shared ReadOnly IPC As New cIPC(Nothing)

    ''' <summary>
    ''' The help program is started with the IDE's ID and calls back on "IPC_ADwinC_Compiler" &amp;
    ''' ID: each IDE process serves its own port.
    ''' </summary>
    <Fact>
    Public Sub The_help_program_reaches_the_IDE_object_of_this_process()
        Dim ID As String = Process.GetCurrentProcess.Id.ToString
        Dim IDE = CType(Activator.GetObject(GetType(IPC_ADwinC.IPC_ADwinC), "ipc://IPC_ADwinC_Compiler" & ID & "/ADwinCHelp_to_Compiler"), IPC_ADwinC.IPC_ADwinC)
        Assert.Equal(GetType(IPC_ADwinC.IPC_ADwinC).Assembly.GetName.Version.ToString, IDE.Version)
    End Sub

    ''' <summary>
    ''' Window help and F1 on a word, with the help file HelpCommand names, start the help program of
    ''' the install root and return: a message box of the help program would hold the call.
    ''' </summary>
    <Fact>
    Public Sub Window_help_and_F1_start_the_help_program_of_the_install_root()
        MGlobal.pathADwinC = Checkout.Datei("stubs/InstallRoot/ADwinC")
        Dim Datei As String = Path.Combine(MGlobal.pathADwinC, "ADwinC_eng.chm")
        Dim Aufrufe = Task.Run(Sub()
                                   IPC.IPC_Hilfe_Aufrufen(Datei, {New cAufr(MGlobal.IDEStartHilfeSeite), New cAufr(MGlobal.StandardHilfeSeite)})
                                   IPC.IPC_Hilfe_Aufrufen(Datei, {New cAufr(cAufr.etyp.pString, "Sleep"), New cAufr(cAufr.etyp.pString, "Sleep"), New cAufr(MGlobal.HilfeseiteMD5Ungueltig)})
                               End Sub)
        Try
            Assert.True(Aufrufe.Wait(60000))
        Finally
            IPC.IPC_Hilfe_Beenden()
        End Try
    End Sub

End Class
