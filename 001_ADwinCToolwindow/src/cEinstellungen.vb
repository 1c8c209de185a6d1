' Holds the ADwin target settings (system, processor, device number, device-access and autostart
' flags, four compile switches) and moves them between several places: the Visual Studio user
' settings store, an XML file, the FEinstellungen dialog and derived strings. Load_Settings and
' Save_Settings read and write the collections "ADwinC" and "ADwinC Compile".
' Einstellungen_nach_Form fills the dialog and keeps it in FEinst, which Processor_eintragen then
' works on, and Form_nach_Einstellungen copies the dialog back. In the dialog the processor is not
' chosen but follows from the system: T121 for ADwin-X, T12 otherwise.
Imports EnvDTE
Imports System.Xml
Imports Microsoft.VisualStudio.Shell
Imports Microsoft.VisualStudio
Imports Microsoft.VisualStudio.Shell.Settings
Imports Microsoft.VisualStudio.Settings

Public Class cEinstellungen

    ''' <summary>
    ''' Set by Einstellungen_nach_Form; Processor_eintragen dereferences it, so that method needs
    ''' Einstellungen_nach_Form to have run first.
    ''' </summary>
    Private WithEvents FEinst As FEinstellungen

    ''' <summary>
    ''' These display texts fill the combo boxes, are matched against CBSystem.Text when the dialog
    ''' is read back, and are written into the XML file, so changing one affects all three.
    ''' </summary>
    Private Const ADwinProTXT As String = "ADwin-Pro II"
    Private Const ADwinXTXT As String = "ADwin-X"
    Private Const ADwinGoldTXT As String = "ADwin-Gold III"
    Private Const T12TXT As String = "T12"
    Private Const T121TXT As String = "T12.1"


    ''' <summary>
    ''' Short codes for Intellisense_Prebuild_System_Processor_Text; the X, T12 and T121 codes are
    ''' also used by Get_Library_Path.
    ''' </summary>
    Private Const Prebuilt_Pro2_Txt As String = "PRO2"
    Private Const Prebuilt_X_Txt As String = "X"
    Private Const Prebuilt_Gold3_Txt As String = "GOLD3"
    Private Const Prebuilt_T12_Txt As String = "T12"
    Private Const Prebuilt_T121_Txt As String = "T121"
    ''' <summary>
    ''' Save_Settings stores the numeric values of this enum and eProcessor as Int32, and
    ''' Load_Settings casts them back, so renumbering changes the meaning of settings saved earlier.
    ''' </summary>
    Public Enum eSystem
        ProII = 0
        ADwinX = 1
        GoldIII = 2
    End Enum
    Public Enum eProcessor
        T12 = 0
        T121 = 1
    End Enum

    Public Property System As eSystem
    Public Property Processor As eProcessor
    Public Property DeviceNo As Integer
    Public Property DoNotAccessTheDevice As Boolean
    Public Property Autostart As Boolean = True
    Public Property AutostartActive As Boolean = True
    Public Property lastVsixVersion As String = ""
    Public Property CompileWithDebugMode As Boolean = False
    Public Property CompileWithTimingInformation As Boolean = False
    Public Property CompileWithStackTest As Boolean = False
    Public Property CompileWithPrintMode As Boolean = False

    Public Sub New()
        System = eSystem.ProII
        Processor = eProcessor.T12
        DeviceNo = 1
        DoNotAccessTheDevice = False
        ' These defaults stay in effect when the store has no "ADwinC" collection or when a read
        ' fails. MGlobal.Autoload loads the settings once MGlobal.Package is set.
    End Sub
    ''' <summary>
    ''' Writes a flat document with one element per setting under the root ADwinC-Settings. System
    ''' and processor are written as display text and the flags as "True"/"False"; lastVsixVersion
    ''' is not written. Any failure, such as an unwritable path, ends in a message box.
    ''' </summary>
    Sub Write_Settings_to_XML(Datei As String)
        Try
            Dim xmlDoc As XmlDocument = New XmlDocument()
            xmlDoc.LoadXml("<ADwinC-Settings></ADwinC-Settings>") 'Dokument erzeugen


            Dim newElem As XmlElement = xmlDoc.CreateElement("System")
            newElem.AppendChild(xmlDoc.CreateTextNode(System_als_text))
            xmlDoc.DocumentElement.AppendChild(newElem)

            newElem = xmlDoc.CreateElement("Processor")
            newElem.AppendChild(xmlDoc.CreateTextNode(Processor_als_text))
            xmlDoc.DocumentElement.AppendChild(newElem)

            newElem = xmlDoc.CreateElement("DeviceNo")
            newElem.AppendChild(xmlDoc.CreateTextNode(DeviceNo.ToString))
            xmlDoc.DocumentElement.AppendChild(newElem)

            newElem = xmlDoc.CreateElement("Autostart")
            newElem.AppendChild(xmlDoc.CreateTextNode(Autostart.ToString))
            xmlDoc.DocumentElement.AppendChild(newElem)


            newElem = xmlDoc.CreateElement("DoNotAccessTheDevice")
            newElem.AppendChild(xmlDoc.CreateTextNode(DoNotAccessTheDevice.ToString))
            xmlDoc.DocumentElement.AppendChild(newElem)

            newElem = xmlDoc.CreateElement("CompileWithStackTest")
            newElem.AppendChild(xmlDoc.CreateTextNode(CompileWithStackTest.ToString))
            xmlDoc.DocumentElement.AppendChild(newElem)

            newElem = xmlDoc.CreateElement("CompileWithDebugMode")
            newElem.AppendChild(xmlDoc.CreateTextNode(CompileWithDebugMode.ToString))
            xmlDoc.DocumentElement.AppendChild(newElem)

            newElem = xmlDoc.CreateElement("CompileWithTimingInformation")
            newElem.AppendChild(xmlDoc.CreateTextNode(CompileWithTimingInformation.ToString))
            xmlDoc.DocumentElement.AppendChild(newElem)

            newElem = xmlDoc.CreateElement("CompileWithPrintMode")
            newElem.AppendChild(xmlDoc.CreateTextNode(CompileWithPrintMode.ToString))
            xmlDoc.DocumentElement.AppendChild(newElem)

            xmlDoc.Save(Datei)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' A value outside the enum gives an empty string, and Load_Settings can produce such a value
    ''' from a stored number.
    ''' </summary>
    Function System_als_text() As String
        Select Case System
            Case eSystem.ProII
                Return ADwinProTXT
            Case eSystem.ADwinX
                Return ADwinXTXT
            Case eSystem.GoldIII
                Return ADwinGoldTXT
        End Select
        Return ""
    End Function
    Function Processor_als_text() As String
        Select Case Processor
            Case eProcessor.T12
                Return T12TXT
            Case eProcessor.T121
                Return T121TXT
        End Select
        Return ""
    End Function
    ''' <summary>
    ''' Empty when no device is to be used (DeviceNo -1 or DoNotAccessTheDevice); otherwise
    ''' hexadecimal, e.g. DeviceNo 1 gives "1 Hex" and 336 gives "150 Hex".
    ''' </summary>
    Function DeviceNo_als_Text() As String
        If DeviceNo = -1 Or DoNotAccessTheDevice = True Then
            Return ""
        Else
            Return DeviceNo.ToString("X") & " Hex"
        End If
    End Function
    Function Info_als_text() As String
        Dim Text As String
        ' With an empty device text this starts with two spaces, e.g. "  T12  ADwin-Pro II", which
        ' Trim removes.
        Text = DeviceNo_als_Text() & "  " & Processor_als_text() & "  " & System_als_text()
        Return Text.Trim()
    End Function
    Sub Einstellungen_nach_Form(Form As FEinstellungen)
        FEinst = Form
        With Form
            .CBSystem.Items.Clear()
            ' The order of these items must match the SelectedIndex values below, and
            ' SelectedIndex must be set before Processor_eintragen, which reads CBSystem.Text.
            .CBSystem.Items.AddRange(New Object() {ADwinProTXT, ADwinXTXT, ADwinGoldTXT})
            Select Case System
                Case eSystem.ProII
                    .CBSystem.SelectedIndex = 0
                Case eSystem.ADwinX
                    .CBSystem.SelectedIndex = 1
                Case eSystem.GoldIII
                    .CBSystem.SelectedIndex = 2
            End Select
            Processor_eintragen()
            .CBDoNotAccess.Checked = DoNotAccessTheDevice
            If DoNotAccessTheDevice Then
                .CBAutostart.Enabled = False
            Else
                .CBAutostart.Enabled = True
            End If
            .CBAutostart.Checked = Autostart
            .DeviceComboBox1.SetDeviceNumber(DeviceNo)
        End With

    End Sub
    ''' <summary>
    ''' Offers only the one processor that belongs to the selected system and disables the box, so
    ''' the processor is shown but not picked; an unmatched system text leaves the list empty.
    ''' </summary>
    Public Sub Processor_eintragen()
        With FEinst
            .CBProzessor.Items.Clear()
            Select Case .CBSystem.Text
                Case ADwinProTXT, ADwinGoldTXT
                    .CBProzessor.Items.AddRange(New Object() {T12TXT})
                    .CBProzessor.SelectedIndex = 0
                Case ADwinXTXT
                    .CBProzessor.Items.AddRange(New Object() {T121TXT})
                    .CBProzessor.SelectedIndex = 0
            End Select
            .CBProzessor.Enabled = False
        End With

    End Sub
    ''' <summary>
    ''' The processor comes from the selected system, not from CBProzessor; an unmatched system text
    ''' leaves System and Processor unchanged.
    ''' </summary>
    Sub Form_nach_Einstellungen(Form As FEinstellungen)
        With Form
            Select Case .CBSystem.Text
                Case ADwinProTXT
                    System = eSystem.ProII
                    Processor = eProcessor.T12
                Case ADwinXTXT
                    System = eSystem.ADwinX
                    Processor = eProcessor.T121
                Case ADwinGoldTXT
                    System = eSystem.GoldIII
                    Processor = eProcessor.T12
            End Select

            Autostart = .CBAutostart.Checked
            DoNotAccessTheDevice = .CBDoNotAccess.Checked
            DeviceNo = .DeviceComboBox1.DeviceNumber
        End With
    End Sub


    ''' <summary>
    ''' Writes to the per-user scope and creates each collection first when it is missing.
    ''' MGlobal.VsixVersion is stored and returns as lastVsixVersion on the next load. Exceptions
    ''' are not caught here.
    ''' </summary>
    Sub Save_Settings()
        Dim a As SettingsManager = New ShellSettingsManager(MGlobal.Package)

        Dim WritableSettingStore As WritableSettingsStore = a.GetWritableSettingsStore(SettingsScope.UserSettings)

        If Not WritableSettingStore.CollectionExists("ADwinC") Then WritableSettingStore.CreateCollection("ADwinC")
        WritableSettingStore.SetInt32("ADwinC", "System", System)
        WritableSettingStore.SetInt32("ADwinC", "Processor", Processor)
        WritableSettingStore.SetInt32("ADwinC", "DeviceNo", DeviceNo)
        WritableSettingStore.SetBoolean("ADwinC", "DoNotAccessTheDevice", DoNotAccessTheDevice)
        WritableSettingStore.SetBoolean("ADwinC", "Autostart", Autostart)
        WritableSettingStore.SetString("ADwinC", "VsixVersion", MGlobal.VsixVersion)
        If Not WritableSettingStore.CollectionExists("ADwinC Compile") Then WritableSettingStore.CreateCollection("ADwinC Compile")
        WritableSettingStore.SetBoolean("ADwinC Compile", "CompileWithDebugMode", CompileWithDebugMode)
        WritableSettingStore.SetBoolean("ADwinC Compile", "CompileWithTimingInformation", CompileWithTimingInformation)
        WritableSettingStore.SetBoolean("ADwinC Compile", "CompileWithStackTest", CompileWithStackTest)
        WritableSettingStore.SetBoolean("ADwinC Compile", "CompileWithPrintMode", CompileWithPrintMode)

    End Sub
    ''' <summary>
    ''' Reads run in order and any exception ends the load silently, so properties read before the
    ''' failing call take stored values while the rest keep their current ones. Stored numbers are
    ''' cast to the enums without range checks.
    ''' </summary>
    Sub Load_Settings()
        Try
            Dim a As SettingsManager = New ShellSettingsManager(MGlobal.Package)

            Dim ReadableSettingStore As WritableSettingsStore = a.GetWritableSettingsStore(SettingsScope.UserSettings)
            If Not ReadableSettingStore.CollectionExists("ADwinC") Then Exit Sub


            System = CType(ReadableSettingStore.GetInt32("ADwinC", "System"), eSystem)
            Processor = CType(ReadableSettingStore.GetInt32("ADwinC", "Processor"), eProcessor)
            DeviceNo = ReadableSettingStore.GetInt32("ADwinC", "DeviceNo")
            DoNotAccessTheDevice = ReadableSettingStore.GetBoolean("ADwinC", "DoNotAccessTheDevice")
            Autostart = ReadableSettingStore.GetBoolean("ADwinC", "Autostart")
            lastVsixVersion = ReadableSettingStore.GetString("ADwinC", "VsixVersion")
            CompileWithDebugMode = ReadableSettingStore.GetBoolean("ADwinC Compile", "CompileWithDebugMode")
            CompileWithTimingInformation = ReadableSettingStore.GetBoolean("ADwinC Compile", "CompileWithTimingInformation")
            CompileWithStackTest = ReadableSettingStore.GetBoolean("ADwinC Compile", "CompileWithStackTest")
            CompileWithPrintMode = ReadableSettingStore.GetBoolean("ADwinC Compile", "CompileWithPrintMode")

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Gives __SYSTEM_PROCESSOR__, e.g. ProII with T12 gives "__PRO2_T12__" and ADwinX with T121
    ''' gives "__X_T121__"; an unknown system leaves its part empty, as in "___T12__".
    ''' </summary>
    Function Intellisense_Prebuild_System_Processor_Text() As String
        Dim s As String = "__"
        Select Case System
            Case eSystem.ProII
                s &= Prebuilt_Pro2_Txt
            Case eSystem.ADwinX
                s &= Prebuilt_X_Txt
            Case eSystem.GoldIII
                s &= Prebuilt_Gold3_Txt
        End Select

        s &= "_"
        Select Case Processor
            Case eProcessor.T12
                s &= Prebuilt_T12_Txt
            Case eProcessor.T121
                s &= Prebuilt_T121_Txt
        End Select
        s &= "__"

        Return s
    End Function

    ''' <summary>
    ''' Folder and file share one stem, e.g. GoldIII with T12 gives Gold3_T12 joined with
    ''' ADwin_Gold3_T12.xml. Pro2 and Gold3 are spelled differently from the upper-case prebuild
    ''' codes, so only the X code is shared.
    ''' </summary>
    Function Get_Library_Path() As String
        Dim Tmp As String = ""

        Dim s0 As String = "ADwin_"
        Select Case System
            Case eSystem.ProII
                Tmp = "Pro2"
            Case eSystem.ADwinX
                Tmp = Prebuilt_X_Txt
            Case eSystem.GoldIII
                Tmp = "Gold3"
        End Select
        Tmp &= "_"
        Select Case Processor
            Case eProcessor.T12
                Tmp &= Prebuilt_T12_Txt
            Case eProcessor.T121
                Tmp &= Prebuilt_T121_Txt
        End Select
        Return IO.Path.Combine(Tmp, s0 & Tmp & ".xml")
    End Function


End Class
