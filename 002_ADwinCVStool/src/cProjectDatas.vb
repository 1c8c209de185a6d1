''' <summary>
''' Carries one run's settings as public properties: the eMode choice, project name, path and file
''' extension, process number, include paths and a hardware-access flag.
''' </summary>
Public Class cProjectDatas
    Public Enum eMode As Integer
        None = 0
        GenerateMakefile = 1
        Access2ADwin = 2
        Debug = 3
    End Enum
    Public Property m_Mode As eMode = eMode.None
    Public Property m_Name_Project As String = Nothing
    Public Property m_Path_Project As String = Nothing
    Public Property m_Extension_ProjectFile As String = CStr(False)
    Public Property m_ProcessNo As String = Nothing
    Public Property m_IncludePaths As String
    Public Property m_Access2Hardware As Boolean = False
End Class
