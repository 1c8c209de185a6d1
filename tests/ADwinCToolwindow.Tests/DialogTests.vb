Imports System.IO
Imports System.Windows.Forms
Imports ADwinC_Toolwindow
Imports Xunit

''' <summary>The Windows Forms dialogs that run under Mono, driven as a user drives them.</summary>
<Collection("MGlobal")>
Public Class DialogTests

    <Fact>
    Public Sub The_hardware_settings_dialog_shows_and_takes_the_settings()
        ' Folders 1 and 26 exist, so both device numbers are available in the dialog's device
        ' list.
        Dim Root As String = Path.Combine(Path.GetTempPath(), "ADwinC.Tests." & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(Root, "1"))
        Directory.CreateDirectory(Path.Combine(Root, "26"))
        Environment.SetEnvironmentVariable("ADWIN_DEVICE_DIR", Root)
        Dim E As New cEinstellungen With {.System = cEinstellungen.eSystem.ADwinX, .Processor = cEinstellungen.eProcessor.T121, .DeviceNo = 26}
        Dim F As New FEinstellungen
        Dim Gezeigt As String = ""
        ' The Shown handler records the dialog's first state and then acts as a user would: it
        ' picks system index 2 and the first device, ticks DoNotAccess, and clicks OK, which
        ' closes the dialog so that Anzeigen returns.
        AddHandler F.Shown, Sub()
                                Gezeigt = F.CBSystem.Text & "|" & F.CBProzessor.Text & "|" & F.DeviceComboBox1.Text & "|" & F.CBAutostart.Enabled
                                F.CBSystem.SelectedIndex = 2
                                F.DeviceComboBox1.SelectedIndex = 0
                                F.CBDoNotAccess.Checked = True
                                ' Read again after the system change, so it shows the processor
                                ' text and the Autostart box updated for the new system.
                                Gezeigt &= "|" & F.CBProzessor.Text & "|" & F.CBAutostart.Enabled
                                F.BOK.PerformClick()
                            End Sub

        Assert.True(F.Anzeigen(E))

        ' First part: E's ADwinX and T121, device 26 shown in its hexadecimal form 1A, and
        ' Autostart enabled. Second part: T12 and Autostart disabled after the change.
        Assert.Equal("ADwin-X|T12.1|1A|True|T12|False", Gezeigt)
        ' System index 2 is taken as GoldIII, and device index 0 as device 1.
        Assert.Equal(cEinstellungen.eSystem.GoldIII, E.System)
        Assert.Equal(cEinstellungen.eProcessor.T12, E.Processor)
        Assert.Equal(1, E.DeviceNo)
        Assert.True(E.DoNotAccessTheDevice)
        Directory.Delete(Root, True)
    End Sub

    <Fact>
    Public Sub Apply_all_writes_the_changed_projects_only()
        Dim F As New FProcessConfig
        Dim A As cProcessConfig = cProcessConfig.New_Item(IDEProjekt.Neu("A", ProcessConfigTests.Header))
        Dim B As cProcessConfig = cProcessConfig.New_Item(IDEProjekt.Neu("B", ProcessConfigTests.Header))
        A.Read_ProcessConfig()
        B.Read_ProcessConfig()
        F.ADwinProjects.Items.AddRange({A, B})
        A.Stacksize = 200
        B.Stacksize = 300
        ' B's file is deleted and its flag cleared, so B's file would reappear only if Apply All
        ' wrote a project without changes.
        File.Delete(B.pathProcessConfig)
        B.hasChanges = False

        ' The dialog is not shown (its Load asks the IDE for the solution), so the click is raised directly.
        GetType(Button).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(F.btnApplyAll, {EventArgs.Empty})

        ' A had changes, so its file now holds the new stack size, and its flag is cleared after
        ' writing.
        Assert.Contains("#define CFG_STACKSIZE 200", File.ReadAllLines(A.pathProcessConfig))
        Assert.False(A.hasChanges)
        Assert.False(File.Exists(B.pathProcessConfig))
    End Sub

    <Fact>
    Public Sub The_stack_test_reports_each_process_of_the_device()
        Using Geraet As New StandInDevice
            ' Rows follow the process numbers 1 to 5. Process 3 is never loaded, process 4 is
            ' started without stack information, and process 5 reports more used stack than its
            ' size.
            Geraet.Lade_Prozess(1, "Started=True", "StackSize=120000", "UsedStackSize=95000")
            Geraet.Lade_Prozess(2)
            Geraet.Lade_Prozess(4, "Started=True")
            Geraet.Lade_Prozess(5, "Started=True", "StackSize=120000", "UsedStackSize=130000", "TriggerSource=HardwareStarted")
            Dim F As New FStackTestAnalysis
            AddHandler F.Shown, Sub()
                                    ' BStart runs the test and BOK then closes the dialog, so
                                    ' Anzeigen returns with the results left in BS.
                                    F.BStart.PerformClick()
                                    F.BOK.PerformClick()
                                End Sub

            F.Anzeigen()

            ' Take(5) compares only the first five rows; the list may hold more.
            Dim Zeilen = F.BS.List.Cast(Of FStackTestAnalysis.Info).Select(Function(i) i.UsedStackSize).ToArray()
            Assert.Equal({95000.ToString("#,###,##0") & " Bytes      95 % used", "Process has never been started", "Process not loaded",
                          "Process has no Stack Size Info", 130000.ToString("#,###,##0") & " Bytes      130 % used"}, Zeilen.Take(5))
        End Using
    End Sub

    <Fact>
    Public Sub The_stack_test_of_a_process_that_does_not_answer_ends_on_cancel()
        Using Geraet As New StandInDevice
            ' UsedStackSize= with no value stands for a process whose measurement does not come
            ' back.
            Geraet.Lade_Prozess(1, "Started=True", "StackSize=120000", "UsedStackSize=")
            Dim F As New FStackTestAnalysis
            AddHandler F.Shown, Sub()
                                    ' BeginInvoke queues the cancel click until the UI thread
                                    ' handles messages again, which happens while BStart is
                                    ' waiting; calling it directly would click before the test has
                                    ' started.
                                    F.BeginInvoke(New Action(Sub() F.BAbbruch.PerformClick()))
                                    F.BStart.PerformClick()
                                    F.BOK.PerformClick()
                                End Sub

            F.Anzeigen()

            ' After the cancel, the row text of the process that did not answer starts with a dot.
            Assert.StartsWith(".", F.BS.List.Cast(Of FStackTestAnalysis.Info).First.UsedStackSize)
        End Using
    End Sub

    <Fact>
    Public Sub Whats_new_lists_the_versions_newest_first_and_shows_itself_later()
        Dim W As New fWhatsNew
        Dim Fenster As New Form
        ' W is shown from inside the message loop that Application.Run starts for Fenster. Fenster
        ' closes as soon as W appears, which ends Run.
        AddHandler Fenster.Shown, Sub() W.Anzeigen()
        AddHandler W.Shown, Sub() Fenster.Close()

        Application.Run(Fenster)

        ' The first four lines are the newest version heading, its item, a blank separator, and
        ' then the older version heading.
        Assert.Equal({"V1.0.2.2 (03.05.2024) : ", "   - Little bugfixes", "", "V1.0.2.1 (26.04.2024) : "}, W.RichTextBox1.Lines.Take(4))
        ' W stays open after Fenster closes, so it is closed here.
        W.Close()
    End Sub

    <Fact>
    Public Sub About_shows_the_file_version_of_the_build_helper_in_the_install_root()
        ' Points pathADwinC at the checkout's stub install root, where the build helper is looked
        ' up.
        MGlobal.pathADwinC = Checkout.Datei("stubs/InstallRoot/ADwinC")
        Using I As New fInfo
            ' Set_Version_Labels is private, so it is called through reflection without showing
            ' the form.
            GetType(fInfo).GetMethod("Set_Version_Labels", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(I, Nothing)
            Assert.Matches("^ADwinC_VStool:#\d+\.\d+\.\d+\.\d+$", I.lblADwinC_VStool.Text)
        End Using
    End Sub

    <Fact>
    Public Sub The_info_and_stack_test_dialogs_find_their_images()
        Using I As New fInfo
            Assert.NotNull(I.panelLogo.BackgroundImage)
        End Using
        Using S As New FStackTestAnalysis
            ' The stack test dialog's image list is expected to hold exactly two images.
            Assert.Equal(2, S.IL.Images.Count)
        End Using
    End Sub

End Class
