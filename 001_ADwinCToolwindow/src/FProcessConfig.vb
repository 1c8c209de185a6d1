' Backs a dialog that edits per-project process settings kept in each project's ProcessConfig.h.
' On load it gets the open solution from the running Visual Studio instance. It then saves and
' collects every top-level project that isAdwinProject accepts, sorts them by name and wraps each
' in a cProcessConfig listed in ADwinProjects. Selecting an entry reads that project's file into
' its item and copies the values into the controls. Control events then write edits into the item
' held in actualItem, and the Apply buttons call Change_ProcessConfig to persist them.
Imports EnvDTE
Imports EnvDTE80
Imports System.IO
Imports Microsoft.VisualStudio.Shell

Public Class FProcessConfig
    ''' <summary>
    ''' The cProcessConfig behind the current list selection. It is Nothing before load or when
    ''' nothing is selected, and most handlers below then return without changing anything.
    ''' </summary>
    Private actualItem As cProcessConfig = Nothing

    Private Sub ProcessConfig_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The automation objects used below must be touched on the UI thread; this check sits
        ' before the Try, so its exception is not reported through Fehlermeldung.
        ThreadHelper.ThrowIfNotOnUIThread(NameOf(ProcessConfig_Load))
        Try
            ' KeyPreview lets FProcessConfig_KeyDown see Alt+F1 even while a child control has
            ' focus.
            Me.KeyPreview = True
            Init_Layout()

            ' Gets the automation root of the hosting IDE; its Solution supplies both the label
            ' text and the project list.
            dte2 = CType(Package.GetGlobalService(GetType(DTE)), DTE2)

            Dim mySolution As Solution = dte2.Solution

            lblProjektmappe.Text = Path.GetFileNameWithoutExtension(mySolution.FullName)

            ADwinProjects.Items.Clear()
            Dim ProjektList As New List(Of Project)

            ' Only the entries of Solution.Projects are examined; nothing here walks into their
            ' sub-items. Each accepted project is saved before it is collected.
            For Each p As Project In mySolution.Projects
                Dim fehler As String = ""
                If isAdwinProject(p) Then
                    p.Save()
                    ProjektList.Add(p)
                End If
            Next

            ' Ordinal comparison orders by character code, so uppercase names come first, e.g.
            ' "Zeta" is listed before "alpha".
            ProjektList.Sort(Function(x As Project, y As Project) String.Compare(x.Name, y.Name, StringComparison.Ordinal))

            For Each p As Project In ProjektList
                Dim adwinConfig As cProcessConfig = cProcessConfig.New_Item(p)

                ' Both events call Refresh_List, which receives the raising item as its only
                ' argument.
                AddHandler adwinConfig.ProcessSettingsChanged, AddressOf Refresh_List
                AddHandler adwinConfig.ProcessSettingsApplied, AddressOf Refresh_List

                ADwinProjects.Items.Add(adwinConfig)
            Next

            ' Setting SelectedIndex to 0 raises ADwinProjects_SelectedIndexChanged, which loads
            ' the first project into the form.
            If ADwinProjects.Items.Count > 0 Then
                ADwinProjects.SelectedIndex = 0
            Else
                ADwinProjects.SelectedIndex = -1
            End If
        Catch ex As Exception
            Fehlermeldung(ex)
        End Try
    End Sub

    Private Sub Refresh_List(sender As cProcessConfig)
        ' Assigning an item to its own slot makes the list control re-read its display text, so
        ' changed state shows without rebuilding the list. The sender must be one of the items
        ' added in ProcessConfig_Load.
        Dim _index As Integer = ADwinProjects.Items.IndexOf(sender)
        ADwinProjects.Items(_index) = ADwinProjects.Items(_index)
    End Sub

    ''' <summary>
    ''' Process slots 11 to 15 are shown only when ADwinSuperUser is set. The other groups are then
    ''' stacked below GBProcess, and every pixel value is passed through Mit_DPIFaktor_umrechnen.
    ''' </summary>
    Private Sub Init_Layout()
        CBOptimizeLevel.Items.Clear()

        ' The order of these six entries is the mapping to OptimizationLevel. The selected index
        ' is stored directly, so index 2 means O2 and index 5 means Ofast.
        CBOptimizeLevel.Items.AddRange({"O0", "O1", "O2", "O3", "Os", "Ofast"})

        If ADwinSuperUser Then
            RBProcess11.Visible = True
            RBProcess12.Visible = True
            RBProcess13.Visible = True
            RBProcess14.Visible = True
            RBProcess15.Visible = True
            GBProcess.Height = Mit_DPIFaktor_umrechnen(89)
        Else
            RBProcess11.Visible = False
            RBProcess12.Visible = False
            RBProcess13.Visible = False
            RBProcess14.Visible = False
            RBProcess15.Visible = False
            ' GBProcess is shortened by the vertical distance from RBProcess1 to RBProcess6. For
            ' example, if RBProcess6 sits 23 units lower, the group ends up 23 shorter than the
            ' converted 89.
            GBProcess.Height = Mit_DPIFaktor_umrechnen(89) - (RBProcess6.Top - RBProcess1.Top)
        End If

        ' Each group's Top depends on the group above it, so this chain must run after
        ' GBProcess.Height is final.
        GBSource.Top = GBProcess.Top + GBProcess.Height + Mit_DPIFaktor_umrechnen(6)
        GBPriority.Top = GBSource.Top + GBSource.Height + Mit_DPIFaktor_umrechnen(6)
        GBOptimize.Top = GBPriority.Top + GBPriority.Height + Mit_DPIFaktor_umrechnen(6)
        GBGeneral.Top = GBOptimize.Top + GBOptimize.Height + Mit_DPIFaktor_umrechnen(6)
        GBGeneral.Height = Mit_DPIFaktor_umrechnen(100)
    End Sub

    ''' <summary>
    ''' Copies the item's values into the controls. Setting Checked in code does not raise the Click
    ''' handlers, so nothing is written back that way. CBOptimizeLevel's SelectedIndexChanged does
    ''' fire, but it sees an equal value and returns.
    ''' </summary>
    Private Sub ProcessConfig_2_Form(procConfig As cProcessConfig)

        ' A ProcessNo outside 1 to 15 matches no case and leaves the previously checked button as
        ' it was.
        Select Case procConfig.ProcessNo
            Case 1
                RBProcess1.Checked = True
            Case 2
                RBProcess2.Checked = True
            Case 3
                RBProcess3.Checked = True
            Case 4
                RBProcess4.Checked = True
            Case 5
                RBProcess5.Checked = True
            Case 6
                RBProcess6.Checked = True
            Case 7
                RBProcess7.Checked = True
            Case 8
                RBProcess8.Checked = True
            Case 9
                RBProcess9.Checked = True
            Case 10
                RBProcess10.Checked = True
            Case 11
                RBProcess11.Checked = True
            Case 12
                RBProcess12.Checked = True
            Case 13
                RBProcess13.Checked = True
            Case 14
                RBProcess14.Checked = True
            Case 15
                RBProcess15.Checked = True
        End Select

        Select Case procConfig.EventSource
            Case cProcessConfig.eEventSource.TIMER
                RBEventSourceTimer.Checked = True
            Case cProcessConfig.eEventSource.EXTERN
                RBEventSourceExternal.Checked = True

                ' An externally triggered process with low priority is corrected while being
                ' displayed: the item's Priority becomes HIGH before the priority buttons are set.
                If procConfig.Priority = cProcessConfig.ePriority.LOW Then
                    Infomeldung("An externally controlled process must have a high priority!" & vbNewLine &
                                "Priority will set to ""High"".")
                    procConfig.Priority = cProcessConfig.ePriority.HIGH
                End If
        End Select

        RBPrioHi.Checked = procConfig.Priority = cProcessConfig.ePriority.HIGH
        RBPrioLo.Checked = Not RBPrioHi.Checked

        CBPriorityLevel.Text = procConfig.LowProcessPriority.ToString

        ' Relies on OptimizationLevel values running 0 to 5 in the order of the entries added in
        ' Init_Layout.
        CBOptimizeLevel.SelectedIndex = procConfig.OptimizationLevel

        TBStacksize.Text = procConfig.Stacksize.ToString
        TBInitialDelay.Text = procConfig.InitialProcessdelay.ToString
        TBVersion.Text = procConfig.UserVersion
    End Sub

    ''' <summary>
    ''' Init_Layout runs again on Load; ShowDialog blocks until the dialog is closed.
    ''' </summary>
    Public Sub ShowMe()
        Init_Layout()
        ShowDialog()
    End Sub

    Private Sub Apply_Click(sender As Object, e As EventArgs) Handles btnApply.Click
        Try
            If actualItem Is Nothing Then Return

            ' True is passed for a single apply, False from ApplyAll_Click. Any failure is
            ' reported with a fixed message instead of the exception text.
            actualItem.Change_ProcessConfig(True)
        Catch ex As Exception
            Fehlermeldung("Cannot write settings to ProcessConfig.h!")
        End Try
    End Sub

    Private Sub ApplyAll_Click(sender As Object, e As EventArgs) Handles btnApplyAll.Click
        Dim actItem As cProcessConfig = Nothing
        Dim changedItems As New List(Of cProcessConfig)

        Try
            ' Only items reporting hasChanges are written. The first exception ends the loop, so
            ' later items are skipped.
            For Each Item As cProcessConfig In ADwinProjects.Items
                actItem = Item

                If actItem.hasChanges Then
                    actItem.Change_ProcessConfig(False)
                    changedItems.Add(actItem)
                End If
            Next
        Catch ex As Exception
            If actItem Is Nothing Then Return

            Fehlermeldung(actItem.Project.Name & ":" & vbNewLine &
                          "Cannot write settings to ProcessConfig.h!" & vbNewLine &
                          ex.Message)
        End Try

        ' This runs outside the Try, so entries already written are redrawn even when a later item
        ' failed.
        For Each item As cProcessConfig In changedItems
            Refresh_List(item)
        Next
    End Sub

    Private Sub ADwinProjects_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ADwinProjects.SelectedIndexChanged
        Try

            ' Read_ProcessConfig runs before the controls are filled. If it throws, the settings
            ' group is disabled and the Catch offers to restore a default file.
            If ADwinProjects.SelectedIndex >= 0 Then
                GBProcessSettings.Enabled = True

                actualItem = ADwinProjects.Items(ADwinProjects.SelectedIndex)
                actualItem.Read_ProcessConfig()
                ProcessConfig_2_Form(actualItem)
            Else
                actualItem = Nothing
                GBProcessSettings.Enabled = False
            End If

        Catch ex As Exception
            GBProcessSettings.Enabled = False

            If actualItem IsNot Nothing Then
                Dim _message As String = ""
                Dim _destination = ""

                ' There are two recovery paths. An existing but unreadable file is overwritten in
                ' place. A missing file is created beside the project file.
                If actualItem.processConfigExists Then
                    _message = "The file """ & actualItem.pathProcessConfig & """ does not conform to the expected formatting!" & vbNewLine & vbNewLine &
                                ex.Message & vbNewLine & vbNewLine &
                                "Do you want to replace the ProcessConfig.h with default settings?"
                    _destination = actualItem.pathProcessConfig
                Else
                    _message = ex.Message & vbNewLine & vbNewLine &
                                "Do you want to create ProcessConfig.h with default settings in the project path?" & vbNewLine &
                                "Note: Note: You need to add this file to your project before you can customize the configuration!"
                    _destination = Path.GetDirectoryName(actualItem.Project.FullName)
                    _destination = Path.Combine(_destination, "ProcessConfig.h")
                End If

                If Fehlermeldung_JaNein(_message) Then
                    ' The template is Common\Includes\ADwinProcessConfig.h under pathADwinCLib.
                    ' Copying with overwrite True replaces any file already at the destination.
                    Dim _Source = pathADwinCLib
                    _Source = Path.Combine(_Source, "Common\Includes\ADwinProcessConfig.h")

                    Try
                        File.Copy(_Source, _destination, True)

                        ' The form is refilled only if processConfigExists now reports true;
                        ' otherwise the settings group stays disabled.
                        If actualItem.processConfigExists Then
                            actualItem.Read_ProcessConfig()
                            GBProcessSettings.Enabled = True
                            ProcessConfig_2_Form(actualItem)
                            Refresh_List(actualItem)
                        End If
                    Catch ex1 As Exception
                        Fehlermeldung("Cannot create ProcessConfig.h!" & vbNewLine &
                                      "Missing """ & _Source & """")
                    End Try
                End If
            End If
        End Try
    End Sub

    Private Sub FProcessConfig_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Modifiers must equal Alt alone, so Ctrl+Alt+F1 does not open help.
        If e.KeyCode = Keys.F1 AndAlso e.Modifiers = Keys.Alt Then
            If ADwinHelpCommand Is Nothing = False Then ADwinHelpCommand.Call_ProcessOptions_Help()
        End If
    End Sub

    Private Sub RBEventSource_Click(sender As Object, e As EventArgs) Handles RBEventSourceTimer.Click, RBEventSourceExternal.Click
        If actualItem Is Nothing Then Return

        ' The new source is derived from the external button alone, so a click on either button
        ' gives the current state. Equal values are skipped, so the item only receives real
        ' changes.
        Dim _val = If(RBEventSourceExternal.Checked, cProcessConfig.eEventSource.EXTERN, cProcessConfig.eEventSource.TIMER)
        If actualItem.EventSource = _val Then Return
        actualItem.EventSource = _val
    End Sub

    Private Sub RBPrio_Click(sender As Object, e As EventArgs) Handles RBPrioLo.Click, RBPrioHi.Click
        If actualItem Is Nothing Then Return

        Dim _val = If(RBPrioLo.Checked, cProcessConfig.ePriority.LOW, cProcessConfig.ePriority.HIGH)
        If actualItem.Priority = _val Then Return
        actualItem.Priority = _val
    End Sub

    Private Sub RBProcessNo_Click(sender As Object, e As EventArgs) Handles _
            RBProcess4.Click, RBProcess7.Click, RBProcess9.Click, RBProcess12.Click, RBProcess14.Click, RBProcess6.Click, RBProcess1.Click, _
            RBProcess15.Click, RBProcess5.Click, RBProcess11.Click, RBProcess3.Click, RBProcess10.Click, RBProcess13.Click, RBProcess8.Click, RBProcess2.Click
        If actualItem Is Nothing Then Return

        Try
            Dim _rb As RadioButton = sender
            ' The number is parsed from the button's caption, so each RBProcess button's Text must
            ' be its number, e.g. "7". A non-numeric caption lands in the Catch.
            Dim _val As Integer = Integer.Parse(_rb.Text)
            If actualItem.ProcessNo = _val Then Return
            actualItem.ProcessNo = _val
        Catch ex As Exception
            Fehlermeldung(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Low priority enables the level box and rules out external triggering.
    ''' RBEventSourceExternal_CheckedChanged applies the reverse rule, so the two pairs lock each
    ''' other.
    ''' </summary>
    Private Sub RBPrioLo_CheckedChanged(sender As Object, e As EventArgs) Handles RBPrioLo.CheckedChanged
        CBPriorityLevel.Enabled = RBPrioLo.Checked
        RBEventSourceExternal.Enabled = Not RBPrioLo.Checked
    End Sub

    Private Sub RBEventSourceExternal_CheckedChanged(sender As Object, e As EventArgs) Handles RBEventSourceExternal.CheckedChanged
        RBPrioLo.Enabled = Not RBEventSourceExternal.Checked

        ' This only disables the level box. It is enabled again through RBPrioLo_CheckedChanged
        ' when low priority is chosen.
        If RBEventSourceExternal.Checked Then CBPriorityLevel.Enabled = False

        TBInitialDelay.Enabled = Not RBEventSourceExternal.Checked
    End Sub

    Private Sub CBPriorityLevel_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBPriorityLevel.SelectedIndexChanged
        If actualItem Is Nothing Then Return
        ' SelectedItem is an Object, so this comparison and the assignment below rely on
        ' late-bound conversion to LowProcessPriority's type.
        If actualItem.LowProcessPriority = CBPriorityLevel.SelectedItem Then Return

        actualItem.LowProcessPriority = CBPriorityLevel.SelectedItem
    End Sub

    Private Sub CBOptimizeLevel_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBOptimizeLevel.SelectedIndexChanged
        If actualItem Is Nothing Then Return

        ' The selected index is converted straight to the enum, using the entry order from
        ' Init_Layout.
        Dim _val As cProcessConfig.eOptimizationLevel = CBOptimizeLevel.SelectedIndex
        If actualItem.OptimizationLevel = _val Then Return

        actualItem.OptimizationLevel = _val
    End Sub

    Private Sub TBInitialDelay_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TBInitialDelay.Validating
        Try
            ' Integer.Parse throws on empty or non-numeric text and on values outside the Integer
            ' range. All these cases share the error path that refocuses the box and cancels
            ' validation, so focus stays there.
            Dim _val As Integer = Integer.Parse(TBInitialDelay.Text)

            ' The range check comes before the actualItem test, so invalid input is rejected even
            ' when no project is selected.
            If Not cProcessConfig.Check_InitialProcessdelay(_val) Then Throw New Exception("The value of ""Initial Processdelay"" must be greater than 0!")
            If actualItem Is Nothing Then Return

            actualItem.InitialProcessdelay = _val
        Catch ex As Exception
            Fehlermeldung(ex.Message)
            TBInitialDelay.Focus()
            e.Cancel = True
        End Try
    End Sub

    Private Sub TBStacksize_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TBStacksize.Validating
        Try
            Dim _val As Integer = Integer.Parse(TBStacksize.Text)

            If Not cProcessConfig.Check_Stacksize(_val) Then Throw New Exception("The value of ""Stacksize"" must be greater than 0!")
            ' The stack size must also be a multiple of 4: 1024 passes, while 1022 leaves a
            ' remainder of 2 and is rejected.
            If _val Mod 4 > 0 Then Throw New Exception("The value of ""Stacksize"" must be divisible by 4!")

            If actualItem Is Nothing Then Return
            actualItem.Stacksize = _val
        Catch ex As Exception
            Fehlermeldung(ex.Message)
            TBStacksize.Focus()
            e.Cancel = True
        End Try
    End Sub

    Private Sub TBVersion_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TBVersion.Validating
        If actualItem Is Nothing Then Return
        ' The version text is taken as entered, with no format check, and unchanged text is not
        ' written back.
        If actualItem.UserVersion = TBVersion.Text Then Return

        actualItem.UserVersion = TBVersion.Text
    End Sub


End Class
