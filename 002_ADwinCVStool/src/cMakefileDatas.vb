''' <summary>
''' Holds the settings for producing one makefile as public properties, with no logic of its own. It
''' covers compiler optimization text, processor and system suffixes, library and header directory
''' paths, include and linker path lists, a linker error parser entry and four compile switches. The
''' nested cCDatas class describes one source unit by path, name, a library flag, its dependency
''' list and its compiler include list, and m_C_Datas collects these units. Each instance creates
''' its own cProjectReader, so the parsed project file travels with the settings. Most strings start
''' as Nothing, but m_Suffix_System starts empty and every list starts empty.
''' </summary>
Public Class cMakefileDatas
    Public Class cCDatas
        Public Property m_Path As String = Nothing
        Public Property m_Name As String = Nothing
        Public Property m_IsLibData As Boolean = False
        Public Property m_Dependencies As New List(Of String)
        Public Property m_IncludesForCompiler As New List(Of String)
    End Class
    Public Property m_CompilerOptimizing As String = Nothing
    Public Property m_Suffix_SystemProcessor As String = Nothing
    Public Property m_Suffix_System As String = ""
    Public Property m_C_Datas As New List(Of cCDatas)
    Public Property m_List_IncludePathsForCompiler As New List(Of String)
    Public Property m_List_DataPathsForLinker As New List(Of String)
    Public Property m_ProjectReader As New cProjectReader()
    Public Property m_ADwinC_Lib As String = Nothing
    Public Property m_ADwinC_Lib_Common As String = Nothing
    Public Property m_ADwinC_Lib_Common_Includes As String = Nothing
    Public Property m_ADwinC_Lib_Common_Sources As String = Nothing
    Public Property m_ADwinC_Lib_Common_Arm_Lib_Include As String = Nothing
    Public Property m_ADwinC_Lib_Common_Arm_Lib As String = Nothing
    Public Property m_ADwinC_Lib_Common_Arm_Include As String = Nothing
    Public Property m_ADwinC_DebugLog As String
    Public Property m_ADwinC_Lib_System As String
    Public Property m_Macro_System_Processor As String = Nothing
    Public Property m_ADwinC_Linker_Error_Parser As String = Nothing
    Public Property m_Path_BuildedDatas As String = Nothing
    Public Property m_Path_ProcessConfigH As String = Nothing
    Public Property m_Path_ProcessH As String = Nothing
    Public Property m_Userdefined_VcIncludes As String = Nothing
    Public Property m_CompileWithStacktest As Boolean
    Public Property m_CompileWithTimingInformation As Boolean
    Public Property m_CompileWithDebugMode As Boolean
    Public Property m_CompileWithPrintMode As Boolean
End Class
