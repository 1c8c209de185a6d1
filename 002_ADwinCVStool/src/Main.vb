' Turns a C project for ADwin hardware into a makefile, or loads the built binary onto a device,
' depending on the -Mode argument. Main parses the arguments into a cProjectDatas. For every mode
' except Dbg it also reads ADwinC_Settings.xml into a cADwinXmlSettings. In Gen mode a fixed chain
' of Get_/Add_ steps fills one cMakefileDatas, and a chain of Makefile_Write steps renders it into
' build\Makefile.mak; in Acc mode the process number is read and the device is driven through the
' ADwin driver. The steps must run in the order Main calls them, because each reads fields an
' earlier step set. Checks throw exceptions whose messages carry a coded prefix; Main prints them
' and returns 2, except driver errors during access, which become warnings.
Imports ADwin.Driver
Imports System.Text.RegularExpressions
Imports System.Text
Imports System.Xml
Imports Microsoft.Win32
Imports System.IO

Module Main

#Region "Constants"

    'Anzahl Argumente RawCmds
    Private Const NumberElements_rawCmd_CompileC As Integer = 5
    ''' <summary>
    ''' Each NumberElements constant is used as the upper bound of a Dim, not as a count. CompileC
    ''' therefore yields a six-slot array indexed 0 to 5, and CompileS seven slots because of its
    ''' extra -D__ASSEMBLY__ part. Changing a value resizes the array made by the matching
    ''' initialize_rawCmd function, and every String.Format that reads those slots must be adjusted
    ''' with it.
    ''' </summary>
    Private Const NumberElements_rawCmd_CompileS As Integer = 6
    Private Const NumberElements_rawCmd_CompileCpp As Integer = 5
    Private Const NumberElements_rawCmd_Link As Integer = 5
    ''' <summary>
    ''' With an upper bound of 3 the strip array has four slots. initialize_rawCmd_Strip fills
    ''' indexes 0 to 2, and Makefile_WriteSection_build reads only those three.
    ''' </summary>
    Private Const NumberElements_rawCmd_Strip As Integer = 3

    ''' <summary>
    ''' Both Get_ADwinXmlSettings and Get_ModesByADwinSettings read this file line by line, not as
    ''' an XML document. Each recognised tag must therefore open and close on one line, e.g.
    ''' &lt;DEVICENO&gt;1&lt;/DEVICENO&gt;; a tag split over several lines is not seen.
    ''' </summary>
    Private Const Name_ADwinSettings As String = "ADwinC_Settings.xml"

    Private Const Name_BTL_T12 As String = "ADwin12.btl"
    Private Const Name_BTL_T121 As String = "ADwin121.btl"

    ''' <summary>
    ''' Only used to build the path shown in error messages for an unsupported mode, system or
    ''' processor.
    ''' </summary>
    Private Const Name_MainMakeFile As String = "Main_Makefile.mak"

    ''' <summary>
    ''' Relative to the install root read from the registry. Get_PathsThroughRegistryKey makes it
    ''' absolute and requires the executable to exist. The link command then pipes the linker's
    ''' merged stdout and stderr through it.
    ''' </summary>
    Private Const suffix_ADwinC_Linker_Error_Parser As String = "ADwinC\Linker_Error_Parser.exe"

    ''' <summary>
    ''' Get_ModesByADwinSettings writes this file into the build folder. System.c and Process_All.S
    ''' list $(BUILD_DIR)\ADwinModes.txt as a prerequisite, so a changed mode set makes make rebuild
    ''' them.
    ''' </summary>
    Private Const Name_ADwinModes As String = "ADwinModes.txt"
    Private Const Prefix_Process As String = "Process"

    ''' <summary>
    ''' The system suffix and the processor suffix are concatenated by Set_SystemProcessorSuffix,
    ''' e.g. _Pro2 + _T12 gives "_Pro2_T12". That string names the wrapper object and, with the
    ''' leading underscore removed, becomes the define -D__PRO2_T12__.
    ''' </summary>
    Private Const suffix_Pro2 As String = "_Pro2"
    Private Const suffix_X As String = "_X"
    Private Const suffix_Gold3 As String = "_Gold3"
    Private Const suffix_T12 As String = "_T12"
    Private Const suffix_T121 As String = "_T121"

    'ADwinC -> Lib
    Private Const Name_ProcessConfigH As String = "ProcessConfig.h"
    ''' <summary>
    ''' Get_ADwinCLibSourceAndObjectDatas compares these names against the uppercased file names it
    ''' finds in the Common\Sources folder. Name_ProcessConfigH is also matched against header names
    ''' listed in the project file.
    ''' </summary>
    Private Const Name_System_C As String = "System.c"
    Private Const Name_System_H As String = "System.h"
    Private Const Name_SystemFunctions_C As String = "Systemfunctions.c"
    Private Const Name_ProcessAll_S As String = "Process_All.S"

    'ADwinC -> Lib -> System
    Private Const Name_ADwinDebug As String = "ADwinDebug"
    ''' <summary>
    ''' Base names only. Add_ProjectExternalLinkerPaths appends "_e.o", "_dbg.o" or ".o" depending
    ''' on the modes; debug mode, for example, links ADwinDebug_e.o and ADwinData_C_dbg.o.
    ''' </summary>
    Private Const Name_ADwinPrint As String = "ADwinPrint"
    Private Const Name_ADwinData_c As String = "ADwinData_C"
    Private Const Name_ADwinC_HL_O As String = "ADwinC<System_Processor>_HL.o"
    ''' <summary>
    ''' The &lt;System_Processor&gt; placeholder is replaced by the suffix, plus "_dbg" in debug
    ''' mode. With "_Pro2_T12_dbg" the wrapper name becomes "ADwin_Pro2_T12_dbg.o".
    ''' </summary>
    Private Const Name_ADwin_Wrapper_O As String = "ADwin<System_Processor>.o"
    Private Const Name_ADwinAdvanced_Wrapper_O As String = "ADwinAdvanced<System_Processor>.o"

    ''' <summary>
    ''' Names searched in ProcessConfig.h lines such as "#define CFG_PROCESS_NO 3" or "#define
    ''' CFG_COMPILER_OPTIMIZATION_LEVEL 2".
    ''' </summary>
    Private Const defineProcessConfig_ProcessNo As String = "CFG_PROCESS_NO"
    Private Const defineProcessConfig_CompilerOptimization As String = "CFG_COMPILER_OPTIMIZATION_LEVEL"

    ''' <summary>
    ''' Opened under HKEY_LOCAL_MACHINE by Get_PathsThroughRegistryKey. The value named by
    ''' KeyName_Registry holds the install root that every ADwinC path below is appended to.
    ''' </summary>
    Private Const KeyPfad_Registry As String = "Software\Jäger Meßtechnik GmbH\ADwin\Directory"
    Private Const KeyName_Registry As String = "BTL"

    ''' <summary>
    ''' These are relative to the install root. With a root of C:\ADwin, suffix_Lib_Common_ARM_Lib
    ''' becomes C:\ADwin\ADwinC\Lib\Common\ARM\Lib.
    ''' </summary>
    Private Const suffix_Lib As String = "ADwinC\Lib"
    Private Const suffix_Lib_Common As String = "ADwinC\Lib\Common"
    Private Const suffix_Lib_Common_Includes As String = "ADwinC\Lib\Common\Includes"
    Private Const suffix_Lib_Common_Sources As String = "ADwinC\Lib\Common\Sources"
    Private Const suffix_Lib_Common_ARM_Include As String = "ADwinC\Lib\Common\ARM\Include"
    Private Const suffix_Lib_Common_ARM_Lib As String = "ADwinC\Lib\Common\ARM\Lib"
    Private Const suffix_Lib_Common_ARM_Lib_Include As String = "ADwinC\Lib\Common\ARM\Lib\Include"

    ''' <summary>
    ''' Add_ProjectExternalLinkerPaths places these files under the
    ''' $(ADWIN_C_LIB_COMMON_SOURCES_PATH) or $(ADWIN_C_LIB_COMMON_ARM_LIB_PATH) macro. The ".1"
    ''' variants are chosen for the T121 processor.
    ''' </summary>
    Private Const linkerData_libstdcplusplus As String = "libstdc++.a"
    Private Const linkerData_libc_T12ld As String = "libc_T12ld.a"
    Private Const linkerData_libm_T12 As String = "libm_T12.a"
    Private Const linkerData_libh_T12 As String = "libh_T12.a"
    Private Const linkerData_modif As String = "modif.a"
    Private Const linkerData_TC As String = "TC.o"
    Private Const linkerData_ADwinPro2TDrvLibArm As String = "ADwinPro2TDrvLib_arm.o"
    Private Const linkerData_ADwinGold3Lib As String = "ADwin-GoldIII-LIB.o"
    Private Const linkerData_systemlibproc_C As String = "systemlibproc_C.a"
    Private Const linkerData_systemlibproc As String = "systemlibproc.a"
    Private Const linkerData_systemlibproc_C_1 As String = "systemlibproc_C.1.a"
    Private Const linkerData_systemlibproc_1 As String = "systemlibproc.1.a"
    Private Const linkerData_ADwin_X_Lib_1 As String = "ADwin-X-Lib.1.o"

#End Region

#Region "DeveloperFlags"

    ''' <summary>
    ''' DEBUGMODE_DEVELOPER becomes True when the only argument is -SIMULATION, and Main then
    ''' replaces the real arguments with those from Debug(). ADwinSuperUser is set by
    ''' LoadRegistryETCSettings. When it is True, the generated recipes drop the leading "@" and the
    ''' echo lines, so make shows every command it runs.
    ''' </summary>
    Private DEBUGMODE_DEVELOPER As Boolean = False
    Private ADwinSuperUser As Boolean = False

#End Region

#Region "Error Constants"

    'Allgemein
    Private Const err_AL0001_NoTransferredArguments = ": error AL0001: "

    'AnalyzeArguments
    Private Const err_AL0101_PathNotExists As String = ": error AL0101: "
    ''' <summary>
    ''' The error constants are message prefixes only. The thrower puts My.Application.Info.Title in
    ''' front and the text behind, producing lines such as "Tool: error AL0102: XYZ is an
    ''' unsupported mode!", which Main prints unchanged.
    ''' </summary>
    Private Const err_AL0102_UnsupportedMode As String = ": error AL0102: "
    Private Const err_AL0105_VcxprojNotFound As String = ": error AL0105: "
    Private Const err_AL0106_InvalidProjectPath As String = ": error AL0106: "
    Private Const err_AL0107_InvalidProjectName As String = ": error AL0107: "

    Private Const err_AL0201_UnsupportedSystem As String = ": error AL0201: "
    Private Const err_AL0202_UnsupportedProcessor As String = ": error AL0202: "
    Private Const err_AL0203_AutostartNotSet As String = ": error AL0203: "
    Private Const err_AL0204_DoNotAccToDeviceNotSet As String = ": error AL0204: "
    Private Const err_AL0205_DeviceNoNotSet As String = ": error AL0205: "

    'Set_SystemProcessorSuffix
    Private Const err_GE0101_UnsupportedSystem As String = ": error GE0101: "
    Private Const err_GE0102_UnsupportedProcessor As String = ": error GE0102: "

    'Read_ProjectRessources
    Private Const err_GE0301_VcxprojNotFound As String = ": error GE0301: "

    'LoadBathTemplate_MakeFile
    Private Const err_GE0401_NoRegistryKeyFound As String = ": error GE0401: "
    Private Const err_GE0402_ADwinCLibNotFound As String = ": error GE0402: "
    Private Const err_GE0403_ADwinCLibCommonArmIncludeNotFound As String = ": error GE0403: "
    Private Const err_GE0404_ADwinCLibCommonArmLibNotFound As String = ": error GE0404: "
    Private Const err_GE0405_ADwinCLibCommonArmLibIncludeNotFound As String = ": error GE0405: "
    Private Const err_GE0406_ADwinCLibCommonNotFound As String = ": error GE0406: "
    Private Const err_GE0407_AdwincLibSystemProcessorNotFound As String = ": error GE0407: "
    Private Const err_GE0408_AdwincLinkerErrorParserNotFound As String = ": error GE0408: "
    Private Const err_GE0409_ADwinCLibCommonIncludesNotFound As String = ": error GE0409: "
    Private Const err_GE0410_ADwinCLibCommonSourcesNotFound As String = ": error GE0410: "

    'CreateListOfAllDatas_WhichHAveToBeCompiled
    Private Const err_GE0501_NoProcessH As String = ": error GE0501: "
    Private Const err_GE0502_NoProcessConfigH As String = ": error GE0502: "
    Private Const err_GE0503_NoProcessCpp As String = ": error GE0503: "

    'Analyse_ADwinSettingsXml
    Private Const err_GE0601_NoAdwincSettings As String = ": error GE0601: "
    Private Const err_GE0602_WrongFormatCompileStacktest As String = ": error GE0602: "
    Private Const err_GE0603_WrongFormatCompileDebug As String = ": error GE0603: "
    Private Const err_GE0604_WrongFormatCompileTiming As String = ": error GE0604: "

    'CreateListOfAllAdwincData_WhichHaveToBeCompiled
    Private Const err_GE0801_NoSystem As String = ": error GE0801: "
    Private Const err_GE0802_NoProcessAll As String = ": error GE0802: "
    Private Const err_GE0803_NoSystemFunctions As String = ": error GE0803: "
    Private Const err_GE0804_NoAdwinHL As String = ": error GE0804: "
    Private Const err_GE0805_NoAdwinWrapper As String = ": error GE0805: "
    Private Const err_GE0806_NoDebugLog As String = ": error GE0806: "
    Private Const err_GE0807_NoADwinDataC As String = ": error GE0807: "

    'Insert_ProcessConfigDatas
    Private Const err_GE0901_InvalidCompilerOptimization As String = ": error GE0901: "
    Private Const err_GE0902_InvalidProcessNumber As String = ": error GE0902: "

    'Add_ProjectExternalLinkerPaths
    Private Const err_GE1101_UnsupportedSystem As String = ": error GE1101: "
    Private Const err_GE1102_UnsupportedProcessor As String = ": error GE1102: "

    'Makefile_WriteLibDatas
    Private Const err_GE1401_UnsupportedSourceFile As String = ": error GE1401: "

    'Get_ADwinXmlSettings
    Private Const err_AC0101_NoAdwincSettings As String = ": error AC0101: "
    Private Const err_AC0102_UnsupportedSystem As String = ": error AC0102: "
    Private Const err_AC0103_UnsupportedProcessor As String = ": error AC0103: "
    Private Const err_AC0104_WrongFormatDeviceNumber As String = ": error AC0104: "
    Private Const err_AC0105_WrongFormatDoNotAccess As String = ": error AC0105: "
    Private Const err_AC0106_WrongFormatAutostart As String = ": error AC0106: "
    Private Const err_AC0107_NoDeviceNumber As String = ": error AC0107: "

    'Access_ADwinSystem
    Private Const err_AC0201_InvalidProcessNumber As String = ": error AC0201: "

#End Region

    ''' <summary>
    ''' Des device und/oder prozess bezogene Daten eintragen, um diese param-los in die cmd starten zu können
    ''' </summary>
    ''' <remarks></remarks>
    Private Function Debug() As String()
        ' The local mode picks which argument set is returned. As written only the Access2ADwin
        ' branch runs, giving -PrjName, -Mode=Acc, -Sys and -ProcType. Get_InformationsOutOfArgs
        ' has no case for -Sys or -ProcType and skips them, so system and processor still come
        ' from ADwinC_Settings.xml.
        Dim mode As cProjectDatas.eMode = cProjectDatas.eMode.Access2ADwin
        Dim args() As String = Nothing
        ' The Gen branch adds -VS_INCS because Get_IncludePathsByVcParameter reads it in that
        ' mode. The Dbg branch passes only the mode, since that path needs no project.
        Select Case mode
            Case cProjectDatas.eMode.GenerateMakefile
                'ADwinC - Project1 Delete
                ReDim args(4)
                args(0) = "-PrjName=C:\Users\devuser\source\repos\ADwinC Project1Delete\ADwinC Project6 mit PRINTTTTTTT\ADwinC Project6 mit PRINTTTTTTT.vcxproj"
                args(1) = "-Mode=Gen"
                args(2) = "-Sys=Pro2"
                args(3) = "-ProcType=T12"
                args(4) = "-VS_INCS=C:\Users\devuser\source\repos\ADwinC Project1Delete\ADwinC Project6 mit PRINTTTTTTT\;C:\Users\devuser\source\repos\ADwinC Project1Delete\ADwinC Project6 mit PRINTTTTTTT\inc;C:\ADwin\ADwinC\Lib\Common\ARM\LIB\Include;C:\ADwin\ADwinC\Lib\Common\ARM\INCLUDE;C:\ADwin\ADwinC\Lib\Common\Includes;C:\ADwin\ADwinC\Lib\Pro2_T12;C:\ADwin\ADwinC\Lib\X_T121;C:\ADwin\ADwinC\Lib\Gold3_T12"
            Case cProjectDatas.eMode.Access2ADwin
                'ACCESS
                ReDim args(3)
                args(0) = "-PrjName=C:\Users\devuser\source\repos\ADwinC Project1Delete\ADwinC Project6 mit PRINTTTTTTT\ADwinC Project6 mit PRINTTTTTTT.vcxproj"
                args(1) = "-Mode=Acc"
                args(2) = "-Sys=Pro2"
                args(3) = "-ProcType=T12"
            Case cProjectDatas.eMode.Debug
                'DEBUG MODE from Visual Studio IDE Project
                ReDim args(0)
                args(0) = "-Mode=Dbg"
        End Select
        Return args
    End Function

    ''' <summary>
    ''' Entry point. It returns 0 on success, after the Dbg message box, or when an access error was
    ''' downgraded to a warning; it returns 2 for any other exception.
    ''' </summary>
    <STAThread>
    Public Function Main(ByVal args As String()) As Integer
        ' Created before the Try so the Catch can read m_Mode and m_Access2Hardware even when the
        ' failure happens during argument parsing.
        Dim ProjectDatas As New cProjectDatas
        Dim xmlSettings As New cADwinXmlSettings

        'Workaround to disable arguments through Properties of Visual VC Nmake Build Project

        If args.Count = 1 Then If args(0).ToUpper = "-SIMULATION" Then DEBUGMODE_DEVELOPER = True

        ' -SIMULATION is matched case-insensitively and only when it is the sole argument. When
        ' the flag is set, the real arguments are discarded and the hard-coded ones from Debug()
        ' are used instead.
        If DEBUGMODE_DEVELOPER = True Then
            args = Debug()
            Console.WriteLine(My.Application.Info.Title & ": The flag DEBUGMODE_DEVELOPER is activated!" _
                              & vbNewLine & "Please contact the responsible ADwin-developer." _
                              & vbNewLine & "Extern transfered Parameter will be ignored! This mode is just for Testing!")
        End If

        Try
            ' No arguments at all fails here with AL0001 and exit code 2, before the registry or
            ' any file is read.
            If args.Count = 0 Then
                Throw New Exception(My.Application.Info.Title & err_AL0001_NoTransferredArguments &
                                    " No parameters passed when the program is called!")
            End If

            ' Runs before either mode branch, so the superuser flag is known when the makefile
            ' text is written.
            LoadRegistryETCSettings()
            Get_InformationsOutOfArgs(args, ProjectDatas)
            ' Runs in every mode but Dbg, which has no project path, so ADwinC_Settings.xml must
            ' exist even for access. The system and processor read here drive both the makefile
            ' and the name of the file that is loaded.
            If ProjectDatas.m_Mode <> cProjectDatas.eMode.Debug Then Get_ADwinXmlSettings(xmlSettings, ProjectDatas)

            ' Settings were already read above, so both the Gen and the Acc branch can rely on
            ' system, processor, device number and autostart being valid.
            Select Case ProjectDatas.m_Mode
                Case cProjectDatas.eMode.GenerateMakefile
                    Dim MakefileDatas As New cMakefileDatas
                    Dim MakefileStringBuilder As New StringBuilder

                    ' Must run first. It stores the short system folder name that
                    ' Get_PathsThroughRegistryKey expands into a full path, and the suffix that
                    ' the library and define steps read.
                    Set_SystemProcessorSuffix(MakefileDatas, ProjectDatas, xmlSettings)

                    ' The build folder must exist before Get_ModesByADwinSettings writes
                    ' ADwinModes.txt into it. Its path also forms the object paths added for the
                    ' linker.
                    Create_BuildDirectory(MakefileDatas, ProjectDatas)
                    ' Loads the project file into m_ProjectReader. Later steps ask it for C files,
                    ' headers and text files.
                    Read_ProjectRessources(MakefileDatas, ProjectDatas)
                    Get_PathsThroughRegistryKey(KeyPfad_Registry, KeyName_Registry, MakefileDatas, ProjectDatas)
                    ' Must precede the library and ProcessConfig steps, which read the Process.h
                    ' and ProcessConfig.h folders found here. It also appends the project's C
                    ' files first, so they head both m_C_Datas and the linker list.
                    Get_SourceDatasAndIncludePathsByProjectFile(MakefileDatas, ProjectDatas)

                    ' Must run before the library step and Add_ProjectExternalLinkerPaths: debug
                    ' mode changes the wrapper object name and the libraries chosen there, and
                    ' print mode changes the print object.
                    Get_ModesByADwinSettings(MakefileDatas, ProjectDatas)
                    ' Runs while m_C_Datas still holds only project sources, so a dependencies
                    ' file can attach prerequisites to project files only.
                    Get_UserDependencies(MakefileDatas, ProjectDatas)

                    Get_ADwinCLibSourceAndObjectDatas(MakefileDatas, ProjectDatas)
                    Get_ProcessConfigDatas(MakefileDatas, ProjectDatas)
                    ' Needs m_ADwinC_Lib_Common_Includes from the registry step so it can replace
                    ' that prefix with its macro.
                    Get_IncludePathsByVcParameter(MakefileDatas, ProjectDatas)
                    ' Prebuilt libraries are appended last, after every compiled object in
                    ' m_List_DataPathsForLinker; Makefile_WriteMakros depends on that ordering.
                    Add_ProjectExternalLinkerPaths(MakefileDatas, ProjectDatas, xmlSettings)

                    ' The writers append to one StringBuilder in this order: macros, build rule,
                    ' object rules, clean, build_all. Because "build" is the first rule after the
                    ' macros, make uses it as the default target.
                    Makefile_WriteMakros(MakefileStringBuilder, MakefileDatas, ProjectDatas, xmlSettings)
                    Makefile_WriteSection_build(MakefileStringBuilder, MakefileDatas, ProjectDatas)
                    Makefile_WriteSection_datas(MakefileStringBuilder, MakefileDatas, ProjectDatas, xmlSettings)
                    Makefile_WriteSection_clean(MakefileStringBuilder, ProjectDatas)
                    Makefile_WriteSection_buildall(MakefileStringBuilder, ProjectDatas)

                    ' Overwrites any makefile from an earlier run. The file goes into the build
                    ' folder created above.
                    File.WriteAllText(MakefileDatas.m_Path_BuildedDatas & "\Makefile.mak", MakefileStringBuilder.ToString)
                    If ADwinSuperUser = True Then Console.WriteLine(vbTab & MakefileDatas.m_Path_BuildedDatas & "\Makefile.mak succesfully generated.")

                Case cProjectDatas.eMode.Access2ADwin
                    ' The Visual Basic compiler picks the Get_ProcessConfigDatas overload taking
                    ' cADwinXmlSettings from the argument type. That overload reads only the
                    ' process number.
                    Get_ProcessConfigDatas(xmlSettings, ProjectDatas)
                    ' With <DONOTACCESSTHEDEVICE> set to True no device call is made and Main
                    ' still returns 0.
                    If xmlSettings.m_DoNotAccessTheDevice = False Then Access_ADwinSystem(xmlSettings, ProjectDatas)

                Case cProjectDatas.eMode.Debug
                    System.Windows.Forms.MessageBox.Show("Debugging with Microsoft Visual Studio is not possible!",
                                                        "Debugging is not supported",
                                                        System.Windows.Forms.MessageBoxButtons.OK,
                                                        System.Windows.Forms.MessageBoxIcon.Information)
            End Select

        Catch ex As Exception

            'Nur bei Access-Errors, die in den Property-Seiten durch Buildevents als error bei Prebuild(Load) und postbuild(Start)
            'markiert sind, muessen in den Error-Modus umgewandelt werden!
            If ProjectDatas.m_Mode = cProjectDatas.eMode.Access2ADwin And ProjectDatas.m_Access2Hardware = True Then
                ' Reached only if the failure happened while Access_ADwinSystem had
                ' m_Access2Hardware set, i.e. during a driver call. Such errors become warnings
                ' and Main returns 0. For a message containing "Error number 25" the output is
                ' "Tool: warning 25: " followed by the full message.
                If Regex.IsMatch(ex.Message, "[eE]rror\s[nN]umber\s[0-9]+") Then
                    Dim str As String = Regex.Match(ex.Message, "[eE]rror\s[nN]umber\s[0-9]+").ToString
                    str = Regex.Match(str, "[0-9]+").ToString
                    Console.Error.WriteLine(My.Application.Info.Title & ": warning " & str & ": " & ex.Message)
                Else
                    Console.Error.WriteLine(My.Application.Info.Title & ": warning: " & ex.Message)
                End If
            Else
                ' Other errors already carry title and code in their message, so they are written
                ' unchanged to stderr.
                Console.Error.WriteLine(ex.Message)
                Return 2
            End If
        End Try

        Return 0
    End Function

    ''' <summary>
    ''' A missing ETC key leaves ADwinSuperUser False. A missing "User" value defaults to "" and
    ''' also gives False; only "adwinsuper" in any letter case enables it.
    ''' </summary>
    Private Sub LoadRegistryETCSettings()
        Dim RegKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Jäger Meßtechnik GmbH\ADwin\ETC")

        If RegKey Is Nothing = False Then
            ADwinSuperUser = CType(RegKey.GetValue("User", ""), String).ToUpper = "ADWINSUPER"
            RegKey.Close()
        End If

    End Sub

    ''' <summary>
    ''' Ermittlung der notwendigen Projektname, ob kompiliert oder zugegriffen werden (acces_hardware) soll,
    ''' relevanten processN-verzeichnisse, wenn sie nicht übergeben werden, ebenso relevanter prozess-suffix für hardwarezugriff
    ''' </summary>
    ''' <param name="ArgsArray"></param>
    ''' <param name="ProjectDatas"></param>
    ''' <remarks></remarks>
    Private Sub Get_InformationsOutOfArgs(ByVal ArgsArray As String(), ByRef ProjectDatas As cProjectDatas)

        Dim arg As String
        Dim index As Integer = 0

        'Ermittelung der Project-Pfade und Inc-Paths
        For Each arg In ArgsArray
            ' In Visual Basic, comparing a String with Nothing is also True for "", so both null
            ' and empty arguments are skipped.
            If arg = Nothing Then
                Continue For
            End If
            ' Select Case True takes the first prefix that matches. Arguments with no matching
            ' case, such as -Sys=, are ignored, and a repeated option overwrites the earlier
            ' value.
            Select Case True
                Case arg.ToUpper.StartsWith("-PRJNAME=")
                    ' Keeps everything after the first "=", so "-PrjName=C:\a=b\p.vcxproj" yields
                    ' "C:\a=b\p.vcxproj".
                    arg = arg.Remove(0, arg.IndexOf("=") + 1)
                    ' The project file must already exist here. Folder, base name and extension
                    ' are stored separately, and later steps rebuild the path as Combine(folder,
                    ' name & extension).
                    If IO.File.Exists(arg) = True Then
                        ProjectDatas.m_Path_Project = IO.Path.GetDirectoryName(arg)
                        ProjectDatas.m_Name_Project = IO.Path.GetFileNameWithoutExtension(arg)
                        ProjectDatas.m_Extension_ProjectFile = IO.Path.GetExtension(arg)
                        ' Allows only word characters, hyphens and spaces: "My Project-2" passes,
                        ' while "Proj.v2" fails because of the dot.
                        If Not Regex.IsMatch(ProjectDatas.m_Name_Project, "^[\w\-\ ]+$") Then
                            Throw New Exception(My.Application.Info.Title & err_AL0107_InvalidProjectName &
                                                "Project name contains invalid letters!")
                        End If
                    Else
                        Throw New Exception(My.Application.Info.Title & err_AL0101_PathNotExists &
                                                "Project path does not exist! Please check NMake build command line!")
                    End If

                Case arg.ToUpper.StartsWith("-MODE=")
                    arg = arg.Remove(0, arg.IndexOf("=") + 1)
                    ' The mode is matched case-insensitively, so "acc" and "ACC" are the same. Any
                    ' other value sets None and throws AL0102 at once.
                    Select Case arg.ToUpper
                        Case "GEN"
                            ProjectDatas.m_Mode = cProjectDatas.eMode.GenerateMakefile
                        Case "ACC"
                            ProjectDatas.m_Mode = cProjectDatas.eMode.Access2ADwin
                        Case "DBG"
                            ProjectDatas.m_Mode = cProjectDatas.eMode.Debug
                        Case Else
                            ProjectDatas.m_Mode = cProjectDatas.eMode.None
                            Throw New Exception(My.Application.Info.Title & err_AL0102_UnsupportedMode & arg &
                                                " is an unsupported mode! Check """ & IO.Path.Combine(ProjectDatas.m_Path_Project, Name_MainMakeFile) _
                                                & """!")
                    End Select

                ' Stored as one raw string. Get_IncludePathsByVcParameter splits it in Gen mode,
                ' and the Acc and Dbg cases below clear it.
                Case arg.ToUpper.StartsWith("-VS_INCS=")
                    arg = arg.Remove(0, arg.IndexOf("=") + 1)
                    ProjectDatas.m_IncludePaths = arg

            End Select
        Next

        ' Mode-specific checks run after the loop, so options may come in any order on the command
        ' line.
        Select Case ProjectDatas.m_Mode
            Case cProjectDatas.eMode.GenerateMakefile
                If ProjectDatas.m_Path_Project = Nothing Or ProjectDatas.m_Name_Project = Nothing Or ProjectDatas.m_Extension_ProjectFile = Nothing Then
                    Throw New Exception(My.Application.Info.Title & err_AL0101_PathNotExists &
                                            "Project path does not exit! Please check NMake build command line!")
                ElseIf IO.File.Exists(IO.Path.Combine(ProjectDatas.m_Path_Project, ProjectDatas.m_Name_Project & ProjectDatas.m_Extension_ProjectFile)) = False Then
                    Throw New Exception(My.Application.Info.Title & err_AL0105_VcxprojNotFound &
                                            """" & IO.Path.Combine(ProjectDatas.m_Path_Project, ProjectDatas.m_Name_Project & ProjectDatas.m_Extension_ProjectFile) & """ not found!")
                End If

            Case cProjectDatas.eMode.Access2ADwin
                ' Access needs no include paths, so any -VS_INCS value is discarded.
                ProjectDatas.m_IncludePaths = Nothing
                If ProjectDatas.m_Path_Project = Nothing Or ProjectDatas.m_Name_Project = Nothing Then
                    Throw New Exception(My.Application.Info.Title & err_AL0101_PathNotExists &
                                            "Project path does not exit! Please check NMake build command line!")
                ElseIf IO.File.Exists(IO.Path.Combine(ProjectDatas.m_Path_Project, ProjectDatas.m_Name_Project & ProjectDatas.m_Extension_ProjectFile)) = False Then
                    Throw New Exception(My.Application.Info.Title & err_AL0105_VcxprojNotFound &
                                                """" & IO.Path.Combine(ProjectDatas.m_Path_Project, ProjectDatas.m_Name_Project & ProjectDatas.m_Extension_ProjectFile) & """ not found!")
                End If

            ' Main skips reading the settings for Dbg, so clearing the project data here has no
            ' further effect.
            Case cProjectDatas.eMode.Debug
                ProjectDatas.m_Path_Project = Nothing
                ProjectDatas.m_Name_Project = Nothing
                ProjectDatas.m_IncludePaths = Nothing

            ' Any other mode clears the project data without raising an error here.
            Case Else
                ProjectDatas.m_Path_Project = Nothing
                ProjectDatas.m_Name_Project = Nothing
                ProjectDatas.m_IncludePaths = Nothing

        End Select

    End Sub

    ''' <summary>
    ''' The pieces alternate with String.Format placeholders. For a project C file the rendered
    ''' command is: gcc on "{path}\{name}", -o"$(BUILD_DIR)\{base}.o", $(COMPILE_C_OPTIONS), then
    ''' {3} {4} {5}{6} for warning flags, standard and optimisation options, include paths, and
    ''' defines.
    ''' </summary>
    Private Function initialize_rawCmd_CompileC() As String()
        Dim rawCmd(NumberElements_rawCmd_CompileC) As String

        rawCmd(0) = "arm-none-linux-gnueabihf-gcc """
        rawCmd(1) = "\"
        rawCmd(2) = """ -o""$(BUILD_DIR)\"
        rawCmd(3) = ".o"" $(COMPILE_C_OPTIONS) "
        rawCmd(4) = " " 'Standard include Paths (z.B. -I"C:\ADwin\ADwinC\Lib\Pro2_T12")
        rawCmd(5) = " " 'Include - Paths -> - I""  "" " => wird in weiterer funktion ergänzt
        Return rawCmd
    End Function

    ''' <summary>
    ''' Same layout as the C command but with $(COMPILE_S_OPTIONS), plus one more slot that inserts
    ''' -D__ASSEMBLY__ before the defines.
    ''' </summary>
    Private Function initialize_rawCmd_CompileS() As String()

        Dim rawCmd(NumberElements_rawCmd_CompileS) As String

        rawCmd(0) = "arm-none-linux-gnueabihf-gcc """
        rawCmd(1) = "\"
        rawCmd(2) = """ -o""$(BUILD_DIR)\"
        rawCmd(3) = ".o"" $(COMPILE_S_OPTIONS) "
        rawCmd(4) = " " 'Standard include Paths (z.B. -I"C:\ADwin\ADwinC\Lib\Pro2_T12")
        rawCmd(5) = " " 'Include - Paths -> - I""  "" " => wird in weiterer funktion ergänzt
        rawCmd(6) = " -D__ASSEMBLY__ "
        Return rawCmd
    End Function

    ''' <summary>
    ''' Identical to the C command except that it expands $(COMPILE_CPP_OPTIONS).
    ''' </summary>
    Private Function initialize_rawCmd_CompileCpp() As String()

        Dim rawCmd(NumberElements_rawCmd_CompileCpp) As String

        rawCmd(0) = "arm-none-linux-gnueabihf-gcc """
        rawCmd(1) = "\"
        rawCmd(2) = """ -o""$(BUILD_DIR)\"
        rawCmd(3) = ".o"" $(COMPILE_CPP_OPTIONS) "
        rawCmd(4) = " " 'Standard include Paths (z.B. -I"C:\ADwin\ADwinC\Lib\Pro2_T12")
        rawCmd(5) = " " 'Include - Paths -> - I""  "" " => wird in weiterer funktion ergänzt
        Return rawCmd
    End Function

    ''' <summary>
    ''' Rendered by Makefile_WriteSection_build into: ld ... -eproc_config
    ''' -Map="$(BUILD_DIR)\$(PROJ_NAME).bin.map" -o "$(PROJ_PATH)\$(PROJ_NAME).TC$(BIN_EXT)"
    ''' --start-group $(LINKER_DATAS) --end-group. The group makes ld search the listed archives
    ''' repeatedly, so their order does not decide symbol resolution.
    ''' </summary>
    Private Function initialize_rawCmd_Link() As String()
        Dim rawCmd(NumberElements_rawCmd_Link) As String

        rawCmd(0) = "arm-none-linux-gnueabihf-ld -pie -Bstatic -nostdlib -z noexecstack --gc-sections -eproc_config -Map="""
        rawCmd(1) = "\"
        rawCmd(2) = ".bin.map"" -o """
        rawCmd(3) = ".TC"
        rawCmd(4) = """ --start-group "
        rawCmd(5) = " --end-group"

        Return rawCmd
    End Function

    ''' <summary>
    ''' The leading "-" in a make recipe tells make to ignore a nonzero exit code of strip, so a
    ''' failed strip does not stop the build.
    ''' </summary>
    Private Function initialize_rawCmd_Strip() As String()
        Dim rawCmd(NumberElements_rawCmd_Strip) As String

        '0: 	"arm-none-linux-gnueabihf-strip --strip-all """ 
        '1: "$(BUILD_DIR)" & "\" & suffix_ProTC & ".bin"" "
        rawCmd(0) = "-arm-none-linux-gnueabihf-strip --strip-all """
        rawCmd(1) = ".TC"
        rawCmd(2) = """"

        Return rawCmd
    End Function

    ''' <summary>
    ''' Ermittelung der SystemType und ProcessorType abhängigen Suffix fuer Make-data name (mit processtype!!!)
    ''' SP_Suffix s << _sys_processortype
    ''' </summary>
    ''' <param name="ProjectDatas"></param>
    ''' <remarks></remarks>
    Private Sub Set_SystemProcessorSuffix(ByRef MakefileDatas As cMakefileDatas, ByRef ProjectDatas As cProjectDatas, ByVal xmlSettings As cADwinXmlSettings)
        'Definiert das System und den Processortyp.

        Dim SysProcSuffix As String = Nothing

        'Ermittel den Suffix des Systemtypes
        Select Case xmlSettings.m_ADwin_System
            ' The system sets both the suffix and the short library folder name, which
            ' Get_PathsThroughRegistryKey later expands (e.g. "Pro2" becomes
            ' {root}\ADwinC\Lib\Pro2).
            Case cADwinXmlSettings.eADwinSystem.ProII
                SysProcSuffix = suffix_Pro2
                MakefileDatas.m_ADwinC_Lib_System = "Pro2"
            Case cADwinXmlSettings.eADwinSystem.X
                SysProcSuffix = suffix_X
                MakefileDatas.m_ADwinC_Lib_System = "X"
            Case cADwinXmlSettings.eADwinSystem.GoldIII
                SysProcSuffix = suffix_Gold3
                MakefileDatas.m_ADwinC_Lib_System = "Gold3"
            Case Else
                Throw New Exception(My.Application.Info.Title & err_GE0101_UnsupportedSystem &
                                                    "Not supported ADwin-System! Check """ & IO.Path.Combine(ProjectDatas.m_Path_Project, Name_MainMakeFile) & """!")
        End Select

        'Ermittel den Suffix des Prozessortypes
        Select Case xmlSettings.m_ADwin_ProcessorType
            ' Only T12 and T121 are accepted. ProII with T121, for example, gives "_Pro2_T121".
            Case ProcessorType.T12
                SysProcSuffix += suffix_T12
            Case ProcessorType.T121
                SysProcSuffix += suffix_T121
            Case Else
                Throw New Exception(My.Application.Info.Title & err_GE0102_UnsupportedProcessor &
                                        "Not supported type of processor! Check """ & IO.Path.Combine(ProjectDatas.m_Path_Project, Name_MainMakeFile) & """!")
        End Select

        ' Every later use of m_Suffix_SystemProcessor keeps the leading underscore or strips it
        ' itself.
        MakefileDatas.m_Suffix_SystemProcessor = SysProcSuffix

    End Sub

    ''' <summary>
    ''' Build-Verzeichnis generieren, wenn es nicht existiert
    ''' </summary>
    ''' <param name="ProjectDatas"></param>
    ''' <remarks></remarks>
    Private Sub Create_BuildDirectory(ByRef MakefileDatas As cMakefileDatas, ByRef ProjectDatas As cProjectDatas)
        ' Directory.CreateDirectory also creates any missing parent folders.
        MakefileDatas.m_Path_BuildedDatas = IO.Path.Combine(ProjectDatas.m_Path_Project, "build")
        If IO.Directory.Exists(MakefileDatas.m_Path_BuildedDatas) = False Then
            IO.Directory.CreateDirectory(MakefileDatas.m_Path_BuildedDatas)
        End If
    End Sub

    Private Sub Read_ProjectRessources(ByRef MakefileDatas As cMakefileDatas, ByRef ProjectDatas As cProjectDatas)
        'vc project einlesen
        If IO.File.Exists(IO.Path.Combine(ProjectDatas.m_Path_Project, ProjectDatas.m_Name_Project & ProjectDatas.m_Extension_ProjectFile)) = False Then
            Throw New Exception(My.Application.Info.Title & err_GE0301_VcxprojNotFound &
                                                """" & IO.Path.Combine(ProjectDatas.m_Path_Project, ProjectDatas.m_Name_Project & ProjectDatas.m_Extension_ProjectFile) & """not found!")
        End If

        MakefileDatas.m_ProjectReader.Read(IO.Path.Combine(ProjectDatas.m_Path_Project, ProjectDatas.m_Name_Project & ProjectDatas.m_Extension_ProjectFile))
    End Sub

    Private Sub Get_PathsThroughRegistryKey(ByVal KeyPfad As String, ByVal KeyName As String, ByRef MakefileDatas As cMakefileDatas, ByRef ProjectDatas As cProjectDatas)
        Dim RegKey As RegistryKey = Nothing
        Dim KeyValue As String = Nothing
        Dim SysProcSuffix As String = Nothing

        'Subkey (Pfad zu Diesem Schlüssel) beginnt direkt ab HKEY_LOCAL_MACHINE
        RegKey = Registry.LocalMachine.OpenSubKey(KeyPfad)
        ' A missing key and a missing value both leave KeyValue as Nothing and lead to GE0401
        ' below.
        If RegKey IsNot Nothing Then KeyValue = CType(RegKey.GetValue(KeyName), String)
        If RegKey IsNot Nothing Then RegKey.Close()

        If KeyValue = Nothing Then
            Throw New Exception(My.Application.Info.Title & err_GE0401_NoRegistryKeyFound &
                                    "No registry key named """ & KeyName & """ exists!")
        Else

            ' Every ADwinC folder is derived from this one root. A root of C:\ADwin gives
            ' C:\ADwin\ADwinC\Lib\Common\Includes for the includes path.
            MakefileDatas.m_ADwinC_Lib = IO.Path.Combine(KeyValue, suffix_Lib)
            MakefileDatas.m_ADwinC_Lib_Common = IO.Path.Combine(KeyValue, suffix_Lib_Common)
            MakefileDatas.m_ADwinC_Lib_Common_Includes = IO.Path.Combine(KeyValue, suffix_Lib_Common_Includes)
            MakefileDatas.m_ADwinC_Lib_Common_Sources = IO.Path.Combine(KeyValue, suffix_Lib_Common_Sources)
            MakefileDatas.m_ADwinC_Lib_Common_Arm_Include = IO.Path.Combine(KeyValue, suffix_Lib_Common_ARM_Include)
            MakefileDatas.m_ADwinC_Lib_Common_Arm_Lib = IO.Path.Combine(KeyValue, suffix_Lib_Common_ARM_Lib)
            MakefileDatas.m_ADwinC_Lib_Common_Arm_Lib_Include = IO.Path.Combine(KeyValue, suffix_Lib_Common_ARM_Lib_Include)
            MakefileDatas.m_ADwinC_Linker_Error_Parser = IO.Path.Combine(KeyValue, suffix_ADwinC_Linker_Error_Parser)

        End If

        If MakefileDatas.m_Suffix_SystemProcessor.StartsWith("_") Then
            SysProcSuffix = MakefileDatas.m_Suffix_SystemProcessor.Remove(0, 1)
        Else
            SysProcSuffix = MakefileDatas.m_Suffix_SystemProcessor
        End If

        ' Expands the short name stored by Set_SystemProcessorSuffix. Calling this method a second
        ' time would append the already expanded path again, so it runs once per makefile.
        MakefileDatas.m_ADwinC_Lib_System = IO.Path.Combine(KeyValue, suffix_Lib, MakefileDatas.m_ADwinC_Lib_System)

        'Exists-Check mit Fehlerausgabe
        If IO.Directory.Exists(MakefileDatas.m_ADwinC_Lib) = False Then
            ' The existence checks run in this order and stop at the first missing folder. Each
            ' folder keeps its own error code regardless of that order.
            Throw New Exception(My.Application.Info.Title & err_GE0402_ADwinCLibNotFound &
                                "The path """ & MakefileDatas.m_ADwinC_Lib & """ does not exist!")
        End If

        If IO.Directory.Exists(MakefileDatas.m_ADwinC_Lib_Common) = False Then
            Throw New Exception(My.Application.Info.Title & err_GE0406_ADwinCLibCommonNotFound &
                                "The path """ & MakefileDatas.m_ADwinC_Lib_Common & """ does not exist!")
        End If

        If IO.Directory.Exists(MakefileDatas.m_ADwinC_Lib_Common_Includes) = False Then
            Throw New Exception(My.Application.Info.Title & err_GE0409_ADwinCLibCommonIncludesNotFound &
                                "The path """ & MakefileDatas.m_ADwinC_Lib_Common_Includes & """ does not exist!")
        End If

        If IO.Directory.Exists(MakefileDatas.m_ADwinC_Lib_Common_Sources) = False Then
            Throw New Exception(My.Application.Info.Title & err_GE0410_ADwinCLibCommonSourcesNotFound &
                                "The path """ & MakefileDatas.m_ADwinC_Lib_Common_Sources & """ does not exist!")
        End If

        If IO.Directory.Exists(MakefileDatas.m_ADwinC_Lib_Common_Arm_Include) = False Then
            Throw New Exception(My.Application.Info.Title & err_GE0403_ADwinCLibCommonArmIncludeNotFound &
                                "The path """ & MakefileDatas.m_ADwinC_Lib_Common_Arm_Include & """ does not exist!")
        End If

        If IO.Directory.Exists(MakefileDatas.m_ADwinC_Lib_Common_Arm_Lib) = False Then
            Throw New Exception(My.Application.Info.Title & err_GE0404_ADwinCLibCommonArmLibNotFound &
                                "The path """ & MakefileDatas.m_ADwinC_Lib_Common_Arm_Lib & """ does not exist!")
        End If

        If IO.Directory.Exists(MakefileDatas.m_ADwinC_Lib_Common_Arm_Lib_Include) = False Then
            Throw New Exception(My.Application.Info.Title & err_GE0405_ADwinCLibCommonArmLibIncludeNotFound &
                               "The path """ & MakefileDatas.m_ADwinC_Lib_Common_Arm_Lib_Include & """ does not exist!")
        End If

        If IO.Directory.Exists(MakefileDatas.m_ADwinC_Lib_System) = False Then
            Throw New Exception(My.Application.Info.Title & err_GE0407_AdwincLibSystemProcessorNotFound &
                                "The path """ & MakefileDatas.m_ADwinC_Lib_System & """ does not exist!")
        End If

        ' Checked as a file, not a folder, because the link recipe executes it.
        If IO.File.Exists(MakefileDatas.m_ADwinC_Linker_Error_Parser) = False Then
            Throw New Exception(My.Application.Info.Title & err_GE0408_AdwincLinkerErrorParserNotFound &
                                "The executable """ & MakefileDatas.m_ADwinC_Linker_Error_Parser & """ does not exist!")
        End If

    End Sub

    ''' <summary>
    ''' Collects the compiler include folders from the headers, finds where Process.h and
    ''' ProcessConfig.h live, and turns each project C file into a cCDatas with a paired linker
    ''' entry.
    ''' </summary>
    Private Sub Get_SourceDatasAndIncludePathsByProjectFile(ByRef MakefileDatas As cMakefileDatas, ByRef ProjectDatas As cProjectDatas)

        Dim data As cMakefileDatas.cCDatas
        Dim tmpFilename As String = Nothing
        Dim tmpDirname As String = Nothing
        Dim tmpString As String = Nothing

        Dim doesIncPathAlreadyExists As Boolean
        Dim ProcessHExists As Boolean = False
        Dim ProcessConfigHExists As Boolean = False
        Dim ProcessCppExists As Boolean = False
        Dim checkPathsRelativeToProject As Boolean = True

        Dim C_Files As List(Of String) = MakefileDatas.m_ProjectReader.GetCFiles
        Dim H_Files As List(Of String) = MakefileDatas.m_ProjectReader.GetHFiles
        Dim Inc_Paths As List(Of String) = MakefileDatas.m_ProjectReader.GetIncludePaths

        For Each hFile As String In H_Files
            doesIncPathAlreadyExists = False

            tmpDirname = Path.GetDirectoryName(hFile) 'Ordnerpfad der Datei (ohne Dateiname)

            ' A drive letter followed by a backslash anywhere in the folder, e.g. "C:\ext\inc",
            ' marks it as absolute. Otherwise the folder is taken as relative to the project.
            If Regex.IsMatch(tmpDirname, "[A-Za-z]:\\") = True Then
                checkPathsRelativeToProject = False
            Else
                checkPathsRelativeToProject = True
            End If

            ' A relative folder "inc" counts as already listed when the list holds
            ' "$(PROJ_PATH)\inc". An absolute folder must match its list entry exactly.
            For Each IncPath As String In MakefileDatas.m_List_IncludePathsForCompiler
                If checkPathsRelativeToProject = True And ("$(PROJ_PATH)\" & tmpDirname) = IncPath _
                    Or checkPathsRelativeToProject = False And tmpDirname = IncPath Then
                    doesIncPathAlreadyExists = True
                    Exit For
                End If
            Next

            If doesIncPathAlreadyExists = True Then
                doesIncPathAlreadyExists = False
            Else
                ' A relative "inc" becomes C:\P\inc when combined and then "$(PROJ_PATH)\inc", so
                ' the makefile does not embed the project location.
                If checkPathsRelativeToProject = True Then
                    tmpString = Path.Combine(ProjectDatas.m_Path_Project, tmpDirname)
                    tmpString = tmpString.Replace(ProjectDatas.m_Path_Project, "$(PROJ_PATH)")
                    MakefileDatas.m_List_IncludePathsForCompiler.Add(tmpString)
                Else
                    MakefileDatas.m_List_IncludePathsForCompiler.Add(tmpDirname)
                End If
            End If

            ' The folders are stored as written in the project file, usually relative. If a name
            ' occurs more than once, the last listed header wins.
            If Path.GetFileName(hFile) = "Process.h" Then
                ProcessHExists = True
                MakefileDatas.m_Path_ProcessH = tmpDirname
            ElseIf Path.GetFileName(hFile) = Name_ProcessConfigH Then
                ProcessConfigHExists = True
                MakefileDatas.m_Path_ProcessConfigH = tmpDirname
            End If
        Next

        ' Both headers are mandatory. They are checked only after all headers have been scanned,
        ' so their order in the project file does not matter.
        If ProcessHExists = False Then
            Throw New Exception(My.Application.Info.Title & err_GE0501_NoProcessH &
                                "The file ""Process.h"" does not exist in project!")
        End If
        If ProcessConfigHExists = False Then
            Throw New Exception(My.Application.Info.Title & err_GE0502_NoProcessConfigH &
                                "The file ""ProcessConfig.h"" does not exist in project!")
        End If

        ' No duplicate check is made: two files named main.c in different folders both produce
        ' $(BUILD_DIR)\main.o.
        For Each cFile As String In C_Files
            data = New cMakefileDatas.cCDatas

            'Den Namen der Datei herausfiltern (so wird der Name der Datei über Dateiendung definiert)
            data.m_Name = Path.GetFileName(cFile)

            tmpDirname = Path.GetDirectoryName(cFile)

            If Regex.IsMatch(tmpDirname, "[A-Za-z]:\\") = True Then
                tmpString = tmpDirname
            Else
                tmpString = Path.Combine(ProjectDatas.m_Path_Project, tmpDirname)
            End If

            ' Absolute paths under the project and relative ones both end up starting with
            ' $(PROJ_PATH); absolute paths elsewhere stay unchanged.
            data.m_Path = tmpString.Replace(ProjectDatas.m_Path_Project, "$(PROJ_PATH)")
            data.m_IsLibData = False

            ' The object name keeps the text up to the first dot and adds "o": "main.c" gives
            ' "main.o", and "a.b.c" gives "a.o". Each entry is added together with its cCDatas,
            ' which keeps the two lists aligned.
            MakefileDatas.m_List_DataPathsForLinker.Add(Path.Combine(MakefileDatas.m_Path_BuildedDatas, data.m_Name.Remove(data.m_Name.IndexOf(".") + 1) & "o"))

            MakefileDatas.m_C_Datas.Add(data)
        Next

    End Sub

    Private Sub Get_IncludePathsByVcParameter(ByRef MakefileDatas As cMakefileDatas, ByRef ProjectDatas As cProjectDatas)

        'Einlesen der incs durch -VS_INCS
        Dim IncArray() As String 'Temp array
        Dim tmpPathExistiert As Boolean = False

        ' Only a value containing at least one ";" is processed; a single path without a semicolon
        ' adds nothing. In Gen mode -VS_INCS must be passed, because a missing value makes the
        ' Contains call throw, which Main reports as an error.
        If ProjectDatas.m_IncludePaths.Contains(";") = True Then
            IncArray = ProjectDatas.m_IncludePaths.Split(";")
            For Each item In IncArray
                item = item.Trim
                'Letzten Backslash entfernen (unschöner Check)
                If item.EndsWith("\") Then item = item.Remove(item.LastIndexOf("\"))
                If item = Nothing Then Continue For  'durch das Remove kann ein leerer String entstehen!

                ' With project C:\P, the value "C:\P\;C:\P\inc;{root}\ADwinC\Lib\Common\Includes"
                ' gives -I"$(PROJ_PATH)" -I"$(PROJ_PATH)\inc"
                ' -I"$(ADWIN_C_LIB_COMMON_INCLUDES_PATH)". Only the first matching prefix is
                ' replaced.
                If item.Contains(ProjectDatas.m_Path_Project) Then
                    item = item.Replace(ProjectDatas.m_Path_Project, "$(PROJ_PATH)")
                ElseIf item.Contains(MakefileDatas.m_ADwinC_Lib_Common_Includes) Then
                    item = item.Replace(MakefileDatas.m_ADwinC_Lib_Common_Includes, "$(ADWIN_C_LIB_COMMON_INCLUDES_PATH)")
                End If

                MakefileDatas.m_Userdefined_VcIncludes = String.Concat(MakefileDatas.m_Userdefined_VcIncludes, "-I""" & item & """ ")

            Next

            ' Removes the trailing space left after the last -I entry.
            MakefileDatas.m_Userdefined_VcIncludes = MakefileDatas.m_Userdefined_VcIncludes.Trim
        End If

    End Sub

    ''' <summary>
    ''' Reads the four compile-mode flags from ADwinC_Settings.xml into cMakefileDatas and mirrors
    ''' the matching lines into build\ADwinModes.txt.
    ''' </summary>
    Private Sub Get_ModesByADwinSettings(ByVal MakefileDatas As cMakefileDatas, ByVal ProjectDatas As cProjectDatas)
        Dim ModeSettingsList As New List(Of String)
        Dim Line As String = Nothing
        Dim Value As String = Nothing
        Dim sb_ModeSettings As New StringBuilder
        Dim ConfigSettingsLines() As String
        Dim ConfigStatusSettings() As String
        Dim Compare As Boolean = True

        sb_ModeSettings.Clear()
        ModeSettingsList.Clear()

        If IO.File.Exists(IO.Path.Combine(ProjectDatas.m_Path_Project, Name_ADwinSettings)) = False Then
            Throw New Exception(My.Application.Info.Title & err_GE0601_NoAdwincSettings &
                                       "The file """ & IO.Path.Combine(ProjectDatas.m_Path_Project, Name_ADwinSettings) & """ does not exist!")
        End If

        'Einlesen der Datei Zeile für Zeile
        ConfigSettingsLines = IO.File.ReadAllLines(IO.Path.Combine(ProjectDatas.m_Path_Project, Name_ADwinSettings))
        For Each Line In ConfigSettingsLines
            Line = Line.Trim

            Select Case True
                ' The tag and its value are uppercased before parsing. Boolean.Parse accepts
                ' "TRUE" or "FALSE" in any case, so
                ' <CompileWithStacktest>true</CompileWithStacktest> is valid.
                Case Line.ToUpper.StartsWith("<COMPILEWITHSTACKTEST>")
                    Value = Line.ToUpper.Replace("<COMPILEWITHSTACKTEST>", "").Replace("</COMPILEWITHSTACKTEST>", "").Trim
                    If Not Value.ToUpper = "TRUE" And Not Value.ToUpper = "FALSE" Then
                        Throw New Exception(My.Application.Info.Title & err_GE0602_WrongFormatCompileStacktest &
                           """COMPILEWITHSTACKTEST"" must be True or False! Check """ & IO.Path.Combine(ProjectDatas.m_Path_Project, Name_ADwinSettings) & """!")
                    End If
                    MakefileDatas.m_CompileWithStacktest = Boolean.Parse(Value)
                    ' The list and the StringBuilder hold the trimmed original line, not the
                    ' uppercased one, in file order. That is the text compared with and written to
                    ' ADwinModes.txt.
                    ModeSettingsList.Add(Line)
                    sb_ModeSettings.AppendLine(Line)

                Case Line.ToUpper.StartsWith("<COMPILEWITHDEBUGMODE>")
                    Value = Line.ToUpper.Replace("<COMPILEWITHDEBUGMODE>", "").Replace("</COMPILEWITHDEBUGMODE>", "").Trim
                    If Not Value.ToUpper = "TRUE" And Not Value.ToUpper = "FALSE" Then
                        Throw New Exception(My.Application.Info.Title & err_GE0603_WrongFormatCompileDebug &
                                            """COMPILEWITHDEBUGMODE"" must be True or False! Check """ & IO.Path.Combine(ProjectDatas.m_Path_Project, Name_ADwinSettings) & """!")
                    End If
                    MakefileDatas.m_CompileWithDebugMode = Boolean.Parse(Value)
                    ModeSettingsList.Add(Line)
                    sb_ModeSettings.AppendLine(Line)

                Case Line.ToUpper.StartsWith("<COMPILEWITHTIMINGINFORMATION>")
                    Value = Line.ToUpper.Replace("<COMPILEWITHTIMINGINFORMATION>", "").Replace("</COMPILEWITHTIMINGINFORMATION>", "").Trim
                    If Not Value.ToUpper = "TRUE" And Not Value.ToUpper = "FALSE" Then
                        Throw New Exception(My.Application.Info.Title & err_GE0604_WrongFormatCompileTiming &
                                            """COMPILEWITHTIMINGINFORMATION"" must be True or False! Check """ & IO.Path.Combine(ProjectDatas.m_Path_Project, Name_ADwinSettings) & """!")
                    End If
                    MakefileDatas.m_CompileWithTimingInformation = Boolean.Parse(Value)
                    ModeSettingsList.Add(Line)
                    sb_ModeSettings.AppendLine(Line)

                Case Line.ToUpper.StartsWith("<COMPILEWITHPRINTMODE>")
                    Value = Line.ToUpper.Replace("<COMPILEWITHPRINTMODE>", "").Replace("</COMPILEWITHPRINTMODE>", "").Trim
                    If Not Value.ToUpper = "TRUE" And Not Value.ToUpper = "FALSE" Then
                        Throw New Exception(My.Application.Info.Title & err_GE0603_WrongFormatCompileDebug &
                                            """COMPILEWITHPRINTMODE"" must be True or False! Check """ & IO.Path.Combine(ProjectDatas.m_Path_Project, Name_ADwinSettings) & """!")
                    End If
                    MakefileDatas.m_CompileWithPrintMode = Boolean.Parse(Value)
                    ModeSettingsList.Add(Line)
                    sb_ModeSettings.AppendLine(Line)
            End Select
        Next

        ' m_Path_BuildedDatas is already absolute, so Path.Combine drops the project path and the
        ' file is build\ADwinModes.txt.
        If File.Exists(IO.Path.Combine(ProjectDatas.m_Path_Project, MakefileDatas.m_Path_BuildedDatas, Name_ADwinModes)) Then

            ConfigStatusSettings = File.ReadAllLines(IO.Path.Combine(ProjectDatas.m_Path_Project, MakefileDatas.m_Path_BuildedDatas, Name_ADwinModes))

            ' The file is rewritten only when the line count or any line differs. Its timestamp
            ' therefore changes only when the modes change, and only then do the library sources
            ' that depend on it rebuild.
            If ConfigStatusSettings.Count = ModeSettingsList.Count Then
                For i = 0 To ConfigStatusSettings.Count - 1
                    If Not ConfigStatusSettings(i) = ModeSettingsList(i) Then
                        Compare = False
                        Exit For
                    End If
                Next

                If Compare = False Then
                    File.WriteAllText(IO.Path.Combine(ProjectDatas.m_Path_Project, MakefileDatas.m_Path_BuildedDatas, Name_ADwinModes), sb_ModeSettings.ToString)
                End If

            Else
                File.WriteAllText(IO.Path.Combine(ProjectDatas.m_Path_Project, MakefileDatas.m_Path_BuildedDatas, Name_ADwinModes), sb_ModeSettings.ToString)
            End If

        Else
            File.WriteAllText(IO.Path.Combine(ProjectDatas.m_Path_Project, MakefileDatas.m_Path_BuildedDatas, Name_ADwinModes), sb_ModeSettings.ToString)
        End If

    End Sub

    ''' <summary>
    ''' Attaches user-declared header dependencies to project C files, so their object rules get
    ''' real prerequisites instead of a phony target.
    ''' </summary>
    Private Sub Get_UserDependencies(ByVal MakefileDatas As cMakefileDatas, ByVal ProjectDatas As cProjectDatas)
        Dim textFiles As New List(Of String)
        Dim UserDependencies() As String
        Dim Line As String = Nothing
        Dim filename As String = Nothing
        Dim dependencies As String = Nothing

        textFiles = MakefileDatas.m_ProjectReader.GetTextFiles
        For Each Item In textFiles
            ' Only the first text file in the project whose name contains "DEPENDENCIES.TXT" is
            ' used; the Exit For at the end stops the search.
            If Item.ToUpper.Contains("DEPENDENCIES.TXT") Then
                UserDependencies = File.ReadAllLines(Path.Combine(ProjectDatas.m_Path_Project, Item))
                For Each Line In UserDependencies
                    ' A line has the form "main.c: inc\a.h; C:\ext\b.h". Lines starting with "#"
                    ' are comments. The name before the colon is not trimmed and must equal
                    ' cData.m_Name exactly, so "main.c : x" matches nothing.
                    If Line.Contains(":") And Not Line.Trim.StartsWith("#") Then
                        'extract filename
                        filename = Line.Substring(0, Line.IndexOf(":"))

                        'extract dependencies
                        dependencies = Line.Remove(0, Line.IndexOf(":") + 1).Trim
                        Dim arr() As String = dependencies.Split(";")

                        'attached the dependencies to the cCdata(s) of C-Files 
                        For Each cData As cMakefileDatas.cCDatas In MakefileDatas.m_C_Datas
                            'search for fitted filename
                            If cData.m_Name = filename Then
                                For Each Dependency As String In arr
                                    If Not Dependency = Nothing Then
                                        Dependency = Dependency.Trim
                                        ' Resolution order: relative to the project gives
                                        ' "$(PROJ_PATH)\inc\a.h"; an absolute path inside the
                                        ' project gets its prefix replaced; any other existing
                                        ' absolute file is kept as written. A dependency that
                                        ' exists nowhere is dropped without a message.
                                        If File.Exists(ProjectDatas.m_Path_Project & Dependency) = True Or
                                            File.Exists(ProjectDatas.m_Path_Project & "\" & Dependency) = True Then
                                            Dependency = Path.Combine("$(PROJ_PATH)\", Dependency.TrimStart("\"c))
                                            cData.m_Dependencies.Add(Dependency)
                                        ElseIf Dependency.Contains(ProjectDatas.m_Path_Project) = True And
                                            File.Exists(Dependency) = True Then
                                            Dependency = Dependency.Replace(ProjectDatas.m_Path_Project, "$(PROJ_PATH)")
                                            cData.m_Dependencies.Add(Dependency)
                                        ElseIf File.Exists(Dependency) = True Then
                                            cData.m_Dependencies.Add(Dependency)
                                        End If
                                    End If
                                Next
                                ' Stops at the first C file with a matching name, so duplicate
                                ' names receive the dependencies only once.
                                Exit For
                            End If
                        Next
                    End If
                Next
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds the three mandatory library sources from Common\Sources as compiled items and the
    ''' system-specific wrapper object as a prebuilt linker input, then checks that all four were
    ''' found.
    ''' </summary>
    Private Sub Get_ADwinCLibSourceAndObjectDatas(ByRef MakefileDatas As cMakefileDatas, ByRef ProjectDatas As cProjectDatas)
        Dim data As cMakefileDatas.cCDatas
        Dim tmpString As String = Nothing
        Dim SP_Suffix As Object = Nothing
        Dim System_C_Exists As Boolean = False
        Dim Process_All_S_Exists As Boolean = False
        Dim SystemFunctions_C_Exists As Boolean = False
        Dim ADwinC_HL_O_Exists As Boolean = False
        Dim ADwinWrapper_O_Exists As Boolean = False
        Dim ADwinAdvancedWrapper_O_Exists As Boolean = False
        Dim ADwinDataC_C_Exists As Boolean = False

        If MakefileDatas.m_Suffix_SystemProcessor.StartsWith("_") Then
            SP_Suffix = MakefileDatas.m_Suffix_SystemProcessor.Remove(0, 1)
        Else
            SP_Suffix = MakefileDatas.m_Suffix_SystemProcessor
        End If

        ' The order of the library items follows Directory.GetFiles and is not defined. Every item
        ' gets its linker entry in the same step, which keeps the lists aligned whatever the
        ' order.
        For Each libFile In IO.Directory.GetFiles(MakefileDatas.m_ADwinC_Lib_Common_Sources, "*")
            Select Case IO.Path.GetFileName(libFile).ToUpper
                Case Name_System_C.ToUpper
                    data = New cMakefileDatas.cCDatas
                    data.m_Name = IO.Path.GetFileName(libFile)
                    data.m_Path = IO.Path.GetDirectoryName(libFile)
                    data.m_IsLibData = True

                    'Add Dependencies
                    data.m_Dependencies.Add("$(ADWIN_C_LIB_COMMON_INCLUDES_PATH)\System.h")
                    data.m_Dependencies.Add("$(PROJ_CNF_PATH)\ProcessConfig.h")
                    data.m_Dependencies.Add("$(BUILD_DIR)\ADwinModes.txt")

                    'Add Pfade für Compiler (-I macro)
                    If MakefileDatas.m_Path_ProcessH <> MakefileDatas.m_Path_ProcessConfigH Then
                        data.m_IncludesForCompiler.Add("$(PROJ_PATH)\" & MakefileDatas.m_Path_ProcessConfigH)
                    End If
                    data.m_IncludesForCompiler.Add("$(PROJ_PATH)\" & MakefileDatas.m_Path_ProcessH)
                    data.m_IncludesForCompiler.Add("$(ADWIN_C_LIB_COMMON_INCLUDES_PATH)")
                    data.m_IncludesForCompiler.Add(MakefileDatas.m_ADwinC_Lib_Common_Arm_Include)
                    data.m_IncludesForCompiler.Add(MakefileDatas.m_ADwinC_Lib_Common_Arm_Lib_Include)

                    'Add C-Data
                    MakefileDatas.m_C_Datas.Add(data)

                    ' The object name is derived from the source name as for project files:
                    ' "System.c" gives build\System.o.
                    MakefileDatas.m_List_DataPathsForLinker.Add(Path.Combine(MakefileDatas.m_Path_BuildedDatas, data.m_Name.Remove(data.m_Name.IndexOf(".") + 1) & "o"))

                    System_C_Exists = True

                Case Name_ProcessAll_S.ToUpper
                    data = New cMakefileDatas.cCDatas
                    data.m_Name = IO.Path.GetFileName(libFile)
                    data.m_Path = IO.Path.GetDirectoryName(libFile)
                    data.m_IsLibData = True

                    'Add Dependencies
                    data.m_Dependencies.Add("$(PROJ_CNF_PATH)\ProcessConfig.h")
                    data.m_Dependencies.Add("$(BUILD_DIR)\ADwinModes.txt")

                    'Add Pfade für Compiler (-I macro)
                    data.m_IncludesForCompiler.Add("$(PROJ_PATH)\" & MakefileDatas.m_Path_ProcessConfigH)
                    data.m_IncludesForCompiler.Add("$(ADWIN_C_LIB_COMMON_INCLUDES_PATH)")

                    'Add C-Data
                    MakefileDatas.m_C_Datas.Add(data)

                    MakefileDatas.m_List_DataPathsForLinker.Add(Path.Combine(MakefileDatas.m_Path_BuildedDatas, data.m_Name.Remove(data.m_Name.IndexOf(".") + 1) & "o"))

                    Process_All_S_Exists = True

                Case Name_SystemFunctions_C.ToUpper
                    data = New cMakefileDatas.cCDatas
                    data.m_Name = IO.Path.GetFileName(libFile)
                    data.m_Path = IO.Path.GetDirectoryName(libFile)
                    data.m_IsLibData = True

                    'Add Dependencies
                    data.m_Dependencies.Add("$(PROJ_CNF_PATH)\ProcessConfig.h")

                    'Add Pfade für Compiler (-I macro)
                    If MakefileDatas.m_Path_ProcessH <> MakefileDatas.m_Path_ProcessConfigH Then
                        data.m_IncludesForCompiler.Add("$(PROJ_PATH)\" & MakefileDatas.m_Path_ProcessConfigH)
                    End If
                    data.m_IncludesForCompiler.Add("$(PROJ_PATH)\" & MakefileDatas.m_Path_ProcessH)
                    data.m_IncludesForCompiler.Add(MakefileDatas.m_ADwinC_Lib_System.Replace(MakefileDatas.m_ADwinC_Lib_Common, "$(ADWIN_C_LIB_COMMON_INCLUDES_PATH)"))
                    data.m_IncludesForCompiler.Add("$(ADWIN_C_LIB_COMMON_INCLUDES_PATH)")
                    data.m_IncludesForCompiler.Add(MakefileDatas.m_ADwinC_Lib_Common_Arm_Include)
                    data.m_IncludesForCompiler.Add(MakefileDatas.m_ADwinC_Lib_Common_Arm_Lib_Include)

                    'Add C-Data
                    MakefileDatas.m_C_Datas.Add(data)

                    MakefileDatas.m_List_DataPathsForLinker.Add(Path.Combine(MakefileDatas.m_Path_BuildedDatas, data.m_Name.Remove(data.m_Name.IndexOf(".") + 1) & "o"))

                    SystemFunctions_C_Exists = True

            End Select
        Next

        ' In debug mode "_Pro2_T12" becomes "_Pro2_T12_dbg" and selects the debug wrapper object.
        tmpString = MakefileDatas.m_Suffix_SystemProcessor
        If MakefileDatas.m_CompileWithDebugMode = True Then
            tmpString = String.Concat(tmpString, "_dbg")
        End If

        ' The wrapper goes only into the linker list, not into m_C_Datas. Because this loop runs
        ' after all library sources were added, the wrapper lies beyond the compiled-object range
        ' Makefile_WriteMakros rewrites and is emitted with its path.
        For Each objFile In IO.Directory.GetFiles(MakefileDatas.m_ADwinC_Lib_System, "*.o")
            Select Case IO.Path.GetFileName(objFile).ToUpper
                Case Name_ADwin_Wrapper_O.Replace("<System_Processor>", tmpString).ToUpper
                    ' The absolute system folder is replaced by $(ADWIN_C_LIB_PATH), which
                    ' Makefile_WriteMakros defines with that same folder.
                    MakefileDatas.m_List_DataPathsForLinker.Add(objFile.Replace(MakefileDatas.m_ADwinC_Lib_System, "$(ADWIN_C_LIB_PATH)"))
                    ADwinWrapper_O_Exists = True
            End Select
        Next

        'Lib parts check
        If System_C_Exists = False Then Throw New _
            Exception(My.Application.Info.Title & err_GE0801_NoSystem &
                                                    """" & IO.Path.Combine(MakefileDatas.m_ADwinC_Lib_Common_Sources, Name_System_C) & """ does not exist!")
        If Process_All_S_Exists = False Then Throw New _
            Exception(My.Application.Info.Title & err_GE0802_NoProcessAll &
                                                    """" & IO.Path.Combine(MakefileDatas.m_ADwinC_Lib_Common_Sources, Name_ProcessAll_S) & """ does not exist!")
        If SystemFunctions_C_Exists = False Then Throw New _
            Exception(My.Application.Info.Title & err_GE0803_NoSystemFunctions &
                                                    """" & IO.Path.Combine(MakefileDatas.m_ADwinC_Lib_Common_Sources, Name_SystemFunctions_C) & """ does not exist!")
        If ADwinWrapper_O_Exists = False Then Throw New _
            Exception(My.Application.Info.Title & err_GE0805_NoAdwinWrapper &
                                                    """" & IO.Path.Combine(MakefileDatas.m_ADwinC_Lib_System, Name_ADwin_Wrapper_O.Replace("<System_Processor>", MakefileDatas.m_Suffix_SystemProcessor)) & """ does not exist!")

    End Sub

    ''' <summary>
    ''' Reads ProcessConfig.h from the folder found in the project file and takes the process number
    ''' and optimisation level from its #define lines.
    ''' </summary>
    Private Sub Get_ProcessConfigDatas(ByRef MakefileDatas As cMakefileDatas, ByRef ProjectDatas As cProjectDatas)
        Dim lines() As String = IO.File.ReadAllLines(Path.Combine(ProjectDatas.m_Path_Project, MakefileDatas.m_Path_ProcessConfigH, Name_ProcessConfigH))

        For Each Line In lines
            If Regex.IsMatch(Line, "^\s*#define\s+") = True Then 'Nur #define verarbeiten!
                ' For "#define CFG_PROCESS_NO 3 // Process 3", group 2 is "CFG_PROCESS_NO" and
                ' group 3 is "3"; the value stops at whitespace or a slash. When a name is defined
                ' more than once, the last definition wins.
                Dim matches As MatchCollection = Regex.Matches(Line, "(^\s*#define\s+(\S+)\s+)([^\s\/]+)")
                Dim match_requiredGroups As Integer = 4

                For Each Match As Match In matches
                    If Not Match.Groups.Count = match_requiredGroups Then
                        Continue For
                    End If

                    Select Case Match.Groups(2).Value ' = e.g. define ADWIN_PROCESSNO 1 // Prozess 1
                        Case defineProcessConfig_ProcessNo
                            ProjectDatas.m_ProcessNo = Match.Groups(3).Value

                        Case defineProcessConfig_CompilerOptimization
                            ' Level 4 gives "Os" and 5 gives "Ofast". Any value outside 0 to 5
                            ' leaves m_CompilerOptimizing unset, which fails below.
                            Select Case Match.Groups(3).Value ' = e.g. define CFG_COMPILER_OPTIMIZATION_LEVEL 2 // 0=-O0, 1=-O1, ...
                                Case "0"
                                    MakefileDatas.m_CompilerOptimizing = "O0"
                                Case "1"
                                    MakefileDatas.m_CompilerOptimizing = "O1"
                                Case "2"
                                    MakefileDatas.m_CompilerOptimizing = "O2"
                                Case "3"
                                    MakefileDatas.m_CompilerOptimizing = "O3"
                                Case "4"
                                    MakefileDatas.m_CompilerOptimizing = "Os"
                                Case "5"
                                    MakefileDatas.m_CompilerOptimizing = "Ofast"
                            End Select
                    End Select
                Next
            End If
        Next

        ' The optimisation level is checked before the process number, so a file lacking both
        ' reports GE0901.
        If MakefileDatas.m_CompilerOptimizing = Nothing Then
            Throw New Exception(My.Application.Info.Title & err_GE0901_InvalidCompilerOptimization &
                                "Invalid value for compiler optimization in ""ProcessConfig.h""!")
        ElseIf ProjectDatas.m_ProcessNo = Nothing Then
            Throw New Exception(My.Application.Info.Title & err_GE0902_InvalidProcessNumber &
                                "Invalid process number in ""ProcessConfig.h""!")
        End If

    End Sub

    ''' <summary>
    ''' Appends the prebuilt objects and archives for the chosen system, processor and modes after
    ''' every compiled object.
    ''' </summary>
    Private Sub Add_ProjectExternalLinkerPaths(ByRef MakefileDatas As cMakefileDatas, ByRef ProjectDatas As cProjectDatas, ByVal xmlSettings As cADwinXmlSettings)

        ' ProII links two prebuilt objects, X and GoldIII one each, all from the Common\Sources
        ' folder.
        Select Case xmlSettings.m_ADwin_System
            Case cADwinXmlSettings.eADwinSystem.ProII
                MakefileDatas.m_List_DataPathsForLinker.Add("$(ADWIN_C_LIB_COMMON_SOURCES_PATH)\" & linkerData_TC)
                MakefileDatas.m_List_DataPathsForLinker.Add("$(ADWIN_C_LIB_COMMON_SOURCES_PATH)\" & linkerData_ADwinPro2TDrvLibArm)
            Case cADwinXmlSettings.eADwinSystem.X
                MakefileDatas.m_List_DataPathsForLinker.Add("$(ADWIN_C_LIB_COMMON_SOURCES_PATH)\" & linkerData_ADwin_X_Lib_1)
            Case cADwinXmlSettings.eADwinSystem.GoldIII
                MakefileDatas.m_List_DataPathsForLinker.Add(IO.Path.Combine("$(ADWIN_C_LIB_COMMON_SOURCES_PATH)\" & linkerData_ADwinGold3Lib))
            Case Else
                Throw New Exception(My.Application.Info.Title & err_GE1101_UnsupportedSystem &
                                    "Not supported ADwin-System! Check """ & IO.Path.Combine(ProjectDatas.m_Path_Project, Name_MainMakeFile) & """!")
        End Select

        ' Debug mode selects systemlibproc.a (T12) or systemlibproc.1.a (T121); otherwise the _C
        ' variants are used. Both processors use the same libc, libm, libh and modif archives.
        Select Case xmlSettings.m_ADwin_ProcessorType
            Case ProcessorType.T12
                If MakefileDatas.m_CompileWithDebugMode = True Then
                    MakefileDatas.m_List_DataPathsForLinker.Add("$(ADWIN_C_LIB_COMMON_ARM_LIB_PATH)\" & linkerData_systemlibproc)
                Else
                    MakefileDatas.m_List_DataPathsForLinker.Add("$(ADWIN_C_LIB_COMMON_ARM_LIB_PATH)\" & linkerData_systemlibproc_C)
                End If
                MakefileDatas.m_List_DataPathsForLinker.Add(IO.Path.Combine("$(ADWIN_C_LIB_COMMON_ARM_LIB_PATH)\", linkerData_libc_T12ld))
                MakefileDatas.m_List_DataPathsForLinker.Add(IO.Path.Combine("$(ADWIN_C_LIB_COMMON_ARM_LIB_PATH)\", linkerData_libm_T12))
                MakefileDatas.m_List_DataPathsForLinker.Add(IO.Path.Combine("$(ADWIN_C_LIB_COMMON_ARM_LIB_PATH)\", linkerData_libh_T12))
                MakefileDatas.m_List_DataPathsForLinker.Add(IO.Path.Combine("$(ADWIN_C_LIB_COMMON_ARM_LIB_PATH)\", linkerData_modif))

            Case ProcessorType.T121
                If MakefileDatas.m_CompileWithDebugMode = True Then
                    MakefileDatas.m_List_DataPathsForLinker.Add("$(ADWIN_C_LIB_COMMON_ARM_LIB_PATH)\" & linkerData_systemlibproc_1)
                Else
                    MakefileDatas.m_List_DataPathsForLinker.Add("$(ADWIN_C_LIB_COMMON_ARM_LIB_PATH)\" & linkerData_systemlibproc_C_1)
                End If
                MakefileDatas.m_List_DataPathsForLinker.Add(IO.Path.Combine("$(ADWIN_C_LIB_COMMON_ARM_LIB_PATH)\", linkerData_libc_T12ld))
                MakefileDatas.m_List_DataPathsForLinker.Add(IO.Path.Combine("$(ADWIN_C_LIB_COMMON_ARM_LIB_PATH)\", linkerData_libm_T12))
                MakefileDatas.m_List_DataPathsForLinker.Add(IO.Path.Combine("$(ADWIN_C_LIB_COMMON_ARM_LIB_PATH)\", linkerData_libh_T12))
                MakefileDatas.m_List_DataPathsForLinker.Add(IO.Path.Combine("$(ADWIN_C_LIB_COMMON_ARM_LIB_PATH)\", linkerData_modif))
            Case Else
                Throw New Exception(My.Application.Info.Title & err_GE1102_UnsupportedProcessor &
                                        "Not supported type of processor! Check """ & IO.Path.Combine(ProjectDatas.m_Path_Project, Name_MainMakeFile) & """!")
        End Select

        ' Debug objects: ADwinDebug_e.o and ADwinData_C_dbg.o in debug mode, otherwise
        ' ADwinDebug.o and ADwinData_C.o.
        If MakefileDatas.m_CompileWithDebugMode = True Then
            MakefileDatas.m_List_DataPathsForLinker.Add(IO.Path.Combine("$(ADWIN_C_LIB_COMMON_SOURCES_PATH)\" & Name_ADwinDebug & "_e.o"))
            MakefileDatas.m_List_DataPathsForLinker.Add(IO.Path.Combine("$(ADWIN_C_LIB_COMMON_SOURCES_PATH)\" & Name_ADwinData_c & "_dbg.o"))
        Else
            MakefileDatas.m_List_DataPathsForLinker.Add(IO.Path.Combine("$(ADWIN_C_LIB_COMMON_SOURCES_PATH)\" & Name_ADwinDebug & ".o"))
            MakefileDatas.m_List_DataPathsForLinker.Add(IO.Path.Combine("$(ADWIN_C_LIB_COMMON_SOURCES_PATH)\" & Name_ADwinData_c & ".o"))
        End If

        ' Print mode picks ADwinPrint_e.o instead of ADwinPrint.o.
        If MakefileDatas.m_CompileWithPrintMode Then
            MakefileDatas.m_List_DataPathsForLinker.Add(IO.Path.Combine("$(ADWIN_C_LIB_COMMON_SOURCES_PATH)\" & Name_ADwinPrint & "_e.o"))
        Else
            MakefileDatas.m_List_DataPathsForLinker.Add(IO.Path.Combine("$(ADWIN_C_LIB_COMMON_SOURCES_PATH)\" & Name_ADwinPrint & ".o"))
        End If

    End Sub

    ''' <summary>
    ''' Writes the macro block every later rule refers to, including the quoted LINKER_DATAS list
    ''' and BIN_EXT, the process-dependent extension of the linked file.
    ''' </summary>
    Private Sub Makefile_WriteMakros(ByVal strBuilder As StringBuilder, ByVal MakefileDatas As cMakefileDatas, ByVal ProjectDatas As cProjectDatas, ByVal xmlSettings As cADwinXmlSettings)
        Dim ProcessNumberHexSuffix As String = Nothing
        Dim LinkerDatas As String = Nothing
        Dim BinExt_ProcessNumber As String = Nothing

        ' The first m_C_Datas.Count entries of m_List_DataPathsForLinker are the objects compiled
        ' from m_C_Datas, added in the same order. They are rewritten into the build folder by
        ' cutting at the last backslash or slash, so "...\build\main.o" becomes "$(BUILD_DIR)\main.o".
        ' Later entries are prebuilt library paths and are quoted unchanged. A linker entry added
        ' without its m_C_Datas partner shifts this alignment.
        For i = 0 To MakefileDatas.m_List_DataPathsForLinker.Count - 1
            ' Each entry is quoted, with a trailing space except on the last, e.g.
            ' "$(BUILD_DIR)\main.o" "$(ADWIN_C_LIB_COMMON_ARM_LIB_PATH)\modif.a".
            If Not i > MakefileDatas.m_C_Datas.Count - 1 Then
                If i < MakefileDatas.m_List_DataPathsForLinker.Count - 1 Then
                    LinkerDatas = String.Concat(LinkerDatas, """$(BUILD_DIR)", MakefileDatas.m_List_DataPathsForLinker.Item(i).Remove(0, MakefileDatas.m_List_DataPathsForLinker.Item(i).LastIndexOfAny("\/")), """ ")
                Else
                    LinkerDatas = String.Concat(LinkerDatas, """$(BUILD_DIR)", MakefileDatas.m_List_DataPathsForLinker.Item(i).Remove(0, MakefileDatas.m_List_DataPathsForLinker.Item(i).LastIndexOfAny("\/")), """")
                End If
            Else
                If i < MakefileDatas.m_List_DataPathsForLinker.Count - 1 Then
                    LinkerDatas = String.Concat(LinkerDatas, """", MakefileDatas.m_List_DataPathsForLinker.Item(i), """ ")
                Else
                    LinkerDatas = String.Concat(LinkerDatas, """", MakefileDatas.m_List_DataPathsForLinker.Item(i), """")
                End If
            End If
        Next

        'ADwin Processor Type
        Select Case xmlSettings.m_ADwin_ProcessorType
            ' For T12, process 10 gives "0", 11 to 15 give one hex digit of number minus one (11
            ' gives "A", 15 gives "E"), and any other number is used as is (3 gives "3").
            ' Access_ADwinSystem computes the same suffix to find the file, so the two must stay
            ' identical.
            Case ProcessorType.T12
                If CDbl(ProjectDatas.m_ProcessNo) = 10 Then
                    BinExt_ProcessNumber = "0"
                ElseIf CDbl(ProjectDatas.m_ProcessNo) > 10 And CDbl(ProjectDatas.m_ProcessNo) <= 15 Then
                    ' Subtracting 1 from the string makes Visual Basic convert it to Double first:
                    ' "11" - 1 = 10, and Hex gives "A".
                    BinExt_ProcessNumber = Hex(ProjectDatas.m_ProcessNo - 1).ToUpper
                Else
                    BinExt_ProcessNumber = ProjectDatas.m_ProcessNo
                End If

            ' For T121 the same digit gets a "1" in front: process 3 gives "13", 10 gives "10",
            ' and 12 gives "1B".
            Case ProcessorType.T121
                If CDbl(ProjectDatas.m_ProcessNo) = 10 Then
                    BinExt_ProcessNumber = "10"
                ElseIf CDbl(ProjectDatas.m_ProcessNo) > 10 And CDbl(ProjectDatas.m_ProcessNo) <= 15 Then
                    BinExt_ProcessNumber = "1" & Hex(ProjectDatas.m_ProcessNo - 1).ToUpper
                Else
                    BinExt_ProcessNumber = "1" & ProjectDatas.m_ProcessNo
                End If
            ' Any other processor is treated like T12, although Set_SystemProcessorSuffix already
            ' rejects processors other than T12 and T121.
            Case Else
                If CDbl(ProjectDatas.m_ProcessNo) = 10 Then
                    BinExt_ProcessNumber = "0"
                ElseIf CDbl(ProjectDatas.m_ProcessNo) > 10 And CDbl(ProjectDatas.m_ProcessNo) <= 15 Then
                    BinExt_ProcessNumber = Hex(ProjectDatas.m_ProcessNo - 1).ToUpper
                Else
                    BinExt_ProcessNumber = ProjectDatas.m_ProcessNo
                End If
        End Select

        'Fix Content
        strBuilder.AppendLine("# This file was created automatically on " & Date.Now & ".")
        strBuilder.AppendLine("")

        ' Absolute folders from the registry step. The rules and command lines refer to them only
        ' through these macro names.
        strBuilder.AppendLine("ADWIN_C_LIB_COMMON_INCLUDES_PATH = " & MakefileDatas.m_ADwinC_Lib_Common_Includes)
        strBuilder.AppendLine("ADWIN_C_LIB_COMMON_SOURCES_PATH = " & MakefileDatas.m_ADwinC_Lib_Common_Sources)
        strBuilder.AppendLine("ADWIN_C_LIB_PATH = " & MakefileDatas.m_ADwinC_Lib_System)
        strBuilder.AppendLine("ADWIN_C_LIB_COMMON_ARM_LIB_PATH = " & MakefileDatas.m_ADwinC_Lib_Common_Arm_Lib)
        strBuilder.AppendLine("ADWIN_LINKER_ERROR_PARSER = " & MakefileDatas.m_ADwinC_Linker_Error_Parser)

        ' The linked file is $(PROJ_PATH)\$(PROJ_NAME).TC$(BIN_EXT); for process 3 on T12 that is
        ' "Name.TC3".
        strBuilder.AppendLine("BIN_EXT = " & BinExt_ProcessNumber)
        strBuilder.AppendLine("COMP_OPT = " & MakefileDatas.m_CompilerOptimizing)
        strBuilder.AppendLine("")

        strBuilder.AppendLine("PROJ_NAME = " & ProjectDatas.m_Name_Project)
        strBuilder.AppendLine("PROJ_PATH = " & ProjectDatas.m_Path_Project)
        strBuilder.AppendLine("PROJ_CNF_PATH = $(PROJ_PATH)\" & MakefileDatas.m_Path_ProcessConfigH)
        ' Must match Create_BuildDirectory, which creates "build" under the project folder.
        strBuilder.AppendLine("BUILD_DIR = $(PROJ_PATH)\build")
        strBuilder.AppendLine("")

        ' WNO_FLAGS_C is passed to the library C and library CPP compiles; WNO_FLAGS_CPP is not
        ' referenced by the rules written here.
        strBuilder.AppendLine("WNO_FLAGS_C = -Wno-unused-variable -Wno-unused-but-set-variable -Wno-uninitialized -Wno-unused-label -Wno-parentheses -Wno-strict-aliasing -Wstrict-prototypes")
        strBuilder.AppendLine("WNO_FLAGS_CPP = -Wno-unused-variable -Wno-unused-but-set-variable -Wno-uninitialized -Wno-unused-label -Wno-parentheses -Wno-strict-aliasing")

        ' -fstack-usage makes gcc write a .su file next to each object; the clean rule deletes
        ' those.
        strBuilder.AppendLine("COMPILE_C_OPTIONS = -g -pipe -fPIC -c -mfpu=vfpv3 -mfloat-abi=softfp -fno-common -ffixed-r8 " _
                              & "-marm -march=armv7-a -mabi=aapcs-linux -mno-thumb-interwork -ffreestanding -fno-builtin " _
                              & "-nostdinc -fno-stack-protector -fstack-usage -Wall -fno-delete-null-pointer-checks")

        strBuilder.AppendLine("COMPILE_S_OPTIONS = -g -pipe -c -mfpu=vfpv3 -mfloat-abi=softfp -fno-common -ffixed-r8 " _
                              & "-marm -march=armv7-a -mabi=aapcs-linux -mno-thumb-interwork -ffreestanding -fno-builtin " _
                              & "-nostdinc")

        strBuilder.AppendLine("COMPILE_CPP_OPTIONS = -g -pipe -fPIC -c -mfpu=vfpv3 -mfloat-abi=softfp -fno-common -ffixed-r8 " _
                              & "-marm -march=armv7-a -mabi=aapcs-linux -mno-thumb-interwork -ffreestanding -fno-builtin " _
                              & "-nostdinc -fno-stack-protector -fstack-usage -Wall -fno-delete-null-pointer-checks")

        ' Empty when -VS_INCS held no semicolon; the compile lines then expand it to nothing.
        strBuilder.AppendLine("VC_INCLUDE_PATHS = " & MakefileDatas.m_Userdefined_VcIncludes)

        strBuilder.AppendLine("LINKER_DATAS = " & LinkerDatas)
        strBuilder.AppendLine("")
    End Sub

    ''' <summary>
    ''' Writes the default "build" target, whose prerequisite is the linked .TC file, followed by
    ''' the link and strip recipe.
    ''' </summary>
    Private Sub Makefile_WriteSection_build(ByVal strBuilder As StringBuilder, ByVal MakefileDatas As cMakefileDatas, ByVal ProjectDatas As cProjectDatas)
        Dim DataName As String = Nothing
        Dim rawCmd_linker() As String = initialize_rawCmd_Link()
        Dim rawCmd_strip() As String = initialize_rawCmd_Strip()

        strBuilder.AppendLine("build: " & """" & "$(PROJ_PATH)\$(PROJ_NAME)" & ".TC$(BIN_EXT)" & """")
        strBuilder.AppendLine("")
        strBuilder.Append("""" & "$(PROJ_PATH)\$(PROJ_NAME)" & ".TC$(BIN_EXT)" & """" & ": ")

        ' Items with dependencies appear as "$(BUILD_DIR)\x.o"; items without appear as the bare
        ' name "x.o". These names must match the targets Makefile_WriteSection_datas writes
        ' character for character. m_C_Datas is never empty here, since the library step requires
        ' three entries.
        For i = 0 To MakefileDatas.m_C_Datas.Count - 1
            ' The base name is the text before the first dot, so "main.c" gives "main".
            DataName = MakefileDatas.m_C_Datas.Item(i).m_Name.Remove(MakefileDatas.m_C_Datas.Item(i).m_Name.IndexOf("."))
            If MakefileDatas.m_C_Datas.Item(i).m_Dependencies.Count > 0 Then
                If i < MakefileDatas.m_C_Datas.Count - 1 Then
                    strBuilder.Append("""" & "$(BUILD_DIR)\" & DataName & ".o" & """" & " ")
                Else
                    strBuilder.AppendLine("""" & "$(BUILD_DIR)\" & DataName & ".o" & """")
                End If
            Else
                If i < MakefileDatas.m_C_Datas.Count - 1 Then
                    strBuilder.Append("""" & DataName & ".o" & """" & " ")
                Else
                    strBuilder.AppendLine("""" & DataName & ".o" & """")
                End If
            End If
        Next

        If ADwinSuperUser = False Then
            strBuilder.AppendLine(vbTab & "@echo Linking files")
        End If
        ' Placeholders: {0} build folder, {1} project name, {2} output path without extension, {3}
        ' BIN_EXT, {4} $(LINKER_DATAS), {5} the pipe into the linker error parser. "2>&1" sends
        ' ld's errors through the parser as well.
        strBuilder.AppendLine(vbTab &
                              If(ADwinSuperUser = True, "", "@") &
                              String.Format(rawCmd_linker(0) &
                               "{0}" & rawCmd_linker(1) &
                               "{1}" & rawCmd_linker(2) &
                               "{2}" & rawCmd_linker(3) &
                               "{3}" & rawCmd_linker(4) &
                               "{4}" & rawCmd_linker(5) &
                               "{5}", "$(BUILD_DIR)",
                               "$(PROJ_NAME)", "$(PROJ_PATH)\$(PROJ_NAME)",
                               "$(BIN_EXT)", "$(LINKER_DATAS)", " 2>&1 | $(ADWIN_LINKER_ERROR_PARSER)"))

        ' Strips the same file the linker just wrote, e.g.
        ' "$(PROJ_PATH)\$(PROJ_NAME).TC$(BIN_EXT)".
        strBuilder.AppendLine(vbTab &
                              If(ADwinSuperUser = True, "", "@") &
                              String.Format(rawCmd_strip(0) &
                               "{0}" & rawCmd_strip(1) &
                               "{1}" & rawCmd_strip(2), "$(PROJ_PATH)\$(PROJ_NAME)", "$(BIN_EXT)"))
        strBuilder.AppendLine("")

    End Sub

    ''' <summary>
    ''' Writes one rule per item in m_C_Datas: a prerequisite line, an optional echo, and a compile
    ''' command built from the matching rawCmd template.
    ''' </summary>
    Private Sub Makefile_WriteSection_datas(ByVal strBuilder As StringBuilder, ByVal MakefileDatas As cMakefileDatas, ByVal ProjectDatas As cProjectDatas, ByVal xmlSettings As cADwinXmlSettings)
        Dim rawCmd_CompileC() As String = initialize_rawCmd_CompileC()
        Dim rawCmd_CompileCpp() As String = initialize_rawCmd_CompileCpp()
        Dim rawCmd_CompileS() As String = initialize_rawCmd_CompileS()
        Dim Datapath As String = Nothing
        Dim SystemProcessor_macro As String = Nothing
        Dim Modes_macro As String = Nothing

        'DEFINE Macros vorbereiten
        If MakefileDatas.m_Suffix_SystemProcessor.StartsWith("_") Then
            SystemProcessor_macro = "-D__" & MakefileDatas.m_Suffix_SystemProcessor.Remove(0, 1).ToUpper & "__"
        Else
            SystemProcessor_macro = "-D__" & MakefileDatas.m_Suffix_SystemProcessor.ToUpper & "__"
        End If

        ' The flags are added in a fixed order; with stack test and debug set, Modes_macro becomes
        ' " -D__MODE_STACKTEST__ -D__MODE_DEBUG__" after the trim below, with one leading space.
        ' With no mode set it stays Nothing and adds no text.
        If MakefileDatas.m_CompileWithStacktest = True Then Modes_macro += "-D__MODE_STACKTEST__ "
        If MakefileDatas.m_CompileWithTimingInformation = True Then Modes_macro += "-D__MODE_TIMING_ANALYSER__ "
        If MakefileDatas.m_CompileWithDebugMode = True Then Modes_macro += "-D__MODE_DEBUG__ "
        If MakefileDatas.m_CompileWithPrintMode = True Then Modes_macro += "-D__MODE_DEBUG_PRINT__"

        'Disable dismatch through "add of multiple spaces" inside macros
        If Not Modes_macro = Nothing Then Modes_macro = " " & Modes_macro.Trim

        For Each data In MakefileDatas.m_C_Datas
            ' For library items m_Path is the absolute Common\Sources folder; for project items it
            ' already starts with $(PROJ_PATH).
            Datapath = IO.Path.Combine(data.m_Path, data.m_Name)

            'Compile-Datei-Name: Datapath
            If data.m_IsLibData = True Then
                ' Library rules always get a real target in $(BUILD_DIR), because each library
                ' item is given at least one dependency in Get_ADwinCLibSourceAndObjectDatas.
                strBuilder.Append("""" & "$(BUILD_DIR)\" & data.m_Name.Remove(data.m_Name.IndexOf(".")) & ".o" & """: " & """" & Datapath.Replace(MakefileDatas.m_ADwinC_Lib_Common_Sources, "$(ADWIN_C_LIB_COMMON_SOURCES_PATH)") & """ ")
            Else
                ' A project file with dependencies gets a file target in $(BUILD_DIR). One without
                ' gets a bare, .PHONY-declared name with no prerequisites, so make treats it as
                ' out of date and recompiles it whenever the link target is built.
                If data.m_Dependencies.Count > 0 Then
                    strBuilder.Append("""" & "$(BUILD_DIR)\" & data.m_Name.Remove(data.m_Name.IndexOf(".")) & ".o" & """: " & """" & Datapath & """ ")
                Else
                    strBuilder.AppendLine(".PHONY: """ & data.m_Name.Remove(data.m_Name.IndexOf(".")) & ".o" & """")
                    strBuilder.Append("""" & data.m_Name.Remove(data.m_Name.IndexOf(".")) & ".o" & """:")
                End If

            End If

            ' The source path is already on the line, so only the declared dependencies follow,
            ' quoted and space-separated.
            If data.m_Dependencies.Count > 0 Then
                'Dependencies
                For GL = 0 To data.m_Dependencies.Count - 1
                    If GL < data.m_Dependencies.Count - 1 Then
                        strBuilder.Append("""" & data.m_Dependencies(GL) & """ ")
                    Else
                        strBuilder.AppendLine("""" & data.m_Dependencies(GL) & """")
                    End If
                Next
            Else
                strBuilder.AppendLine("")
            End If

            ' Library items use the fixed-flag writers; a library file with any other extension
            ' gets a prerequisite line but no command.
            If data.m_IsLibData = True Then
                'if in lib dir, use lib compile options pointing to the /lib/common/ADwinC
                Select Case IO.Path.GetExtension(data.m_Name).ToUpper
                    Case ".C"
                        Makefile_WriteLibDatas_C(strBuilder, data, SystemProcessor_macro, Modes_macro)
                    Case ".S"
                        Makefile_WriteLibDatas_S(strBuilder, data, SystemProcessor_macro, Modes_macro)
                    Case ".CPP"
                        Makefile_WriteLibDatas_CPP(strBuilder, data, SystemProcessor_macro, Modes_macro)
                End Select
            Else

                'if not in the lib dir then use unlib compile options
                Select Case IO.Path.GetExtension(data.m_Name).ToUpper
                    Case ".C"
                        If ADwinSuperUser = False Then
                            strBuilder.AppendLine(vbTab & "@echo Compile: " & IO.Path.Combine(data.m_Path, data.m_Name))
                        End If
                        ' The regex collapses every run of two or more spaces into one, removing
                        ' the gaps left by empty template slots and by empty macros.
                        strBuilder.AppendLine(vbTab &
                             If(ADwinSuperUser = True, "", "@") &
                              Regex.Replace(String.Format(rawCmd_CompileC(0) &
                               "{0}" & rawCmd_CompileC(1) &
                               "{1}" & rawCmd_CompileC(2) &
                               "{2}" & rawCmd_CompileC(3) &
                               "{3}" & rawCmd_CompileC(4) &
                               "{4}" & rawCmd_CompileC(5) &
                               "{5}{6}", data.m_Path, data.m_Name,
                                            data.m_Name.Remove(data.m_Name.IndexOf(".")),
                                            "-Wno-unknown-pragmas",
                                            "-std=gnu11 -$(COMP_OPT)",
                                            "$(VC_INCLUDE_PATHS) ", SystemProcessor_macro & Modes_macro), "[ ]{2,}", " "))

                    ' Assembly sources take the optimisation level but no -std flag, and
                    ' -D__ASSEMBLY__ precedes the system and mode defines.
                    Case ".S"
                        If ADwinSuperUser = False Then
                            strBuilder.AppendLine(vbTab & "@echo Compile: " & IO.Path.Combine(data.m_Path, data.m_Name))
                        End If
                        strBuilder.AppendLine(vbTab &
                              If(ADwinSuperUser = True, "", "@") &
                              Regex.Replace(String.Format(rawCmd_CompileS(0) &
                               "{0}" & rawCmd_CompileS(1) &
                               "{1}" & rawCmd_CompileS(2) &
                               "{2}" & rawCmd_CompileS(3) &
                               "{3}" & rawCmd_CompileS(4) &
                               "{4}" & rawCmd_CompileS(5) &
                               "{5}" & rawCmd_CompileS(6) &
                               "{6}", data.m_Path, data.m_Name,
                                            data.m_Name.Remove(data.m_Name.IndexOf(".")),
                                            "-Wno-unknown-pragmas",
                                            "-$(COMP_OPT)",
                                            "$(VC_INCLUDE_PATHS)", SystemProcessor_macro & Modes_macro), "[ ]{2,}", " "))

                    Case ".CPP"
                        If ADwinSuperUser = False Then
                            strBuilder.AppendLine(vbTab & "@echo Compile: " & IO.Path.Combine(data.m_Path, data.m_Name))
                        End If
                        strBuilder.AppendLine(vbTab &
                              If(ADwinSuperUser = True, "", "@") &
                              Regex.Replace(String.Format(rawCmd_CompileCpp(0) &
                               "{0}" & rawCmd_CompileCpp(1) &
                               "{1}" & rawCmd_CompileCpp(2) &
                               "{2}" & rawCmd_CompileCpp(3) &
                               "{3}" & rawCmd_CompileCpp(4) &
                               "{4}" & rawCmd_CompileCpp(5) &
                               "{5}{6}", data.m_Path, data.m_Name,
                                            data.m_Name.Remove(data.m_Name.IndexOf(".")),
                                            "-Wno-unknown-pragmas",
                                            "-$(COMP_OPT)",
                                            "$(VC_INCLUDE_PATHS) ", SystemProcessor_macro & Modes_macro), "[ ]{2,}", " "))

                    ' Any other extension, such as ".cc", stops generation with GE1401 before the
                    ' makefile is written.
                    Case Else
                        Throw New Exception(My.Application.Info.Title & err_GE1401_UnsupportedSourceFile &
                           "Not supported type of source-data for compiling!")
                End Select
            End If
            ' A blank line separates the rules.
            strBuilder.AppendLine("")
        Next

    End Sub

    ''' <summary>
    ''' Library C files always build with -Os and their own -I list, ignoring COMP_OPT and
    ''' VC_INCLUDE_PATHS, so the project's optimisation setting does not affect them. The spaces are
    ''' not collapsed, which leaves harmless double spaces in the command.
    ''' </summary>
    Private Sub Makefile_WriteLibDatas_C(ByVal strBuilder As System.Text.StringBuilder, ByVal DataC As cMakefileDatas.cCDatas, ByVal macro_SystemProcessor As String, ByVal macro_Modes As String)
        Dim rawCmd_CompileC As String() = initialize_rawCmd_CompileC()

        Dim includes As String = ""
        For i = 0 To DataC.m_IncludesForCompiler.Count - 1
            If i < DataC.m_IncludesForCompiler.Count - 1 Then
                includes = String.Concat(includes, "-I""" & DataC.m_IncludesForCompiler.Item(i) & """ ")
            Else
                includes = String.Concat(includes, "-I""" & DataC.m_IncludesForCompiler.Item(i) & """")
            End If
        Next

        ' Renders as gcc "{lib folder}\System.c" -o"$(BUILD_DIR)\System.o" $(COMPILE_C_OPTIONS)
        ' $(WNO_FLAGS_C) -Os -I"..." followed by the defines.
        strBuilder.AppendLine(vbTab &
                              If(ADwinSuperUser = True, "", "@") &
                              String.Format(rawCmd_CompileC(0) &
                                "{0}" & rawCmd_CompileC(1) &
                                "{1}" & rawCmd_CompileC(2) &
                                "{2}" & rawCmd_CompileC(3) &
                                "{3}" & rawCmd_CompileC(4) &
                                "{4}" & rawCmd_CompileC(5) &
                                "{5}{6}", DataC.m_Path, DataC.m_Name,
                                             DataC.m_Name.Remove(DataC.m_Name.IndexOf(".")),
                                             "$(WNO_FLAGS_C)",
                                             "-Os",
                                             includes & " ", macro_SystemProcessor & macro_Modes))
    End Sub

    Private Sub Makefile_WriteLibDatas_S(ByVal strBuilder As System.Text.StringBuilder, ByVal DataC As cMakefileDatas.cCDatas, ByVal macro_SystemProcessor As String, ByVal macro_Modes As String)
        Dim rawCmd_CompileS As String() = initialize_rawCmd_CompileS()

        Dim includes As String = ""
        For i = 0 To DataC.m_IncludesForCompiler.Count - 1
            If i < DataC.m_IncludesForCompiler.Count - 1 Then
                includes = String.Concat(includes, "-I""" & DataC.m_IncludesForCompiler.Item(i) & """ ")
            Else
                includes = String.Concat(includes, "-I""" & DataC.m_IncludesForCompiler.Item(i) & """")
            End If
        Next

        ' Skips template slot 4, so -Os follows $(COMPILE_S_OPTIONS) directly, then the includes,
        ' then -D__ASSEMBLY__ and the defines; no warning flags are passed.
        strBuilder.AppendLine(vbTab &
                              If(ADwinSuperUser = True, "", "@") &
                              String.Format(rawCmd_CompileS(0) &
                                "{0}" & rawCmd_CompileS(1) &
                                "{1}" & rawCmd_CompileS(2) &
                                "{2}" & rawCmd_CompileS(3) &
                                "{3}" & rawCmd_CompileS(5) &
                                "{4}" & rawCmd_CompileS(6) &
                                "{5}", DataC.m_Path, DataC.m_Name,
                                             DataC.m_Name.Remove(DataC.m_Name.IndexOf(".")),
                                             "-Os",
                                             includes, macro_SystemProcessor & macro_Modes))
    End Sub

    ''' <summary>
    ''' Same layout as the library C writer, with $(COMPILE_CPP_OPTIONS) and the C warning set
    ''' $(WNO_FLAGS_C).
    ''' </summary>
    Private Sub Makefile_WriteLibDatas_CPP(ByVal strBuilder As System.Text.StringBuilder, ByVal DataC As cMakefileDatas.cCDatas, ByVal macro_SystemProcessor As String, ByVal macro_Modes As String)
        Dim rawCmd_CompileCpp As String() = initialize_rawCmd_CompileCpp()

        Dim includes As String = ""
        For i = 0 To DataC.m_IncludesForCompiler.Count - 1
            If i < DataC.m_IncludesForCompiler.Count - 1 Then
                includes = String.Concat(includes, "-I""" & DataC.m_IncludesForCompiler.Item(i) & """ ")
            Else
                includes = String.Concat(includes, "-I""" & DataC.m_IncludesForCompiler.Item(i) & """")
            End If
        Next

        strBuilder.AppendLine(vbTab &
                              If(ADwinSuperUser = True, "", "@") &
                              String.Format(rawCmd_CompileCpp(0) &
                                "{0}" & rawCmd_CompileCpp(1) &
                                "{1}" & rawCmd_CompileCpp(2) &
                                "{2}" & rawCmd_CompileCpp(3) &
                                "{3}" & rawCmd_CompileCpp(4) &
                                "{4}" & rawCmd_CompileCpp(5) &
                                "{5}{6}", DataC.m_Path, DataC.m_Name,
                                             DataC.m_Name.Remove(DataC.m_Name.IndexOf(".")),
                                             "$(WNO_FLAGS_C)",
                                             "-Os",
                                             includes & " ", macro_SystemProcessor & macro_Modes))
    End Sub

    ''' <summary>
    ''' Deletes objects, stack-usage files and map files from the build folder, plus the linked .TC
    ''' files in the project folder. "-" ignores errors and "2&gt;nul" hides messages when nothing
    ''' matches.
    ''' </summary>
    Private Sub Makefile_WriteSection_clean(ByVal strBuilder As System.Text.StringBuilder, ByVal ProjectDatas As cProjectDatas)

        strBuilder.AppendLine(".PHONY: clean")
        strBuilder.AppendLine("clean:")

        strBuilder.AppendLine(vbTab & "@-del ""$(BUILD_DIR)\*.o"" 2>nul")
        strBuilder.AppendLine(vbTab & "@-del ""$(BUILD_DIR)\*.su"" 2>nul")
        strBuilder.AppendLine(vbTab & "@-del ""$(BUILD_DIR)\*.map"" 2>nul")
        ' In a Windows file pattern a trailing "?" also matches no character, so both ".TC3" and
        ' ".TC1A" are removed.
        strBuilder.AppendLine(vbTab & "@-del ""$(PROJ_PATH)\*.TC??"" 2>nul")
        strBuilder.AppendLine(vbTab & "@echo Project cleaned.")
        strBuilder.AppendLine("")

    End Sub

    ''' <summary>
    ''' Lists clean before build so a full rebuild starts from an empty build folder.
    ''' </summary>
    Private Sub Makefile_WriteSection_buildall(ByVal strBuilder As System.Text.StringBuilder, ByVal ProjectDatas As cProjectDatas)

        strBuilder.AppendLine(".PHONY: build_all")
        strBuilder.AppendLine("build_all: clean build")

    End Sub

    ''' <summary>
    ''' Fills system, processor, device number, no-access flag and autostart from
    ''' ADwinC_Settings.xml, and fails when any of them is missing or malformed.
    ''' </summary>
    Private Sub Get_ADwinXmlSettings(ByRef xmlSettings As cADwinXmlSettings, ByRef ProjectDatas As cProjectDatas)
        Dim Lines() As String = Nothing
        Dim Line As String = Nothing
        Dim Value As String = Nothing
        Dim deviceNoExists As Boolean = False
        Dim doNotAccessExists As Boolean = False
        Dim autostartExists As Boolean = False


        If IO.File.Exists(IO.Path.Combine(ProjectDatas.m_Path_Project, Name_ADwinSettings)) = False Then
            Throw New Exception(My.Application.Info.Title & err_AC0101_NoAdwincSettings &
                                "No file named ADwinC_Settings.xml in """ & ProjectDatas.m_Path_Project & """!")
        End If

        Lines = IO.File.ReadAllLines(IO.Path.Combine(ProjectDatas.m_Path_Project, Name_ADwinSettings))

        For Each Line In Lines
            Line = Line.Trim
            Select Case True
                Case Line.ToUpper.StartsWith("<SYSTEM>")
                    ' The value is uppercased before matching, so "ADwin-Pro II" and "adwinpro2"
                    ' both select ProII. Any other value throws at once.
                    Value = Line.ToUpper.Replace("<SYSTEM>", "").Replace("</SYSTEM>", "").Trim
                    Select Case Value
                        Case "ADWIN-PRO II", "ADWIN-PRO 2", "ADWIN-PRO2", "ADWIN-PROII", "ADWINPRO2", "ADWINPROII"
                            xmlSettings.m_ADwin_System = cADwinXmlSettings.eADwinSystem.ProII
                        Case "ADWIN-X", "ADWINX"
                            xmlSettings.m_ADwin_System = cADwinXmlSettings.eADwinSystem.X
                        Case "ADWIN-GOLD III", "ADWIN-GOLD 3", "ADWIN-GOLD3", "ADWIN-GOLDIII", "ADWINGOLD3", "ADWINGOLDIII"
                            xmlSettings.m_ADwin_System = cADwinXmlSettings.eADwinSystem.GoldIII
                        Case Else
                            xmlSettings.m_ADwin_System = cADwinXmlSettings.eADwinSystem.unbekannt
                            Throw New Exception(My.Application.Info.Title & err_AL0201_UnsupportedSystem &
                            "Not supported System! Check """ & IO.Path.Combine(ProjectDatas.m_Path_Project, Name_ADwinSettings) & """!")
                    End Select

                Case Line.ToUpper.StartsWith("<PROCESSOR>")
                    Value = Line.ToUpper.Replace("<PROCESSOR>", "").Replace("</PROCESSOR>", "").Trim
                    Select Case Value
                        Case "T12"
                            xmlSettings.m_ADwin_ProcessorType = ProcessorType.T12
                        ' Three spellings select T121: "T121", "T12.1" and "T12_1".
                        Case "T121", "T12.1", "T12_1"
                            xmlSettings.m_ADwin_ProcessorType = ProcessorType.T121
                        Case Else
                            ' For an enum, Nothing is its zero value; the check after the loop
                            ' compares against the same value.
                            xmlSettings.m_ADwin_ProcessorType = Nothing
                            Throw New Exception(My.Application.Info.Title & err_AL0202_UnsupportedProcessor &
                                "Not supported Processor! Check """ & IO.Path.Combine(ProjectDatas.m_Path_Project, Name_ADwinSettings) & """!")
                    End Select

                Case Line.ToUpper.StartsWith("<DEVICENO>")
                    Value = Line.ToUpper.Replace("<DEVICENO>", "").Replace("</DEVICENO>", "").Trim
                    ' Only decimal digits are accepted: "1" passes, "0x1" fails. A value beyond
                    ' Integer's range makes Integer.Parse throw, and Main reports that as an
                    ' error.
                    If Not Regex.IsMatch(Value, "^[0-9]+$") Then
                        Throw New Exception(My.Application.Info.Title & err_AC0104_WrongFormatDeviceNumber &
                                            """DEVICENO"" may only contain numbers! Check """ & IO.Path.Combine(ProjectDatas.m_Path_Project, Name_ADwinSettings) & """!")
                    End If
                    xmlSettings.m_DeviceNo = Integer.Parse(Value)
                    deviceNoExists = True

                Case Line.ToUpper.StartsWith("<DONOTACCESSTHEDEVICE>")
                    Value = Line.ToUpper.Replace("<DONOTACCESSTHEDEVICE>", "").Replace("</DONOTACCESSTHEDEVICE>", "").Trim
                    If Not Value.ToUpper = "TRUE" And Not Value.ToUpper = "FALSE" Then
                        Throw New Exception(My.Application.Info.Title & err_AC0105_WrongFormatDoNotAccess &
                                            """DONOTACCESSTHEDEVICE"" must be True or False! Check """ & IO.Path.Combine(ProjectDatas.m_Path_Project, Name_ADwinSettings) & """!")
                    End If
                    xmlSettings.m_DoNotAccessTheDevice = Boolean.Parse(Value)
                    doNotAccessExists = True

                Case Line.ToUpper.StartsWith("<AUTOSTART>")
                    Value = Line.ToUpper.Replace("<AUTOSTART>", "").Replace("</AUTOSTART>", "").Trim
                    If Not Value.ToUpper = "TRUE" And Not Value.ToUpper = "FALSE" Then
                        Throw New Exception(My.Application.Info.Title & err_AC0106_WrongFormatAutostart &
                                            """AUTOSTART"" must be True or False! Check """ & IO.Path.Combine(ProjectDatas.m_Path_Project, Name_ADwinSettings) & """!")
                    End If
                    xmlSettings.m_Autostart = Boolean.Parse(Value)
                    autostartExists = True
            End Select
        Next

        ' Missing fields are checked in this fixed order and the first one missing is reported. A
        ' repeated tag simply overwrites the earlier value.
        If xmlSettings.m_ADwin_System = cADwinXmlSettings.eADwinSystem.unbekannt Then
            Throw New Exception(My.Application.Info.Title & err_AC0102_UnsupportedSystem &
                                "System not set! Check """ & IO.Path.Combine(ProjectDatas.m_Path_Project, Name_ADwinSettings) & """!")
        End If
        If xmlSettings.m_ADwin_ProcessorType = Nothing Then
            Throw New Exception(My.Application.Info.Title & err_AC0103_UnsupportedProcessor &
                                "Processor not set! Check """ & IO.Path.Combine(ProjectDatas.m_Path_Project, Name_ADwinSettings) & """!")
        End If
        If deviceNoExists = False Then
            Throw New Exception(My.Application.Info.Title & err_AL0205_DeviceNoNotSet &
                                "Device No. not set! Check """ & IO.Path.Combine(ProjectDatas.m_Path_Project, Name_ADwinSettings) & """!")
        End If
        If doNotAccessExists = False Then
            Throw New Exception(My.Application.Info.Title & err_AL0204_DoNotAccToDeviceNotSet &
                                """do not access the device"" not set! Check """ & IO.Path.Combine(ProjectDatas.m_Path_Project, Name_ADwinSettings) & """!")
        End If
        If autostartExists = False Then
            Throw New Exception(My.Application.Info.Title & err_AL0203_AutostartNotSet &
                                "Autostart not set! Check """ & IO.Path.Combine(ProjectDatas.m_Path_Project, Name_ADwinSettings) & """!")
        End If

    End Sub

    ''' <summary>
    ''' Access-mode counterpart of the makefile ProcessConfig step. It reads the project file with
    ''' its own cProjectReader and extracts only CFG_PROCESS_NO.
    ''' </summary>
    Private Sub Get_ProcessConfigDatas(ByRef AccessDatas As cADwinXmlSettings, ByVal ProjectDatas As cProjectDatas)
        Dim lines() As String
        Dim pReader As New cProjectReader

        pReader.Read(IO.Path.Combine(ProjectDatas.m_Path_Project, ProjectDatas.m_Name_Project & ProjectDatas.m_Extension_ProjectFile))

        Dim H_Files As List(Of String) = pReader.GetHFiles()
        ' Every header named ProcessConfig.h is read, so with several of them the last definition
        ' found wins.
        For Each hFile In H_Files
            If Path.GetFileName(hFile) = Name_ProcessConfigH Then

                lines = IO.File.ReadAllLines(IO.Path.Combine(ProjectDatas.m_Path_Project, hFile))

                For Each Line In lines
                    If Regex.IsMatch(Line, "^\s*#define\s+") = True Then 'Nur #define verarbeiten!
                        Dim matches As MatchCollection = Regex.Matches(Line, "(^\s*#define\s+(\S+)\s+)([^\s\/]+)")

                        For Each Match As Match In matches
                            If Not Match.Groups.Count = 4 Then
                                Continue For
                            End If

                            If Match.Groups(2).Value = defineProcessConfig_ProcessNo Then
                                ProjectDatas.m_ProcessNo = Match.Groups(3).Value
                                ' Exit For leaves only the loop over this line's matches; the
                                ' remaining lines are still scanned.
                                Exit For
                            End If
                        Next
                    End If
                Next

            End If
        Next

        ' Fails with AC0201 when no header defined the process number. A non-numeric value passes
        ' this check and fails in Access_ADwinSystem instead.
        If ProjectDatas.m_ProcessNo = Nothing Then
            Throw New Exception(My.Application.Info.Title & err_AC0201_InvalidProcessNumber &
                                "Invalid process number! Check ""ProcessConfig.h""!")
        End If
    End Sub


    ''' <summary>
    ''' Stops the target process if it is running, loads the .TC file named with the same extension
    ''' rule the makefile uses, and starts it when autostart is set. m_Access2Hardware is True only
    ''' around the driver calls, so only their failures are turned into warnings by Main.
    ''' </summary>
    Private Sub Access_ADwinSystem(ByVal AccessDatas As cADwinXmlSettings, ByVal ProjectDatas As cProjectDatas)

        Dim mySystem As New ADwinSystem()
        ' A non-numeric process number throws here while m_Access2Hardware is still False, so it
        ' is reported as an error.
        Dim ProcessID As Integer = Integer.Parse(ProjectDatas.m_ProcessNo)
        Dim ProcessNumberHexSuffix As Object = Nothing
        Dim DeviceNumberHex As String = Nothing

        mySystem.DeviceNumber = AccessDatas.m_DeviceNo
        DeviceNumberHex = Hex(AccessDatas.m_DeviceNo)
        ProjectDatas.m_Access2Hardware = True

        ' After Stop, the loop polls the driver until the status leaves Stopping, so the load
        ' below never targets a process that is still stopping.
        If mySystem.Processes.Item(ProcessID).Info.Status = ProcessStatus.Running Then
            mySystem.Processes.Item(ProcessID).Stop()
            While mySystem.Processes.Item(ProcessID).Info.Status = ProcessStatus.Stopping
            End While
        End If

        ProjectDatas.m_Access2Hardware = False

        'Zugriff auf Hardware kann jetzt durchgeführt werden.
        Select Case AccessDatas.m_ADwin_ProcessorType
            ' Must give the same result as the BIN_EXT computation in Makefile_WriteMakros;
            ' otherwise Load would look for a file name the linker never wrote.
            Case ProcessorType.T12
                If CDbl(ProjectDatas.m_ProcessNo) = 10 Then
                    ProcessNumberHexSuffix = "0"
                ElseIf CDbl(ProjectDatas.m_ProcessNo) > 10 And CDbl(ProjectDatas.m_ProcessNo) <= 15 Then
                    ProcessNumberHexSuffix = Hex(ProjectDatas.m_ProcessNo - 1).ToUpper
                Else
                    ProcessNumberHexSuffix = ProjectDatas.m_ProcessNo
                End If

            Case ProcessorType.T121
                If CDbl(ProjectDatas.m_ProcessNo) = 10 Then
                    ProcessNumberHexSuffix = "10"
                ElseIf CDbl(ProjectDatas.m_ProcessNo) > 10 And CDbl(ProjectDatas.m_ProcessNo) <= 15 Then
                    ProcessNumberHexSuffix = "1" & Hex(ProjectDatas.m_ProcessNo - 1).ToUpper
                Else
                    ProcessNumberHexSuffix = "1" & ProjectDatas.m_ProcessNo
                End If
            Case Else
                If CDbl(ProjectDatas.m_ProcessNo) = 10 Then
                    ProcessNumberHexSuffix = "0"
                ElseIf CDbl(ProjectDatas.m_ProcessNo) > 10 And CDbl(ProjectDatas.m_ProcessNo) <= 15 Then
                    ProcessNumberHexSuffix = Hex(ProjectDatas.m_ProcessNo - 1).ToUpper
                Else
                    ProcessNumberHexSuffix = ProjectDatas.m_ProcessNo
                End If
        End Select

        ProjectDatas.m_Access2Hardware = True

        ' For project "Name" and process 11 on T12 this loads "{project}\Name.TCA"; on T121 it
        ' loads "Name.TC1A".
        mySystem.Processes.Item(ProcessID).Load(IO.Path.Combine(ProjectDatas.m_Path_Project, ProjectDatas.m_Name_Project + ".TC" + ProcessNumberHexSuffix))
        If AccessDatas.m_Autostart = True Then

            mySystem.Processes.Item(ProcessID).Start()
            Console.WriteLine("")

            ' The device number is shown in hex, e.g. device 336 prints as "(0x150)".
            Console.Write(vbTab & "ADwin-System" & " " & "(0x" & DeviceNumberHex & ")" & " " & "loaded and started.")

        Else
            Console.WriteLine("")
            Console.Write(vbTab & "ADwin-System" & " " & "(0x" & DeviceNumberHex & ")" & " " & "loaded.")
        End If

        ' Cleared after the last driver call, so an exception raised later would be reported as an
        ' error again.
        ProjectDatas.m_Access2Hardware = False

    End Sub

End Module
