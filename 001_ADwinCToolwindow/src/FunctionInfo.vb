Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' Liste für IntelliSense
''' </summary>
Public Class FunctionInfo

    ''' <summary>
    ''' A missing file yields empty lists instead of an error. A file that is not valid XML for this
    ''' type makes Deserialize throw.
    ''' </summary>
    Public Shared Function loadInfos(ByVal filePath As String) As FunctionInfo

        If File.Exists(filePath) = False Then
            Return New FunctionInfo
        End If
        Dim funcs As FunctionInfo
        Using fileStream As FileStream = New FileStream(filePath, FileMode.Open)
            Dim serializer As XmlSerializer = New XmlSerializer(GetType(FunctionInfo))
            funcs = CType(serializer.Deserialize(fileStream), FunctionInfo)
        End Using

        Return funcs

    End Function

    ''' <summary>
    ''' Liste von ADwin-Befehlen des zugehörigen Systems!!!
    ''' </summary>
    Public SystemFunctions As New List(Of String)

    ''' <summary>
    ''' Liste von ADwinC-Befehlen
    ''' </summary>
    Public LibFunctions As New List(Of String)


End Class
