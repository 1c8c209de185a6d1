Imports System.IO
Imports System.Xml
Imports ADwinC_Toolwindow
Imports Xunit

''' <summary>The device project file as cProjectReader reads it and as the settings dialog and the build write its define.</summary>
Public Class ProjectFileTests

    ''' <summary>
    ''' Callers delete the returned file themselves. The default Dateien holds Process.h,
    ''' inc\ProcessConfig.h and ADwinC_Makefile.mak, which is the set the tests below treat as a
    ''' device project.
    ''' </summary>
    Private Shared Function Projekt(ByVal Definitionen As String(), Optional ByVal Dateien As String = "<ClInclude Include=""Process.h"" /><ClInclude Include=""inc\ProcessConfig.h"" /><Text Include=""ADwinC_Makefile.mak"" />") As String
        ' The GUID in "N" form gives each test its own file, so tests running in parallel never
        ' share one.
        Dim Datei As String = Path.Combine(Path.GetTempPath(), "ADwinC.Tests." & Guid.NewGuid().ToString("N") & ".vcxproj")
        Dim Gruppen As String = ""
        For Each d As String In Definitionen
            ' Each entry becomes its own PropertyGroup, standing for one build configuration, so a
            ' test controls how many configurations carry a define.
            Gruppen &= "<PropertyGroup><NMakePreprocessorDefinitions>" & d & "</NMakePreprocessorDefinitions></PropertyGroup>"
        Next
        File.WriteAllText(Datei, "<Project xmlns=""http://schemas.microsoft.com/developer/msbuild/2003"">" & Gruppen & "<ItemGroup>" & Dateien & "</ItemGroup></Project>")
        Return Datei
    End Function

    ''' <summary>
    ''' Reads elements by tag name, ignoring the MSBuild namespace, and returns their texts in
    ''' document order, which matches the order of Projekt's Definitionen.
    ''' </summary>
    Private Shared Function Definitionen(ByVal Datei As String) As String()
        Dim doc As New XmlDocument
        doc.Load(Datei)
        Return doc.GetElementsByTagName("NMakePreprocessorDefinitions").Cast(Of XmlNode).Select(Function(n) n.InnerText).ToArray()
    End Function

    <Fact>
    Public Sub The_define_reaches_every_configuration_of_a_device_project()
        ' One configuration already carries an old device define after WIN32, and the other has
        ' none.
        Dim Datei As String = Projekt({"WIN32;__PRO2_T12__", "WIN32"})
        Dim R As New cProjectReader
        Assert.True(R.Read(Datei))
        Assert.True(R.isAdwinProject)
        ' The include path comes back exactly as written in the Include attribute, folder and all.
        Assert.Equal("inc\ProcessConfig.h", R.Get_ProcessConfig)

        R.Edit_Settings("__X_T121__")

        ' Traced: "WIN32;__PRO2_T12__" has its old define replaced, and "WIN32" gets ";__X_T121__"
        ' appended, so both configurations end equal.
        Assert.Equal({"WIN32;__X_T121__", "WIN32;__X_T121__"}, Definitionen(Datei))
        File.Delete(Datei)
    End Sub

    <Fact>
    Public Sub A_configuration_that_has_the_define_keeps_it_and_the_file_is_written_only_when_one_lacks_it()
        ' The second configuration starts with __SYSTEM_PROCESSOR__ rather than a device define.
        Dim Datei As String = Projekt({"A;__GOLD3_T12__", "__SYSTEM_PROCESSOR__;B"})
        Dim R As New cProjectReader
        R.Read(Datei)
        R.Edit_Settings("__GOLD3_T12__")
        ' The first configuration already holds the define and is kept as is, while
        ' "__SYSTEM_PROCESSOR__;B" becomes "__GOLD3_T12__;B", with the define taking that token's
        ' place.
        Assert.Equal({"A;__GOLD3_T12__", "__GOLD3_T12__;B"}, Definitionen(Datei))

        ' An XML comment is appended as a marker; the later equality requires the whole text,
        ' marker included, to be left untouched.
        Dim Vorher As String = File.ReadAllText(Datei) & "<!-- as the IDE left it -->"
        File.WriteAllText(Datei, Vorher)
        ' Read runs again so the reader sees the marked file before the second edit.
        R.Read(Datei)
        R.Edit_Settings("__GOLD3_T12__")
        Assert.Equal(Vorher, File.ReadAllText(Datei))
        File.Delete(Datei)
    End Sub

    <Theory>
    <InlineData("<ClInclude Include=""Process.h"" /><ClInclude Include=""ProcessConfig.h"" />")>
    <InlineData("<ClInclude Include=""ProcessConfig.h"" /><Text Include=""ADwinC_Makefile.mak"" />")>
    <InlineData("<ClInclude Include=""Process.h"" /><Text Include=""ADwinC_Makefile.mak"" />")>
    Public Sub A_project_without_makefile_Process_h_or_ProcessConfig_h_is_no_device_project(ByVal Dateien As String)
        ' Each row leaves out exactly one of the three files, so each missing file must be enough
        ' on its own to reject the project.
        Dim Datei As String = Projekt({"WIN32"}, Dateien)
        Dim R As New cProjectReader
        R.Read(Datei)
        Assert.False(R.isAdwinProject)
        File.Delete(Datei)
    End Sub

    <Fact>
    Public Sub The_sample_project_is_a_device_project()
        Dim R As New cProjectReader
        ' The shipped sample project has to pass the same detection as the generated ones.
        Assert.True(R.Read(Checkout.Datei("002_ADwinCVStool/sample/Sample.vcxproj")))
        Assert.True(R.isAdwinProject)
    End Sub

    <Fact>
    Public Sub An_unreadable_project_file_is_no_device_project()
        Dim R As New cProjectReader
        ' A new GUID file name in the temp folder does not exist, so Read returns False; after
        ' that the reader reports no device project and an empty ProcessConfig path.
        Assert.False(R.Read(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".vcxproj")))
        Assert.False(R.isAdwinProject)
        Assert.Equal("", R.Get_ProcessConfig)
    End Sub

End Class
