Imports System.IO
Imports ADwinC_Toolwindow
Imports Xunit

''' <summary>What the extension does around a build and at load, outside the IDE's own objects.</summary>
<Collection("MGlobal")>
Public Class BuildTests

    <Fact>
    Public Sub After_a_build_without_licence_the_build_folder_and_numbered_images_are_removed()
        ' Nothing as header means the new project folder holds only Proc.vcxproj, so the final
        ' listing is exactly the files written below plus that project file.
        Dim P As EnvDTE.Project = IDEProjekt.Neu("Proc", Nothing)
        Dim Ordner As String = Path.GetDirectoryName(P.FullName)
        Dim Build As String = Path.Combine(Ordner, "build")
        Directory.CreateDirectory(Build)
        For Each f As String In {"Makefile.mak", "ADwinModes.txt", "Proc.bin.map", "Proc.o"}
            File.WriteAllText(Path.Combine(Build, f), "")
        Next
        For Each f As String In {"Proc.TC1", "Proc.TC", "Proc.c"}
            File.WriteAllText(Path.Combine(Ordner, f), "")
        Next
        ' The removal is checked only for the case without a licence, so this test depends on
        ' MakeLizensOK being False.
        Assert.False(MGlobal.fLicense.MakeLizensOK)

        MGlobal.Delete_TmpFiles(P)

        Assert.Empty(Directory.GetFiles(Build))
        ' Proc.TC1 is the only file in the project folder expected to go. The ordinal sort puts
        ' "Proc.TC" before "Proc.c" because uppercase 'T' sorts before lowercase 'c'.
        Assert.Equal({"Proc.TC", "Proc.c", "Proc.vcxproj"}, Directory.GetFiles(Ordner).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f, StringComparer.Ordinal))
    End Sub

    <Fact>
    Public Sub A_device_project_is_saved_before_its_define_is_written()
        Dim P As EnvDTE.Project = IDEProjekt.Neu("Proc", Nothing)
        ' Gives the project an existing NMakePreprocessorDefinitions value, WIN32, so that
        ' Change_VCXPROJ has a define list to extend.
        File.WriteAllText(P.FullName, File.ReadAllText(P.FullName).Replace("<ItemGroup>", "<PropertyGroup><NMakePreprocessorDefinitions>WIN32</NMakePreprocessorDefinitions></PropertyGroup><ItemGroup>"))

        MGlobal.Change_VCXPROJ(P)

        Dim Inhalt As String = File.ReadAllText(P.FullName)
        ' The marker is what IDEProjekt's Save appends, so finding it shows that Save was called
        ' on the project.
        Assert.Contains("<!-- saved -->", Inhalt)
        ' The system and processor text is joined to WIN32 with a semicolon, so the existing
        ' define is kept.
        Assert.Contains("WIN32;" & MGlobal.Einstellungen.Intellisense_Prebuild_System_Processor_Text, Inhalt)
    End Sub

    <Fact>
    Public Sub The_function_lists_of_the_chosen_system_fill_the_help_table()
        ' A fresh temporary folder per run stands in for the library root that Refresh_Hashtable
        ' searches.
        Dim Ordner As String = Path.Combine(Path.GetTempPath(), "ADwinC.Tests." & Guid.NewGuid().ToString("N"))
        ' The folder name X_T121 and the file name ADwin_X_T121.xml match the system ADwinX and
        ' processor T121 set below.
        Directory.CreateDirectory(Path.Combine(Ordner, "X_T121"))
        File.WriteAllText(Path.Combine(Ordner, "X_T121", "ADwin_X_T121.xml"),
            "<FunctionInfo><SystemFunctions><string>Sleep</string></SystemFunctions><LibFunctions><string>ADC_Read</string></LibFunctions></FunctionInfo>")
        MGlobal.pathADwinCLib = Ordner
        MGlobal.Einstellungen.System = cEinstellungen.eSystem.ADwinX
        MGlobal.Einstellungen.Processor = cEinstellungen.eProcessor.T121
        Try
            MGlobal.Refresh_Hashtable()
            ' Two entries, one per listed function: a system function maps to False and a library
            ' function to True.
            Assert.Equal(2, MGlobal.HelpHashtable.Count)
            Assert.False(MGlobal.HelpHashtable("Sleep"))
            Assert.True(MGlobal.HelpHashtable("ADC_Read"))

            MGlobal.Einstellungen.System = cEinstellungen.eSystem.ProII
            MGlobal.Einstellungen.Processor = cEinstellungen.eProcessor.T12
            MGlobal.Refresh_Hashtable()
            ' No list file exists for ProII with T12, so the table ends empty instead of keeping
            ' the two entries from the earlier refresh.
            Assert.Equal(0, MGlobal.HelpHashtable.Count)
        Finally
            ' pathADwinCLib is shared MGlobal state; it is reset here so later tests in the
            ' MGlobal collection do not point at the deleted folder.
            MGlobal.pathADwinCLib = ""
            Directory.Delete(Ordner, True)
        End Try
    End Sub

    <Fact>
    Public Sub The_version_comes_from_the_manifest_beside_the_extension()
        Dim Ziel As String = Path.Combine(Path.GetDirectoryName(GetType(cProjectReader).Assembly.Location), "extension.vsixmanifest")
        ' get_VSIX_Version reads the manifest from beside the tested assembly, so the manifest is
        ' copied there first when it is missing.
        If Not File.Exists(Ziel) Then File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "extension.vsixmanifest"), Ziel)
        Assert.Equal("1.0.2.2", MGlobal.get_VSIX_Version())
    End Sub

End Class
