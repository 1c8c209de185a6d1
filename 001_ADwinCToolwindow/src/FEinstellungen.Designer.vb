<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FEinstellungen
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
        Me.DeviceComboBox1 = New ADwin.ADtools.DeviceComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.CBSystem = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.CBProzessor = New System.Windows.Forms.ComboBox()
        Me.CBDoNotAccess = New System.Windows.Forms.CheckBox()
        Me.CBAutostart = New System.Windows.Forms.CheckBox()
        Me.BOK = New System.Windows.Forms.Button()
        Me.BAbbruch = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'DeviceComboBox1
        '
        Me.DeviceComboBox1.FormattingEnabled = True
        Me.DeviceComboBox1.ItemHeight = 18
        Me.DeviceComboBox1.Location = New System.Drawing.Point(92, 66)
        Me.DeviceComboBox1.Name = "DeviceComboBox1"
        Me.DeviceComboBox1.Size = New System.Drawing.Size(89, 24)
        Me.DeviceComboBox1.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(16, 78)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(61, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Device No."
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(192, 78)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(26, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Hex"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(16, 20)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(41, 13)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "System"
        '
        'CBSystem
        '
        Me.CBSystem.FormattingEnabled = True
        Me.CBSystem.Location = New System.Drawing.Point(92, 12)
        Me.CBSystem.Name = "CBSystem"
        Me.CBSystem.Size = New System.Drawing.Size(121, 21)
        Me.CBSystem.TabIndex = 2
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(16, 47)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(54, 13)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "Processor"
        '
        'CBProzessor
        '
        Me.CBProzessor.FormattingEnabled = True
        Me.CBProzessor.Location = New System.Drawing.Point(92, 39)
        Me.CBProzessor.Name = "CBProzessor"
        Me.CBProzessor.Size = New System.Drawing.Size(121, 21)
        Me.CBProzessor.TabIndex = 2
        '
        'CBDoNotAccess
        '
        Me.CBDoNotAccess.AutoSize = True
        Me.CBDoNotAccess.Location = New System.Drawing.Point(17, 108)
        Me.CBDoNotAccess.Name = "CBDoNotAccess"
        Me.CBDoNotAccess.Size = New System.Drawing.Size(157, 17)
        Me.CBDoNotAccess.TabIndex = 3
        Me.CBDoNotAccess.Text = "Do Not Access The Device"
        Me.CBDoNotAccess.UseVisualStyleBackColor = True
        '
        'CBAutostart
        '
        Me.CBAutostart.AutoSize = True
        Me.CBAutostart.Location = New System.Drawing.Point(17, 131)
        Me.CBAutostart.Name = "CBAutostart"
        Me.CBAutostart.Size = New System.Drawing.Size(68, 17)
        Me.CBAutostart.TabIndex = 3
        Me.CBAutostart.Text = "Autostart"
        Me.CBAutostart.UseVisualStyleBackColor = True
        '
        'BOK
        '
        Me.BOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.BOK.Location = New System.Drawing.Point(86, 160)
        Me.BOK.Name = "BOK"
        Me.BOK.Size = New System.Drawing.Size(75, 23)
        Me.BOK.TabIndex = 4
        Me.BOK.Text = "&OK"
        Me.BOK.UseVisualStyleBackColor = True
        '
        'BAbbruch
        '
        Me.BAbbruch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BAbbruch.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BAbbruch.Location = New System.Drawing.Point(167, 160)
        Me.BAbbruch.Name = "BAbbruch"
        Me.BAbbruch.Size = New System.Drawing.Size(75, 23)
        Me.BAbbruch.TabIndex = 5
        Me.BAbbruch.Text = "&Cancel"
        Me.BAbbruch.UseVisualStyleBackColor = True
        '
        'FEinstellungen
        '
        Me.AcceptButton = Me.BOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CancelButton = Me.BAbbruch
        Me.ClientSize = New System.Drawing.Size(250, 267)
        Me.ControlBox = False
        Me.Controls.Add(Me.BAbbruch)
        Me.Controls.Add(Me.BOK)
        Me.Controls.Add(Me.CBAutostart)
        Me.Controls.Add(Me.CBDoNotAccess)
        Me.Controls.Add(Me.CBProzessor)
        Me.Controls.Add(Me.CBSystem)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.DeviceComboBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "FEinstellungen"
        Me.Padding = New System.Windows.Forms.Padding(5)
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Hardware Settings"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents DeviceComboBox1 As ADwin.ADtools.DeviceComboBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents CBProzessor As ComboBox
    Friend WithEvents CBDoNotAccess As CheckBox
    Friend WithEvents CBAutostart As CheckBox
    Friend WithEvents BOK As Button
    Friend WithEvents BAbbruch As Button
    Public WithEvents CBSystem As ComboBox
End Class
