Imports System
Imports System.Runtime.InteropServices
Imports Microsoft.VisualStudio.Shell
Imports Microsoft.VisualStudio.Shell.Interop
Imports Task = System.Threading.Tasks.Task

''' <summary>
''' This class implements the tool window exposed by this package and hosts a user control.
''' </summary>
''' <remarks>
''' In Visual Studio tool windows are composed of a frame (implemented by the shell) and a pane,
''' usually implemented by the package implementer.
''' <para>
''' This class derives from the ToolWindowPane class provided from the MPF in order to use its
''' implementation of the IVsUIElementPane interface.
''' </para>
''' </remarks>
<Guid("1bd59ef2-e8c1-4cce-9d50-8424cef0c4b1")>
Public Class ToolWindow
    Inherits ToolWindowPane
    ''' <summary>
    ''' Initializes a new instance of the <see cref="ToolWindow"/> class.
    ''' </summary>
    Public Sub New()
        ' No service provider is passed to the base pane.
        MyBase.New(Nothing)
        Me.Caption = "ADwinC"

        ' This is the user control hosted by the tool window; Note that, even if this class implements IDisposable,
        ' we are not calling Dispose on this object. This is because ToolWindowPane calls Dispose on
        ' the object returned by the Content property.
        Me.Content = New ToolwindowControl()
        ' This publishes the hosted control for other code to reach. It must come after the
        ' Content assignment, or it would store Nothing instead of the new control.
        MGlobal.MainToolwindow = Me.Content
    End Sub
End Class
