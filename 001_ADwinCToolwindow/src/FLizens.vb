Option Explicit On
Imports Microsoft.Win32

''' <summary>
''' License dialog that also holds the license state. The constructor reads the stored keys from the
''' registry into the public flags. ButtonOK_Click checks a typed key, writes it through an external
''' program, then rereads the registry so the flags match what was actually stored.
''' </summary>
Public Class FLizens
    ''' <summary>
    ''' Set only by LizenzKey_Lesen, copied from Gueltig_fuer_ADwinC after a stored key has gone
    ''' through Lizenzkey_OK. Erlaubnis grants full rights only when this is True and neither
    ''' version flag is set.
    ''' </summary>
    Private blnKeyIstGueltig As Boolean = False

    ''' <summary>
    ''' Starts True, but LizenzKey_Lesen runs in the constructor. For a non-test key, Lizenzkey_OK
    ''' sets Version2 when the ninth character is below "3" and Version3 when it is "3". When no
    ''' stored key exists, Lizenzkey stays "Demomode", so Erlaubnis never reaches these flags.
    ''' </summary>
    Public Version2   As Boolean = True
    Public Version3   As Boolean = False
    Public Lizenzkey            As String = ""
    Public Version              As String = ""
    Public Gueltig_fuer_TiCoBasic As Boolean = False
    Public Gueltig_fuer_ADlab As Boolean = False
    Public Gueltig_fuer_ADsim_T11 As Boolean = False
    Public Gueltig_fuer_ADsim_T12 As Boolean = False
    Public Gueltig_fuer_ADsim_T121 As Boolean = False
    Public Gueltig_fuer_ADbasic As Boolean = False
    Public Gueltig_fuer_ADbasic_Version As String = ""
    Public Testkey As Boolean = False
    Public Gueltiger_Testkey As Boolean = False
    ''' <summary>
    ''' Expiry text in "MM/yyyy" form built by Lizenzkey_OK, e.g. month "07" with year 25 gives
    ''' "07/2025".
    ''' </summary>
    Public Gueltiger_Testkey_Laufzeit As String = ""
    Public Gueltig_fuer_ADwinC As Boolean = False

    Public Sub New()
        InitializeComponent()
        LizenzKey_Lesen()
    End Sub

    Public Enum eErlaubnis
        bis_T8
        bis_T9
        alle
        Demomode
    End Enum

    ''' <summary>
    ''' The checks are ordered and the first match wins: the literal "Demomode" key, then a test key
    ''' that was recognised but not made valid, then the two version limits, then a valid full key.
    ''' A key that fits none of these also falls back to Demomode.
    ''' </summary>
    Private Function Erlaubnis() As eErlaubnis

        If Lizenzkey = "Demomode" Then
            Erlaubnis = eErlaubnis.Demomode
        ElseIf Testkey And Not Gueltiger_Testkey Then
            Erlaubnis = eErlaubnis.Demomode
        ElseIf Version2 Then
            Erlaubnis = eErlaubnis.bis_T8
        ElseIf Version3 Then
            Erlaubnis = eErlaubnis.bis_T9
        ElseIf blnKeyIstGueltig Then
            Erlaubnis = eErlaubnis.alle
        Else
            Erlaubnis = eErlaubnis.Demomode
        End If

    End Function

    ''' <summary>
    ''' Only alle yields True. bis_T8, bis_T9 and Demomode all leave the function at its default
    ''' False, so version-limited keys cannot build binaries or libraries.
    ''' </summary>
    Public Function Darf_Make_Bin_Make_Lib() As Boolean
        Select Case Erlaubnis()
            Case eErlaubnis.alle
                Darf_Make_Bin_Make_Lib = True
            Case eErlaubnis.Demomode
                Darf_Make_Bin_Make_Lib = False
        End Select
    End Function

    ''' <summary>
    ''' Returns exactly what Darf_Make_Bin_Make_Lib returns.
    ''' </summary>
    Public Function MakeLizensOK() As Boolean


        If Darf_Make_Bin_Make_Lib() = True Then
            MakeLizensOK = True
        Else
            MakeLizensOK = False
        End If
    End Function


    ''' <summary>
    ''' Recomputes Erlaubnis on each call, so the answer always follows the current flag values.
    ''' </summary>
    Public Function Demomode() As Boolean
        Demomode = (eErlaubnis.Demomode = Erlaubnis())
    End Function

    ''' <summary>
    ''' Used together with wort2 as the XOR masks for the Lizenzkey_OK checksum. Changing either one
    ''' changes the checksum expected of every key.
    ''' </summary>
    Private wort1 As String = "Qa Wp EtK1"
    Private wort2 As String = "K2T nv bol"
    ''' <summary>
    ''' Starts from Demomode and the invalid state, so any early exit, missing registry key or
    ''' failed check leaves demo mode in place. The Finally block makes sure the Simulink flags are
    ''' read on every path, including the early Exit Sub.
    ''' </summary>
    Private Sub LizenzKey_Lesen()

        Try
            blnKeyIstGueltig = False
            Lizenzkey = "Demomode"
            ' The same subkey holds the main key under EditFlags and the Simulink key under
            ' EditFlags2.
            Dim registryKey As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\\Classes\\Services\\SuCDGen.Ide.3")

            ' If the RegistryKey exists...
            If (Not registryKey Is Nothing) Then

                Dim Obj As Object = registryKey.GetValue("EditFlags")
                If Obj Is Nothing Then Exit Sub
                Lizenzkey = Obj.ToString
                registryKey.Close()
                If Lizenzkey Is Nothing Then
                    Lizenzkey = "Demomode"
                    Exit Sub
                End If

                ' The Boolean result is not used here. Validity comes from Gueltig_fuer_ADwinC,
                ' which Lizenzkey_OK sets as a side effect.
                Lizenzkey_OK(Lizenzkey)
                blnKeyIstGueltig = Gueltig_fuer_ADwinC
                If Not blnKeyIstGueltig Then
                    ' A rejected stored key is replaced so that Erlaubnis reports demo mode. The
                    ' product flags Lizenzkey_OK set are left as they are.
                    Lizenzkey = "Demomode"
                End If

            End If
        Finally
            Simulink_LizenzKey_Lesen()
        End Try

    End Sub

    Public Sub Simu_Lizens_enablen(ByVal T11 As Boolean, ByVal T12 As Boolean, ByVal T121 As Boolean)
        Gueltig_fuer_ADsim_T11 = T11
        Gueltig_fuer_ADsim_T12 = T12
        Gueltig_fuer_ADsim_T121 = T121
    End Sub

    ''' <summary>
    ''' XOR masks for the Simulink checksum, separate from wort1 and wort2, so the two kinds of key
    ''' use different checksums.
    ''' </summary>
    Private Simuwort1 As String = "Qa Zv EtK1"
    Private Simuwort2 As String = "K2T Zv bol"
    Private Sub Simulink_LizenzKey_Lesen()

        ' Cleared first so that a missing or invalid EditFlags2 value leaves no Simulink target
        ' enabled.
        Gueltig_fuer_ADsim_T11 = False
        Gueltig_fuer_ADsim_T12 = False
        Gueltig_fuer_ADsim_T121 = False
        Dim wert As String = ""

        Dim registryKey As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\\Classes\\Services\\SuCDGen.Ide.3")

        ' If the RegistryKey exists...
        If (Not registryKey Is Nothing) Then

            Dim obj As Object = registryKey.GetValue("EditFlags2")
            If obj Is Nothing Then Exit Sub
            wert = obj.ToString
            registryKey.Close()
            If wert Is Nothing Then Exit Sub

            If Simulink_Lizenzkey_OK(wert) Then
                ' The seventh character selects the targets T11, T12 and T121. A enables all
                ' three, B only T11, C only T12, D T11 and T12, E only T121, F T11 and T121, and G
                ' T12 and T121.
                Select Case wert(6)
                    Case "A"c
                        Simu_Lizens_enablen(True, True, True)
                    Case "B"c
                        Simu_Lizens_enablen(True, False, False)
                    Case "C"c
                        Simu_Lizens_enablen(False, True, False)
                    Case "D"c
                        Simu_Lizens_enablen(True, True, False)
                    Case "E"c
                        Simu_Lizens_enablen(False, False, True)
                    Case "F"c
                        Simu_Lizens_enablen(True, False, True)
                    Case "G"c
                        Simu_Lizens_enablen(False, True, True)
                    ' A valid test key has a year digit at this position, so it lands here and
                    ' enables all three targets.
                    Case Else
                        If (wert.IndexOf("TEST") = 0) And (Not wert(5) = " "c) Then
                            Simu_Lizens_enablen(True, True, True)
                        End If
                End Select
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs the program named in MGlobal.SetLicenseExe with "/w key", or "/ws key" for a Simulink
    ''' key, and waits for it to finish. Only exit code -1 is reported as an error.
    ''' </summary>
    Private Sub LizenzKey_Schreiben(ByVal Liz As String, ByVal Simulingkey As Boolean)
        Dim eeexit As Int32
        Dim SLizenz As New System.Diagnostics.Process

        ' Loads the tool paths on first use, while the path setting is still empty.
        If MGlobal.SetLicenseExe = "" Then MGlobal.CompilerPfade_Lesen()
        SLizenz.StartInfo.FileName = MGlobal.SetLicenseExe
        SLizenz.StartInfo.Arguments = If(Simulingkey, "/ws ", "/w ") & Liz
        SLizenz.StartInfo.CreateNoWindow = True
        SLizenz.StartInfo.UseShellExecute = True
        SLizenz.Start()
        SLizenz.WaitForExit()
        eeexit = SLizenz.ExitCode

        If eeexit = -1 Then
            MGlobal.Fehlermeldung("Error writing license key!")
        End If
    End Sub
    ''' <summary>
    ''' Marks ADbasic, TiCoBasic, ADlab and ADwinC as licensed and records the expiry text. The
    ''' version text is set to "-" instead of being derived from the key.
    ''' </summary>
    Private Sub setzeGueltigen_Testkey(ByVal bis As String)
        Gueltig_fuer_ADbasic = True
        Gueltig_fuer_TiCoBasic = True
        Gueltig_fuer_ADlab = True
        Gueltig_fuer_ADwinC = True
        Gueltig_fuer_ADbasic_Version = "-"
        Gueltiger_Testkey = True
        Gueltiger_Testkey_Laufzeit = bis
    End Sub
    ''' <summary>
    ''' A key has 16 characters and is compared case-insensitively. The first 10 characters are the
    ''' payload and the last 6 are its checksum. Test keys start with "TEST" and carry the month at
    ''' positions 4–5 and a two-digit year at 6–7. Other keys need "S" at position 7.
    ''' </summary>
    Private Function Simulink_Lizenzkey_OK(ByVal key As String) As Boolean
        Dim KeyOK As String
        Dim Ziffern As String
        Dim Buchstaben As String

        Dim I As Integer
        Dim II As Integer
        Dim zif As Integer
        Dim but As Integer
        Dim iii As Integer
        key = key.ToUpper

        ' The string "False" converts to the Boolean False on return.
        If Not key.Length = 16 Then Return "False"

        If (key.IndexOf("TEST") = 0) And Not (key(5) = " "c) Then
            KeyOK = key.Substring(0, 10)
            Ziffern = "" : Buchstaben = ""
            zif = 0 : but = 0
            ' Each payload character is XORed with the matching character of both masks, and the
            ' resulting codes are summed into zif and but. The checksum is the last three hex
            ' digits of (zif+but)*but followed by those of (zif-but)*but. For example, zif=700 and
            ' but=650 give D63BC and 7EF4, so the checksum is "3BCEF4".
            For I = 0 To 9
                II = (Asc(Simuwort1.Chars(I)) Xor Asc(KeyOK.Chars(I)))
                Ziffern = Ziffern & Chr(II)
                II = (Asc(Simuwort2.Chars(I)) Xor Asc(KeyOK.Chars(I)))
                Buchstaben = Buchstaben & Chr(II)
                zif = zif + Asc(Ziffern.Chars(I))
                but = but + Asc(Buchstaben.Chars(I))
            Next
            iii = ((zif + but) * but)
            zif = ((zif - but) * but)
            Ziffern = iii.ToString("X")
            KeyOK = KeyOK & Ziffern.Substring(Ziffern.Length - 3, 3)
            Ziffern = zif.ToString("X")
            KeyOK = KeyOK & Ziffern.Substring(Ziffern.Length - 3, 3)
            KeyOK = KeyOK.ToUpper
            If Not KeyOK = key Then
                Return "False"
            End If
            Dim jahr As String = key.Chars(6) & key.Chars(7)
            Dim jahrI As Long
            Try
                jahrI = Int32.Parse(jahr)
            Catch ex As Exception
                Return "False"
            End Try
            ' "99" means 1999 and any other value n means 2000+n, e.g. "25" gives 2025.
            If jahrI = 99 Then jahrI = 1999 Else jahrI = jahrI + 2000
            ' A Simulink test key is valid through the end of its month. A later current year
            ' fails, an earlier one passes, and the same year compares months: month 07 passes in
            ' July but fails in August.
            If Now.Date.Year > jahrI Then
                Return "False"
            ElseIf Now.Date.Year < jahrI Then
                Return "True"
            End If
            Dim monat As String = ""
            monat = key.Chars(4) & key.Chars(5)
            Dim monatI As Long
            Try
                monatI = Long.Parse(monat)
            Catch ex As Exception
                Return "False"
            End Try
            If Now.Date.Month > monatI Then
                Return "False"
            Else
                Return "True"
            End If


        Else
            ' A non-test Simulink key only has to have "S" at position 7 and a tenth character not
            ' below "0" before the checksum. No date is checked.
            If (Not key.Chars(7) = "S"c) Then
                Return "False"
            End If

            If key.Chars(9) < "0"c Then
                Return "False"
            End If
            KeyOK = key.Substring(0, 10)
            Ziffern = "" : Buchstaben = ""
            zif = 0 : but = 0
            For I = 0 To 9
                II = (Asc(Simuwort1.Chars(I)) Xor Asc(KeyOK.Chars(I)))
                Ziffern = Ziffern & Chr(II)
                II = (Asc(Simuwort2.Chars(I)) Xor Asc(KeyOK.Chars(I)))
                Buchstaben = Buchstaben & Chr(II)
                zif = zif + Asc(Ziffern.Chars(I))
                but = but + Asc(Buchstaben.Chars(I))
            Next
            iii = ((zif + but) * but)
            zif = ((zif - but) * but)
            Ziffern = iii.ToString("X")
            KeyOK = KeyOK & Ziffern.Substring(Ziffern.Length - 3, 3)
            Ziffern = zif.ToString("X")
            KeyOK = KeyOK & Ziffern.Substring(Ziffern.Length - 3, 3)
            KeyOK = KeyOK.ToUpper
            If KeyOK = key Then
                Return "True"
            Else
                Return "False"
            End If
        End If


    End Function
    ''' <summary>
    ''' Clears the version, ADbasic, TiCoBasic, ADlab and test flags before any check, so that they
    ''' describe only this key.
    ''' </summary>
    Private Function Lizenzkey_OK(ByVal key As String) As Boolean
        Dim KeyOK As String
        Dim Ziffern As String
        Dim Buchstaben As String

        Dim I As Integer
        Dim II As Integer
        Dim zif As Integer
        Dim but As Integer
        Dim iii As Integer
        key = key.ToUpper
        Version2 = False
        Version3 = False
        Gueltig_fuer_ADbasic = False
        Gueltig_fuer_TiCoBasic = False
        Gueltig_fuer_ADlab = False
        Gueltig_fuer_ADbasic_Version = ""
        Gueltiger_Testkey = False
        Testkey = False
        If Not key.Length = 16 Then Return "False"

        ' Same layout as a Simulink test key, but the ninth character must be at least "3" and the
        ' masks are wort1 and wort2.
        If (key.IndexOf("TEST") = 0) And Not (key(5) = " "c) Then
            If key.Chars(8) < "3"c Then
                Return "False"
            End If
            If key.Chars(9) < "0"c Then
                Return "False"
            End If

            KeyOK = key.Substring(0, 10)
            Ziffern = "" : Buchstaben = ""
            zif = 0 : but = 0
            For I = 0 To 9
                II = (Asc(wort1.Chars(I)) Xor Asc(KeyOK.Chars(I)))
                Ziffern = Ziffern & Chr(II)
                II = (Asc(wort2.Chars(I)) Xor Asc(KeyOK.Chars(I)))
                Buchstaben = Buchstaben & Chr(II)
                zif = zif + Asc(Ziffern.Chars(I))
                but = but + Asc(Buchstaben.Chars(I))
            Next
            iii = ((zif + but) * but)
            zif = ((zif - but) * but)
            Ziffern = iii.ToString("X")
            KeyOK = KeyOK & Ziffern.Substring(Ziffern.Length - 3, 3)
            Ziffern = zif.ToString("X")
            KeyOK = KeyOK & Ziffern.Substring(Ziffern.Length - 3, 3)
            KeyOK = KeyOK.ToUpper
            If Not KeyOK = key Then
                Return "False"
            End If
            Dim jahr As String = key.Chars(6) & key.Chars(7)
            Dim jahrI As Long
            Try
                jahrI = Int32.Parse(jahr)
            Catch ex As Exception
                Return "False"
            End Try
            If jahrI = 99 Then jahrI = 1999 Else jahrI = jahrI + 2000
            ' A past year is rejected before Testkey is set, so Erlaubnis then sees no test key.
            If Now.Date.Year > jahrI Then
                Return "False"
            End If
            Dim monat As String = ""
            monat = key.Chars(4) & key.Chars(5)
            Dim monatI As Long
            Try
                monatI = Long.Parse(monat)
            Catch ex As Exception
                Return "False"
            End Try

            Dim gueltig_bis As String = monatI.ToString("00") & "/" & jahrI.ToString()
            ' Set before the month check, so a key that expired earlier this year leaves Testkey
            ' True and Gueltiger_Testkey False, which Erlaubnis maps to Demomode.
            Testkey = True
            If Now.Date.Year < jahrI Then
                setzeGueltigen_Testkey(gueltig_bis)
                Return "True"
            Else
                If Now.Date.Month > monatI Then
                    Return "False"
                Else
                    setzeGueltigen_Testkey(gueltig_bis)
                    Return "True"
                End If
            End If

        Else
            ' The ninth character is the major version. Below "3" sets Version2, "3" sets
            ' Version3, and anything higher sets neither, which is what Erlaubnis needs to grant
            ' full rights.
            If key.Chars(8) < "3"c Then
                Version2 = True
            Else
                Version2 = False
                If key.Chars(8) < "4"c Then
                    Version3 = True
                Else
                    Version3 = False
                End If
            End If

            If key.Chars(8) < "0"c Or key.Chars(8) > "9"c Then
                Return "False"
            ElseIf key.Chars(9) < "0"c Or key.Chars(9) > "9"c Then
                Return "False"
            End If
            ' Version "00" means no ADbasic. Otherwise the version text is "major.minor", e.g.
            ' characters "6","2" give "6.2". ADwinC needs major version 6 or higher with minor 1
            ' or 3.
            Gueltig_fuer_ADbasic = Not ((key.Chars(8) = "0"c) And ((key.Chars(9) = "0"c)))
            Gueltig_fuer_ADbasic_Version = If(Gueltig_fuer_ADbasic, key.Chars(8) & "." & key.Chars(9), "")
            If Not key.Chars(8) < "6"c Then
                Gueltig_fuer_ADwinC = (key.Chars(9) = "1"c) Or (key.Chars(9) = "3"c)
            End If

            KeyOK = key.Substring(0, 10)
            Ziffern = "" : Buchstaben = ""
            zif = 0 : but = 0
            For I = 0 To 9
                II = (Asc(wort1.Chars(I)) Xor Asc(KeyOK.Chars(I)))
                Ziffern = Ziffern & Chr(II)
                II = (Asc(wort2.Chars(I)) Xor Asc(KeyOK.Chars(I)))
                Buchstaben = Buchstaben & Chr(II)
                zif = zif + Asc(Ziffern.Chars(I))
                but = but + Asc(Buchstaben.Chars(I))
            Next
            iii = ((zif + but) * but)
            zif = ((zif - but) * but)
            Ziffern = iii.ToString("X")
            KeyOK = KeyOK & Ziffern.Substring(Ziffern.Length - 3, 3)
            Ziffern = zif.ToString("X")
            KeyOK = KeyOK & Ziffern.Substring(Ziffern.Length - 3, 3)
            KeyOK = KeyOK.ToUpper
            If KeyOK = key Then
                ' An underscore at position 6 grants TiCoBasic and one at position 7 grants ADlab.
                Gueltig_fuer_TiCoBasic = (key.Chars(6) = "_"c)
                Gueltig_fuer_ADlab = (key.Chars(7) = "_"c)
                Return "True"
            Else
                Return "False"
            End If
        End If


    End Function
    ''' <summary>
    ''' Tries the typed text first as a main key, then as a Simulink key, and writes whichever kind
    ''' is accepted. An invalid key only produces the error message.
    ''' </summary>
    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click

        If Lizenzkey_OK(TBLizens.Text) Then
            LizenzKey_Schreiben(TBLizens.Text, False)
            DialogResult = System.Windows.Forms.DialogResult.OK
        Else
            ' TiCoBasic Simulink Lizenz
            If Simulink_Lizenzkey_OK(TBLizens.Text) Then
                LizenzKey_Schreiben(TBLizens.Text, True)
                DialogResult = System.Windows.Forms.DialogResult.OK
            Else
                MGlobal.Fehlermeldung("Invalid license key!")
            End If

        End If
        ' Needed because Lizenzkey_OK above overwrote the public flags with the typed key's values
        ' even when that key was rejected. Rereading restores the values of the stored key.
        LizenzKey_Lesen()
        TBLizens.Text = ""
    End Sub

    Private Sub FCompilerOptions_HelpRequested(ByVal sender As System.Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles MyBase.HelpRequested

    End Sub
End Class
