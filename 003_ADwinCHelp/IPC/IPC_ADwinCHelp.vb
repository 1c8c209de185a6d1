Namespace IPC_ADwinCHelp

    ''' <summary>
    ''' Served by the help program on channel "IPC_ADwinC_Help" &amp; ID under the URI
    ''' "Compiler_to_ADwinCHelp" and called by the extension. Each call raises the event that the
    ''' help program's cIPC hands on to its help window.
    ''' </summary>
    Public Class IPC_ADwinCHelp
        Inherits MarshalByRefObject

        Public Enum eADwinCompiler
            ADwinC = 0
            ADBasic = 1
        End Enum

        Public Enum eADwinSystem
            ProII
            ADwinX
            ADwinGold3
        End Enum

        ''' <summary>The extension's Inhalt and Index are the help window's Functions and Übersicht.</summary>
        Public Enum eReiter
            Inhalt = 0
            Functions = 0
            Index = 1
            Übersicht = 1
        End Enum

        ''' <summary>One way to find a help page: an ID, a page or a word to look up.</summary>
        <Serializable>
        Public Class cAufr
            ''' <summary>The extension's pString (the F1 word) is the help window's Suchbegriff.</summary>
            Public Enum etyp
                ID
                Site
                Suchbegriff
                pString = Suchbegriff
            End Enum

            Public Typ As etyp
            Public ID As Integer
            Public Text As String = ""

            Public Sub New(ByVal ID As Integer)
                Me.Typ = etyp.ID
                Me.ID = ID
            End Sub

            Public Sub New(ByVal Typ As etyp, ByVal Text As String)
                Me.Typ = Typ
                Me.Text = Text
            End Sub
        End Class

        Public Event Aufrufen(ByVal ADwinCompiler As eADwinCompiler, ByVal ADwinSystem As eADwinSystem, ByVal Datei As String, ByVal Aufrufe As cAufr())
        Public Event Reiter_Aktivieren(ByVal Datei As String, ByVal Reiter As eReiter)
        Public Event InfoDatei(ByVal Datei As String)
        Public Event Beenden()

        Public ReadOnly Property Version As String
            Get
                Return GetType(IPC_ADwinCHelp).Assembly.GetName().Version.ToString()
            End Get
        End Property

        Public Sub Hilfe_Aufrufen(ByVal ADwinCompiler As eADwinCompiler, ByVal ADwinSystem As eADwinSystem, ByVal Datei As String, ByVal Aufrufe As cAufr())
            RaiseEvent Aufrufen(ADwinCompiler, ADwinSystem, Datei, Aufrufe)
        End Sub

        Public Sub Hilfe_Reiter_aktivieren(ByVal Datei As String, ByVal Reiter As eReiter)
            RaiseEvent Reiter_Aktivieren(Datei, Reiter)
        End Sub

        Public Sub InfoDatei_Erzeugen(ByVal Datei As String)
            RaiseEvent InfoDatei(Datei)
        End Sub

        Public Sub Hilfe_beenden()
            RaiseEvent Beenden()
        End Sub

        ''' <summary>No lease: the object lives as long as the program that serves it.</summary>
        Public Overrides Function InitializeLifetimeService() As Object
            Return Nothing
        End Function
    End Class

End Namespace
