<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fInfo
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
        Me.panelLogo = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.panelMain = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.gbLicenses = New System.Windows.Forms.GroupBox()
        Me.LabelLicenseSimulink = New System.Windows.Forms.Label()
        Me.LabelLicenseMatlab = New System.Windows.Forms.Label()
        Me.LinkLabelOnlineHelp = New System.Windows.Forms.LinkLabel()
        Me.LabelLicenseTiCobasic = New System.Windows.Forms.Label()
        Me.LabelLicenseADbasic = New System.Windows.Forms.Label()
        Me.LabelLicenseAdwinC = New System.Windows.Forms.Label()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.LabelLicense = New System.Windows.Forms.Label()
        Me.LabelLicenseTestkey = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.panelButtons = New System.Windows.Forms.Panel()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblADwinC_VStool = New System.Windows.Forms.Label()
        Me.panelMain.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.gbLicenses.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.panelButtons.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'panelLogo
        '
        Me.panelLogo.BackgroundImage = My.Resources.Resources.ADwinC_128
        Me.panelLogo.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.panelLogo.Dock = System.Windows.Forms.DockStyle.Top
        Me.panelLogo.Location = New System.Drawing.Point(0, 0)
        Me.panelLogo.Name = "panelLogo"
        Me.panelLogo.Size = New System.Drawing.Size(147, 219)
        Me.panelLogo.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(281, 32)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "ADwinC Toolwindow"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label2
        '
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label2.Location = New System.Drawing.Point(0, 32)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(281, 24)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "(extension for Visual Studio)"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(341, 13)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "&OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'lblVersion
        '
        Me.lblVersion.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblVersion.Location = New System.Drawing.Point(0, 56)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(281, 24)
        Me.lblVersion.TabIndex = 3
        Me.lblVersion.Text = "Version "
        Me.lblVersion.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label4
        '
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label4.Location = New System.Drawing.Point(0, 80)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(281, 24)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "Sample Instruments Corp."
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'panelMain
        '
        Me.panelMain.Controls.Add(Me.Panel2)
        Me.panelMain.Controls.Add(Me.Panel1)
        Me.panelMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panelMain.Location = New System.Drawing.Point(0, 0)
        Me.panelMain.Name = "panelMain"
        Me.panelMain.Size = New System.Drawing.Size(428, 339)
        Me.panelMain.TabIndex = 5
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.GroupBox1)
        Me.Panel2.Controls.Add(Me.gbLicenses)
        Me.Panel2.Controls.Add(Me.Label4)
        Me.Panel2.Controls.Add(Me.lblVersion)
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(147, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(281, 339)
        Me.Panel2.TabIndex = 6
        '
        'gbLicenses
        '
        Me.gbLicenses.Controls.Add(Me.LabelLicenseSimulink)
        Me.gbLicenses.Controls.Add(Me.LabelLicenseMatlab)
        Me.gbLicenses.Controls.Add(Me.LinkLabelOnlineHelp)
        Me.gbLicenses.Controls.Add(Me.LabelLicenseTiCobasic)
        Me.gbLicenses.Controls.Add(Me.LabelLicenseADbasic)
        Me.gbLicenses.Controls.Add(Me.LabelLicenseAdwinC)
        Me.gbLicenses.Controls.Add(Me.Panel4)
        Me.gbLicenses.Controls.Add(Me.LabelLicense)
        Me.gbLicenses.Controls.Add(Me.LabelLicenseTestkey)
        Me.gbLicenses.Location = New System.Drawing.Point(6, 114)
        Me.gbLicenses.Name = "gbLicenses"
        Me.gbLicenses.Size = New System.Drawing.Size(267, 157)
        Me.gbLicenses.TabIndex = 5
        Me.gbLicenses.TabStop = False
        Me.gbLicenses.Text = "Licenses"
        '
        'LabelLicenseSimulink
        '
        Me.LabelLicenseSimulink.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelLicenseSimulink.Location = New System.Drawing.Point(3, 136)
        Me.LabelLicenseSimulink.Name = "LabelLicenseSimulink"
        Me.LabelLicenseSimulink.Size = New System.Drawing.Size(261, 19)
        Me.LabelLicenseSimulink.TabIndex = 18
        Me.LabelLicenseSimulink.Text = "ADsim"
        Me.LabelLicenseSimulink.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelLicenseMatlab
        '
        Me.LabelLicenseMatlab.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelLicenseMatlab.Location = New System.Drawing.Point(3, 117)
        Me.LabelLicenseMatlab.Name = "LabelLicenseMatlab"
        Me.LabelLicenseMatlab.Size = New System.Drawing.Size(261, 19)
        Me.LabelLicenseMatlab.TabIndex = 16
        Me.LabelLicenseMatlab.Text = "Matlab"
        Me.LabelLicenseMatlab.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LinkLabelOnlineHelp
        '
        Me.LinkLabelOnlineHelp.AutoSize = True
        Me.LinkLabelOnlineHelp.Location = New System.Drawing.Point(178, 58)
        Me.LinkLabelOnlineHelp.Name = "LinkLabelOnlineHelp"
        Me.LinkLabelOnlineHelp.Size = New System.Drawing.Size(78, 13)
        Me.LinkLabelOnlineHelp.TabIndex = 22
        Me.LinkLabelOnlineHelp.TabStop = True
        Me.LinkLabelOnlineHelp.Text = "see online help"
        Me.LinkLabelOnlineHelp.Visible = False
        '
        'LabelLicenseTiCobasic
        '
        Me.LabelLicenseTiCobasic.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelLicenseTiCobasic.Location = New System.Drawing.Point(3, 98)
        Me.LabelLicenseTiCobasic.Name = "LabelLicenseTiCobasic"
        Me.LabelLicenseTiCobasic.Size = New System.Drawing.Size(261, 19)
        Me.LabelLicenseTiCobasic.TabIndex = 15
        Me.LabelLicenseTiCobasic.Text = "TiCobasic"
        Me.LabelLicenseTiCobasic.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelLicenseADbasic
        '
        Me.LabelLicenseADbasic.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelLicenseADbasic.Location = New System.Drawing.Point(3, 79)
        Me.LabelLicenseADbasic.Name = "LabelLicenseADbasic"
        Me.LabelLicenseADbasic.Size = New System.Drawing.Size(261, 19)
        Me.LabelLicenseADbasic.TabIndex = 14
        Me.LabelLicenseADbasic.Text = "ADbasic#Yes#Version: 5.0"
        Me.LabelLicenseADbasic.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelLicenseAdwinC
        '
        Me.LabelLicenseAdwinC.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelLicenseAdwinC.Location = New System.Drawing.Point(3, 60)
        Me.LabelLicenseAdwinC.Name = "LabelLicenseAdwinC"
        Me.LabelLicenseAdwinC.Size = New System.Drawing.Size(261, 19)
        Me.LabelLicenseAdwinC.TabIndex = 19
        Me.LabelLicenseAdwinC.Text = "ADwinC"
        Me.LabelLicenseAdwinC.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel4
        '
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel4.Location = New System.Drawing.Point(3, 54)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(261, 6)
        Me.Panel4.TabIndex = 21
        '
        'LabelLicense
        '
        Me.LabelLicense.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelLicense.Location = New System.Drawing.Point(3, 35)
        Me.LabelLicense.Name = "LabelLicense"
        Me.LabelLicense.Size = New System.Drawing.Size(261, 19)
        Me.LabelLicense.TabIndex = 13
        Me.LabelLicense.Text = "Licensed by:"
        Me.LabelLicense.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelLicenseTestkey
        '
        Me.LabelLicenseTestkey.Dock = System.Windows.Forms.DockStyle.Top
        Me.LabelLicenseTestkey.Location = New System.Drawing.Point(3, 16)
        Me.LabelLicenseTestkey.Name = "LabelLicenseTestkey"
        Me.LabelLicenseTestkey.Size = New System.Drawing.Size(261, 19)
        Me.LabelLicenseTestkey.TabIndex = 17
        Me.LabelLicenseTestkey.Text = "Testkey"
        Me.LabelLicenseTestkey.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.panelLogo)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(147, 339)
        Me.Panel1.TabIndex = 5
        '
        'panelButtons
        '
        Me.panelButtons.Controls.Add(Me.btnOK)
        Me.panelButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panelButtons.Location = New System.Drawing.Point(0, 339)
        Me.panelButtons.Name = "panelButtons"
        Me.panelButtons.Size = New System.Drawing.Size(428, 48)
        Me.panelButtons.TabIndex = 5
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblADwinC_VStool)
        Me.GroupBox1.Location = New System.Drawing.Point(6, 285)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(267, 48)
        Me.GroupBox1.TabIndex = 23
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Helper Tools"
        '
        'lblADwinC_VStool
        '
        Me.lblADwinC_VStool.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblADwinC_VStool.Location = New System.Drawing.Point(3, 16)
        Me.lblADwinC_VStool.Name = "lblADwinC_VStool"
        Me.lblADwinC_VStool.Size = New System.Drawing.Size(261, 19)
        Me.lblADwinC_VStool.TabIndex = 17
        Me.lblADwinC_VStool.Text = "ADwinC_VStool"
        Me.lblADwinC_VStool.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'fInfo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(428, 387)
        Me.Controls.Add(Me.panelMain)
        Me.Controls.Add(Me.panelButtons)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "fInfo"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "About"
        Me.panelMain.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.gbLicenses.ResumeLayout(False)
        Me.gbLicenses.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.panelButtons.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents panelLogo As Panel
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents btnOK As Button
    Friend WithEvents lblVersion As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents panelMain As Panel
    Friend WithEvents panelButtons As Panel
    Friend WithEvents Panel2 As Panel
    Friend WithEvents gbLicenses As GroupBox
    Friend WithEvents LabelLicenseSimulink As Label
    Friend WithEvents LabelLicenseMatlab As Label
    Friend WithEvents LinkLabelOnlineHelp As LinkLabel
    Friend WithEvents LabelLicenseTiCobasic As Label
    Friend WithEvents LabelLicenseADbasic As Label
    Friend WithEvents LabelLicenseAdwinC As Label
    Friend WithEvents Panel4 As Panel
    Friend WithEvents LabelLicense As Label
    Friend WithEvents LabelLicenseTestkey As Label
    Friend WithEvents Panel1 As Panel
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents lblADwinC_VStool As Label
End Class
