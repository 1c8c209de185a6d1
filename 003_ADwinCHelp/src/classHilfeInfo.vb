' Builds, saves and loads a ".chmi" lookup file for a help file by filling one cInfos object with
' four lists: entry points from m2rhids.h and the .hha file, a word index of every .htm page in
' the help folder, keyword entries from the .hhk file and table-of-contents entries from the .hhc
' file. Infos_Erzeugen runs the four builder classes in that order. Each builder does all its work
' in its constructor, and the run stops at the first builder that leaves its list empty. Builders
' report progress and problems by raising cInfos events, which the outer class shows in a
' FHilfeInfo window; that window's Abbruch flag travels back by reference to stop a build. The
' result is stored and read as XML through XmlSerializer, and Suche_Einsprung then looks entries
' up by ID or by name.
Option Strict On
Option Explicit On

Imports System.Windows.Forms
Imports System.Xml.Serialization
Imports System.IO
Imports System.Text.RegularExpressions
Imports mshtml
Public Class classHilfeInfo

    Private Pfad As String
    ''' <summary>
    ''' Set by the progress handler when the user cancels, and by Infos_Erzeugen when a builder
    ''' yields an empty list; it is checked between the builder steps.
    ''' </summary>
    Private Abbruch As Boolean
    ''' <summary>
    ''' The help file whose .chmi was last loaded successfully; Infodatei_Laden returns early when
    ''' asked for the same file again.
    ''' </summary>
    Public Hilfedatei As String = ""

    ''' <summary>
    ''' Created anew for each Infos_Erzeugen run; both event handlers do nothing while it is
    ''' Nothing, so events raised outside a build have no effect.
    ''' </summary>
    Private FormHilfeInfo As FHilfeInfo

    ''' <summary>
    ''' Linear search returning the file of the first entry with this ID, or "" when none matches;
    ''' Infos must already have been filled by Infodatei_Laden or Infos_Erzeugen.
    ''' </summary>
    Public Function Suche_Einsprung(ByVal ID As Integer) As String
        For Each EInfo As classHilfeInfo.cInfos.cEinsprungInfo In Infos.EinsprungInfo
            If EInfo.ID = ID Then
                Return EInfo.Datei
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Stored names are lowered and mapped to symbols in the cEinsprungInfo constructor, so a
    ''' lookup must pass the symbol form: "ADD" becomes "add" here and does not match the stored
    ''' "+".
    ''' </summary>
    Public Function Suche_Einsprung(ByVal Name As String) As String
        Name = Name.ToLower
        For Each EInfo As classHilfeInfo.cInfos.cEinsprungInfo In Infos.EinsprungInfo
            If EInfo.Name = Name Then
                Return EInfo.Datei
            End If
        Next
        Return ""

    End Function

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below attach to whatever cInfos object is
    ''' assigned, whether built by Infos_Erzeugen or deserialized by Laden.
    ''' </summary>
    Public WithEvents Infos As cInfos

    ''' <summary>
    ''' Shows the text and pumps messages so the window repaints and its cancel button can be
    ''' clicked, then copies the form's cancel state into this class's flag and into the ByRef
    ''' argument, which the raising builder reads once RaiseEvent returns; neither flag is ever set
    ''' back to False here.
    ''' </summary>
    Private Sub Erzeugungsfortschritt(ByVal Text As String, ByRef Abbruch As Boolean) Handles Infos.Erzeugungsfortschritt

        If FormHilfeInfo IsNot Nothing Then
            FormHilfeInfo.LInfo.Text = Text
            Application.DoEvents()
            If FormHilfeInfo.Abbruch Then
                Me.Abbruch = True
                Abbruch = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Appends each reported line to the window's text box, which Infos_Erzeugen later writes to
    ''' the .log file; an empty Text adds the blank line the builders use to close each group.
    ''' </summary>
    Private Sub Fehlerausgabe(ByVal Text As String) Handles Infos.Fehlerausgabe

        If FormHilfeInfo IsNot Nothing Then
            FormHilfeInfo.TBInfo.Text &= Text & vbCrLf
            Application.DoEvents()

        End If
    End Sub

    ''' <summary>
    ''' Datei is the target .chmi path, and every source file is looked up next to it. The steps run
    ''' in the order entry points, search index, keyword index, table of contents, each only when no
    ''' earlier step was cancelled or came out empty. It returns False without saving, and True
    ''' after saving and refreshing the log.
    ''' </summary>
    Private Function Infos_Erzeugen(ByVal Datei As String) As Boolean

        FormHilfeInfo = New FHilfeInfo
        FormHilfeInfo.Show()


        Abbruch = False
        Dim Path As String
        ' The search-index builder needs only the folder, because it scans every .htm file in it.
        Path = IO.Path.GetDirectoryName(Datei)
        Infos = New cInfos()
        Dim EinsprungErzeugung As New cEinsprungErzeugung(Datei, Infos)
        ' The builders show or swallow their own errors, so an empty list is the only sign of
        ' failure that reaches this method.
        If Infos.EinsprungInfo.Count = 0 Then Abbruch = True
        If Not Abbruch Then
            Dim SuchindexErzeugung As New cSuchindexErzeugung(Path, Infos)
            If Infos.SuchInfos.Count = 0 Then Abbruch = True
        End If
        If Not Abbruch Then

            Dim IndexErzeugung As cIndexErzeugung = New cIndexErzeugung(Datei, Infos)
            If Infos.IndexInfos.Count = 0 Then Abbruch = True

        End If
        If Not Abbruch Then

            Dim InhaltErzeugung As New cInhaltErzeugung(Datei, Infos)
            If Infos.Inhaltinfos.Count = 0 Then Abbruch = True

        End If

        If Not Abbruch Then
            ' Saving happens only when all four lists are non-empty and nothing was cancelled.
            Speichern(Datei, Infos)
        End If

        FormHilfeInfo.Hide()

        If Abbruch Then
            MessageBox.Show("Die Erzeugung der Indexdatei wurde abgbrochen", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            FormHilfeInfo.Close()
            Return False
        End If


        ' The log sits beside the .chmi with the extension .log; any old log is removed first, so
        ' a run with no reported problems leaves no log at all.
        Dim Logpfad As String = IO.Path.ChangeExtension(Datei, ".log")

        If IO.File.Exists(Logpfad) Then
            IO.File.Delete(Logpfad)
        End If

        If FormHilfeInfo.TBInfo.Text.Trim <> "" Then
            IO.File.WriteAllText(Logpfad, FormHilfeInfo.TBInfo.Text)
        End If
        FormHilfeInfo.Close()

        Return True

    End Function

    ''' <summary>
    ''' Deserializes the whole cInfos from the XML file, so Z is replaced only when parsing
    ''' succeeds. Each nested class needs its public parameterless constructor and public fields for
    ''' this to work.
    ''' </summary>
    Private Sub Laden(ByVal Dateiname As String, ByRef Z As cInfos)
        Using fs As New FileStream(Dateiname, FileMode.Open, FileAccess.Read)
            Dim serializer As New XmlSerializer(GetType(cInfos))
            Z = CType(serializer.Deserialize(fs), cInfos)
        End Using
    End Sub

    ''' <summary>
    ''' Serializes Z using its runtime type; StreamWriter(path) overwrites an existing file.
    ''' </summary>
    Private Sub Speichern(ByVal Dateiname As String, ByRef Z As cInfos)
        Dim writer As New StreamWriter(Dateiname)
        Dim serializer As New XmlSerializer(Z.GetType)
        serializer.Serialize(writer, Z)
        writer.Close()
    End Sub

    ''' <summary>
    ''' For each .chm in the folder, derives the .chmi path. A .chmi under 1000 bytes is deleted and
    ''' treated as missing. For a missing one the user is asked whether to build it, and a failed
    ''' build's file is removed.
    ''' </summary>
    Private Sub Info_Dateien_erzeugenxx(ByVal Pfad As String)
        With FormHilfeInfo

        End With
        Dim Dateien As String() = IO.Directory.GetFiles(Pfad, "*.chm")
        For Each Datei As String In Dateien
            ' GetFiles with a three-letter extension pattern also returns longer extensions such
            ' as ".chmi", so only exact ".chm" matches go on.
            If IO.Path.GetExtension(Datei) = ".chm" Then
                Datei = IO.Path.ChangeExtension(Datei, ".chmi")
                If IO.File.Exists(Datei) Then
                    Dim fi As New FileInfo(Datei)
                    If fi.Length < 1000 Then
                        IO.File.Delete(Datei)
                    End If
                End If
                If Not IO.File.Exists(Datei) Then
                    If MessageBox.Show("Die Indexdatei > " & Path.GetFileName(Datei) & " < ist nicht vorhanden!" & vbCrLf & "Neu erzeugen?", "Fehler", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                        If Not Infos_Erzeugen(Datei) Then
                            If IO.File.Exists(Datei) Then
                                IO.File.Delete(Datei)
                            End If
                        End If
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Always rebuilds: an existing .chmi is deleted before the build and again if the build fails,
    ''' so a failed run leaves no index file behind.
    ''' </summary>
    Public Sub InfoDatei_erzeugen(ByVal CHMDatei As String)
        Dim Pfad As String = IO.Path.GetDirectoryName(CHMDatei)
        If IO.File.Exists(CHMDatei) Then
            CHMDatei = IO.Path.ChangeExtension(CHMDatei, ".chmi")
            If IO.File.Exists(CHMDatei) Then IO.File.Delete(CHMDatei)
            If Not Me.Infos_Erzeugen(CHMDatei) Then

                If IO.File.Exists(CHMDatei) Then
                    IO.File.Delete(CHMDatei)
                End If

            End If
        Else
            MessageBox.Show("Die CHM-Datei existeirt nicht!" & vbCrLf & CHMDatei, "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    ''' <summary>
    ''' Hilfedatei is updated only after a successful load, so a failed load is tried again on the
    ''' next call instead of being skipped.
    ''' </summary>
    Public Function Infodatei_Laden(ByVal Hilfedatei As String) As Boolean
        If Hilfedatei = Me.Hilfedatei Then Return True

        Dim Datei As String = System.IO.Path.ChangeExtension(Hilfedatei, ".chmi")
        If IO.File.Exists(Datei) Then
            ' A file that cannot be read, such as one of an older format, fails like a missing one.
            Try
                Laden(Datei, Infos)
            Catch ex As Exception
                Return False
            End Try
            Me.Hilfedatei = Hilfedatei
            Return True
        Else
            ' A missing .chmi is only reported; this method never builds one.
            MessageBox.Show("nicht da" & vbCrLf & Datei)
            Return False
        End If

    End Function
    ''' <summary>
    ''' The serialized container. The builders raise its events through the _ausloesen methods,
    ''' because Visual Basic allows RaiseEvent only inside the declaring class.
    ''' </summary>
    Public Class cInfos

        ''' <summary>
        ''' One page of the search index: the file name without its folder, the document title, and
        ''' the word string from Text_bereinigen. ToString returns the title for display in list
        ''' controls.
        ''' </summary>
        Public Class cSuchInfo

            Public Sub New(ByVal HTMLDatei As String, ByVal Titel As String, ByVal Woerter As String)
                Me.HTMLDatei = HTMLDatei
                Me.Titel = Titel
                Me.Woerter = Woerter
            End Sub

            Public Sub New()

            End Sub

            Public Overrides Function ToString() As String
                Return Titel
            End Function

            Public HTMLDatei As String
            Public Titel As String
            Public Woerter As String

        End Class

        ''' <summary>
        ''' A keyword entry from the .hhk file, with its nesting depth.
        ''' </summary>
        Public Class cIndexInfo

            Public Sub New(ByVal Titel As String, ByVal Datei As String, ByVal Ebene As Integer)
                Me.Titel = Titel
                Me.Datei = Datei
                Me.Ebene = Ebene
            End Sub

            Public Overrides Function ToString() As String
                ' Indents two spaces for each level beyond the first, so Ebene 3 gives four
                ' spaces; Ebene must be at least 1, because a negative count makes the String
                ' constructor throw.
                Dim Space As String = New String(" "c, (Ebene - 1) * 2)
                Return Space & Titel
            End Function


            Public Sub New()

            End Sub

            Public Titel As String
            Public Datei As String
            Public Ebene As Integer

        End Class

        ''' <summary>
        ''' A table-of-contents entry; cInhaltErzeugung counts depth from -1, so entries in the
        ''' outermost list get level 0.
        ''' </summary>
        Public Class cInhaltInfo

            Public Sub New(ByVal Titel As String, ByVal Pfad As String, ByVal Ebene As Integer)
                Me.Titel = Titel
                Me.Datei = Pfad
                Me.Ebene = Ebene
            End Sub

            Public Sub New()

            End Sub

            Public Titel As String
            Public Datei As String
            Public Ebene As Integer

        End Class

        Public Class cEinsprungInfo

            ''' <summary>
            ''' The name is lowered and spelled-out operator and directive names are replaced by
            ''' their symbols: "PPIF" becomes "ppif" and then "#if". Both "assignment" and "equal"
            ''' become "=", so two entries can share a name and the name lookup returns the first
            ''' one.
            ''' </summary>
            Public Sub New(ByVal Name As String, ByVal ID As Integer, ByVal Datei As String)
                Me.Name = Name.ToLower

                Select Case Me.Name
                    Case "add"
                        Me.Name = "+"
                    Case "subt"
                        Me.Name = "-"
                    Case "mult"
                        Me.Name = "*"
                    Case "div"
                        Me.Name = "/"
                    Case "pot"
                        Me.Name = "^"
                    Case "dp"
                        Me.Name = ":"
                    Case "assignment"
                        Me.Name = "="
                    Case "greater"
                        Me.Name = ">"
                    Case "less"
                        Me.Name = "<"
                    Case "equal"
                        Me.Name = "="
                    Case "initdp"
                        Me.Name = "init:"
                    Case "lowinitdp"
                        Me.Name = "lowinit:"
                    Case "eventdp"
                        Me.Name = "event:"
                    Case "finishdp"
                        Me.Name = "finish:"
                    Case "preprocessor"
                        Me.Name = "#"
                    Case "ppif"
                        Me.Name = "#if"
                    Case "ppelse"
                        Me.Name = "#else"
                    Case "ppendif"
                        Me.Name = "#endif"
                    Case "ppinclude"
                        Me.Name = "#include"
                    Case "ppdefine"
                        Me.Name = "#define"
                    Case "ppc_define"
                        Me.Name = "#c_define"
                    Case "ppbegin_debug_mode_disable"
                        Me.Name = "#begin_debug_mode_disable"
                    Case "ppend_debug_mode_disable"
                        Me.Name = "#end_debug_mode_disable"
                    Case "pperror"
                        Me.Name = "#error"
                    Case "pperror_if_high"
                        Me.Name = "#error_if_high"

                End Select


                Me.Datei = Datei
                Me.ID = ID

            End Sub

            ''' <summary>
            ''' Parameterless constructor needed by XmlSerializer; it leaves the name unmapped.
            ''' </summary>
            Public Sub New()

            End Sub

            Public Name As String
            Public ID As Integer
            Public Datei As String

        End Class


        Public Sub New()

        End Sub

        ''' <summary>
        ''' Lets the builder classes raise the event from outside cInfos.
        ''' </summary>
        Public Sub Erzeugungsfortschritt_ausloesen(ByVal Text As String, ByRef Abbruch As Boolean)
            RaiseEvent Erzeugungsfortschritt(Text, Abbruch)
        End Sub
        ''' <summary>
        ''' Abbruch is ByRef so a handler can set it and the raising code sees the change after
        ''' RaiseEvent returns.
        ''' </summary>
        Public Event Erzeugungsfortschritt(ByVal Text As String, ByRef Abbruch As Boolean)

        ''' <summary>
        ''' Same wrapper for the error event, whose lines end up in the .log file.
        ''' </summary>
        Public Sub Fehlerausgabe_ausloesen(ByVal Text As String)
            RaiseEvent Fehlerausgabe(Text)
        End Sub
        Public Event Fehlerausgabe(ByVal Text As String)

        Public SuchInfos As New List(Of cSuchInfo)
        Public IndexInfos As New List(Of cIndexInfo)
        Public Inhaltinfos As New List(Of cInhaltInfo)
        Public EinsprungInfo As New List(Of cEinsprungInfo)

    End Class

    ''' <summary>
    ''' Loads each .htm page into a hidden WebBrowser, waits for DocumentCompleted, checks the
    ''' page's file links and adds one search entry with the page's cleaned-up words.
    ''' </summary>
    Public Class cSuchindexErzeugung

        Private Info As cInfos

        Private WithEvents WB As WebBrowser

        ''' <summary>
        ''' Set by the DocumentCompleted handler and polled by the loop in Suchindex_erzeugen; it is
        ''' cleared before each page is loaded.
        ''' </summary>
        Private Fertig As Boolean
        Private Datei As String
        Private Dateiname As String
        ''' <summary>
        ''' Every page path in the folder, used by the link check.
        ''' </summary>
        Private Dateien As String()

        ''' <summary>
        ''' Turns page text into a sorted, space-framed word list. Example: "Das ist, das Ende" has
        ''' its comma replaced by a space and is split into "Das", "ist", "", "das", "Ende"; sorting
        ''' brings "das" and "Das" together, one of them is dropped, and the empty string is skipped
        ''' by the length filter, giving " das Ende ist ".
        ''' </summary>
        Private Function Text_bereinigen(ByVal s As String) As String

            If s = Nothing Then Return ""
            s = s.Replace(Chr(173), "")

            Dim r As Regex
            ' Every character other than a word character, a German umlaut or a hyphen becomes a
            ' space, so punctuation separates words.
            r = New Regex("[^\wäüöÄÜÖ-]")

            Dim rtext As String = r.Replace(s, " ")

            Dim WoerterArray As String() = rtext.Split(" "c)
            Dim Woerter As New List(Of String)
            For Each s In WoerterArray
                Woerter.Add(s)
            Next
            Woerter.Sort()

            If Woerter.Count = 0 Then Return ""
            Dim i As Integer = 0
            ' Removing while scanning works only because sorting has placed words that differ just
            ' in case next to each other; i advances only when no removal happened, so runs of
            ' three or more collapse too.
            While i < Woerter.Count - 1
                If Woerter(i).ToUpper = Woerter(i + 1).ToUpper Then
                    Woerter.RemoveAt(i + 1)
                Else
                    i += 1
                End If
            End While
            Dim w As New Text.StringBuilder
            w.Append(" ")

            For Each s In Woerter
                ' One-letter words are dropped, and every kept word is followed by a space, just
                ' as the first one follows the leading space.
                If s.Length > 1 Then w.Append(s & " ")
            Next


            Return w.ToString
        End Function
        ''' <summary>
        ''' Reads the page through the mshtml DOM. It warns about each file link to a .html target
        ''' whose name ends none of the folder's paths, then adds the entry. Errors in the link
        ''' check are shown but do not stop the entry, and Finally sets Fertig so the waiting loop
        ''' moves on even when something throws.
        ''' </summary>
        Private Sub IndexDocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles WB.DocumentCompleted

            Try
                Dim doc As IHTMLDocument2
                doc = CType(WB.Document.DomDocument, IHTMLDocument2)
                Dim hb As IHTMLBodyElement
                hb = CType(doc.body, IHTMLBodyElement)
                Dim SuchText As IHTMLTxtRange = hb.createTextRange()
                Try
                    For Each link As HTMLAnchorElement In doc.links
                        If CType(link, DispHTMLAnchorElement).href.StartsWith("file") Then
                            Dim fundstelle As Boolean = False
                            Dim _datei As String
                            If CType(link, DispHTMLAnchorElement).hash IsNot Nothing Then
                                ' The code strips the hash from the end of nameProp to get the
                                ' bare file name, e.g. "page.html#top" with hash "#top" gives
                                ' "page.html".
                                _datei = CType(link, DispHTMLAnchorElement).nameProp.Substring(0, CType(link, DispHTMLAnchorElement).nameProp.Length - CType(link, DispHTMLAnchorElement).hash.Length)
                            Else
                                _datei = CType(link, DispHTMLAnchorElement).nameProp
                            End If
                            If _datei = "" Then
                                Debug.WriteLine("xx")

                            End If


                            If _datei.ToUpper.EndsWith(".HTML") Then


                                For Each Dateipfad As String In Me.Dateien
                                    ' Matching is a case-insensitive suffix test against full
                                    ' paths, so any folder file ending with the linked name counts
                                    ' as found.
                                    If Dateipfad.ToUpper.EndsWith(_datei.ToUpper) Then
                                        fundstelle = True
                                        Exit For
                                    End If
                                Next

                                If Not fundstelle Then MessageBox.Show("toter Link in :" & e.Url.ToString & vbCrLf & "zu Datei: " & _datei)
                            End If
                        End If
                    Next
                Catch ex As Exception
                    MessageBox.Show(ex.Message)
                End Try


                Dim s As String = Text_bereinigen(SuchText.text)


                ' Pages without any words add no entry.
                If s.Trim <> "" Then
                    Info.SuchInfos.Add(New cInfos.cSuchInfo(IO.Path.GetFileName(Datei), doc.title, s))
                End If
            Finally
                Fertig = True
            End Try
        End Sub

        ''' <summary>
        ''' Runs synchronously over every page, then reports pages that have no title. Durchlauf
        ''' counts pages during the loop and is reused afterwards to count untitled ones.
        ''' </summary>
        Public Sub Suchindex_erzeugen(ByVal Pfad As String, ByRef Info As cInfos)

            Me.Info = Info
            Dim Durchlauf As Integer = 0

            ' The three-letter pattern "*.htm" also returns ".html" files.
            Dateien = IO.Directory.GetFiles(Pfad, "*.htm")

            Dim Abbruch As Boolean = False

            Dim Anzahl As Integer = Dateien.GetLength(0)
            If Anzahl = 0 Then
                MessageBox.Show("Keine htm-Dateien gefunden", "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

            For Each _datei As String In Dateien

                Fertig = False
                Datei = IO.Path.GetFullPath(_datei)

                ' The file is read with code page 1252 and handed over as text; carriage returns
                ' become spaces before loading.
                Dim buf As String = IO.File.ReadAllText(Datei, System.Text.Encoding.GetEncoding(1252))
                WB.DocumentText = buf.Replace(vbCr, " ")
                System.Threading.Thread.Sleep(10)
                ' DocumentCompleted fires only while messages are pumped, so this loop keeps
                ' calling DoEvents until the handler sets Fertig. The progress event is raised on
                ' every pass, which is also where a cancel is noticed. The count shown is
                ' zero-based, so the first of 12 pages reads "0 von 12".
                While Not Fertig
                    Info.Erzeugungsfortschritt_ausloesen("Verarbeite Datei " & Durchlauf.ToString & " von " & Anzahl.ToString & vbCrLf & _datei, Abbruch)


                    Application.DoEvents()
                    If Abbruch Then Exit Sub

                End While

                Durchlauf += 1

                If Abbruch Then Exit Sub

            Next
            Durchlauf = 0
            ' The header line is written only before the first untitled page, and a blank line
            ' closes the group.
            For Each S As cInfos.cSuchInfo In Info.SuchInfos
                If S.Titel = "" Then
                    If Durchlauf = 0 Then
                        Info.Fehlerausgabe_ausloesen("Fehlender Html-Titel in Suchinfos:")
                    End If
                    Durchlauf += 1
                    Info.Fehlerausgabe_ausloesen(String.Format("  Html-Datei: {0}", S.HTMLDatei))
                End If

            Next
            If Durchlauf > 0 Then
                Info.Fehlerausgabe_ausloesen("")
            End If
        End Sub

        ''' <summary>
        ''' The constructor creates the browser and performs the whole build.
        ''' </summary>
        Public Sub New(ByVal Pfad As String, ByVal Info As cInfos)
            MyBase.New()
            WB = New WebBrowser
            Suchindex_erzeugen(Pfad, Info)
        End Sub

    End Class


    ''' <summary>
    ''' Parses the .hhk keyword file line by line. Lines are trimmed, and only their starting tag
    ''' counts. Depth goes up at "&lt;ul&gt;" and down at "&lt;/ul&gt;", and each "&lt;li&gt;"
    ''' clears the title.
    ''' </summary>
    Public Class cIndexErzeugung

        Public Sub Laden(ByVal Dateiname As String, ByVal Info As cInfos)


            Dateiname = IO.Path.ChangeExtension(Dateiname, ".hhk")

            Try

                Dim Ebene As Integer = 0


                Dim alleZeilen As String() = IO.File.ReadAllLines(Dateiname, System.Text.Encoding.Default)

                Dim Zeile As String

                Dim i As Integer = 0

                Dim Titel As String = ""
                Dim Datei As String

                Dim Abbruch As Boolean = False
                While i < alleZeilen.GetLength(0)

                    Zeile = alleZeilen(i).Trim

                    If Zeile.StartsWith("<ul>") Then Ebene += 1
                    If Zeile.StartsWith("</ul>") Then Ebene -= 1

                    If Zeile.StartsWith("<li>") Then
                        Titel = ""
                    End If

                    If Zeile.StartsWith("<param name=") Then

                        ' Splitting on double quotes turns <param name="Name" value="Foo"> into
                        ' "<param name=", "Name", " value=", "Foo", ">", so index 1 holds the
                        ' parameter name and index 3 its value.
                        Dim Eintrag As String() = Zeile.Split(""""c)
                        If Eintrag.GetLength(0) > 3 Then
                            Select Case Eintrag(1)
                                Case "Name"
                                    ' Only the first Name after an "<li>" becomes the title, while
                                    ' every Local adds an entry, so a keyword with several targets
                                    ' yields several entries with the same title.
                                    If Titel = "" Then
                                        Titel = Eintrag(3)
                                    End If
                                Case "Local"
                                    Datei = Eintrag(3)
                                    If Titel <> "" And Datei <> "" Then
                                        Info.IndexInfos.Add(New cInfos.cIndexInfo(Titel, Datei, Ebene))
                                    End If
                                ' A "See Also" value is stored in Datei like a file name.
                                Case "See Also" 'Sonderfall SeeAlso ...
                                    If Titel <> "" Then
                                        Datei = Eintrag(3)
                                        Info.IndexInfos.Add(New cInfos.cIndexInfo(Titel, Datei, Ebene))
                                    End If


                            End Select
                        End If
                    End If
                    ' Progress is raised per line so the user can cancel. A read error is shown
                    ' and swallowed, leaving whatever entries were already added.
                    Info.Erzeugungsfortschritt_ausloesen("Verarbeite: Zeile " & i.ToString & " der Index-Datei", Abbruch)
                    If Abbruch Then Exit Sub
                    i += 1
                End While

            Catch ex As Exception
                MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        End Sub

        Public Sub New(ByVal Dateiname As String, ByVal Info As cInfos)
            MyBase.New()
            Laden(Dateiname, Info)
        End Sub
    End Class

    ''' <summary>
    ''' Builds the entry-point list in two passes: numeric IDs from m2rhids.h in the help folder,
    ''' then target files from the .hha file. Entries that still have no file are reported
    ''' afterwards.
    ''' </summary>
    Public Class cEinsprungErzeugung

        Public Function Laden(ByVal Hilfedatei As String, ByVal Info As cInfos) As Boolean
            Dim Pfad As String = IO.Path.GetDirectoryName(Hilfedatei)

            Try

                Dim Datei As String = System.IO.Path.Combine(Pfad, "m2rhids.h")
                ' The list is replaced first, so a failed load leaves no entries from an earlier
                ' run.
                Info.EinsprungInfo = New List(Of cInfos.cEinsprungInfo)
                Dim alleZeilen As String() = IO.File.ReadAllLines(Datei, System.Text.Encoding.Default)

                Dim i As Integer = 1
                Dim ZeilenAnzahl As Integer = alleZeilen.GetLength(0)
                Dim Abbruch As Boolean = False

                For Each Zeile As String In alleZeilen

                    Try

                        ' "#define add 0x10" gives Name "add", taken from column 8 up to "0x", and
                        ' value 16 from the hex text up to the first space, which the constructor
                        ' turns into entry "+" with ID 16. A define without "0x" aborts the whole
                        ' load, while unparsable hex just skips the line.
                        If Zeile.StartsWith("#define ") Then
                            Dim Index As Integer = Zeile.IndexOf("0x")
                            If Index = -1 Then
                                MessageBox.Show("Fehler in Zeile " & i.ToString & "  >" & Zeile & "<" & vbCrLf & "Keine HexZahl", "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Return False
                            End If
                            Dim Name As String = Zeile.Substring(8, Index - 8).Trim
                            Zeile = Zeile.Substring(Index)
                            Dim b As String() = Zeile.Split(" "c)
                            Zeile = b(0).Replace("0x", "")

                            Dim Wert As Integer
                            Try
                                Wert = Integer.Parse(Zeile, Globalization.NumberStyles.HexNumber)

                                Info.EinsprungInfo.Add(New cInfos.cEinsprungInfo(Name, Wert, ""))

                            Catch ex As Exception
                            End Try

                        End If
                        Info.Erzeugungsfortschritt_ausloesen("m2rhids.h: Verarbeite Zeile " & i.ToString & " von " & ZeilenAnzahl.ToString & vbCrLf & Zeile, Abbruch)
                        If Abbruch Then Return False
                        i += 1
                    Catch ex As Exception
                        Fehlermeldung(ex)
                        Return False

                    End Try

                Next

                ' ChangeExtension keeps the folder of Hilfedatei, and Path.Combine returns a
                ' rooted second path unchanged.
                Dim s As String = System.IO.Path.ChangeExtension(Hilfedatei, ".hha")
                Datei = System.IO.Path.Combine(Pfad, s)

                alleZeilen = IO.File.ReadAllLines(Datei, System.Text.Encoding.Default)

                i = 1

                ZeilenAnzahl = alleZeilen.GetLength(0)

                ' Each "NAME=file" line is matched after the same name mapping, made through a
                ' throwaway entry, so "add=x.htm" fills the file of entry "+". Only the first
                ' match gets the file, and an unknown name is appended with ID 0. Lines that do
                ' not split into exactly two parts are ignored.
                For Each Zeile As String In alleZeilen

                    Try
                        Dim b As String() = Zeile.Split("="c)
                        If b.GetLength(0) = 2 Then
                            Dim Found As Boolean = False
                            Dim EinsprungName As String = New cInfos.cEinsprungInfo(b(0), 0, "").Name
                            For Each e As cInfos.cEinsprungInfo In Info.EinsprungInfo
                                If e.Name = EinsprungName Then
                                    e.Datei = b(1)
                                    Found = True
                                    Exit For
                                End If
                            Next
                            If Not Found Then
                                Info.EinsprungInfo.Add(New cInfos.cEinsprungInfo(b(0), 0, b(1)))
                            End If
                        End If
                        Info.Erzeugungsfortschritt_ausloesen(s & ": Verarbeite Zeile " & i.ToString & " von " & ZeilenAnzahl.ToString & vbCrLf & Zeile, Abbruch)
                        If Abbruch Then Return False

                        i += 1
                    Catch ex As Exception
                        Fehlermeldung(ex)
                        Return False
                    End Try

                Next

                ' Entries still without a file are listed under one header, and a blank line
                ' closes the group.
                Dim Durchlauf As Integer = 0
                For Each EI As cInfos.cEinsprungInfo In Info.EinsprungInfo
                    If EI.Datei = "" Then
                        If Durchlauf = 0 Then
                            Info.Fehlerausgabe_ausloesen("Fehlender Dateiname in Einsprunginfos:")
                        End If
                        Durchlauf += 1
                        Info.Fehlerausgabe_ausloesen(String.Format("  ID: {0}  Name: {1}", EI.ID, EI.Name))
                    End If
                Next

                If Durchlauf > 0 Then
                    Info.Fehlerausgabe_ausloesen("")
                End If

                Return True
            Catch ex As Exception
                Fehlermeldung(ex)
                Return False

            Finally
            End Try

        End Function

        ''' <summary>
        ''' On failure the list is cleared, so Infos_Erzeugen sees an empty list and stops the
        ''' build.
        ''' </summary>
        Public Sub New(ByVal Hilfedatei As String, ByVal Info As cInfos)
            MyBase.New()
            If Not Laden(Hilfedatei, Info) Then
                Info.EinsprungInfo.Clear()
            End If
        End Sub

    End Class
    ''' <summary>
    ''' Parses the .hhc contents file. Depth starts at -1, so the outermost list is level 0. An
    ''' entry is added at each "&lt;/object&gt;" line from the last Name and Local seen in that
    ''' object, and both are then cleared, so an object without a Local gives an entry with an empty
    ''' file.
    ''' </summary>
    Public Class cInhaltErzeugung

        Public Sub Laden(ByVal Dateiname As String, ByVal Info As cInfos)

            Dateiname = IO.Path.ChangeExtension(Dateiname, ".hhc")


            Try
                Dim Ebene As Integer = -1


                Dim alleZeilen As String() = IO.File.ReadAllLines(Dateiname, System.Text.Encoding.Default)

                Dim Zeile As String

                Dim i As Integer = 0

                Dim Titel As String = ""
                Dim Datei As String = ""

                Dim Abbruch As Boolean = False


                While i < alleZeilen.GetLength(0)

                    Zeile = alleZeilen(i).Trim

                    If Zeile.StartsWith("<ul>") Then Ebene += 1
                    If Zeile.StartsWith("</ul>") Then Ebene -= 1

                    If Zeile.StartsWith("<li>") Then
                        Titel = ""
                    End If

                    If Zeile.StartsWith("<param name=") Then

                        Dim Eintrag As String() = Zeile.Split(""""c)
                        If Eintrag.GetLength(0) > 3 Then
                            Select Case Eintrag(1)
                                Case "Name"
                                    ' Unlike the keyword index, a later Name overwrites an earlier
                                    ' one within the same object.
                                    Titel = Eintrag(3)

                                Case "Local"
                                    Datei = Eintrag(3)

                            End Select
                        End If
                    End If
                    If Zeile.StartsWith("</object>") Then
                        If Titel <> "" Then
                            Info.Inhaltinfos.Add(New cInfos.cInhaltInfo(Titel, Datei, Ebene))
                        End If
                        Titel = ""
                        Datei = ""
                    End If
                    Info.Erzeugungsfortschritt_ausloesen("Verarbeite: Zeile " & i.ToString & " der Inhalt-Datei", Abbruch)
                    If Abbruch Then Exit Sub
                    i += 1
                End While
                ' Entries without a file are listed under one header, followed by a blank line;
                ' read errors are shown in a message box.
                Dim Durchlauf As Integer = 0
                For Each Ci As cInfos.cInhaltInfo In Info.Inhaltinfos
                    If Ci.Datei = "" Then
                        If Durchlauf = 0 Then
                            Info.Fehlerausgabe_ausloesen("Fehlender Dateiname in Inhaltinfos:")
                        End If
                        Durchlauf += 1
                        Info.Fehlerausgabe_ausloesen(String.Format("  Titel: {0}  Ebene: {1}", Ci.Titel, Ci.Ebene))
                    End If
                Next
                If Durchlauf > 0 Then
                    Info.Fehlerausgabe_ausloesen("")
                End If

            Catch ex As Exception
                MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        End Sub

        ''' <summary>
        ''' The constructor parses the file at once, filling Inhaltinfos of the shared object.
        ''' </summary>
        Public Sub New(ByVal Dateiname As String, ByVal Info As cInfos)
            MyBase.New()
            Laden(Dateiname, Info)
        End Sub

    End Class


End Class
