#Region "NAMESPACES"
#End Region
''' <summary>
''' ToolStripTextBox that records whether Escape was the last command key and takes focus away on
''' Escape.
''' </summary>
Public Class ToolStripTextBoxEx
    Inherits ToolStripTextBox

#Region "CONST"
    ''' <summary>
    ''' Windows Konstante für Tastendrücke
    ''' </summary>
    ''' <remarks></remarks>
    Const WM_KEYDOWN As UInteger = &H100
    ''' <summary>
    ''' Windows Konstante für Escape
    ''' </summary>
    ''' <remarks></remarks>
    Const VK_ESC As UInteger = 27
#End Region

#Region "Eigenschaften"

    ''' <summary>
    ''' True only right after Escape. It is reset by the next command key or when the box is
    ''' entered.
    ''' </summary>
    Public ESC_Gedrueckt As Boolean
#End Region
    ''' <summary>
    ''' Initialisiert die Eigenschaften
    ''' </summary>
    ''' <remarks></remarks>
    Sub New()
        MyBase.New()
        ESC_Gedrueckt = False
    End Sub

#Region "Methoden und Funktionen"

    ''' <summary>
    ''' Wird aufgerufen, wenn der Fokus erhalten wurde
    ''' </summary>
    ''' <param name="e">EventInfo</param>
    ''' <remarks>Wird ausgeführt, wenn das Feld den Fokus bekommt</remarks>
    Protected Overrides Sub OnEnter(ByVal e As System.EventArgs)
        ESC_Gedrueckt = False
        MyBase.OnEnter(e)
    End Sub

    ''' <summary>
    ''' Fängt das Escape ab.
    ''' </summary>
    ''' <param name="m">Nachricht</param>
    ''' <param name="keyData">Key-Wert</param>
    ''' <returns>True, wenn abgefangen.</returns>
    ''' <remarks></remarks>
    Protected Overrides Function ProcessCmdKey(ByRef m As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean

        Dim Behandelt As Boolean = MyBase.ProcessCmdKey(m, keyData)
        ESC_Gedrueckt = keyData = Keys.Escape
        Try
            If keyData = Keys.Escape Then
                ' Clearing ActiveControl removes focus from the box. Failures, such as a missing
                ' owner or form, are swallowed.
                Me.Owner.FindForm.ActiveControl = Nothing
            End If
        Catch ex As Exception

        End Try

        ' Escape is reported as handled; any other key as the base class handled it.
        Return Behandelt OrElse keyData = Keys.Escape
    End Function
#End Region
End Class
