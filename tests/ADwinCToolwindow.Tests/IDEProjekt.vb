Imports System.IO
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies

''' <summary>
''' A VC project of the IDE, as far as the extension asks it: FullName, Name, Save and
''' Properties.Item("Kind").Value; the proxy stands for the project, its properties and the property.
''' Save writes the IDE's unsaved change: a comment at the end of the file.
''' </summary>
Public Class IDEProjekt
    Inherits RealProxy

    Private ReadOnly Datei As String

    Private Sub New(ByVal Typ As Type, ByVal Datei As String)
        MyBase.New(Typ)
        Me.Datei = Datei
    End Sub

    Public Overrides Function Invoke(ByVal msg As IMessage) As IMessage
        Dim Aufruf As IMethodCallMessage = CType(msg, IMethodCallMessage)
        Dim Wert As Object = Nothing
        Select Case Aufruf.MethodName
            Case "get_FullName" : Wert = Datei
            Case "get_Name" : Wert = Path.GetFileNameWithoutExtension(Datei)
            Case "get_Properties" : Wert = New IDEProjekt(GetType(EnvDTE.Properties), Datei).GetTransparentProxy()
            Case "Item" : Wert = New IDEProjekt(GetType(EnvDTE.Property), Datei).GetTransparentProxy()
            Case "get_Value" : Wert = "VCProject"
            Case "Save" : File.AppendAllText(Datei, "<!-- saved -->")
        End Select
        Return New ReturnMessage(Wert, Nothing, 0, Aufruf.LogicalCallContext, Aufruf)
    End Function

    ''' <summary>A device project in a new folder with the given ProcessConfig.h (none when Nothing).</summary>
    Public Shared Function Neu(ByVal Name As String, ByVal Header As String) As EnvDTE.Project
        Dim Ordner As String = Path.Combine(Path.GetTempPath(), "ADwinC.Tests." & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Ordner)
        File.WriteAllText(Path.Combine(Ordner, Name & ".vcxproj"), "<Project><ItemGroup><ClInclude Include=""Process.h"" /><ClInclude Include=""ProcessConfig.h"" /><Text Include=""ADwinC_Makefile.mak"" /></ItemGroup></Project>")
        If Header IsNot Nothing Then File.WriteAllText(Path.Combine(Ordner, "ProcessConfig.h"), Header)
        Return CType(New IDEProjekt(GetType(EnvDTE.Project), Path.Combine(Ordner, Name & ".vcxproj")).GetTransparentProxy(), EnvDTE.Project)
    End Function
End Class

''' <summary>Files of the checkout, found from the test's output folder.</summary>
Public Module Checkout
    Public Function Datei(ByVal Teil As String) As String
        Return Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../..", Teil))
    End Function
End Module
