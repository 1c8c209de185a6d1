' STAND-IN for the device maker's driver library ADwin.Driver. No device is rebuilt here: the
' device is a folder, so that separate programs (the build helper loads a process, the debug log
' and the extension read it) and a test or run see one device:
'   %ADWIN_DEVICE_DIR% (default: <temp>/ADwinDevice)
'     <n>/              a configured device with device number n (decimal)
'       booted          written by Boot, holds the booted processor type
'       processor       optional, written by a run: the device's processor type (e.g. ADwin12)
'       Process<k>.txt  key=value lines: Image, Status, Started, Delay, TriggerSource,
'                       StackSize, UsedStackSize
'       Par.txt         one line "index=value" per Par, FPar.txt the same for FPar
'       Data_<k>.txt    the values of Data array k, separated by white space (a run writes it)
' Only the members that the project calls are here.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports Microsoft.Win32

Namespace ADwin.Driver

    Public Enum ProcessorType
        ADwin9 = 1
        ADwin12 = 2
        ProcessorTiCo40 = 3
        ProcessorTiCo80 = 4
        T12 = 5
        T121 = 6
    End Enum

    Public Enum ProcessStatus
        NotLoaded = 0
        Running = 1
        Processrunning = 1
        Processstopped = 2
        Stopping = 3
        Processstopcondition = 3
    End Enum

    Public Enum ProcessTriggerSource
        SoftwareStarted = 0
        HardwareStarted = 1
    End Enum

    Public Enum CommunicationState
        OperationSuccessful = 0
        BufferWriteError = 1
    End Enum

    Public Class ADwinSystemException
        Inherits Exception

        Public Const DeviceNotConfigured As Integer = 1
        Public Const FileNotFound As Integer = 3
        Public Const DataNotDeclared As Integer = 4
        Public Const ProcessNotLoaded As Integer = 5
        Public Const NoAnswer As Integer = 2000

        Public ReadOnly ErrorNumber As Integer

        Public Sub New(ByVal ErrorNumber As Integer)
            MyBase.New(GetErrorText(ErrorNumber) & " (Error Number " & ErrorNumber & ")")
            Me.ErrorNumber = ErrorNumber
        End Sub

        Public Shared Function GetErrorText(ByVal ErrorNumber As Integer) As String
            Select Case ErrorNumber
                Case DeviceNotConfigured : Return "The device number is not configured"
                Case FileNotFound : Return "The file was not found"
                Case DataNotDeclared : Return "The data array is not declared"
                Case ProcessNotLoaded : Return "The process is not loaded"
                Case NoAnswer : Return "The device does not answer; it may not be booted"
                Case Else : Return "Unknown error"
            End Select
        End Function
    End Class

    Public NotInheritable Class Tools
        ''' <summary>The stand-in writes no driver debug log, so the pattern has nothing to select.</summary>
        Public Shared Sub SetExtendedDebugPattern(ByVal Pattern As String)
        End Sub
    End Class

    Public Class ADwinSystem

        Public Enum LanguageId
            ENGLISCH
        End Enum

        Public Shared Property Language As LanguageId = LanguageId.ENGLISCH

        Private m_DeviceNumber As Integer = 1

        Public ReadOnly Datas As New IndexedItems(Of Data)(Me, Function(s, n) New Data(s, n))
        Public ReadOnly Pars As New IndexedItems(Of Par)(Me, Function(s, n) New Par(s, n))
        Public ReadOnly FPars As New IndexedItems(Of FPar)(Me, Function(s, n) New FPar(s, n))
        Public ReadOnly Processes As New IndexedItems(Of Process)(Me, Function(s, n) New Process(s, n))

        Public Shared ReadOnly Property RootDirectory As String
            Get
                Dim dir As String = Environment.GetEnvironmentVariable("ADWIN_DEVICE_DIR")
                If String.IsNullOrEmpty(dir) Then dir = Path.Combine(Path.GetTempPath(), "ADwinDevice")
                Return dir
            End Get
        End Property

        ''' <summary>The device numbers whose folders exist, in ascending order.</summary>
        Public Shared ReadOnly Property ConfiguredDevices As Integer()
            Get
                Dim list As New List(Of Integer)
                If Directory.Exists(RootDirectory) Then
                    For Each d As String In Directory.GetDirectories(RootDirectory)
                        Dim n As Integer
                        If Integer.TryParse(Path.GetFileName(d), n) Then list.Add(n)
                    Next
                End If
                list.Sort()
                Return list.ToArray()
            End Get
        End Property

        ''' <summary>The install root, read where the device software's setup writes it.</summary>
        Public Shared Function GetBtlDirectory() As String
            Using key As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Jäger Meßtechnik GmbH\ADwin\Directory")
                If key Is Nothing Then Return ""
                Return CStr(key.GetValue("BTL", ""))
            End Using
        End Function

        ''' <summary>Throws when no device with this number is configured.</summary>
        Public Property DeviceNumber As Integer
            Get
                Return m_DeviceNumber
            End Get
            Set(ByVal value As Integer)
                If Not Directory.Exists(Path.Combine(RootDirectory, value.ToString(CultureInfo.InvariantCulture))) Then
                    Throw New ADwinSystemException(ADwinSystemException.DeviceNotConfigured)
                End If
                m_DeviceNumber = value
            End Set
        End Property

        Friend ReadOnly Property DeviceDirectory As String
            Get
                Return Path.Combine(RootDirectory, m_DeviceNumber.ToString(CultureInfo.InvariantCulture))
            End Get
        End Property

        Private ReadOnly Property BootFile As String
            Get
                Return Path.Combine(DeviceDirectory, "booted")
            End Get
        End Property

        ''' <summary>A boot clears the processes and the Par and FPar values.</summary>
        Public Sub Boot(ByVal Processor As ProcessorType)
            If Not Directory.Exists(DeviceDirectory) Then Throw New ADwinSystemException(ADwinSystemException.DeviceNotConfigured)
            For Each f As String In Directory.GetFiles(DeviceDirectory, "Process*.txt")
                File.Delete(f)
            Next
            File.Delete(Path.Combine(DeviceDirectory, "Par.txt"))
            File.Delete(Path.Combine(DeviceDirectory, "FPar.txt"))
            WriteFile(BootFile, Processor.ToString())
        End Sub

        ''' <summary>The device's processor: the file "processor" where a run names it, else the booted type.</summary>
        Public ReadOnly Property ProcessorType As ProcessorType
            Get
                CheckAnswer()
                Dim f As String = Path.Combine(DeviceDirectory, "processor")
                If Not File.Exists(f) Then f = BootFile
                Return CType([Enum].Parse(GetType(ProcessorType), File.ReadAllText(f).Trim()), ProcessorType)
            End Get
        End Property

        Public Function TestCommunication() As CommunicationState
            ' In this stub success only means that the file "booted" exists in the device folder
            ' and nothing is sent anywhere, whereas the driver tests the link to the device
            ' itself.
            Return If(File.Exists(BootFile), CommunicationState.OperationSuccessful, CommunicationState.BufferWriteError)
        End Function

        ''' <summary>A device answers once it is booted.</summary>
        Friend Sub CheckAnswer()
            If Not Directory.Exists(DeviceDirectory) Then Throw New ADwinSystemException(ADwinSystemException.DeviceNotConfigured)
            If Not File.Exists(BootFile) Then Throw New ADwinSystemException(ADwinSystemException.NoAnswer)
        End Sub

        ''' <summary>Writes through a temporary file, so a reader in another program never sees half a file.</summary>
        Friend Shared Sub WriteFile(ByVal FileName As String, ByVal Text As String)
            Dim tmp As String = FileName & "." & Guid.NewGuid().ToString("N") & ".tmp"
            File.WriteAllText(tmp, Text)
            If File.Exists(FileName) Then File.Replace(tmp, FileName, Nothing) Else File.Move(tmp, FileName)
        End Sub

        Friend Shared Function ReadValues(ByVal FileName As String) As Dictionary(Of String, String)
            Dim values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            If File.Exists(FileName) Then
                For Each line As String In File.ReadAllLines(FileName)
                    Dim i As Integer = line.IndexOf("="c)
                    If i > 0 Then values(line.Substring(0, i).Trim()) = line.Substring(i + 1).Trim()
                Next
            End If
            Return values
        End Function

        Friend Shared Sub WriteValues(ByVal FileName As String, ByVal Values As Dictionary(Of String, String))
            Dim lines As New List(Of String)
            For Each kv As KeyValuePair(Of String, String) In Values
                lines.Add(kv.Key & "=" & kv.Value)
            Next
            WriteFile(FileName, String.Join(Environment.NewLine, lines))
        End Sub

    End Class

    ''' <summary>Datas(n), Pars(n), FPars(n) and Processes(n) or Processes.Item(n).</summary>
    Public Class IndexedItems(Of T)
        Private ReadOnly System As ADwinSystem
        Private ReadOnly Create As Func(Of ADwinSystem, Integer, T)

        Friend Sub New(ByVal System As ADwinSystem, ByVal Create As Func(Of ADwinSystem, Integer, T))
            Me.System = System
            Me.Create = Create
        End Sub

        Default Public ReadOnly Property Item(ByVal Number As Integer) As T
            Get
                Return Create(System, Number)
            End Get
        End Property
    End Class

    Public Class Data
        Private ReadOnly System As ADwinSystem
        Private ReadOnly Number As Integer

        Friend Sub New(ByVal System As ADwinSystem, ByVal Number As Integer)
            Me.System = System
            Me.Number = Number
        End Sub

        Private Function Read() As Long()
            System.CheckAnswer()
            Dim f As String = Path.Combine(System.DeviceDirectory, "Data_" & Number & ".txt")
            If Not File.Exists(f) Then Throw New ADwinSystemException(ADwinSystemException.DataNotDeclared)
            Dim parts As String() = File.ReadAllText(f).Split(New Char() {" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf, ","c}, StringSplitOptions.RemoveEmptyEntries)
            Return Array.ConvertAll(parts, Function(p) Long.Parse(p, CultureInfo.InvariantCulture))
        End Function

        ''' <summary>The whole array; each value keeps its low 32 bits.</summary>
        Public Function GetAsInt32() As Integer()
            Return Array.ConvertAll(Read(), Function(v) BitConverter.ToInt32(BitConverter.GetBytes(v), 0))
        End Function

        ''' <summary>The values from index Start (0 is the first) to the end.</summary>
        Public Function GetAsInt64(ByVal Start As Integer) As Long()
            Dim all As Long() = Read()
            Dim result(all.Length - Start - 1) As Long
            Array.Copy(all, Start, result, 0, result.Length)
            Return result
        End Function
    End Class

    Public Class Par
        Private ReadOnly System As ADwinSystem
        Private ReadOnly Number As Integer
        Private ReadOnly FileName As String

        Friend Sub New(ByVal System As ADwinSystem, ByVal Number As Integer, Optional ByVal FileName As String = "Par.txt")
            Me.System = System
            Me.Number = Number
            Me.FileName = FileName
        End Sub

        Protected Property Text As String
            Get
                System.CheckAnswer()
                Dim v As String = Nothing
                If ADwinSystem.ReadValues(Path.Combine(System.DeviceDirectory, FileName)).TryGetValue(Number.ToString(CultureInfo.InvariantCulture), v) Then Return v
                Return "0"
            End Get
            Set(ByVal value As String)
                System.CheckAnswer()
                Dim f As String = Path.Combine(System.DeviceDirectory, FileName)
                Dim values = ADwinSystem.ReadValues(f)
                values(Number.ToString(CultureInfo.InvariantCulture)) = value
                ADwinSystem.WriteValues(f, values)
            End Set
        End Property

        Public Property Value As Integer
            Get
                Return Integer.Parse(Text, CultureInfo.InvariantCulture)
            End Get
            Set(ByVal value As Integer)
                Text = value.ToString(CultureInfo.InvariantCulture)
            End Set
        End Property
    End Class

    Public Class FPar
        Inherits Par

        Friend Sub New(ByVal System As ADwinSystem, ByVal Number As Integer)
            MyBase.New(System, Number, "FPar.txt")
        End Sub

        Public Property ValueAsDouble As Double
            Get
                Return Double.Parse(Text, CultureInfo.InvariantCulture)
            End Get
            Set(ByVal value As Double)
                Text = value.ToString("R", CultureInfo.InvariantCulture)
            End Set
        End Property
    End Class

    Public Class Process
        Private ReadOnly System As ADwinSystem
        Private ReadOnly Number As Integer

        Friend Sub New(ByVal System As ADwinSystem, ByVal Number As Integer)
            Me.System = System
            Me.Number = Number
        End Sub

        Friend ReadOnly Property StateFile As String
            Get
                Return Path.Combine(System.DeviceDirectory, "Process" & Number & ".txt")
            End Get
        End Property

        Friend Function Values() As Dictionary(Of String, String)
            System.CheckAnswer()
            Return ADwinSystem.ReadValues(StateFile)
        End Function

        Private Function LoadedValues() As Dictionary(Of String, String)
            Dim v = Values()
            If Not v.ContainsKey("Image") Then Throw New ADwinSystemException(ADwinSystemException.ProcessNotLoaded)
            Return v
        End Function

        ''' <summary>Loads a process image file; a loaded process is stopped and replaced.</summary>
        Public Sub Load(ByVal FileName As String)
            ' In this stub only the image file's full path is recorded and the file is never read,
            ' whereas the driver transfers the process image to the device.
            System.CheckAnswer()
            If Not File.Exists(FileName) Then Throw New ADwinSystemException(ADwinSystemException.FileNotFound)
            Dim v As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            v("Image") = Path.GetFullPath(FileName)
            v("Status") = ProcessStatus.Processstopped.ToString()
            ADwinSystem.WriteValues(StateFile, v)
        End Sub

        Public Sub Start()
            ' In this stub Start only writes Running and Started into the process file and no code
            ' runs, whereas the driver starts the loaded process on the device.
            Dim v = LoadedValues()
            v("Status") = ProcessStatus.Running.ToString()
            v("Started") = "True"
            ADwinSystem.WriteValues(StateFile, v)
        End Sub

        ''' <summary>The stand-in runs no code, so a process stops at once.</summary>
        Public Sub [Stop]()
            Dim v = LoadedValues()
            v("Status") = ProcessStatus.Processstopped.ToString()
            ADwinSystem.WriteValues(StateFile, v)
        End Sub

        Public Property Delay As Integer
            Get
                Dim d As String = Nothing
                If LoadedValues().TryGetValue("Delay", d) Then Return Integer.Parse(d, CultureInfo.InvariantCulture)
                Return 0
            End Get
            Set(ByVal value As Integer)
                Dim v = LoadedValues()
                v("Delay") = value.ToString(CultureInfo.InvariantCulture)
                ADwinSystem.WriteValues(StateFile, v)
            End Set
        End Property

        Public ReadOnly Property Info As ProcessInfo
            Get
                Return New ProcessInfo(Me)
            End Get
        End Property
    End Class

    Public Class ProcessInfo

        Public Enum GetUsedStackSizeStatus
            NoError
            ProcessHaveNeverBeenStarted
            NoStackSizeInfo
            ProcessNotLoaded
            GaveProcessNoTimeToAnswer
            NoAnswerFromProcess
        End Enum

        Private ReadOnly Values As Dictionary(Of String, String)

        Friend Sub New(ByVal Process As Process)
            Values = Process.Values()
        End Sub

        Private Function Value(ByVal Key As String, ByVal DefaultValue As String) As String
            Dim v As String = Nothing
            Return If(Values.TryGetValue(Key, v), v, DefaultValue)
        End Function

        Public ReadOnly Property Status As ProcessStatus
            Get
                Return CType([Enum].Parse(GetType(ProcessStatus), Value("Status", ProcessStatus.NotLoaded.ToString())), ProcessStatus)
            End Get
        End Property

        Public ReadOnly Property TriggerSource As ProcessTriggerSource
            Get
                Return CType([Enum].Parse(GetType(ProcessTriggerSource), Value("TriggerSource", ProcessTriggerSource.SoftwareStarted.ToString())), ProcessTriggerSource)
            End Get
        End Property

        ''' <summary>The stack size the process image gives; 0 when it gives none.</summary>
        Public Function GetStackSize() As Integer
            Return Integer.Parse(Value("StackSize", "0"), CultureInfo.InvariantCulture)
        End Function

        Public Function GetUsedStackSize(ByVal Mode As Integer, ByRef UsedStackSize As Integer, ByRef Request As Boolean, ByVal Wait As Boolean) As GetUsedStackSizeStatus
            If Status = ProcessStatus.NotLoaded Then Return GetUsedStackSizeStatus.ProcessNotLoaded
            If Value("Started", "False") <> "True" Then Return GetUsedStackSizeStatus.ProcessHaveNeverBeenStarted
            Dim used As String = Value("UsedStackSize", Nothing)
            If used Is Nothing Then Return GetUsedStackSizeStatus.NoStackSizeInfo
            If used = "" Then Return GetUsedStackSizeStatus.NoAnswerFromProcess
            UsedStackSize = Integer.Parse(used, CultureInfo.InvariantCulture)
            Return GetUsedStackSizeStatus.NoError
        End Function
    End Class

End Namespace
