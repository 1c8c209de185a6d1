''' <summary>
''' One run's world in a temp folder: p (a copy of the sample project), root (a copy of the
''' install-root stand-in), reg (Mono's HKLM with BTL pointing at root) and dev (ADWIN_DEVICE_DIR).
''' Exec starts the build helper under mono as the NMake project does.
''' </summary>
Public Class Run
    Implements IDisposable

    Public Const Settings As String = "p/ADwinC_Settings.xml"
    Public ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "ADwinCVStool.Tests." & Guid.NewGuid().ToString("N"))
    Public Out As String, Err As String

    Public Sub New()
        Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample"), P("p"))
        Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "InstallRoot"), P("root"))
        Dim key As String = P("reg/LocalMachine/software/jäger meßtechnik gmbh/adwin/directory")
        Directory.CreateDirectory(key)
        File.WriteAllText(Path.Combine(key, "values.xml"), "<values><value name=""BTL"" type=""string"">" & P("root") & "</value></values>")
    End Sub

    Public Function P(ByVal Rel As String) As String
        Return Path.Combine(Dir, Rel)
    End Function

    Private Shared Sub Copy(ByVal From As String, ByVal Dest As String)
        For Each f As String In Directory.GetFiles(From, "*", SearchOption.AllDirectories)
            Dim t As String = Dest & f.Substring(From.Length)
            Directory.CreateDirectory(Path.GetDirectoryName(t))
            File.Copy(f, t)
        Next
    End Sub

    ''' <summary>Replaces Find with Repl in a file; without Find the file or folder is deleted.</summary>
    Public Sub Edit(ByVal Rel As String, ByVal Find As String, Optional ByVal Repl As String = Nothing)
        Dim f As String = P(Rel)
        If Find Is Nothing Then
            If Directory.Exists(f) Then Directory.Delete(f, True) Else File.Delete(f)
        Else
            Dim s As String = File.ReadAllText(f)
            Assert.Contains(Find, s)
            File.WriteAllText(f, s.Replace(Find, Repl))
        End If
    End Sub

    Public Sub BootDevice(ByVal Booted As Boolean)
        Directory.CreateDirectory(P("dev/1"))
        If Booted Then File.WriteAllText(P("dev/1/booted"), "T12")
    End Sub

    ''' <summary>The sample's call for a mode: -PrjName, -Mode and -VS_INCS.</summary>
    Public Function Mode(ByVal M As String) As Integer
        Return Exec("-PrjName=" & P("p/Sample.vcxproj"), "-Mode=" & M, "-VS_INCS=" & P("p") & ";" & P("root/ADwinC/Lib/Common/Includes"))
    End Function

    Public Function Exec(ParamArray Args As String()) As Integer
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ADwinCVStool.exe")
        Dim psi As New ProcessStartInfo("mono", """" & exe & """ " & String.Join(" ", Args.Select(Function(a) """" & a & """")))
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        psi.RedirectStandardError = True
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        psi.EnvironmentVariables("MONO_REGISTRY_PATH") = P("reg")
        psi.EnvironmentVariables("ADWIN_DEVICE_DIR") = P("dev")
        Using proc As Process = Process.Start(psi)
            Dim errText = proc.StandardError.ReadToEndAsync()
            Out = proc.StandardOutput.ReadToEnd()
            Err = errText.Result
            proc.WaitForExit()
            Return proc.ExitCode
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Directory.Exists(Dir) Then Directory.Delete(Dir, True)
    End Sub
End Class
