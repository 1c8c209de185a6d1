' STAND-IN for the device maker's control library ADwin.ADtools: DeviceComboBox, a combo box that
' lists the configured device numbers in hex, as the driver (stubs/ADwin.Driver, ConfiguredDevices)
' knows them. Only the members that the project calls are here (Items comes from ComboBox).
Imports System.Windows.Forms

Namespace ADwin.ADtools

    Public Class DeviceComboBox
        Inherits ComboBox

        Public Sub New()
            DropDownStyle = ComboBoxStyle.DropDownList
            For Each n As Integer In Global.ADwin.Driver.ADwinSystem.ConfiguredDevices
                Items.Add(n.ToString("X"))
            Next
        End Sub

        ''' <summary>Selects the device; a number that is not configured leaves none selected.</summary>
        Public Sub SetDeviceNumber(ByVal DeviceNumber As Integer)
            SelectedIndex = Items.IndexOf(DeviceNumber.ToString("X"))
        End Sub

        ''' <summary>The selected device number, -1 when none is selected.</summary>
        Public ReadOnly Property DeviceNumber As Integer
            Get
                If SelectedIndex < 0 Then Return -1
                Return Convert.ToInt32(CStr(SelectedItem), 16)
            End Get
        End Property
    End Class

End Namespace
