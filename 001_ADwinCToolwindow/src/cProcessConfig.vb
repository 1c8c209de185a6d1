' Holds the process settings read from a project's ProcessConfig.h and writes edits back into the
' same file. New_Item finds the header through the project file. Read_ProcessConfig scans each
' #define line and loads the nine values into the backing fields. It also records in dictSettings
' where each setting sits and how many leading characters hold its name and value. Edits then go
' through the public properties, and the first edit raises ProcessSettingsChanged through
' PropertyChanged. Change_ProcessConfig needs a completed read first; it splices the new values
' into the cached lines, rewrites the file, clears the dirty flag and may raise
' ProcessSettingsApplied.
Imports System.ComponentModel
Imports System.Text.RegularExpressions

Public Class cProcessConfig


    ''' <summary>
    ''' Position record for one setting: the cached line that holds it, how many characters from the
    ''' line start cover its prefix and value (the part replaced on write), and the prefix text that
    ''' is put back before the new value. The constructor's line index of -1 marks the setting as
    ''' not yet found.
    ''' </summary>
    Private Class cDefine
        Public editorLine As Integer
        Public defineNameValueLength As Integer
        Public defineNameTxt As String
        Sub New()
            editorLine = -1
            defineNameValueLength = 0
            defineNameTxt = ""
        End Sub
    End Class
    ''' <summary>
    ''' Set by New_Item only when the resolved header path exists on disk; Read_ProcessConfig
    ''' refuses to run without it.
    ''' </summary>
    Public processConfigExists As Boolean
    ''' <summary>
    ''' Stays True until one full read succeeds. The shown code never sets it back, so later calls
    ''' to Read_ProcessConfig reuse the cached lines and positions instead of reloading the file.
    ''' </summary>
    Private need2read As Boolean = True
    ''' <summary>
    ''' Dirty flag. The first property edit sets it, a successful write clears it, and ToString
    ''' shows it as a trailing asterisk.
    ''' </summary>
    Public hasChanges As Boolean = False

    Public Project As EnvDTE.Project
    Public pathProcessConfig As String
    ''' <summary>
    ''' The whole file as read. Change_ProcessConfig edits these lines in place and writes the array
    ''' back, so every line apart from the nine setting lines passes through unchanged.
    ''' </summary>
    Private processConfigLines As String()

    ''' <summary>
    ''' Keys for dictSettings. NONE serves only as the scanner's marker for "no setting on this
    ''' line" and never gets an entry.
    ''' </summary>
    Enum eSetting
        NONE = 0
        PROCESS_NO
        EVENT_SOURCE
        PRIORITY
        LOW_PROCESS_PRIORITY
        INITIAL_PROCESSDELAY
        STACKSIZE
        MEMORY_LOCATION
        OPTIMIZATION_LEVEL
        USER_VERSION
    End Enum

    ''' <summary>
    ''' Keyed by the eSetting value as an Integer. The constructor creates exactly one entry per
    ''' setting, so Change_ProcessConfig visits all nine.
    ''' </summary>
    Private dictSettings As Dictionary(Of Integer, cDefine)

    ''' <summary>
    ''' Private, so instances come only from New_Item, which also sets the project and the file
    ''' path.
    ''' </summary>
    Private Sub New()
        dictSettings = New Dictionary(Of Integer, cDefine)
        dictSettings.Clear()
        dictSettings.Add(eSetting.PROCESS_NO, New cDefine)
        dictSettings.Add(eSetting.EVENT_SOURCE, New cDefine)
        dictSettings.Add(eSetting.PRIORITY, New cDefine)
        dictSettings.Add(eSetting.LOW_PROCESS_PRIORITY, New cDefine)
        dictSettings.Add(eSetting.INITIAL_PROCESSDELAY, New cDefine)
        dictSettings.Add(eSetting.STACKSIZE, New cDefine)
        dictSettings.Add(eSetting.MEMORY_LOCATION, New cDefine)
        dictSettings.Add(eSetting.OPTIMIZATION_LEVEL, New cDefine)
        dictSettings.Add(eSetting.USER_VERSION, New cDefine)
    End Sub
    ''' <summary>
    ''' Resets every record to not found before a scan, so a setting found in an earlier read cannot
    ''' count as present now.
    ''' </summary>
    Private Sub Set_Dictionary_Defaults()
        For Each item As KeyValuePair(Of Integer, cDefine) In dictSettings
            item.Value.editorLine = -1
            item.Value.defineNameValueLength = 0
            item.Value.defineNameTxt = ""
        Next
    End Sub

    ''' <summary>
    ''' ProcessSettingsChanged marks the first unsaved edit; ProcessSettingsApplied follows a
    ''' completed write.
    ''' </summary>
    Public Event ProcessSettingsChanged(ByVal sender As cProcessConfig)
    Public Event ProcessSettingsApplied(sender As cProcessConfig)

    ''' <summary>
    ''' Accepts 1 through 10, or 1 through 15 when MGlobal.ADwinSuperUser is True. For example, 12
    ''' passes only for the super user.
    ''' </summary>
    Public Shared Function Check_ProcessNo(ProcessNo As Integer) As Boolean

        Dim maxProcessNo As Integer = 10
        If MGlobal.ADwinSuperUser = True Then maxProcessNo = 15

        Return (1 <= ProcessNo And ProcessNo <= maxProcessNo)
    End Function
    ''' <summary>
    ''' Backing field. Read_ProcessConfig assigns the backing fields directly, so loading the file
    ''' does not mark the object dirty or raise events.
    ''' </summary>
    Private _ProcessNo As Integer
    Public Property ProcessNo As Integer
        Get
            Return _ProcessNo
        End Get
        Set(value As Integer)
            _ProcessNo = value
            PropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' NONE = -1 makes the remaining members start at 0, so TIMER is 0 and EXTERN is 1. The other
    ''' enums here follow the same pattern.
    ''' </summary>
    Public Enum eEventSource
        NONE = -1
        TIMER
        EXTERN
    End Enum
    ''' <summary>
    ''' Maps the define name itself, not a value, because the event source is chosen by which of the
    ''' two names is defined. Any other text gives NONE.
    ''' </summary>
    Public Shared Function Check_Eventsource(eventsource As String) As eEventSource
        Select Case eventsource
            Case "CFG_EVENTSOURCE_TIMER"
                Return eEventSource.TIMER
            Case "CFG_EVENTSOURCE_EXTERN"
                Return eEventSource.EXTERN
            Case Else
                Return eEventSource.NONE
        End Select
    End Function
    Private _EventSource As eEventSource
    Public Property EventSource As eEventSource
        Get
            Return _EventSource
        End Get
        Set(value As eEventSource)
            _EventSource = value
            PropertyChanged()
        End Set
    End Property

    Public Enum ePriority
        NONE = -1
        HIGH
        LOW
    End Enum
    ''' <summary>
    ''' Like Check_Eventsource, this reads the define name rather than a value; unknown text gives
    ''' NONE.
    ''' </summary>
    Public Shared Function Check_Priority(priority As String) As ePriority
        Select Case priority
            Case "CFG_PRIORITY_HIGH"
                Return ePriority.HIGH
            Case "CFG_PRIORITY_LOW"
                Return ePriority.LOW
            Case Else
                Return ePriority.NONE
        End Select
    End Function
    Private _Priority As ePriority
    Public Property Priority As ePriority
        Get
            Return _Priority
        End Get
        Set(value As ePriority)
            _Priority = value
            PropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Inclusive range: -10 and 10 pass, 11 fails.
    ''' </summary>
    Public Shared Function Check_LowProcessPriority(lowProcessPrio As Integer) As Boolean
        Return (-10 <= lowProcessPrio And lowProcessPrio <= 10)
    End Function
    Private _LowProcessPriority As Integer
    Public Property LowProcessPriority As Integer
        Get
            Return _LowProcessPriority
        End Get
        Set(value As Integer)
            _LowProcessPriority = value
            PropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Zero and negative values are rejected; Check_Stacksize below applies the same rule.
    ''' </summary>
    Public Shared Function Check_InitialProcessdelay(initProcessdelay As Integer) As Boolean
        Return (initProcessdelay > 0)
    End Function
    Private _InitialProcessdelay As Integer
    Public Property InitialProcessdelay As Integer
        Get
            Return _InitialProcessdelay
        End Get
        Set(value As Integer)
            _InitialProcessdelay = value
            PropertyChanged()
        End Set
    End Property

    Public Shared Function Check_Stacksize(stacksize As Integer) As Boolean
        Return (stacksize > 0)
    End Function
    Private _Stacksize As Integer
    Public Property Stacksize As Integer
        Get
            Return _Stacksize
        End Get
        Set(value As Integer)
            _Stacksize = value
            PropertyChanged()
        End Set
    End Property

    Public Enum eMemoryLocation
        NONE = -1
        UNCACHEABLE
        CACHEABLE
    End Enum
    ''' <summary>
    ''' 0 means uncacheable and 1 cacheable. Change_ProcessConfig writes CInt of the enum, which
    ''' turns these back into 0 and 1.
    ''' </summary>
    Public Shared Function Check_MemoryLocation(memorylocation As Integer) As eMemoryLocation
        Select Case memorylocation
            Case 0
                Return eMemoryLocation.UNCACHEABLE
            Case 1
                Return eMemoryLocation.CACHEABLE
            Case Else
                Return eMemoryLocation.NONE
        End Select
    End Function
    Private _MemoryLocation As eMemoryLocation
    Public Property MemoryLocation As eMemoryLocation
        Get
            Return _MemoryLocation
        End Get
        Set(value As eMemoryLocation)
            _MemoryLocation = value
            PropertyChanged()
        End Set
    End Property

    Public Enum eOptimizationLevel
        NONE = -1
        O0
        O1
        O2
        O3
        Os
        Ofast
    End Enum
    ''' <summary>
    ''' Values 0 to 5 map to O0 through Ofast in declaration order. For example, 4 gives Os and 6
    ''' gives NONE.
    ''' </summary>
    Public Shared Function Check_OptimizationLevel(optLevel As Integer) As eOptimizationLevel
        Select Case optLevel
            Case 0
                Return eOptimizationLevel.O0
            Case 1
                Return eOptimizationLevel.O1
            Case 2
                Return eOptimizationLevel.O2
            Case 3
                Return eOptimizationLevel.O3
            Case 4
                Return eOptimizationLevel.Os
            Case 5
                Return eOptimizationLevel.Ofast
            Case Else
                Return eOptimizationLevel.NONE
        End Select
    End Function
    Private _OptimizationLevel As eOptimizationLevel
    Public Property OptimizationLevel As eOptimizationLevel
        Get
            Return _OptimizationLevel
        End Get
        Set(value As eOptimizationLevel)
            _OptimizationLevel = value
            PropertyChanged()
        End Set
    End Property

    Private _UserVersion As String
    Public Property UserVersion As String
        Get
            Return _UserVersion
        End Get
        Set(value As String)
            _UserVersion = value
            PropertyChanged()
        End Set
    End Property

    ''' <summary>
    ''' Raises ProcessSettingsChanged only on the change from clean to dirty, so many edits before
    ''' one write produce a single event. Every setter calls this, even when the new value equals
    ''' the old one.
    ''' </summary>
    Public Sub PropertyChanged()
        If hasChanges = False Then
            hasChanges = True
            RaiseEvent ProcessSettingsChanged(Me)
        End If
    End Sub

    ''' <summary>
    ''' The header path from cProjectReader is combined with the directory of the project file. If
    ''' the project file cannot be read or the path does not exist, the instance is still returned,
    ''' but processConfigExists stays False and Read_ProcessConfig will throw.
    ''' </summary>
    Public Shared Function New_Item(prj As EnvDTE.Project) As cProcessConfig

        Dim c As New cProcessConfig
        c.Project = prj

        Dim reader As New cProjectReader
        If reader.Read(c.Project.FullName) Then
            c.pathProcessConfig = IO.Path.Combine(IO.Path.GetDirectoryName(c.Project.FullName), reader.Get_ProcessConfig)
            If IO.File.Exists(c.pathProcessConfig) Then c.processConfigExists = True
        End If

        Return c
    End Function

    ''' <summary>
    ''' Finds editor line numbers refering to the settings
    ''' </summary>
    Public Function Read_ProcessConfig() As Boolean
        If processConfigExists = False Then Throw New Exception("Cannot find ProcessConfig.h in this project!")
        ' The scan runs only once per instance; on later calls the method just returns.
        If need2read = True Then
            Set_Dictionary_Defaults()
            processConfigLines = IO.File.ReadAllLines(pathProcessConfig)
            ' Shared integer parse target for every numeric setting, not only the process number.
            Dim processNo As Integer
            Dim thisline As String = ""
            Dim matches As MatchCollection
            ' Carries which setting the current match filled, from the Select Case to the position
            ' record further down.
            Dim thissetting As eSetting = eSetting.NONE

            Dim definememberLength As Integer = 0
            Dim definemember As String = ""

            Dim nGroups As Integer

            For i = 0 To processConfigLines.Length - 1

                thisline = processConfigLines(i)

                ' Lines that do not begin with optional whitespace and #define are skipped, so
                ' their text never affects any setting.
                If Regex.IsMatch(thisline, "^\s*#define\s+") Then  'line with #define found
                    ' Group 1 covers everything up to the value, including the name and the
                    ' whitespace after it. Group 2 is the name. Group 3 is the value, which stops
                    ' at whitespace or a slash, so a trailing // comment is left out. For "#define
                    ' CFG_PROCESS_NO 3 // x", group 3 is "3".
                    matches = Regex.Matches(thisline, "(^\s*#define\s+(\S+)\s+)([^\s\/]+)") 'check for a value at second word
                    nGroups = 4
                    If matches.Count = 0 Then 'no value found
                        ' Fallback for defines with a name only, such as "#define
                        ' CFG_PRIORITY_HIGH", where the name itself is the setting. Group 1 is
                        ' then just the #define prefix, so a later write replaces the name.
                        matches = Regex.Matches(thisline, "(^\s*#define\s+)(\w+)")
                        nGroups = 3
                    End If

                    For Each mm As Match In matches
                        ' Both patterns are anchored at the line start, so the collection holds at
                        ' most one match; the group count shows which pattern produced it.
                        If mm.Groups.Count <> nGroups Then
                            Continue For
                        End If

                        ' Length of the whole match, prefix plus value. For "#define
                        ' CFG_PROCESS_NO 3 // x" it is 24, and Change_ProcessConfig removes
                        ' exactly these 24 characters, which keeps " // x".
                        definememberLength = mm.Groups(0).Value.Length
                        definemember = mm.Groups(1).Value   ' = "#define "
                        Dim definedName As String = mm.Groups(2).Value ' = "CFG_PROCESS_NO"
                        ' Unknown names fall through with thissetting still NONE, so no position
                        ' is recorded for them.
                        Select Case definedName
                            Case "CFG_PROCESS_NO"
                                ' A parse or range failure aborts the whole read with need2read
                                ' still True.
                                If Integer.TryParse(mm.Groups(3).Value, processNo) = False Then Throw New Exception("The value of ""CFG_PROCESS_NO"" must be an integer!")
                                If Check_ProcessNo(processNo) = False Then Throw New Exception("The value of ""CFG_PROCESS_NO"" must be between 1 and 10!")
                                thissetting = eSetting.PROCESS_NO
                                _ProcessNo = processNo

                            ' Either name selects the event source. If both appear, the later line
                            ' wins, because it overwrites both the field and the recorded
                            ' position.
                            Case "CFG_EVENTSOURCE_TIMER", "CFG_EVENTSOURCE_EXTERN"
                                Dim eventsource As eEventSource = Check_Eventsource(mm.Groups(2).Value)
                                If eventsource = eEventSource.NONE Then Throw New Exception("Use ""CFG_EVENTSOURCE_TIMER"" or ""CFG_EVENTSOURCE_EXTERN""!")
                                thissetting = eSetting.EVENT_SOURCE
                                _EventSource = eventsource

                            ' The same rule as for the event source applies: the later of the two
                            ' names wins.
                            Case "CFG_PRIORITY_HIGH", "CFG_PRIORITY_LOW"
                                Dim priority As ePriority = Check_Priority(mm.Groups(2).Value)
                                If priority = ePriority.NONE Then Throw New Exception("""Use ""CFG_PRIORITY_HIGH"" or ""CFG_PRIORITY_LOW""!""")
                                thissetting = eSetting.PRIORITY
                                _Priority = priority
                            Case "CFG_LOWPROCESS_PRIORITY_LEVEL"
                                If Integer.TryParse(mm.Groups(3).Value, processNo) = False Then Throw New Exception("The value of ""CFG_LOWPROCESS_PRIORITY_LEVEL"" must be an integer!")
                                If Check_LowProcessPriority(processNo) = False Then Throw New Exception("The value of ""CFG_LOWPROCESS_PRIORITY_LEVEL"" must be between -10 and +10!")
                                thissetting = eSetting.LOW_PROCESS_PRIORITY
                                _LowProcessPriority = processNo

                            Case "CFG_INITIAL_PROCESSDELAY"
                                If Integer.TryParse(mm.Groups(3).Value, processNo) = False Then Throw New Exception("The value of ""CFG_INITIAL_PROCESSDELAY"" must be an integer!")
                                If Check_InitialProcessdelay(processNo) = False Then Throw New Exception("The value of ""CFG_INITIAL_PROCESSDELAY"" must be greater than 0!")
                                thissetting = eSetting.INITIAL_PROCESSDELAY
                                _InitialProcessdelay = processNo

                            Case "CFG_STACKSIZE"
                                If Integer.TryParse(mm.Groups(3).Value, processNo) = False Then Throw New Exception("The value of ""CFG_STACKSIZE"" must be an integer!")
                                If Check_Stacksize(processNo) = False Then Throw New Exception("The value of ""CFG_STACKSIZE"" must be greater than 0!")
                                thissetting = eSetting.STACKSIZE
                                _Stacksize = processNo

                            Case "CFG_MEMORY_CACHEABLE"
                                If Integer.TryParse(mm.Groups(3).Value, processNo) = False Then Throw New Exception("The value of ""CFG_MEMORY_CACHEABLE"" must be an integer!")
                                Dim memloc As eMemoryLocation = Check_MemoryLocation(processNo)
                                If memloc = eMemoryLocation.NONE Then Throw New Exception("The value of ""CFG_MEMORY_CACHEABLE"" must be 0 or 1!")
                                thissetting = eSetting.MEMORY_LOCATION
                                _MemoryLocation = memloc

                            Case "CFG_COMPILER_OPTIMIZATION_LEVEL"
                                If Integer.TryParse(mm.Groups(3).Value, processNo) = False Then Throw New Exception("The value of ""CFG_COMPILER_OPTIMIZATION_LEVEL"" must be an integer!")
                                Dim opt As eOptimizationLevel = Check_OptimizationLevel(processNo)
                                If opt = eOptimizationLevel.NONE Then Throw New Exception("The value of ""CFG_COMPILER_OPTIMIZATION_LEVEL"" must be between 0 and 5!")
                                thissetting = eSetting.OPTIMIZATION_LEVEL
                                _OptimizationLevel = opt

                            ' Stored as raw text with no check; the value ends at the first
                            ' whitespace or slash.
                            Case "CFG_USER_VERSION"
                                thissetting = eSetting.USER_VERSION
                                _UserVersion = mm.Groups(3).Value

                        End Select
                        ' Records the line index, the length to replace and the prefix to put
                        ' back, then resets the marker for the next match.
                        If thissetting <> eSetting.NONE Then
                            dictSettings(thissetting).editorLine = i
                            dictSettings(thissetting).defineNameValueLength = definememberLength
                            dictSettings(thissetting).defineNameTxt = definemember
                            thissetting = eSetting.NONE
                        End If
                    Next
                End If
            Next

            ' All nine settings must be present. If one is missing, the exception leaves
            ' need2read True, so Change_ProcessConfig will not write the file.
            For Each item As KeyValuePair(Of Integer, cDefine) In dictSettings
                ' Only the first missing setting found, in dictionary order, is reported.
                If item.Value.editorLine = -1 Then
                    Select Case item.Key
                        Case eSetting.PROCESS_NO
                            Throw New Exception("The define ""CFG_PROCESS_NO"" cannot be found!")
                        Case eSetting.EVENT_SOURCE
                            Throw New Exception("The define ""CFG_EVENTSOURCE_TIMER"" or ""CFG_EVENTSOURCE_EXTERN"" cannot be found!")
                        Case eSetting.PRIORITY
                            Throw New Exception("The define ""CFG_PRIORITY_HIGH"" or ""CFG_PRIORITY_LOW"" cannot be found!")
                        Case eSetting.LOW_PROCESS_PRIORITY
                            Throw New Exception("The define ""CFG_LOWPROCESS_PRIORITY_LEVEL"" cannot be found!")
                        Case eSetting.INITIAL_PROCESSDELAY
                            Throw New Exception("The define ""CFG_INITIAL_PROCESSDELAY"" cannot be found!")
                        Case eSetting.STACKSIZE
                            Throw New Exception("The define ""CFG_STACKSIZE"" cannot be found!")
                        Case eSetting.MEMORY_LOCATION
                            Throw New Exception("The define ""CFG_MEMORY_CACHEABLE"" cannot be found!")
                        Case eSetting.OPTIMIZATION_LEVEL
                            Throw New Exception("The define ""CFG_COMPILER_OPTIMIZATION_LEVEL"" cannot be found!")
                        Case eSetting.USER_VERSION
                            Throw New Exception("The define ""CFG_USER_VERSION"" cannot be found!")
                    End Select
                End If
            Next
            ' Set only after every setting has a position, which is the condition
            ' Change_ProcessConfig checks.
            need2read = False
        End If

        ' False after any normal return; failures show up as exceptions rather than as a True
        ' result.
        Return need2read

    End Function

    ''' <summary>
    ''' changes the definition in ProcessConfig.h
    ''' </summary>
    Public Sub Change_ProcessConfig(Optional raiseEvent_ProcessSettingsApplied As Boolean = True)
        'write changes 
        Dim definemember As String = ""
        Dim definevalue As String = ""
        Dim thisline As String = ""

        ' Lines are patched only after a complete read. Otherwise nothing is written and the
        ' call throws, so the edits stay pending.
        If processConfigExists = True And need2read = False Then   'Process Configuration file found and found positions to changes within the file

            ' Each of the nine lines is rewritten on every call, changed or not; an unchanged
            ' value reproduces the same text.
            For Each item As KeyValuePair(Of Integer, cDefine) In dictSettings
                thisline = processConfigLines(item.Value.editorLine)
                ' Removes the old prefix and value. Whatever followed them, such as a trailing
                ' comment, stays in thisline.
                thisline = thisline.Remove(0, item.Value.defineNameValueLength) 'remove the define value
                definemember = item.Value.defineNameTxt

                Select Case item.Key
                    Case eSetting.PROCESS_NO
                        definemember = definemember + ProcessNo.ToString

                    Case eSetting.EVENT_SOURCE
                        ' For settings defined by name only, the prefix is just the #define part,
                        ' so the chosen name replaces the old one. A NONE value matches no case
                        ' and appends nothing.
                        Select Case EventSource
                            Case eEventSource.TIMER
                                definemember = definemember + "CFG_EVENTSOURCE_TIMER"
                            Case eEventSource.EXTERN
                                definemember = definemember + "CFG_EVENTSOURCE_EXTERN"
                        End Select

                    Case eSetting.PRIORITY
                        Select Case Priority
                            Case ePriority.HIGH
                                definemember = definemember + "CFG_PRIORITY_HIGH"
                            Case ePriority.LOW
                                definemember = definemember + "CFG_PRIORITY_LOW"
                        End Select
                    Case eSetting.LOW_PROCESS_PRIORITY
                        definemember = definemember + LowProcessPriority.ToString
                    Case eSetting.INITIAL_PROCESSDELAY
                        definemember = definemember + InitialProcessdelay.ToString
                    Case eSetting.STACKSIZE
                        definemember = definemember + Stacksize.ToString
                    Case eSetting.MEMORY_LOCATION
                        ' UNCACHEABLE and CACHEABLE cast to 0 and 1, the inverse of
                        ' Check_MemoryLocation.
                        definemember = definemember + CInt(MemoryLocation).ToString
                    Case eSetting.OPTIMIZATION_LEVEL
                        ' Writes 0 to 5 in declaration order from O0 to Ofast, the inverse of
                        ' Check_OptimizationLevel. The enum order must stay in step with it.
                        definemember = definemember + CInt(OptimizationLevel).ToString
                    Case eSetting.USER_VERSION
                        definemember = definemember + UserVersion
                End Select

                thisline = thisline.Insert(0, definemember)
                ' Storing the new length keeps a second write in the same session correct. After
                ' the process number changes from 3 to 12, the prefix plus value is 25 characters,
                ' so the next call removes 25 characters, not 24.
                item.Value.defineNameValueLength = definemember.Length
                processConfigLines(item.Value.editorLine) = thisline
            Next
        Else
            Throw New Exception("ProcessConfig.h has not been read completely!")
        End If
        ' Reached only through the successful branch, since the other one throws. The whole cached
        ' array replaces the file contents.
        IO.File.WriteAllLines(pathProcessConfig, processConfigLines)
        ' Cleared after the write, so the next property edit raises ProcessSettingsChanged again.
        hasChanges = False
        ' Passing False saves without raising the applied event.
        If raiseEvent_ProcessSettingsApplied = True Then RaiseEvent ProcessSettingsApplied(Me)
    End Sub

    Public Overrides Function ToString() As String
        ' Shows the project name with an asterisk while edits are unsaved.
        Return Project.Name + If(hasChanges, "*", "")
    End Function

End Class
