' Loads a project file as XML and returns lists from it: compile sources, header files, text files
' and the include-path setting. Read must run before any getter; otherwise doc is Nothing, the
' getter throws inside its Try, and the getter returns an empty list. Each getter swallows all
' exceptions.
Imports System.Xml
Public Class cProjectReader
    ''' <summary>
    ''' Shared by all getters and replaced on each Read. If Load fails, this is left as a new, empty
    ''' document, so later getters return empty lists rather than data from an earlier file.
    ''' </summary>
    Dim doc As XmlDocument

    Public Function GetCFiles() As List(Of String)
        Dim s As New List(Of String)
        Try
            Dim el As XmlElement = doc.DocumentElement
            ' GetElementsByTagName searches every descendant, so items from all item groups are
            ' collected in document order. Only Include attribute values are taken, and duplicates
            ' are kept.
            Dim nodes As XmlNodeList = el.GetElementsByTagName("ClCompile")
            For Each n As XmlNode In nodes
                For Each a As XmlAttribute In n.Attributes
                    If a.Name = "Include" Then s.Add(a.Value)
                Next
            Next
        Catch ex As Exception
        End Try

        Return s
    End Function
    Public Function GetHFiles() As List(Of String)
        Dim s As New List(Of String)
        Try
            Dim el As XmlElement = doc.DocumentElement
            Dim nodes As XmlNodeList = el.GetElementsByTagName("ClInclude")
            For Each n As XmlNode In nodes
                For Each a As XmlAttribute In n.Attributes
                    If a.Name = "Include" Then s.Add(a.Value)
                Next
            Next
        Catch ex As Exception
        End Try

        Return s
    End Function
    Public Function GetIncludePaths() As List(Of String)
        Dim s As New List(Of String)
        Try
            Dim el As XmlElement = doc.DocumentElement
            Dim nodes As XmlNodeList = el.GetElementsByTagName("PropertyGroup")
            Dim ss As String() = Nothing
            For Each n As XmlNode In nodes
                For Each a As XmlNode In n.ChildNodes
                    If a.Name = "IncludePath" Then
                        ' Each later IncludePath overwrites ss, so only the last one in document
                        ' order counts. For example, "a;b;" gives a, b and an empty trailing
                        ' entry.
                        ss = a.InnerText.Split(";"c)
                    End If
                Next
            Next
            ' If no IncludePath exists, ss stays Nothing and ToList throws. The catch then leaves
            ' s as an empty list.
            s = ss.ToList()
        Catch ex As Exception
        End Try

        Return s
    End Function
    Public Function GetTextFiles() As List(Of String)
        Dim s As New List(Of String)
        Try
            Dim el As XmlElement = doc.DocumentElement
            Dim nodes As XmlNodeList = el.GetElementsByTagName("Text")
            For Each n As XmlNode In nodes
                For Each a As XmlAttribute In n.Attributes
                    If a.Name = "Include" Then s.Add(a.Value)
                Next
            Next
        Catch ex As Exception
        End Try

        Return s
    End Function
    Public Function Read(ByVal File As String) As Boolean
        Try
            doc = New XmlDocument()
            doc.Load(File)
        Catch ex As Exception
            ' False means the file could not be opened or parsed.
            Return False
        End Try

        Return True
    End Function

End Class
