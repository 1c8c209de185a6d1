' Reads a Visual C++ project file as XML and answers questions about its items by looking at the
' Include attributes of ClCompile, ClInclude and Text elements. Read must be called first, because
' it sets the document and file name shared by every other member. isAdwinProject and
' Get_ProcessConfig are built on the item lists. Edit_Settings changes the
' NMakePreprocessorDefinitions text and writes the file back to the path given to Read.
Imports System.IO
Imports System.Xml

Public Class cProjectReader

    ''' <summary>
    ''' Set by Read. Before any Read call it is Nothing, so the list methods return empty lists and
    ''' Edit_Settings fails.
    ''' </summary>
    Private doc As XmlDocument
    Private fileName As String

    ''' <summary>
    ''' GetElementsByTagName matches by qualified name at any depth. Include values are returned in
    ''' document order, with duplicates kept. Any exception yields the values gathered up to that
    ''' point.
    ''' </summary>
    Public Function GetCFiles() As List(Of String)
        Dim result As New List(Of String)
        Dim root As XmlElement
        Dim nodes As XmlNodeList
        Try
            root = doc.DocumentElement
            nodes = root.GetElementsByTagName("ClCompile")
            For Each node As XmlNode In nodes
                For Each attr As XmlAttribute In node.Attributes
                    If attr.Name = "Include" Then result.Add(attr.Value)
                Next
            Next
        Catch ex As Exception

        End Try
        Return result
    End Function

    Public Function GetHFiles() As List(Of String)
        Dim result As New List(Of String)
        Dim root As XmlElement
        Dim nodes As XmlNodeList
        Try
            root = doc.DocumentElement
            nodes = root.GetElementsByTagName("ClInclude")
            For Each node As XmlNode In nodes
                For Each attr As XmlAttribute In node.Attributes
                    If attr.Name = "Include" Then result.Add(attr.Value)
                Next
            Next
        Catch ex As Exception

        End Try
        Return result
    End Function

    Public Function GetTxtFiles() As List(Of String)
        Dim result As New List(Of String)
        Dim root As XmlElement
        Dim nodes As XmlNodeList
        Try
            root = doc.DocumentElement
            nodes = root.GetElementsByTagName("Text")
            For Each node As XmlNode In nodes
                For Each attr As XmlAttribute In node.Attributes
                    If attr.Name = "Include" Then result.Add(attr.Value)
                Next
            Next
        Catch ex As Exception

        End Try
        Return result
    End Function

    ''' <summary>
    ''' Passes only when a Text item named ADWINC_MAKEFILE.MAK exists and the header items include
    ''' both PROCESSCONFIG.H and PROCESS.H. File names are compared without their folder and in any
    ''' letter case, so src\Process.h counts.
    ''' </summary>
    Public Function isAdwinProject() As Boolean
        Dim hasMakefile As Boolean = False
        Dim hasProcess As Boolean = False
        Dim hasProcessConfig As Boolean = False

        For Each f As String In GetTxtFiles()
            If Path.GetFileName(f).ToUpper = "ADWINC_MAKEFILE.MAK" Then hasMakefile = True
        Next

        If Not hasMakefile Then
            Return False
        Else
            For Each f As String In GetHFiles()
                If Path.GetFileName(f).ToUpper = "PROCESSCONFIG.H" Then hasProcessConfig = True
                If Path.GetFileName(f).ToUpper = "PROCESS.H" Then hasProcess = True
            Next
            If hasProcessConfig And hasProcess Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the Include value exactly as written, folder part included, for the first
    ''' PROCESSCONFIG.H header, or "" when there is none.
    ''' </summary>
    Public Function Get_ProcessConfig() As String
        For Each f As String In GetHFiles()
            If Path.GetFileName(f).ToUpper = "PROCESSCONFIG.H" Then Return f
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Uses directive D as an example. A node holding "A;__PRO2_T12__" becomes "A;D", a node
    ''' holding "A;B" becomes "A;B;D", and an empty node becomes ";D".
    ''' </summary>
    Public Sub Edit_Settings(systemProcessorDirective As String)
        Dim root As XmlElement = doc.DocumentElement
        Dim nodes As XmlNodeList = root.GetElementsByTagName("NMakePreprocessorDefinitions")
        If nodes.Count = 0 Then Exit Sub

        Dim edited As Boolean = False
        For Each node As XmlNode In nodes
            Dim changed As Boolean = False
            ' Contains matches substrings, so a longer definition that includes the directive
            ' also counts, and that node is left as it is.
            If node.InnerText.Contains(systemProcessorDirective) Then Continue For

            ' Select Case True takes only the first matching placeholder in the listed order. All
            ' occurrences of that one token are replaced, but a second, different placeholder in
            ' the same node stays.
            Select Case True
                Case node.InnerText.Contains("__SYSTEM_PROCESSOR__")
                    node.InnerText = node.InnerText.Replace("__SYSTEM_PROCESSOR__", systemProcessorDirective)
                    changed = True
                Case node.InnerText.Contains("__PRO2_T12__")
                    node.InnerText = node.InnerText.Replace("__PRO2_T12__", systemProcessorDirective)
                    changed = True
                Case node.InnerText.Contains("__X_T121__")
                    node.InnerText = node.InnerText.Replace("__X_T121__", systemProcessorDirective)
                    changed = True
                Case node.InnerText.Contains("__GOLD3_T12__")
                    node.InnerText = node.InnerText.Replace("__GOLD3_T12__", systemProcessorDirective)
                    changed = True
            End Select

            If Not changed Then node.InnerText = node.InnerText & ";" & systemProcessorDirective
            edited = True
        Next

        ' A file whose nodes all hold the directive already is not written again.
        If edited Then doc.Save(fileName)
    End Sub

    ''' <summary>
    ''' Returns False if the file cannot be loaded. Because doc is replaced before Load, a failed
    ''' read leaves an empty document, so later queries find no items and isAdwinProject returns
    ''' False.
    ''' </summary>
    Public Function Read(File As String) As Boolean
        Try
            fileName = File
            doc = New XmlDocument()
            doc.XmlResolver = Nothing
            doc.Load(fileName)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

End Class
