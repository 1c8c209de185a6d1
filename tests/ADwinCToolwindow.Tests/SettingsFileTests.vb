Imports System.IO
Imports ADwinC_Toolwindow
Imports Xunit

''' <summary>ADwinC_Settings.xml, which the build writes beside the project and the build helper reads line by line.</summary>
Public Class SettingsFileTests

    ''' <summary>
    ''' Each row pairs the enums with the text written to the file, the define and the library
    ''' folder; T121 is written as "T12.1" but its define and folder drop the dot.
    ''' </summary>
    <Theory>
    <InlineData(cEinstellungen.eSystem.ProII, cEinstellungen.eProcessor.T12, "ADwin-Pro II", "T12", "__PRO2_T12__", "Pro2_T12")>
    <InlineData(cEinstellungen.eSystem.ADwinX, cEinstellungen.eProcessor.T121, "ADwin-X", "T12.1", "__X_T121__", "X_T121")>
    <InlineData(cEinstellungen.eSystem.GoldIII, cEinstellungen.eProcessor.T12, "ADwin-Gold III", "T12", "__GOLD3_T12__", "Gold3_T12")>
    Public Sub The_settings_file_holds_one_tag_a_line_for_the_build_helper(ByVal System As cEinstellungen.eSystem, ByVal Processor As cEinstellungen.eProcessor, ByVal SystemText As String, ByVal ProcessorText As String, ByVal Define As String, ByVal Ordner As String)
        ' StackTest, TimingInformation and DoNotAccessTheDevice are not set here, and the expected
        ' lines below require False for each.
        Dim E As New cEinstellungen With {.System = System, .Processor = Processor, .DeviceNo = 26, .Autostart = False, .CompileWithDebugMode = True, .CompileWithPrintMode = True}
        Dim Datei As String = Path.Combine(Path.GetTempPath(), "ADwinC.Tests." & Guid.NewGuid().ToString("N") & ".xml")

        E.Write_Settings_to_XML(Datei)

        ' Lines are trimmed, so indentation does not matter, but Contains compares whole lines, so
        ' each tag has to stand alone on its own line.
        Dim Zeilen As String() = File.ReadAllLines(Datei).Select(Function(z) z.Trim()).ToArray()
        ' The file is deleted before any assert, so a failing check does not leave it behind.
        File.Delete(Datei)
        For Each z As String In {"<System>" & SystemText & "</System>", "<Processor>" & ProcessorText & "</Processor>", "<DeviceNo>26</DeviceNo>",
                                 "<Autostart>False</Autostart>", "<DoNotAccessTheDevice>False</DoNotAccessTheDevice>", "<CompileWithStackTest>False</CompileWithStackTest>",
                                 "<CompileWithDebugMode>True</CompileWithDebugMode>", "<CompileWithTimingInformation>False</CompileWithTimingInformation>", "<CompileWithPrintMode>True</CompileWithPrintMode>"}
            Assert.Contains(z, Zeilen)
        Next
        Assert.Equal(Define, E.Intellisense_Prebuild_System_Processor_Text())
        ' Path.Combine uses the platform separator, so for the first row this is
        ' Pro2_T12\ADwin_Pro2_T12.xml on Windows.
        Assert.Equal(Path.Combine(Ordner, "ADwin_" & Ordner & ".xml"), E.Get_Library_Path())
        ' DeviceNo 26 is shown in hexadecimal as "1A Hex", followed by the processor and the
        ' system, each after two spaces.
        Assert.Equal("1A Hex  " & ProcessorText & "  " & SystemText, E.Info_als_text())
        E.DoNotAccessTheDevice = True
        ' When the device is not accessed, the device number part is dropped, leaving "T12
        ' ADwin-Pro II" for the first row.
        Assert.Equal(ProcessorText & "  " & SystemText, E.Info_als_text())
    End Sub

End Class
