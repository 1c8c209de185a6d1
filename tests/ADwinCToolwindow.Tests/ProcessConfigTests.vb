Imports System.IO
Imports ADwinC_Toolwindow
Imports Xunit

''' <summary>ProcessConfig.h as the process configuration dialog reads, checks and writes it.</summary>
<Collection("MGlobal")>
Public Class ProcessConfigTests

    ''' <summary>
    ''' The indented CFG_PRIORITY_HIGH line and the trailing comments check that leading spaces and
    ''' text after a value survive a rewrite.
    ''' </summary>
    Public Const Header As String =
        "/* process settings */" & vbCrLf &
        "#define CFG_PROCESS_NO 9 // 1..10" & vbCrLf &
        "#define CFG_EVENTSOURCE_TIMER" & vbCrLf &
        "  #define CFG_PRIORITY_HIGH" & vbCrLf &
        "#define CFG_LOWPROCESS_PRIORITY_LEVEL -2" & vbCrLf &
        "#define CFG_INITIAL_PROCESSDELAY 3000" & vbCrLf &
        "#define CFG_STACKSIZE 100" & vbCrLf &
        "#define CFG_MEMORY_CACHEABLE 1" & vbCrLf &
        "#define CFG_COMPILER_OPTIMIZATION_LEVEL 2 // -O2" & vbCrLf &
        "#define CFG_USER_VERSION 1.0"

    ''' <summary>
    ''' Reads the file back from disk, so the assertions see what Change_ProcessConfig wrote and not
    ''' just the object's properties.
    ''' </summary>
    Private Shared Function Zeilen(ByVal C As cProcessConfig) As String()
        Return File.ReadAllLines(C.pathProcessConfig)
    End Function

    <Fact>
    Public Sub ProcessConfig_h_is_read_changed_and_written_back()
        Dim C As cProcessConfig = cProcessConfig.New_Item(IDEProjekt.Neu("Proc", Header))
        Dim Geaendert As Integer = 0, Uebernommen As Integer = 0
        AddHandler C.ProcessSettingsChanged, Sub(s) Geaendert += 1
        AddHandler C.ProcessSettingsApplied, Sub(s) Uebernommen += 1

        ' The read returns False for this valid header, and every property below is filled from
        ' it.
        Assert.False(C.Read_ProcessConfig())
        Assert.Equal(9, C.ProcessNo)
        Assert.Equal(cProcessConfig.eEventSource.TIMER, C.EventSource)
        Assert.Equal(cProcessConfig.ePriority.HIGH, C.Priority)
        Assert.Equal(-2, C.LowProcessPriority)
        Assert.Equal(3000, C.InitialProcessdelay)
        Assert.Equal(100, C.Stacksize)
        Assert.Equal(cProcessConfig.eMemoryLocation.CACHEABLE, C.MemoryLocation)
        Assert.Equal(cProcessConfig.eOptimizationLevel.O2, C.OptimizationLevel)
        Assert.Equal("1.0", C.UserVersion)
        ' ToString gives the project name, with an asterisk added while there are unwritten edits.
        Assert.Equal("Proc", C.ToString())

        C.ProcessNo = 10
        C.EventSource = cProcessConfig.eEventSource.EXTERN
        C.Priority = cProcessConfig.ePriority.LOW
        C.OptimizationLevel = cProcessConfig.eOptimizationLevel.Ofast
        ' Four setters ran but ProcessSettingsChanged fired only once, so it marks the switch into
        ' the changed state rather than each edit.
        Assert.Equal(1, Geaendert)
        Assert.Equal("Proc*", C.ToString())
        C.Change_ProcessConfig()

        Assert.Equal(1, Uebernommen)
        Assert.Equal("Proc", C.ToString())
        ' Only the changed values are rewritten. Ofast is written as 5, while the "// -O2" comment
        ' and the indentation stay as they were.
        Assert.Equal({"/* process settings */", "#define CFG_PROCESS_NO 10 // 1..10", "#define CFG_EVENTSOURCE_EXTERN", "  #define CFG_PRIORITY_LOW",
                      "#define CFG_LOWPROCESS_PRIORITY_LEVEL -2", "#define CFG_INITIAL_PROCESSDELAY 3000", "#define CFG_STACKSIZE 100",
                      "#define CFG_MEMORY_CACHEABLE 1", "#define CFG_COMPILER_OPTIMIZATION_LEVEL 5 // -O2", "#define CFG_USER_VERSION 1.0"}, Zeilen(C))

        ' The value got one character longer; the next save must cut the new length.
        C.ProcessNo = 3
        C.Change_ProcessConfig()
        ' Going from 10 to 3 shortens the value, and the line must keep no leftover digit from
        ' "10".
        Assert.Equal("#define CFG_PROCESS_NO 3 // 1..10", Zeilen(C)(1))
        ' The edit made after the earlier write starts a new changed state, so the event fires a
        ' second time.
        Assert.Equal(2, Geaendert)
    End Sub

    <Theory>
    <InlineData("#define CFG_STACKSIZE 100", "", "The define ""CFG_STACKSIZE"" cannot be found!")>
    <InlineData("#define CFG_EVENTSOURCE_TIMER", "#define CFG_EVENTSOURCE_TRIGGER", "The define ""CFG_EVENTSOURCE_TIMER"" or ""CFG_EVENTSOURCE_EXTERN"" cannot be found!")>
    <InlineData("#define CFG_PROCESS_NO 9", "#define CFG_PROCESS_NO x", "The value of ""CFG_PROCESS_NO"" must be an integer!")>
    <InlineData("#define CFG_PROCESS_NO 9", "#define CFG_PROCESS_NO 0", "The value of ""CFG_PROCESS_NO"" must be between 1 and 10!")>
    <InlineData("#define CFG_PROCESS_NO 9", "#define CFG_PROCESS_NO 11", "The value of ""CFG_PROCESS_NO"" must be between 1 and 10!")>
    <InlineData("LEVEL -2", "LEVEL 11", "The value of ""CFG_LOWPROCESS_PRIORITY_LEVEL"" must be between -10 and +10!")>
    <InlineData("PROCESSDELAY 3000", "PROCESSDELAY 0", "The value of ""CFG_INITIAL_PROCESSDELAY"" must be greater than 0!")>
    <InlineData("CFG_STACKSIZE 100", "CFG_STACKSIZE -4", "The value of ""CFG_STACKSIZE"" must be greater than 0!")>
    <InlineData("CACHEABLE 1", "CACHEABLE 2", "The value of ""CFG_MEMORY_CACHEABLE"" must be 0 or 1!")>
    <InlineData("LEVEL 2", "LEVEL 6", "The value of ""CFG_COMPILER_OPTIMIZATION_LEVEL"" must be between 0 and 5!")>
    Public Sub A_header_that_breaks_a_rule_is_refused_with_its_reason(ByVal Alt As String, ByVal Neu As String, ByVal Meldung As String)
        ' Each case replaces one piece of the valid header; an empty replacement removes the
        ' define completely.
        Dim C As cProcessConfig = cProcessConfig.New_Item(IDEProjekt.Neu("Proc", Header.Replace(Alt, Neu)))
        ' The refusal is a plain Exception whose Message names the define and the rule that was
        ' broken.
        Assert.Equal(Meldung, Assert.Throws(Of Exception)(Function() C.Read_ProcessConfig()).Message)
        ' An edit is not reported as written when the header could not be read.
        C.Stacksize = 200
        ' Writing fails for the same header, so hasChanges stays True and the edit is still marked
        ' unsaved.
        Assert.Throws(Of Exception)(Sub() C.Change_ProcessConfig())
        Assert.True(C.hasChanges)
    End Sub

    <Fact>
    Public Sub A_super_user_may_use_process_numbers_up_to_15()
        ' ADwinSuperUser is shared state; the Finally block resets it so later tests see the
        ' normal range of 1 to 10.
        MGlobal.ADwinSuperUser = True
        Try
            Dim C As cProcessConfig = cProcessConfig.New_Item(IDEProjekt.Neu("Proc", Header.Replace("NO 9", "NO 15")))
            C.Read_ProcessConfig()
            Assert.Equal(15, C.ProcessNo)
            ' 16 stays out of range even for a super user.
            C = cProcessConfig.New_Item(IDEProjekt.Neu("Proc", Header.Replace("NO 9", "NO 16")))
            Assert.Throws(Of Exception)(Function() C.Read_ProcessConfig())
        Finally
            MGlobal.ADwinSuperUser = False
        End Try
    End Sub

    <Fact>
    Public Sub The_default_header_and_the_sample_hold_every_define()
        ' Both the install root's default header and the sample project's header must pass every
        ' rule and give user version 1.0.
        For Each Datei As String In {"stubs/InstallRoot/ADwinC/Lib/Common/Includes/ADwinProcessConfig.h", "002_ADwinCVStool/sample/ProcessConfig.h"}
            Dim C As cProcessConfig = cProcessConfig.New_Item(IDEProjekt.Neu("Proc", File.ReadAllText(Checkout.Datei(Datei))))
            C.Read_ProcessConfig()
            Assert.Equal("1.0", C.UserVersion)
        Next
    End Sub

    <Fact>
    Public Sub A_project_without_ProcessConfig_h_cannot_be_read()
        ' Nothing as header creates a project folder without a ProcessConfig.h file.
        Dim C As cProcessConfig = cProcessConfig.New_Item(IDEProjekt.Neu("Proc", Nothing))
        Assert.False(C.processConfigExists)
        Assert.Equal("Cannot find ProcessConfig.h in this project!", Assert.Throws(Of Exception)(Function() C.Read_ProcessConfig()).Message)
    End Sub

End Class
