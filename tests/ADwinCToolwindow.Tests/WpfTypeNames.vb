Imports System.Reflection
Imports System.Reflection.Emit
Imports Xunit

''' <summary>
''' Mono has no WPF, and MGlobal's fields are typed as the tool windows' controls, so MGlobal cannot be
''' laid out there. This fixture answers the load of PresentationFramework with an assembly that holds
''' only the name UserControl: enough for those fields, no WPF behaviour. Test classes that reach
''' MGlobal belong to this collection; it runs alone, as they share MGlobal's state and the device folder.
''' </summary>
Public Class WpfTypeNames
    Public Sub New()
        AddHandler AppDomain.CurrentDomain.AssemblyResolve,
            Function(s, a)
                If New AssemblyName(a.Name).Name <> "PresentationFramework" Then Return Nothing
                Dim Wpf As AssemblyBuilder = AppDomain.CurrentDomain.DefineDynamicAssembly(New AssemblyName("PresentationFramework"), AssemblyBuilderAccess.Run)
                Wpf.DefineDynamicModule("PresentationFramework").DefineType("System.Windows.Controls.UserControl", TypeAttributes.Public).CreateType()
                Return Wpf
            End Function
    End Sub
End Class

<CollectionDefinition("MGlobal", DisableParallelization:=True)>
Public Class MGlobalCollection
    Implements ICollectionFixture(Of WpfTypeNames)
End Class
