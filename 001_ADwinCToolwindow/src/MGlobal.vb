' Holds the extension's shared state and glue code as module-level fields and helpers: message-box
' wrappers, theme colour conversion, registry-based paths, and handlers for Visual Studio build,
' solution and shutdown events. Autoload fills these fields once Package is set, and it hooks up
' the event objects. When a project's build starts, cProjectReader checks the project; if it
' qualifies, the settings are written as ADwinC_Settings.xml next to the project file and the
' project file is patched. When a build is done, generated and temporary files are removed from
' every project that passes the same check. Refresh_Hashtable rebuilds the help lookup from the
' library path read from the registry.
Imports System.ComponentModel.Design
Imports System.IO
Imports System.Runtime.InteropServices.ComTypes
Imports System.Windows.Forms
Imports System.Windows.Input
Imports System.Xml
Imports EnvDTE
Imports EnvDTE80
Imports IPC_ADwinC
Imports Microsoft.VisualStudio.Editor
Imports Microsoft.VisualStudio.PlatformUI
Imports Microsoft.VisualStudio.Shell
Imports Microsoft.VisualStudio.Shell.Interop
Imports Microsoft.VisualStudio.Text.Editor

Module MGlobal

    Public Enum eVisualStudioLanguage
        ENGLISH = 0
        GERMAN = 1
    End Enum

    Public Const StandardHilfeSeite = 387072
    Public Const IDEStartHilfeSeite = 131201
    Public Const HilfeseiteMD5Ungueltig = 131203

    Public Package As AsyncPackage
    Public IPC_Help As cIPC

    Public ProcessesControl As twProcessesControl = Nothing
    Public DebugControl As twDebugModeControl = Nothing
    Public TimingAnalyzer As twTimingAnalyzerControl = Nothing
    Public OutputControl As twOutputControl = Nothing

    ''' <summary>
    ''' Checked when a build starts: while this is Nothing, a project that passes isAdwinProject is
    ''' not prepared for the build, and only an error box appears.
    ''' </summary>
    Public MainToolwindow As ToolwindowControl = Nothing


    Public ADwinHelpCommand As HelpCommand = Nothing

    Public Einstellungen As New cEinstellungen
    Public ProcConF As New FProcessConfig
    Public myADwin As New ADwin.Driver.ADwinSystem
    Public fLicense As New FLizens
    Public dte2 As DTE2

    ''' <summary>
    ''' Keys are function names from the loaded FunctionInfo. The value is True for entries of
    ''' LibFunctions and False for entries of SystemFunctions. Refresh_Hashtable clears and refills
    ''' it.
    ''' </summary>
    Public HelpHashtable As New Hashtable()

    Public VsixVersion As String = ""

    ''' <summary>
    ''' True only when the per-user registry value User equals ADWINSUPER in any letter case. When
    ''' True, Delete_TmpFiles keeps the makefile, the mode file and the map files in the build
    ''' folder.
    ''' </summary>
    Public ADwinSuperUser As Boolean = False

    Public WithEvents bldevents As BuildEvents
    Public WithEvents Cmdevents As CommandEvents
    Public WithEvents solEvents As SolutionEvents
    Public WithEvents vsEvents As DTEEvents

    Public initialLoadFinished As Boolean = False
    Public pathADwinC As String = ""
    Public pathADwinCLib As String = ""
    ''' <summary>
    ''' Used by Mit_DPIFaktor_umrechnen. The default of 1 leaves sizes unchanged until another value
    ''' is assigned.
    ''' </summary>
    Public DPIFaktor As Single = 1
    Public SetLicenseExe As String = ""

    Public VisualStudioLanguage As eVisualStudioLanguage = eVisualStudioLanguage.ENGLISH

    Private test As Integer = 0


    ''' <summary>
    ''' Builds a three-line text: a fixed heading, the exception message, and the function name
    ''' wrapped in &gt; and &lt;. When Funktion is empty, the name comes from the method recorded in
    ''' TargetSite, so a method named Start gives "in Function &gt;Start&lt;".
    ''' </summary>
    Public Sub ADwinFehlermeldung(ex As ADwin.Driver.ADwinSystemException, Optional ByVal Funktion As String = "")
        Dim MSG As String
        Dim tmpFuncname As String
        If (Funktion = "") Then
            tmpFuncname = ex.TargetSite.Name
        Else
            tmpFuncname = Funktion
        End If

        MSG = "ADwin-Error" + vbCrLf + ex.Message.ToString + vbCrLf + "in Function >" + tmpFuncname + "<"
        Try
            MessageBox.Show(MSG, "ADwinC", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, CType(0, MessageBoxOptions), False)
        Finally
        End Try
    End Sub
    Public Sub Fehlermeldung(ex As Exception)
        Try
            MessageBox.Show(ex.Message, "ADwinC", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, CType(0, MessageBoxOptions), False)
        Finally
        End Try
    End Sub
    Public Sub Fehlermeldung(message As String)
        Try
            MessageBox.Show(message, "ADwinC", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, CType(0, MessageBoxOptions), False)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when the user answers Yes, which is also the default button. Any other
    ''' result gives False.
    ''' </summary>
    Public Function Fehlermeldung_JaNein(message As String) As Boolean
        Try
            If (MessageBox.Show(message, "ADwinC", MessageBoxButtons.YesNo, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, CType(0, MessageBoxOptions), False) = DialogResult.Yes) Then
                Return True
            End If
        Finally
        End Try

        Return False
    End Function
    Public Sub Infomeldung(message As String)
        Try
            MessageBox.Show(message, "ADwinC", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, CType(0, MessageBoxOptions), False)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Converts the themed System.Drawing colour for key into a WPF colour. All four channels,
    ''' including alpha, are copied unchanged.
    ''' </summary>
    Public Function getThemeMediaColor(key As ThemeResourceKey) As System.Windows.Media.Color
        Dim themeColor As System.Drawing.Color = VSColorTheme.GetThemedColor(key)
        Return System.Windows.Media.Color.FromArgb(themeColor.A, themeColor.R, themeColor.G, themeColor.B)
    End Function
    ''' <summary>
    ''' Each call creates a new brush with the colour current at that moment. The brush keeps that
    ''' colour after a later theme change.
    ''' </summary>
    Public Function getThemeMediaBrush(key As ThemeResourceKey) As System.Windows.Media.Brush
        Return New System.Windows.Media.SolidColorBrush(getThemeMediaColor(key))
    End Function
    ''' <summary>
    ''' The order matters here. dte2 must be set before the event objects are taken from it.
    ''' Assigning the WithEvents fields is what connects the Handles methods below.
    ''' Refresh_Hashtable needs pathADwinCLib, so it runs after Load_Registry_BTL_Directory.
    ''' The settings load first, once Package is set, since Refresh_Hashtable reads the system.
    ''' </summary>
    Public Sub Autoload()

        Einstellungen.Load_Settings()
        ADwin.Driver.ADwinSystem.Language = ADwin.Driver.ADwinSystem.LanguageId.ENGLISCH
        dte2 = Package.GetGlobalService(GetType(DTE))

        bldevents = dte2.Events.BuildEvents
        Cmdevents = dte2.Events.CommandEvents("{00000000-0000-0000-0000-000000000000}", 0)
        solEvents = dte2.Events.SolutionEvents
        vsEvents = dte2.Events.DTEEvents

        VsixVersion = get_VSIX_Version()

        Load_Registry_ETC_Settings()
        Load_Registry_BTL_Directory()

        Refresh_Hashtable()

        Get_VS_Language()

    End Sub
    Private Sub Load_Registry_ETC_Settings()

        ' Reads the per-user key. If the key or the User value is missing, ADwinSuperUser stays
        ' False, because the default "" never equals ADWINSUPER.
        Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Jäger Meßtechnik GmbH\ADwin\ETC")
        If (Not (key Is Nothing)) Then
            ADwinSuperUser = CType(key.GetValue("User", ""), String).ToUpper = "ADWINSUPER"
            key.Close()
        End If
    End Sub

    Private Sub Load_Registry_BTL_Directory()
        Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Jäger Meßtechnik GmbH\ADwin\Directory")
        If (Not (key Is Nothing)) Then

            ' With a BTL value of D:\Tools, this gives D:\Tools\ADwinC and, for the library,
            ' D:\Tools\ADwinC\Lib. If the key is missing, both paths stay "", and
            ' Refresh_Hashtable then combines the library setting with an empty base.
            pathADwinC = System.IO.Path.Combine(CType(key.GetValue("BTL", ""), String), "ADwinC")
            pathADwinCLib = System.IO.Path.Combine(pathADwinC, "Lib")
            key.Close()
        End If
    End Sub

    ''' <summary>
    ''' Walks the solution's projects and stops at the first one whose full path ends with Project
    ''' (a case-sensitive suffix) and whose Kind is VCProject. Its project file is then judged by
    ''' cProjectReader. projectObj is set only in that case. Datei receives each visited path, so on
    ''' a False result it holds the last project path seen.
    ''' </summary>
    Public Function isAdwinProject(ByVal Project As String, ByRef Datei As String, Optional ByRef projectObj As EnvDTE.Project = Nothing) As Boolean
        Dim vsSolution As EnvDTE.Solution
        Dim projects As EnvDTE.Projects
        Dim proj As EnvDTE.Project
        Dim properties As EnvDTE.Properties
        Dim kindProperty As EnvDTE.[Property]

        vsSolution = dte2.Solution
        projects = vsSolution.Projects

        For Each proj In projects

            Dim tmp As String = proj.FullName
            Datei = tmp

            If (tmp.EndsWith(Project)) Then
                properties = proj.Properties
                If (Not (properties Is Nothing)) Then
                    kindProperty = properties.Item("Kind")
                    If (Not (kindProperty Is Nothing)) Then

                        If (kindProperty.Value.ToString = "VCProject") Then

                            Dim R As New cProjectReader

                            R.Read(tmp)
                            projectObj = proj

                            ' A matching VC project that fails the reader check ends the search
                            ' with False; later projects are not tried.
                            Return R.isAdwinProject

                        End If
                    End If
                End If
            End If
        Next
        Return False

    End Function
    ''' <summary>
    ''' Same test as the name-based overload, applied directly to a known project object and without
    ''' the search.
    ''' </summary>
    Public Function isAdwinProject(ByVal Project As EnvDTE.Project) As Boolean
        Dim properties As EnvDTE.Properties
        Dim kindProperty As EnvDTE.[Property]

        properties = Project.Properties
        If (Not (properties Is Nothing)) Then
            kindProperty = properties.Item("Kind")
            If (Not (kindProperty Is Nothing)) Then

                If (kindProperty.Value.ToString = "VCProject") Then

                    Dim R As New cProjectReader

                    R.Read(Project.FullName)
                    Return R.isAdwinProject

                End If
            End If
        End If


        Return False

    End Function
    Private Sub Get_VS_Language()
        ' Uses the UI culture of the operating system installation, not the language chosen inside
        ' Visual Studio. Any language other than en or de leaves VisualStudioLanguage at its
        ' previous value, which is ENGLISH by default.
        Dim runContext As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InstalledUICulture

        Select Case runContext.TwoLetterISOLanguageName.ToLower
            Case "en"
                VisualStudioLanguage = eVisualStudioLanguage.ENGLISH

            Case "de"
                VisualStudioLanguage = eVisualStudioLanguage.GERMAN

        End Select
    End Sub
    ''' <summary>
    ''' Runs as each project configuration begins to build. The error box only informs the user;
    ''' nothing here cancels the build. Any exception is caught and dropped, so the build continues.
    ''' </summary>
    Private Sub _dispBuildEvents_OnBuildProjConfigBeginEventHandler(Project As String, ProjectConfig As String, Platform As String, SolutionConfig As String) Handles bldevents.OnBuildProjConfigBegin
        Try
            Dim Datei As String = ""
            Dim isAdwin As Boolean = False

            Dim projectObj As EnvDTE.Project = Nothing
            If (isAdwinProject(Project, Datei, projectObj)) Then

                If (MainToolwindow Is Nothing) Then
                    Fehlermeldung(New Exception("Cannot compile project! " & vbCrLf & "ADwinC toolwindow is not open!"))
                    Exit Sub
                End If
                ' Swaps the project file name for the settings file in the same folder. For
                ' example, C:\work\P\P.vcxproj becomes C:\work\P\ADwinC_Settings.xml.
                Datei = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(Datei), "ADwinC_Settings.xml")


                Einstellungen.Write_Settings_to_XML(Datei)
                ' Patching the project file happens after the settings file is written. projectObj
                ' is only Nothing when isAdwinProject returned without a match.
                If (Not (projectObj Is Nothing)) Then Change_VCXPROJ(projectObj)

            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Runs after every build, whatever its scope or action, and cleans each entry of
    ''' Solution.Projects, not only the projects that were built.
    ''' </summary>
    Private Sub _dispBuildEvents_OnBuildDoneEventHandler(Scope As vsBuildScope, Action As vsBuildAction) Handles bldevents.OnBuildDone

        For Each proj As EnvDTE.Project In dte2.Solution.Projects
            Delete_TmpFiles(proj)
        Next


    End Sub
    ''' <summary>
    ''' Only VC projects that cProjectReader accepts are touched. All deletions are relative to the
    ''' folder of the project file and its build subfolder. Any exception is caught, which also
    ''' skips the remaining deletions.
    ''' </summary>
    Public Sub Delete_TmpFiles(Project As EnvDTE.Project)
        Try
            Dim Datei As String = Project.FullName
            Dim properties As EnvDTE.Properties
            Dim kindProperty As EnvDTE.[Property]

            properties = Project.Properties
            If (Not (properties Is Nothing)) Then
                kindProperty = properties.Item("Kind")
                If (Not (kindProperty Is Nothing)) Then

                    If (kindProperty.Value.ToString = "VCProject") Then

                        Dim R As New cProjectReader

                        R.Read(Datei)
                        If (R.isAdwinProject) Then
                            Dim Pfad As String = System.IO.Path.GetDirectoryName(Datei)
                            Dim BuildPfad As String = System.IO.Path.Combine(Pfad, "build")
                            ' Ordinary users lose the generated makefile, the mode file and all
                            ' *.bin.map files. A super user keeps them.
                            If (ADwinSuperUser = False) Then

                                Dim Datei2 As String = System.IO.Path.Combine(BuildPfad, "Makefile.mak")
                                If (System.IO.File.Exists(Datei2)) Then
                                    System.IO.File.Delete(Datei2)
                                End If
                                Datei2 = System.IO.Path.Combine(BuildPfad, "ADwinModes.txt")
                                If (System.IO.File.Exists(Datei2)) Then
                                    System.IO.File.Delete(Datei2)
                                End If
                                ' Directory.GetFiles throws if the build folder does not exist.
                                ' The outer catch then ends the method, and the license-dependent
                                ' block below is not run.
                                For Each Datei2 In System.IO.Directory.GetFiles(BuildPfad, "*.bin.map")
                                    System.IO.File.Delete(Datei2)
                                Next
                            End If

                            ' Without a valid make license, the numbered TC files in the project
                            ' folder and every file in the build folder are removed.
                            If (fLicense.MakeLizensOK = False) Then
                                ' Keeps only files matching *.TC* whose name contains at least one
                                ' digit anywhere. For example, Proc1.TC1 is deleted, while Proc.TC
                                ' is kept.
                                For Each Datei2 As String In System.IO.Directory.GetFiles(Pfad, "*.TC*").Where(Function(file) System.Text.RegularExpressions.Regex.IsMatch(System.IO.Path.GetFileName(file), "[0-9]+")).ToArray()
                                    System.IO.File.Delete(Datei2)
                                Next
                                For Each Datei2 As String In System.IO.Directory.GetFiles(BuildPfad)
                                    System.IO.File.Delete(Datei2)
                                Next
                            End If



                        End If
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Loads the function lists from the library setting resolved under pathADwinCLib.
    ''' Hashtable.Add throws on a name already present, whether it is repeated within one list or
    ''' appears in both. No exception is caught here, so the table can be left partly filled.
    ''' </summary>
    Public Sub Refresh_Hashtable()

        HelpHashtable.Clear()
        Dim F As FunctionInfo = FunctionInfo.loadInfos(System.IO.Path.Combine(pathADwinCLib, Einstellungen.Get_Library_Path))
        For Each h As String In F.LibFunctions
            HelpHashtable.Add(h, True)
        Next
        For Each h As String In F.SystemFunctions
            HelpHashtable.Add(h, False)
        Next
    End Sub
    ''' <summary>
    ''' Applies Change_VCXPROJ to each entry of Solution.Projects. Non-qualifying projects are
    ''' skipped inside that method.
    ''' </summary>
    Public Sub Change_All_VCXPROJs()
        For Each proj As EnvDTE.Project In dte2.Solution.Projects
            Change_VCXPROJ(proj)
        Next
    End Sub
    ''' <summary>
    ''' A project added to the solution is patched immediately, without waiting for its first build.
    ''' </summary>
    Public Sub _dispSolutionEvents_ProjectAddedEventHandler(ByVal Project As EnvDTE.Project) Handles solEvents.ProjectAdded
        Change_VCXPROJ(Project)
    End Sub
    ''' <summary>
    ''' For a qualifying VC project, puts the configured system processor directive into the NMake
    ''' preprocessor definitions through cProjectReader.Edit_Settings. Any exception is caught and
    ''' dropped.
    ''' </summary>
    Public Sub Change_VCXPROJ(ByVal Project As EnvDTE.Project)
        Try


            Dim Datei As String = Project.FullName


            Dim properties As EnvDTE.Properties
            Dim kindProperty As EnvDTE.[Property]

            properties = Project.Properties
            If (Not (properties Is Nothing)) Then
                kindProperty = properties.Item("Kind")

                If (Not (kindProperty Is Nothing)) Then

                    If (kindProperty.Value.ToString = "VCProject") Then

                        Dim R As New cProjectReader

                        R.Read(Datei)
                        If (R.isAdwinProject) Then
                            ' The project is saved and read again, so Edit_Settings works on the
                            ' saved contents.
                            Project.Save()
                            R.Read(Datei)
                            R.Edit_Settings(Einstellungen.Intellisense_Prebuild_System_Processor_Text)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reads the Version attribute of Metadata/Identity from extension.vsixmanifest in the folder
    ''' of the running assembly. It returns "" when the file is missing or when reading fails.
    ''' </summary>
    Public Function get_VSIX_Version() As String
        Dim version As String = ""
        Try

            Dim executingAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly

            ' Create the VSIX pkg path
            Dim vsixPkgPath As String = executingAssembly.Location

            ' Create a working directory
            Dim dir As String = System.IO.Path.GetDirectoryName(vsixPkgPath)

            ' Create a path for the extension manifest
            Dim vsixManifestPath As String = System.IO.Path.Combine(dir, "extension.vsixmanifest")

            If (System.IO.File.Exists(vsixManifestPath)) Then

                Dim manifest As XmlDocument = New System.Xml.XmlDocument
                ' No resolver is set, so the load does not fetch external resources such as DTDs.
                manifest.XmlResolver = Nothing
                manifest.Load(vsixManifestPath)

                Dim ChildNodes As XmlNodeList = manifest.DocumentElement.ChildNodes

                ' First throws when no element has the expected name. The catch below then leaves
                ' version as "".
                Dim metadata As XmlElement = ChildNodes.Cast(Of XmlElement)().First(Function(x) x.Name = "Metadata")
                Dim identity As XmlElement = metadata.ChildNodes.Cast(Of XmlElement)().First(Function(x) x.Name = "Identity")
                version = identity.GetAttribute("Version")
            End If
        Catch ex As Exception

        End Try
        Return version
    End Function
    Private Sub HandleOpenSolution(ByVal sender As Object, ByVal e As EventArgs)
    End Sub
    Public Sub CompilerPfade_Lesen()
        Dim regKey As Microsoft.Win32.RegistryKey

        regKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\Jäger Meßtechnik GmbH\\ADwin")

        If Not regKey Is Nothing Then

            regKey.Close()
        End If
    End Sub
    ''' <summary>
    ''' Closes the help command's IPC when Visual Studio begins shutting down. ADwinHelpCommand must
    ''' already be assigned when this runs.
    ''' </summary>
    Public Sub _dispDTEEvents_OnBeginShutdownEventHandler() Handles vsEvents.OnBeginShutdown
        ADwinHelpCommand.Close_IPC()

    End Sub

    ''' <summary>
    ''' Scales a pixel size by DPIFaktor. CInt rounds halves to even: 100 at a factor of 1.25 gives
    ''' 125, and 3 at a factor of 1.5 gives 4.5, which becomes 4.
    ''' </summary>
    Public Function Mit_DPIFaktor_umrechnen(w As Integer) As Integer
        Return CInt(w * DPIFaktor)
    End Function

    Public Function IsSolutionExplorerFocused() As Boolean

        Dim sew As EnvDTE.Window = dte2.Windows.Item(EnvDTE.Constants.vsWindowKindSolutionExplorer)
        ' True only when a Solution Explorer window exists and is the active window.
        Return sew IsNot Nothing AndAlso sew.Equals(dte2.ActiveWindow)
    End Function

End Module
