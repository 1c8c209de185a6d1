Imports System
Imports System.Runtime.InteropServices

''' <summary>
''' TreeView that switches on the native double-buffer extended style to reduce flicker when it
''' redraws.
''' </summary>
Public Class BufferedTreeView
    Inherits System.Windows.Forms.TreeView
    ' TreeViewControl mit aktivierter 
    ' Doppelpufferung
    ' Falls sich Häkchen links vom Item befinden 
    ' (CheckBox=true) sind diese bei der Verwendung
    ' oder der Aktivierung der Doppelpufferung im
    ' DesignModus wohlmöglich flackernd animiert!

#Region "Win32API Imports"
    ''' <summary>
    ''' https://www.codeproject.com/KB/vb/treeview_flicker.aspx
    ''' </summary>
    ''' <remarks></remarks>
    Const TVM_SETEXTENDEDSTYLE As Int32 = 4396
    Const TVM_GETEXTENDEDSTYLE As Int32 = 4397
    Const TVS_EX_DOUBLEBUFFER As Int32 = 4
    Private Declare Auto Function SendMessage Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal msg As Int32, ByVal wp As IntPtr, ByVal lp As IntPtr) As IntPtr
#End Region

#Region "Überschreibungen"
    ''' <summary>
    ''' Event welches aufgerufen wird, wenn
    ''' das Handle generiert wurde.
    ''' Doppelte Pufferung aktivieren
    ''' </summary>
    ''' <param name="e">EventArgs</param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnHandleCreated(ByVal e As System.EventArgs)
        ' Sent on every handle creation because the style belongs to the native window, and a
        ' recreated handle would lose it. The first value is the mask and the second the new
        ' value, so only the double-buffer bit changes.
        SendMessage(Me.Handle, TVM_SETEXTENDEDSTYLE, _
        TVS_EX_DOUBLEBUFFER, _
        TVS_EX_DOUBLEBUFFER)
        MyBase.OnHandleCreated(e)
    End Sub
#End Region

End Class
