Imports System.IO
Imports ADwinC_Toolwindow
Imports Xunit

''' <summary>What the extension does around a build and at load, outside the IDE's own objects.</summary>
<Collection("MGlobal")>
Public Class BuildTests

    <Fact>
    Public Sub After_a_build_without_licence_the_build_folder_and_numbered_images_are_removed()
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
        Assert.False(MGlobal.fLicense.MakeLizensOK)

        MGlobal.Delete_TmpFiles(P)

        Assert.Empty(Directory.GetFiles(Build))
        Assert.Equal({"Proc.TC", "Proc.c", "Proc.vcxproj"}, Directory.GetFiles(Ordner).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f, StringComparer.Ordinal))
    End Sub

    <Fact>
    Public Sub The_version_comes_from_the_manifest_beside_the_extension()
        Dim Ziel As String = Path.Combine(Path.GetDirectoryName(GetType(cProjectReader).Assembly.Location), "extension.vsixmanifest")
        If Not File.Exists(Ziel) Then File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "extension.vsixmanifest"), Ziel)
        Assert.Equal("1.0.2.2", MGlobal.get_VSIX_Version())
    End Sub

End Class
