Imports System.Runtime.InteropServices
Imports Microsoft.VisualStudio.Shell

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
<Guid("58ab8c12-56a3-4f54-9122-9cf3685005cd")>
Public Class twDebugMode
    Inherits ToolWindowPane

    ''' <summary>
    ''' Initializes a new instance of the <see cref="twDebugMode"/> class.
    ''' </summary>
    Public Sub New()
        MyBase.New(Nothing)
        Caption = "ADwinC : Debug Errors"

        ' This is the user control hosted by the tool window; Note that, even if this class implements IDisposable,
        ' we are not calling Dispose on this object. This is because ToolWindowPane calls Dispose on 
        ' the object returned by the Content property.
        Content = New twDebugModeControl()
        ' The shared DebugControl is assigned whenever this pane is constructed, so it refers
        ' to the control of the most recently created window.
        DebugControl = CType(Content, twDebugModeControl)
    End Sub

End Class
