Namespace IPC_ADwinC

    ''' <summary>
    ''' Served by the extension on channel "IPC_ADwinC_Compiler" &amp; ID under the URI
    ''' "ADwinCHelp_to_Compiler" and called by the help program.
    ''' </summary>
    Public Class IPC_ADwinC
        Inherits MarshalByRefObject

        ''' <summary>The extension opens the example's text in a new editor.</summary>
        Public Event Open_Example(ByVal Text As String, ByVal Parameter As String)

        Public ReadOnly Property Version As String
            Get
                Return GetType(IPC_ADwinC).Assembly.GetName().Version.ToString()
            End Get
        End Property

        Public Sub IPC_Open_Example(ByVal Text As String, ByVal Parameter As String)
            RaiseEvent Open_Example(Text, Parameter)
        End Sub

        ''' <summary>No lease: the object lives as long as the program that serves it.</summary>
        Public Overrides Function InitializeLifetimeService() As Object
            Return Nothing
        End Function
    End Class

End Namespace
