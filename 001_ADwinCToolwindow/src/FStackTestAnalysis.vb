' The form measures how much stack each of ten ADwin processes has used and shows the result in a
' grid bound through BS to LInfo. Anzeigen builds ten empty rows and opens the form modally;
' BStart_Click queries the loaded software-started processes first, then the hardware-started
' ones, through StackTest_Process, which writes text and an icon into the row at index Nr - 1. The
' Abbruch flag links the cancel button to the polling loop, and the buttons are locked during a
' run and unlocked again in Finally.
Imports EnvDTE

Imports ADwin.Driver

Public Class FStackTestAnalysis
    Public Class Info
        Public Property ProcessNo As Int32
        Public Property UsedStackSize As String
        Public Property BMP As Bitmap

        ''' <summary>
        ''' A new blank 16x16 bitmap stands as an empty icon, so rows below the warning level show
        ''' no symbol.
        ''' </summary>
        Public Sub New(ByVal Nr As Integer)
            ProcessNo = Nr
            UsedStackSize = ""
            BMP = New Bitmap(16, 16)
        End Sub
    End Class

    Dim Abbruch As Boolean
    Dim LInfo As New List(Of Info)

    Public Sub Anzeigen()
        BStart.Enabled = True
        BAbbruch.Enabled = False
        BOK.Enabled = True

        LInfo.Clear()
        ' Process numbers 1 to 10 map to list indices 0 to 9, which every later access relies on.
        For i = 1 To 10
            LInfo.Add(New Info(i))
        Next

        BS.DataSource = LInfo

        Me.ShowDialog()


    End Sub

    Public Sub StackTest_Process(ByVal Nr As Int32)

        Dim MP As Int32
        Dim ok As Boolean = True

        With MGlobal.myADwin
            ' Only the two no-answer statuses repeat the query, adding a dot per try; then only
            ' Abbruch ends the loop. DoEvents lets the cancel click through.
            Do
                Select Case .Processes(Nr).Info.GetUsedStackSize(1, MP, ok, False)
                    Case ProcessInfo.GetUsedStackSizeStatus.ProcessHaveNeverBeenStarted

                        LInfo(Nr - 1).UsedStackSize = "Process has never been started"
                        BS.ResetBindings(False)
                        Exit Do

                    Case ProcessInfo.GetUsedStackSizeStatus.NoStackSizeInfo

                        LInfo(Nr - 1).UsedStackSize = "Process has no Stack Size Info"
                        BS.ResetBindings(False)

                        Exit Do

                    Case ProcessInfo.GetUsedStackSizeStatus.ProcessNotLoaded

                        LInfo(Nr - 1).UsedStackSize = "Process not loaded"
                        BS.ResetBindings(False)
                        Exit Do

                    Case ProcessInfo.GetUsedStackSizeStatus.NoError

                        ' The share is measured against the stack size minus 20000. For example, a
                        ' stack size of 120000 gives 100000, and MP = 50000 then shows "50 %
                        ' used", while MP = 5000 shows "5.0" because values under 10 keep one
                        ' decimal.
                        Dim Ablage As Int32 = (.Processes(Nr).Info.GetStackSize - 20000)
                        Dim proz As Double = (MP / Ablage) * 100
                        Dim ProzS As String = If(proz < 10, proz.ToString("0.0"), proz.ToString("0"))

                        LInfo(Nr - 1).UsedStackSize = MP.ToString("#,###,##0") & " Bytes      " & ProzS & " % used"
                        ' Above 100 % the row gets Images(1), above 90 % up to 100 % it gets
                        ' Images(0), and otherwise the blank bitmap stays.
                        If proz > 90 Then
                            If proz > 100 Then
                                LInfo(Nr - 1).BMP = IL.Images(1)
                            Else
                                LInfo(Nr - 1).BMP = IL.Images(0)
                            End If

                        End If
                        BS.ResetBindings(False)
                        Exit Do

                    Case ProcessInfo.GetUsedStackSizeStatus.GaveProcessNoTimeToAnswer

                        ' Only this case changes ok, so every later query for this process passes
                        ' False.
                        ok = False
                        LInfo(Nr - 1).UsedStackSize &= "."
                        BS.ResetBindings(False)

                    Case ProcessInfo.GetUsedStackSizeStatus.NoAnswerFromProcess
                        LInfo(Nr - 1).UsedStackSize &= "."
                        BS.ResetBindings(False)
                End Select
                Application.DoEvents()
                ' Abbruch stays True for the rest of the run, so each later process that needs a
                ' retry stops after one query, while one that answers at once is still filled in.
                If Abbruch Then
                    Exit Sub
                End If
            Loop

        End With

    End Sub

    Private Sub BStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BStart.Click
        BStart.Enabled = False
        BAbbruch.Enabled = True
        BOK.Enabled = False

        Abbruch = False

        Try

            With MGlobal.myADwin
                Dim Info As ProcessInfo


                For i = 1 To 10
                    ' Rows are cleared before each run because the retry cases append dots to the
                    ' existing text.
                    LInfo(i - 1).UsedStackSize = ""
                    LInfo(i - 1).BMP = New Bitmap(16, 16)
                Next
                BS.ResetBindings(False)

                For i = 1 To 10
                    Info = .Processes(i).Info

                    ' A process whose Status is zero is marked as not loaded without being
                    ' queried.
                    If CBool(Info.Status) Then
                        If Info.TriggerSource = ADwin.Driver.ProcessTriggerSource.SoftwareStarted Then
                            StackTest_Process(i)
                        End If
                    Else
                        LInfo(i - 1).UsedStackSize = "Process not loaded"
                        BS.ResetBindings(False)
                    End If
                Next
                ' The second pass queries hardware-started processes only after all
                ' software-started ones are done; unloaded rows were already marked in the first
                ' pass.
                For i = 1 To 10
                    Info = .Processes(i).Info
                    If CBool(Info.Status) Then
                        If Info.TriggerSource = ADwin.Driver.ProcessTriggerSource.HardwareStarted Then
                            StackTest_Process(i)
                        End If
                    End If
                Next

            End With


        Catch ex As ADwin.Driver.ADwinSystemException
            MGlobal.ADwinFehlermeldung(ex, "")
        Catch ex As Exception
            MGlobal.Fehlermeldung(ex)
        Finally
            BStart.Enabled = True
            BAbbruch.Enabled = False
            BOK.Enabled = True
        End Try

    End Sub

    ''' <summary>
    ''' The flag is only seen when the polling loop reaches its DoEvents check.
    ''' </summary>
    Private Sub BAbbruch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BAbbruch.Click
        Abbruch = True
    End Sub
End Class
