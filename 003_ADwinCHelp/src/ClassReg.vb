Imports Microsoft.Win32

''' <summary>
''' Reads values of one key below HKEY_CURRENT_USER.
''' </summary>
Public Class ClassReg
    Private Key As RegistryKey = Nothing

    Public Sub OpenForRead(ByVal Pfad As String)
        Key = Registry.CurrentUser.OpenSubKey(Pfad)
    End Sub

    ''' <summary>
    ''' Returns Standard when the key or the value is missing.
    ''' </summary>
    Public Function getValue(ByVal Name As String, ByVal Standard As Object) As Object
        If Key Is Nothing Then Return Standard
        Return Key.GetValue(Name, Standard)
    End Function

    Public Sub close()
        If Key IsNot Nothing Then Key.Close()
        Key = Nothing
    End Sub
End Class
