''' <summary>
''' Drives the build helper end to end through Run, so each test works in its own temp folder
''' holding a copy of the sample project, a copied install root, a registry folder and a device
''' folder, all deleted on Dispose. A test changes one input by text replacement or deletion, runs a
''' mode and checks the exit code, stdout, stderr and the files written. Gen writes
''' build\Makefile.mak and ADwinModes.txt, Acc loads an image into the device folder, and Dbg runs
''' in this process. A failure must print the "ADwinCVStool: error CODE: " prefix first on stderr
''' and exit with 2, while a driver problem in Acc is only a warning and still exits with 0.
''' </summary>
Public Class ADwinCVStoolTests

    ''' <summary>
    ''' Every error and warning line on stderr starts with this name.
    ''' </summary>
    Private Const Title As String = "ADwinCVStool"

    ' Gen writes build\Makefile.mak and build\ADwinModes.txt, per system, processor and mode.
    <Theory>
    <InlineData("ADwin-Pro II", "T12", False, "ADwin_Pro2_T12.o", "-D__PRO2_T12__")>
    <InlineData("ADwin-X", "T12.1", False, "ADwin_X_T121.o", "-D__X_T121__")>
    <InlineData("ADwin-Gold III", "T121", True, "ADwin_Gold3_T121_dbg.o", "-D__GOLD3_T121__")>
    Public Sub Gen_WritesMakefileAndModes(ByVal Sys As String, ByVal Proc As String, ByVal Dbg As Boolean, ByVal Wrapper As String, ByVal Define As String)
        ' Using makes Dispose delete the temp folder even when an assert fails.
        Using r As New Run
            ' Edit asserts that its Find text is present, so a change to the sample's defaults
            ' (Pro II, T12, debug off) fails here instead of passing silently.
            r.Edit(Run.Settings, "ADwin-Pro II", Sys)
            r.Edit(Run.Settings, "<Processor>T12<", "<Processor>" & Proc & "<")
            ' A Boolean concatenates as "True" or "False", matching how the settings file spells
            ' it.
            r.Edit(Run.Settings, "<CompileWithDebugMode>False", "<CompileWithDebugMode>" & Dbg)
            Assert.Equal(0, r.Mode("Gen"))
            Dim mak As String() = File.ReadAllLines(r.P("p/build/Makefile.mak"))
            Assert.Contains("COMP_OPT = O2", mak)
            ' The linker list must name both the project's object file and the system and
            ' processor object, which gets "_dbg" in debug mode, as in the Gold III row.
            Assert.Contains(mak, Function(l) l.StartsWith("LINKER_DATAS = ") AndAlso l.Contains("Sample.o""") AndAlso l.Contains(Wrapper & """"))
            ' The compile line for Sample.c must end with the define, followed by "
            ' -D__MODE_DEBUG__" when debug mode is on.
            Assert.Contains(mak, Function(l) l.Contains("Sample.c""") AndAlso l.EndsWith(Define & If(Dbg, " -D__MODE_DEBUG__", "")))
            Dim modes As String() = File.ReadAllLines(r.P("p/build/ADwinModes.txt"))
            Assert.Equal(4, modes.Length)
            Assert.Contains("<CompileWithDebugMode>" & Dbg & "</CompileWithDebugMode>", modes)
        End Using
    End Sub

    ' A Dependencies.txt line names files relative to the project, with or without a leading backslash.
    <Fact>
    Public Sub Gen_UserDependencies_StayInTheProject()
        Using r As New Run
            r.Edit("p/Sample.vcxproj", "<Text Include=""ADwinC_Makefile.mak"" />", "<Text Include=""Dependencies.txt"" />")
            ' The leading backslash is written on purpose; the expected path shows it still
            ' resolves under $(PROJ_PATH).
            File.WriteAllText(r.P("p/Dependencies.txt"), "Sample.c: \Process.h")
            Assert.Equal(0, r.Mode("Gen"))
            Assert.Contains(File.ReadAllLines(r.P("p/build/Makefile.mak")), Function(l) l.Contains("$(PROJ_PATH)\Process.h"))
        End Using
    End Sub

    ' Acc stops the running process, loads the built image and starts it when AUTOSTART is set.
    <Theory>
    <InlineData(True, "loaded and started.")>
    <InlineData(False, "loaded.")>
    Public Sub Acc_LoadsImageIntoDevice(ByVal Autostart As Boolean, ByVal Message As String)
        Using r As New Run
            r.Edit(Run.Settings, "<Autostart>True", "<Autostart>" & Autostart)
            ' This creates dev/1 with a "booted" file; device number 1 from the settings is why
            ' the output reads "(0x1)".
            r.BootDevice(True)
            ' The device starts with an old image running, so the test can see Acc replace it and
            ' stop or restart it.
            File.WriteAllText(r.P("dev/1/Process1.txt"), "Image=old.TC1" & vbLf & "Status=" & ADwin.Driver.ProcessStatus.Running.ToString())
            File.WriteAllText(r.P("p/Sample.TC1"), "")
            Assert.Equal(0, r.Mode("Acc"))
            Assert.Equal("", r.Err)
            Assert.EndsWith("ADwin-System (0x1) " & Message, r.Out)
            Dim state As String() = File.ReadAllLines(r.P("dev/1/Process1.txt"))
            Assert.Contains("Image=" & r.P("p/Sample.TC1"), state)
            ' With Autostart off, the process is left as Processstopped rather than running.
            Assert.Contains("Status=" & If(Autostart, ADwin.Driver.ProcessStatus.Running, ADwin.Driver.ProcessStatus.Processstopped).ToString(), state)
        End Using
    End Sub

    <Fact>
    Public Sub Acc_DoNotAccessTheDevice_LeavesDeviceAlone()
        Using r As New Run
            r.Edit(Run.Settings, "<DoNotAccessTheDevice>False", "<DoNotAccessTheDevice>True")
            Assert.Equal(0, r.Mode("Acc"))
            Assert.Equal("", r.Out & r.Err)
            ' Acc must not even create the device folder.
            Assert.False(Directory.Exists(r.P("dev")))
        End Using
    End Sub

    <Fact>
    Public Sub Acc_DriverError_IsWarning()
        Using r As New Run
            ' The device folder exists but has no "booted" file; the driver's failure must come
            ' out as warning 2000 while the exit code stays 0.
            r.BootDevice(False)
            File.WriteAllText(r.P("p/Sample.TC1"), "")
            Assert.Equal(0, r.Mode("Acc"))
            Assert.StartsWith(Title & ": warning 2000: ", r.Err)
        End Using
    End Sub

    ' Dbg shows its message box (run in this process, so the test can close the box).
    <Fact>
    Public Sub Dbg_ShowsMessageBox()
        ' Main is loaded by reflection and run on a thread of this process, so the box shows up in
        ' Application.OpenForms.
        Dim main = Type.GetType("ADwinC_VStool.Main, ADwinCVStool", True).GetMethod("Main")
        Dim result As Object = Nothing
        Dim t As New Thread(Sub() result = main.Invoke(Nothing, New Object() {New String() {"-Mode=Dbg"}}))
        ' The message box needs a single-threaded apartment thread.
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        Dim box As Form = Nothing
        ' Polls every 100 ms; if Main returns without showing the box, the thread dies, the loop
        ' ends and NotNull fails.
        While box Is Nothing AndAlso t.IsAlive
            Thread.Sleep(100)
            box = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Text = "Debugging is not supported")
        End While
        Assert.NotNull(box)
        ' The box must be closed on its own UI thread, hence Invoke.
        box.Invoke(Sub() box.Close())
        ' Join returns False if Main has not returned within 30 seconds after the box closes.
        Assert.True(t.Join(30000))
        Assert.Equal(0, result)
    End Sub

    ' The image suffix after ".TC": Gen names it BIN_EXT and Acc loads the file of that name.
    <Theory>
    <InlineData("T12", 3, "3")>
    <InlineData("T12", 10, "0")>
    <InlineData("T12", 12, "B")>
    <InlineData("T12.1", 3, "13")>
    <InlineData("T12.1", 10, "10")>
    <InlineData("T12.1", 12, "1B")>
    Public Sub ProcessNumber_GivesImageSuffix(ByVal Proc As String, ByVal No As Integer, ByVal Suffix As String)
        Using r As New Run
            r.Edit(Run.Settings, "<Processor>T12<", "<Processor>" & Proc & "<")
            ' The sample declares process number 1; this sets No instead.
            r.Edit("p/ProcessConfig.h", "CFG_PROCESS_NO 1", "CFG_PROCESS_NO " & No)
            Assert.Equal(0, r.Mode("Gen"))
            ' In these rows a T12.1 suffix is "1" followed by the T12 suffix for the same number,
            ' e.g. 12 gives "B" and "1B".
            Assert.Contains("BIN_EXT = " & Suffix, File.ReadAllLines(r.P("p/build/Makefile.mak")))
            r.BootDevice(True)
            File.WriteAllText(r.P("p/Sample.TC" & Suffix), "")
            Assert.Equal(0, r.Mode("Acc"))
            Assert.Equal("", r.Err)
            ' The device state file is named after the process number, e.g. Process12.txt, and
            ' must point at the image with Gen's suffix.
            Assert.Contains("Image=" & r.P("p/Sample.TC" & Suffix), File.ReadAllLines(r.P("dev/1/Process" & No & ".txt")))
        End Using
    End Sub

    ' Each checked error prints "<title>: error CODE: text" and exits with 2.
    <Fact>
    Public Sub ArgumentErrors()
        Using r As New Run
            ' Calling with no arguments at all gives AL0001.
            AssertError("AL0001", r, r.Exec())
            AssertError("AL0101", r, r.Exec("-PrjName=" & r.P("p/Missing.vcxproj"), "-Mode=Gen"))
            AssertError("AL0102", r, r.Exec("-PrjName=" & r.P("p/Sample.vcxproj"), "-Mode=Foo"))
            File.Copy(r.P("p/Sample.vcxproj"), r.P("p/Sam.ple.vcxproj"))
            ' A copy whose name contains an extra dot is rejected, even though its content is
            ' identical.
            AssertError("AL0107", r, r.Exec("-PrjName=" & r.P("p/Sam.ple.vcxproj"), "-Mode=Gen"))
        End Using
    End Sub

    ''' <summary>
    ''' Rows with Nothing make Edit delete that file or folder, for example the whole registry
    ''' folder or one library file; the other rows swap one text for another.
    ''' </summary>
    <Theory>
    <InlineData("AL0201", "Gen", Run.Settings, "ADwin-Pro II", "ADwin-Foo")>
    <InlineData("AL0202", "Gen", Run.Settings, "<Processor>T12", "<Processor>T11")>
    <InlineData("AL0203", "Gen", Run.Settings, "<Autostart>", "<X>")>
    <InlineData("AL0204", "Gen", Run.Settings, "<DoNotAccessTheDevice>", "<X>")>
    <InlineData("AL0205", "Gen", Run.Settings, "<DeviceNo>", "<X>")>
    <InlineData("AC0101", "Acc", Run.Settings, Nothing, Nothing)>
    <InlineData("AC0102", "Gen", Run.Settings, "<System>", "<X>")>
    <InlineData("AC0103", "Gen", Run.Settings, "<Processor>", "<X>")>
    <InlineData("AC0104", "Acc", Run.Settings, "<DeviceNo>1", "<DeviceNo>1A")>
    <InlineData("AC0105", "Acc", Run.Settings, "<DoNotAccessTheDevice>False", "<DoNotAccessTheDevice>No")>
    <InlineData("AC0106", "Acc", Run.Settings, "<Autostart>True", "<Autostart>Yes")>
    <InlineData("AC0201", "Acc", "p/ProcessConfig.h", "CFG_PROCESS_NO", "CFG_X")>
    <InlineData("GE0401", "Gen", "reg", Nothing, Nothing)>
    <InlineData("GE0402", "Gen", "root/ADwinC/Lib", Nothing, Nothing)>
    <InlineData("GE0406", "Gen", "root/ADwinC/Lib/Common", Nothing, Nothing)>
    <InlineData("GE0409", "Gen", "root/ADwinC/Lib/Common/Includes", Nothing, Nothing)>
    <InlineData("GE0410", "Gen", "root/ADwinC/Lib/Common/Sources", Nothing, Nothing)>
    <InlineData("GE0403", "Gen", "root/ADwinC/Lib/Common/ARM/Include", Nothing, Nothing)>
    <InlineData("GE0404", "Gen", "root/ADwinC/Lib/Common/ARM/Lib", Nothing, Nothing)>
    <InlineData("GE0405", "Gen", "root/ADwinC/Lib/Common/ARM/Lib/Include", Nothing, Nothing)>
    <InlineData("GE0407", "Gen", "root/ADwinC/Lib/Pro2", Nothing, Nothing)>
    <InlineData("GE0408", "Gen", "root/ADwinC/Linker_Error_Parser.exe", Nothing, Nothing)>
    <InlineData("GE0501", "Gen", "p/Sample.vcxproj", """Process.h""", """Other.h""")>
    <InlineData("GE0502", "Gen", "p/Sample.vcxproj", """ProcessConfig.h""", """Other.h""")>
    <InlineData("GE0602", "Gen", Run.Settings, "<CompileWithStackTest>False", "<CompileWithStackTest>No")>
    <InlineData("GE0603", "Gen", Run.Settings, "<CompileWithDebugMode>False", "<CompileWithDebugMode>No")>
    <InlineData("GE0604", "Gen", Run.Settings, "<CompileWithTimingInformation>False", "<CompileWithTimingInformation>No")>
    <InlineData("GE0801", "Gen", "root/ADwinC/Lib/Common/Sources/System.c", Nothing, Nothing)>
    <InlineData("GE0802", "Gen", "root/ADwinC/Lib/Common/Sources/Process_All.S", Nothing, Nothing)>
    <InlineData("GE0803", "Gen", "root/ADwinC/Lib/Common/Sources/Systemfunctions.c", Nothing, Nothing)>
    <InlineData("GE0805", "Gen", "root/ADwinC/Lib/Pro2/ADwin_Pro2_T12.o", Nothing, Nothing)>
    <InlineData("GE0901", "Gen", "p/ProcessConfig.h", "LEVEL 2", "LEVEL 7")>
    <InlineData("GE0902", "Gen", "p/ProcessConfig.h", "CFG_PROCESS_NO", "CFG_X")>
    <InlineData("GE1401", "Gen", "p/Sample.vcxproj", "Sample.c", "Sample.txt")>
    Public Sub CheckedErrors(ByVal Code As String, ByVal Mode As String, ByVal Rel As String, ByVal Find As String, ByVal Repl As String)
        Using r As New Run
            ' Edit first asserts that Find is present, so a row whose text no longer appears in
            ' the sample fails before the mode runs.
            r.Edit(Rel, Find, Repl)
            AssertError(Code, r, r.Mode(Mode))
        End Using
    End Sub

    Private Shared Sub AssertError(ByVal Code As String, ByVal r As Run, ByVal ExitCode As Integer)
        ' StartsWith is applied to the whole stderr text, so the error has to be the first thing
        ' printed there.
        Assert.StartsWith(Title & ": error " & Code & ": ", r.Err)
        Assert.Equal(2, ExitCode)
    End Sub

End Class
