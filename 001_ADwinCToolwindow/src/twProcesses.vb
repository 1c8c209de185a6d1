Imports Microsoft.VisualStudio.Shell

Imports System.Runtime.InteropServices

Imports System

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
<Guid("eb46bcd0-5b14-4ca3-90e2-f6192fd9b8f5")>
Public Class twProcesses
    Inherits ToolWindowPane

    ''' <summary>
    ''' Initializes a new instance of the <see cref="twProcesses"/> class.
    ''' </summary>
    Public Sub New()
        ' Nothing means the base pane gets no service provider of its own.
        MyBase.New(Nothing)
        Me.Caption = "ADwinC : Processes"

        ' This is the user control hosted by the tool window; Note that, even if this class implements IDisposable,
        ' we are not calling Dispose on this object. This is because ToolWindowPane calls Dispose on 
        ' the object returned by the Content property.
        Me.Content = New twProcessesControl()

        ' Assigned after Content so the shared reference points at the very control instance
        ' this pane hosts and the shell later disposes.
        MGlobal.ProcessesControl = Me.Content


    End Sub

End Class
