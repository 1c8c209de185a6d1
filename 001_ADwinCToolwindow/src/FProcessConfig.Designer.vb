Imports System.Windows.Forms


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FProcessConfig
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.ADwinProjects = New System.Windows.Forms.ListBox()
        Me.btnApplyAll = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblWarning = New System.Windows.Forms.Label()
        Me.GBProcessSettings = New System.Windows.Forms.GroupBox()
        Me.btnApply = New System.Windows.Forms.Button()
        Me.GBOptimize = New System.Windows.Forms.GroupBox()
        Me.CBOptimizeLevel = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GBPriority = New System.Windows.Forms.GroupBox()
        Me.PPriorityLevel = New System.Windows.Forms.Panel()
        Me.CBPriorityLevel = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.RBPrioLo = New System.Windows.Forms.RadioButton()
        Me.RBPrioHi = New System.Windows.Forms.RadioButton()
        Me.GBProcess = New System.Windows.Forms.GroupBox()
        Me.RBProcess15 = New System.Windows.Forms.RadioButton()
        Me.RBProcess11 = New System.Windows.Forms.RadioButton()
        Me.RBProcess13 = New System.Windows.Forms.RadioButton()
        Me.RBProcess10 = New System.Windows.Forms.RadioButton()
        Me.RBProcess12 = New System.Windows.Forms.RadioButton()
        Me.RBProcess1 = New System.Windows.Forms.RadioButton()
        Me.RBProcess14 = New System.Windows.Forms.RadioButton()
        Me.RBProcess9 = New System.Windows.Forms.RadioButton()
        Me.RBProcess8 = New System.Windows.Forms.RadioButton()
        Me.RBProcess2 = New System.Windows.Forms.RadioButton()
        Me.RBProcess7 = New System.Windows.Forms.RadioButton()
        Me.RBProcess4 = New System.Windows.Forms.RadioButton()
        Me.RBProcess6 = New System.Windows.Forms.RadioButton()
        Me.RBProcess5 = New System.Windows.Forms.RadioButton()
        Me.RBProcess3 = New System.Windows.Forms.RadioButton()
        Me.GBSource = New System.Windows.Forms.GroupBox()
        Me.RBEventSourceExternal = New System.Windows.Forms.RadioButton()
        Me.RBEventSourceTimer = New System.Windows.Forms.RadioButton()
        Me.GBGeneral = New System.Windows.Forms.GroupBox()
        Me.TBStacksize = New System.Windows.Forms.TextBox()
        Me.LStacksize = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TBVersion = New System.Windows.Forms.TextBox()
        Me.TBInitialDelay = New System.Windows.Forms.TextBox()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.lblProjektmappe = New System.Windows.Forms.Label()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Panel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.GBProcessSettings.SuspendLayout()
        Me.GBOptimize.SuspendLayout()
        Me.GBPriority.SuspendLayout()
        Me.PPriorityLevel.SuspendLayout()
        Me.GBProcess.SuspendLayout()
        Me.GBSource.SuspendLayout()
        Me.GBGeneral.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(409, 10)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 0
        Me.btnCancel.Text = "&Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'ADwinProjects
        '
        Me.ADwinProjects.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ADwinProjects.FormattingEnabled = True
        Me.ADwinProjects.Location = New System.Drawing.Point(12, 34)
        Me.ADwinProjects.Name = "ADwinProjects"
        Me.ADwinProjects.Size = New System.Drawing.Size(211, 500)
        Me.ADwinProjects.TabIndex = 1
        '
        'btnApplyAll
        '
        Me.btnApplyAll.Location = New System.Drawing.Point(328, 10)
        Me.btnApplyAll.Name = "btnApplyAll"
        Me.btnApplyAll.Size = New System.Drawing.Size(75, 23)
        Me.btnApplyAll.TabIndex = 0
        Me.btnApplyAll.Text = "&Apply All"
        Me.btnApplyAll.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.btnApplyAll)
        Me.Panel2.Controls.Add(Me.btnCancel)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(0, 534)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(496, 45)
        Me.Panel2.TabIndex = 3
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.lblWarning)
        Me.Panel1.Controls.Add(Me.GBProcessSettings)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel1.Location = New System.Drawing.Point(223, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(273, 534)
        Me.Panel1.TabIndex = 4
        '
        'lblWarning
        '
        Me.lblWarning.AutoSize = True
        Me.lblWarning.ForeColor = System.Drawing.Color.DarkRed
        Me.lblWarning.Location = New System.Drawing.Point(6, 37)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(218, 26)
        Me.lblWarning.TabIndex = 1
        Me.lblWarning.Text = "Propertys of the associated ProcessConfig.h " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "will be changed when" &
    " applied."
        '
        'GBProcessSettings
        '
        Me.GBProcessSettings.Controls.Add(Me.btnApply)
        Me.GBProcessSettings.Controls.Add(Me.GBOptimize)
        Me.GBProcessSettings.Controls.Add(Me.GBPriority)
        Me.GBProcessSettings.Controls.Add(Me.GBProcess)
        Me.GBProcessSettings.Controls.Add(Me.GBSource)
        Me.GBProcessSettings.Controls.Add(Me.GBGeneral)
        Me.GBProcessSettings.Location = New System.Drawing.Point(6, 69)
        Me.GBProcessSettings.Name = "GBProcessSettings"
        Me.GBProcessSettings.Size = New System.Drawing.Size(261, 451)
        Me.GBProcessSettings.TabIndex = 21
        Me.GBProcessSettings.TabStop = False
        Me.GBProcessSettings.Text = "Process Options"
        '
        'btnApply
        '
        Me.btnApply.Location = New System.Drawing.Point(177, 409)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(75, 23)
        Me.btnApply.TabIndex = 0
        Me.btnApply.Text = "Apply"
        Me.btnApply.UseVisualStyleBackColor = True
        '
        'GBOptimize
        '
        Me.GBOptimize.Controls.Add(Me.CBOptimizeLevel)
        Me.GBOptimize.Controls.Add(Me.Label2)
        Me.GBOptimize.Location = New System.Drawing.Point(6, 247)
        Me.GBOptimize.Name = "GBOptimize"
        Me.GBOptimize.Size = New System.Drawing.Size(247, 50)
        Me.GBOptimize.TabIndex = 15
        Me.GBOptimize.TabStop = False
        Me.GBOptimize.Text = "GCC Optimize"
        '
        'CBOptimizeLevel
        '
        Me.CBOptimizeLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBOptimizeLevel.FormattingEnabled = True
        Me.CBOptimizeLevel.Items.AddRange(New Object() {"1", "2"})
        Me.CBOptimizeLevel.Location = New System.Drawing.Point(137, 19)
        Me.CBOptimizeLevel.Name = "CBOptimizeLevel"
        Me.CBOptimizeLevel.Size = New System.Drawing.Size(93, 21)
        Me.CBOptimizeLevel.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(7, 22)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(36, 13)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Level:"
        '
        'GBPriority
        '
        Me.GBPriority.Controls.Add(Me.PPriorityLevel)
        Me.GBPriority.Controls.Add(Me.RBPrioLo)
        Me.GBPriority.Controls.Add(Me.RBPrioHi)
        Me.GBPriority.Location = New System.Drawing.Point(6, 169)
        Me.GBPriority.Name = "GBPriority"
        Me.GBPriority.Padding = New System.Windows.Forms.Padding(6, 3, 3, 3)
        Me.GBPriority.Size = New System.Drawing.Size(247, 72)
        Me.GBPriority.TabIndex = 16
        Me.GBPriority.TabStop = False
        Me.GBPriority.Text = "Priority"
        '
        'PPriorityLevel
        '
        Me.PPriorityLevel.Controls.Add(Me.CBPriorityLevel)
        Me.PPriorityLevel.Controls.Add(Me.Label3)
        Me.PPriorityLevel.Location = New System.Drawing.Point(77, 19)
        Me.PPriorityLevel.Name = "PPriorityLevel"
        Me.PPriorityLevel.Size = New System.Drawing.Size(162, 47)
        Me.PPriorityLevel.TabIndex = 2
        '
        'CBPriorityLevel
        '
        Me.CBPriorityLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBPriorityLevel.FormattingEnabled = True
        Me.CBPriorityLevel.Items.AddRange(New Object() {"-10", "-9", "-8", "-7", "-6", "-5", "-4", "-3", "-2", "-1", "0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "10"})
        Me.CBPriorityLevel.Location = New System.Drawing.Point(60, 22)
        Me.CBPriorityLevel.Name = "CBPriorityLevel"
        Me.CBPriorityLevel.Size = New System.Drawing.Size(93, 21)
        Me.CBPriorityLevel.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(16, 25)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(33, 13)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Level"
        '
        'RBPrioLo
        '
        Me.RBPrioLo.AutoSize = True
        Me.RBPrioLo.Location = New System.Drawing.Point(9, 42)
        Me.RBPrioLo.Name = "RBPrioLo"
        Me.RBPrioLo.Size = New System.Drawing.Size(45, 17)
        Me.RBPrioLo.TabIndex = 1
        Me.RBPrioLo.Text = "Low"
        Me.RBPrioLo.UseVisualStyleBackColor = True
        '
        'RBPrioHi
        '
        Me.RBPrioHi.AutoSize = True
        Me.RBPrioHi.Checked = True
        Me.RBPrioHi.Location = New System.Drawing.Point(9, 19)
        Me.RBPrioHi.Name = "RBPrioHi"
        Me.RBPrioHi.Size = New System.Drawing.Size(47, 17)
        Me.RBPrioHi.TabIndex = 0
        Me.RBPrioHi.TabStop = True
        Me.RBPrioHi.Text = "High"
        Me.RBPrioHi.UseVisualStyleBackColor = False
        '
        'GBProcess
        '
        Me.GBProcess.Controls.Add(Me.RBProcess15)
        Me.GBProcess.Controls.Add(Me.RBProcess11)
        Me.GBProcess.Controls.Add(Me.RBProcess13)
        Me.GBProcess.Controls.Add(Me.RBProcess10)
        Me.GBProcess.Controls.Add(Me.RBProcess12)
        Me.GBProcess.Controls.Add(Me.RBProcess1)
        Me.GBProcess.Controls.Add(Me.RBProcess14)
        Me.GBProcess.Controls.Add(Me.RBProcess9)
        Me.GBProcess.Controls.Add(Me.RBProcess8)
        Me.GBProcess.Controls.Add(Me.RBProcess2)
        Me.GBProcess.Controls.Add(Me.RBProcess7)
        Me.GBProcess.Controls.Add(Me.RBProcess4)
        Me.GBProcess.Controls.Add(Me.RBProcess6)
        Me.GBProcess.Controls.Add(Me.RBProcess5)
        Me.GBProcess.Controls.Add(Me.RBProcess3)
        Me.GBProcess.Location = New System.Drawing.Point(5, 23)
        Me.GBProcess.Name = "GBProcess"
        Me.GBProcess.Padding = New System.Windows.Forms.Padding(6, 3, 3, 3)
        Me.GBProcess.Size = New System.Drawing.Size(247, 89)
        Me.GBProcess.TabIndex = 17
        Me.GBProcess.TabStop = False
        Me.GBProcess.Text = "Process"
        '
        'RBProcess15
        '
        Me.RBProcess15.AutoSize = True
        Me.RBProcess15.Location = New System.Drawing.Point(183, 65)
        Me.RBProcess15.Name = "RBProcess15"
        Me.RBProcess15.Size = New System.Drawing.Size(37, 17)
        Me.RBProcess15.TabIndex = 14
        Me.RBProcess15.Text = "15"
        Me.RBProcess15.UseVisualStyleBackColor = True
        '
        'RBProcess11
        '
        Me.RBProcess11.AutoSize = True
        Me.RBProcess11.Location = New System.Drawing.Point(9, 65)
        Me.RBProcess11.Name = "RBProcess11"
        Me.RBProcess11.Size = New System.Drawing.Size(37, 17)
        Me.RBProcess11.TabIndex = 10
        Me.RBProcess11.Text = "11"
        Me.RBProcess11.UseVisualStyleBackColor = True
        '
        'RBProcess13
        '
        Me.RBProcess13.AutoSize = True
        Me.RBProcess13.Location = New System.Drawing.Point(97, 65)
        Me.RBProcess13.Name = "RBProcess13"
        Me.RBProcess13.Size = New System.Drawing.Size(37, 17)
        Me.RBProcess13.TabIndex = 12
        Me.RBProcess13.Text = "13"
        Me.RBProcess13.UseVisualStyleBackColor = True
        '
        'RBProcess10
        '
        Me.RBProcess10.AutoSize = True
        Me.RBProcess10.Location = New System.Drawing.Point(183, 42)
        Me.RBProcess10.Name = "RBProcess10"
        Me.RBProcess10.Size = New System.Drawing.Size(37, 17)
        Me.RBProcess10.TabIndex = 9
        Me.RBProcess10.Text = "10"
        Me.RBProcess10.UseVisualStyleBackColor = True
        '
        'RBProcess12
        '
        Me.RBProcess12.AutoSize = True
        Me.RBProcess12.Location = New System.Drawing.Point(54, 65)
        Me.RBProcess12.Name = "RBProcess12"
        Me.RBProcess12.Size = New System.Drawing.Size(37, 17)
        Me.RBProcess12.TabIndex = 11
        Me.RBProcess12.Text = "12"
        Me.RBProcess12.UseVisualStyleBackColor = True
        '
        'RBProcess1
        '
        Me.RBProcess1.AutoSize = True
        Me.RBProcess1.Checked = True
        Me.RBProcess1.Location = New System.Drawing.Point(9, 19)
        Me.RBProcess1.Name = "RBProcess1"
        Me.RBProcess1.Size = New System.Drawing.Size(31, 17)
        Me.RBProcess1.TabIndex = 0
        Me.RBProcess1.TabStop = True
        Me.RBProcess1.Text = "1"
        Me.RBProcess1.UseVisualStyleBackColor = True
        '
        'RBProcess14
        '
        Me.RBProcess14.AutoSize = True
        Me.RBProcess14.Location = New System.Drawing.Point(140, 65)
        Me.RBProcess14.Name = "RBProcess14"
        Me.RBProcess14.Size = New System.Drawing.Size(37, 17)
        Me.RBProcess14.TabIndex = 13
        Me.RBProcess14.Text = "14"
        Me.RBProcess14.UseVisualStyleBackColor = True
        '
        'RBProcess9
        '
        Me.RBProcess9.AutoSize = True
        Me.RBProcess9.Location = New System.Drawing.Point(140, 42)
        Me.RBProcess9.Name = "RBProcess9"
        Me.RBProcess9.Size = New System.Drawing.Size(31, 17)
        Me.RBProcess9.TabIndex = 8
        Me.RBProcess9.Text = "9"
        Me.RBProcess9.UseVisualStyleBackColor = True
        '
        'RBProcess8
        '
        Me.RBProcess8.AutoSize = True
        Me.RBProcess8.Location = New System.Drawing.Point(97, 42)
        Me.RBProcess8.Name = "RBProcess8"
        Me.RBProcess8.Size = New System.Drawing.Size(31, 17)
        Me.RBProcess8.TabIndex = 7
        Me.RBProcess8.Text = "8"
        Me.RBProcess8.UseVisualStyleBackColor = True
        '
        'RBProcess2
        '
        Me.RBProcess2.AutoSize = True
        Me.RBProcess2.Location = New System.Drawing.Point(54, 19)
        Me.RBProcess2.Name = "RBProcess2"
        Me.RBProcess2.Size = New System.Drawing.Size(31, 17)
        Me.RBProcess2.TabIndex = 1
        Me.RBProcess2.Text = "2"
        Me.RBProcess2.UseVisualStyleBackColor = True
        '
        'RBProcess7
        '
        Me.RBProcess7.AutoSize = True
        Me.RBProcess7.Location = New System.Drawing.Point(54, 42)
        Me.RBProcess7.Name = "RBProcess7"
        Me.RBProcess7.Size = New System.Drawing.Size(31, 17)
        Me.RBProcess7.TabIndex = 6
        Me.RBProcess7.Text = "7"
        Me.RBProcess7.UseVisualStyleBackColor = True
        '
        'RBProcess4
        '
        Me.RBProcess4.AutoSize = True
        Me.RBProcess4.Location = New System.Drawing.Point(140, 19)
        Me.RBProcess4.Name = "RBProcess4"
        Me.RBProcess4.Size = New System.Drawing.Size(31, 17)
        Me.RBProcess4.TabIndex = 3
        Me.RBProcess4.Text = "4"
        Me.RBProcess4.UseVisualStyleBackColor = True
        '
        'RBProcess6
        '
        Me.RBProcess6.AutoSize = True
        Me.RBProcess6.Location = New System.Drawing.Point(9, 42)
        Me.RBProcess6.Name = "RBProcess6"
        Me.RBProcess6.Size = New System.Drawing.Size(31, 17)
        Me.RBProcess6.TabIndex = 5
        Me.RBProcess6.Text = "6"
        Me.RBProcess6.UseVisualStyleBackColor = True
        '
        'RBProcess5
        '
        Me.RBProcess5.AutoSize = True
        Me.RBProcess5.Location = New System.Drawing.Point(183, 19)
        Me.RBProcess5.Name = "RBProcess5"
        Me.RBProcess5.Size = New System.Drawing.Size(31, 17)
        Me.RBProcess5.TabIndex = 4
        Me.RBProcess5.Text = "5"
        Me.RBProcess5.UseVisualStyleBackColor = True
        '
        'RBProcess3
        '
        Me.RBProcess3.AutoSize = True
        Me.RBProcess3.Location = New System.Drawing.Point(97, 19)
        Me.RBProcess3.Name = "RBProcess3"
        Me.RBProcess3.Size = New System.Drawing.Size(31, 17)
        Me.RBProcess3.TabIndex = 2
        Me.RBProcess3.Text = "3"
        Me.RBProcess3.UseVisualStyleBackColor = True
        '
        'GBSource
        '
        Me.GBSource.Controls.Add(Me.RBEventSourceExternal)
        Me.GBSource.Controls.Add(Me.RBEventSourceTimer)
        Me.GBSource.Location = New System.Drawing.Point(5, 118)
        Me.GBSource.Name = "GBSource"
        Me.GBSource.Padding = New System.Windows.Forms.Padding(6, 3, 3, 3)
        Me.GBSource.Size = New System.Drawing.Size(247, 45)
        Me.GBSource.TabIndex = 19
        Me.GBSource.TabStop = False
        Me.GBSource.Text = "Eventsource"
        '
        'RBEventSourceExternal
        '
        Me.RBEventSourceExternal.AutoSize = True
        Me.RBEventSourceExternal.Location = New System.Drawing.Point(77, 18)
        Me.RBEventSourceExternal.Name = "RBEventSourceExternal"
        Me.RBEventSourceExternal.Size = New System.Drawing.Size(63, 17)
        Me.RBEventSourceExternal.TabIndex = 1
        Me.RBEventSourceExternal.Text = "External"
        Me.RBEventSourceExternal.UseVisualStyleBackColor = True
        '
        'RBEventSourceTimer
        '
        Me.RBEventSourceTimer.AutoSize = True
        Me.RBEventSourceTimer.Checked = True
        Me.RBEventSourceTimer.Location = New System.Drawing.Point(9, 18)
        Me.RBEventSourceTimer.Name = "RBEventSourceTimer"
        Me.RBEventSourceTimer.Size = New System.Drawing.Size(51, 17)
        Me.RBEventSourceTimer.TabIndex = 0
        Me.RBEventSourceTimer.TabStop = True
        Me.RBEventSourceTimer.Text = "Timer"
        Me.RBEventSourceTimer.UseVisualStyleBackColor = True
        '
        'GBGeneral
        '
        Me.GBGeneral.Controls.Add(Me.TBStacksize)
        Me.GBGeneral.Controls.Add(Me.LStacksize)
        Me.GBGeneral.Controls.Add(Me.Label5)
        Me.GBGeneral.Controls.Add(Me.Label6)
        Me.GBGeneral.Controls.Add(Me.TBVersion)
        Me.GBGeneral.Controls.Add(Me.TBInitialDelay)
        Me.GBGeneral.Location = New System.Drawing.Point(7, 303)
        Me.GBGeneral.Name = "GBGeneral"
        Me.GBGeneral.Size = New System.Drawing.Size(246, 100)
        Me.GBGeneral.TabIndex = 20
        Me.GBGeneral.TabStop = False
        Me.GBGeneral.Text = "General"
        '
        'TBStacksize
        '
        Me.TBStacksize.Location = New System.Drawing.Point(135, 71)
        Me.TBStacksize.Name = "TBStacksize"
        Me.TBStacksize.Size = New System.Drawing.Size(93, 20)
        Me.TBStacksize.TabIndex = 12
        Me.TBStacksize.Text = "100"
        '
        'LStacksize
        '
        Me.LStacksize.AutoSize = True
        Me.LStacksize.Location = New System.Drawing.Point(6, 74)
        Me.LStacksize.Name = "LStacksize"
        Me.LStacksize.Size = New System.Drawing.Size(56, 13)
        Me.LStacksize.TabIndex = 11
        Me.LStacksize.Text = "Stacksize:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(6, 22)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(100, 13)
        Me.Label5.TabIndex = 7
        Me.Label5.Text = "Initial Processdelay:"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(6, 48)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(45, 13)
        Me.Label6.TabIndex = 9
        Me.Label6.Text = "Version:"
        '
        'TBVersion
        '
        Me.TBVersion.Location = New System.Drawing.Point(135, 45)
        Me.TBVersion.Name = "TBVersion"
        Me.TBVersion.Size = New System.Drawing.Size(93, 20)
        Me.TBVersion.TabIndex = 10
        Me.TBVersion.Text = "1"
        '
        'TBInitialDelay
        '
        Me.TBInitialDelay.Location = New System.Drawing.Point(135, 19)
        Me.TBInitialDelay.Name = "TBInitialDelay"
        Me.TBInitialDelay.Size = New System.Drawing.Size(93, 20)
        Me.TBInitialDelay.TabIndex = 8
        Me.TBInitialDelay.Text = "1000"
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.lblProjektmappe)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Location = New System.Drawing.Point(12, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(211, 34)
        Me.Panel3.TabIndex = 5
        '
        'lblProjektmappe
        '
        Me.lblProjektmappe.AutoSize = True
        Me.lblProjektmappe.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProjektmappe.Location = New System.Drawing.Point(1, 13)
        Me.lblProjektmappe.Name = "lblProjektmappe"
        Me.lblProjektmappe.Size = New System.Drawing.Size(84, 13)
        Me.lblProjektmappe.TabIndex = 0
        Me.lblProjektmappe.Text = "Projektmappe"
        '
        'Panel4
        '
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel4.Location = New System.Drawing.Point(0, 0)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(12, 534)
        Me.Panel4.TabIndex = 6
        '
        'FProcessConfig
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(496, 579)
        Me.Controls.Add(Me.ADwinProjects)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel4)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panel2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Name = "FProcessConfig"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Processes"
        Me.Panel2.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.GBProcessSettings.ResumeLayout(False)
        Me.GBOptimize.ResumeLayout(False)
        Me.GBOptimize.PerformLayout()
        Me.GBPriority.ResumeLayout(False)
        Me.GBPriority.PerformLayout()
        Me.PPriorityLevel.ResumeLayout(False)
        Me.PPriorityLevel.PerformLayout()
        Me.GBProcess.ResumeLayout(False)
        Me.GBProcess.PerformLayout()
        Me.GBSource.ResumeLayout(False)
        Me.GBSource.PerformLayout()
        Me.GBGeneral.ResumeLayout(False)
        Me.GBGeneral.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnCancel As Button
    Friend WithEvents ADwinProjects As ListBox
    Friend WithEvents btnApplyAll As Button
    Friend WithEvents Panel2 As Panel
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Panel3 As Panel
    Friend WithEvents Panel4 As Panel
    Friend WithEvents lblProjektmappe As Label
    Friend WithEvents lblWarning As Label
    Friend WithEvents GBGeneral As GroupBox
    Friend WithEvents TBStacksize As TextBox
    Friend WithEvents LStacksize As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents TBVersion As TextBox
    Friend WithEvents TBInitialDelay As TextBox
    Friend WithEvents GBSource As GroupBox
    Friend WithEvents RBEventSourceExternal As RadioButton
    Friend WithEvents RBEventSourceTimer As RadioButton
    Friend WithEvents GBProcess As GroupBox
    Friend WithEvents RBProcess15 As RadioButton
    Friend WithEvents RBProcess11 As RadioButton
    Friend WithEvents RBProcess13 As RadioButton
    Friend WithEvents RBProcess10 As RadioButton
    Friend WithEvents RBProcess12 As RadioButton
    Friend WithEvents RBProcess1 As RadioButton
    Friend WithEvents RBProcess14 As RadioButton
    Friend WithEvents RBProcess9 As RadioButton
    Friend WithEvents RBProcess8 As RadioButton
    Friend WithEvents RBProcess2 As RadioButton
    Friend WithEvents RBProcess7 As RadioButton
    Friend WithEvents RBProcess4 As RadioButton
    Friend WithEvents RBProcess6 As RadioButton
    Friend WithEvents RBProcess5 As RadioButton
    Friend WithEvents RBProcess3 As RadioButton
    Friend WithEvents GBPriority As GroupBox
    Friend WithEvents PPriorityLevel As Panel
    Friend WithEvents CBPriorityLevel As ComboBox
    Friend WithEvents Label3 As Label
    Friend WithEvents RBPrioLo As RadioButton
    Friend WithEvents RBPrioHi As RadioButton
    Friend WithEvents GBOptimize As GroupBox
    Friend WithEvents CBOptimizeLevel As ComboBox
    Friend WithEvents Label2 As Label
    Friend WithEvents GBProcessSettings As GroupBox
    Friend WithEvents btnApply As Button
End Class
