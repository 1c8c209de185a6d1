''' <summary>
''' Contents panel. It builds the tree from Info.Inhaltinfos, a flat list in which each entry's
''' Ebene gives its depth, and raises doNavigate when a page is chosen.
''' </summary>
Public Class ucInhalt
    Private Info As classHilfeInfo.cInfos

    ''' <summary>
    ''' Erzeugt ein Event, welches zu Navigate führt
    ''' </summary>
    ''' <param name="UrlString">Ziel, wo hin navigiert werden soll.</param>
    ''' <remarks></remarks>
    Event doNavigate(ByVal UrlString As String)

    ''' <summary>
    ''' Initialisiert das Steuerelement. und übergibt die Infos aus dem Hilfetext.
    ''' </summary>
    ''' <param name="Info"></param>
    ''' <remarks></remarks>
    Public Sub Init(ByVal Info As classHilfeInfo.cInfos)
        ' Info must be set before filling, because Tree_eintragen reads Info.Inhaltinfos.
        Me.Info = Info
        TreeView_Fuellen()
    End Sub

    ''' <summary>
    ''' Markiert einen Eintrag im Tree
    ''' </summary>
    ''' <param name="HTMLDatei"></param>
    ''' <param name="Nodes">Alle Nodes, welche angesehen werden sollen.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Waehle_Node(ByVal HTMLDatei As String, ByVal Nodes As TreeNodeCollection) As Boolean
        ' Pre-order search: a node is checked before its children, and its children before its
        ' next sibling. The first node whose Datei equals HTMLDatei exactly wins.
        For Each ni As TreeNode In Nodes
            Dim Info As classHilfeInfo.cInfos.cInhaltInfo = ni.Tag

            If Info.Datei = HTMLDatei Then
                ' Everything is collapsed first, so that after selecting only the path to the
                ' chosen node is open.
                TV.CollapseAll()
                ' Selecting raises AfterSelect, which raises doNavigate for this page again.
                TV.SelectedNode = ni
                Return True
            End If
            If ni.Nodes.Count > 0 Then
                If Waehle_Node(HTMLDatei, ni.Nodes) = True Then Return True
            End If
        Next
        Return False

    End Function

    ''' <summary>
    ''' wird aufgerufen, um den Inhaltsbaum auf die aktuelle Seite zu synchronisieren
    ''' </summary>
    ''' <returns>true, falls die Seite im Inhalt gefunden wurde.</returns>
    ''' <remarks></remarks>
    Public Function Synchronisieren(ByVal URL As String) As Boolean
        ' Matches the file name exactly, unlike Eintrag_anwaehlen, which matches by prefix.
        Return Waehle_Node(URL, TV.Nodes)
    End Function

    ''' <summary>
    ''' Trägt die eingelesenen Themen ein und kann rekursiv aufgerufen werden.
    ''' </summary>
    ''' <param name="RootNode">Ebene, welche der Knoten anzeigen soll. Für den Hauptaufruf Nothing angeben.</param>
    ''' <param name="i">Position in der Themenliste.</param>
    ''' <remarks></remarks>
    Public Sub Tree_eintragen(ByVal RootNode As TreeNode, ByRef i As Integer)
        ' Level -1 stands for the level above the top nodes, so entries with Ebene 0 count as its
        ' children.
        Dim RootNodeEbene As Integer
        If RootNode Is Nothing Then
            RootNodeEbene = -1
        Else
            RootNodeEbene = RootNode.Level
        End If
        Dim n As TreeNode
        n = Nothing

        ' Takes entries while they belong to this level. Because i is ByRef, the caller continues
        ' after the entries a recursive call used. Example: Ebene 0,1,1,0 gives A with two
        ' children, then B at the top level, and i ends at 4.
        Do
            ' The end of the list ends every level of recursion.
            If i = Info.Inhaltinfos.Count Then Exit Sub

            Dim Inhalt As classHilfeInfo.cInfos.cInhaltInfo = Info.Inhaltinfos.Item(i)
            If Inhalt.Ebene = 0 And RootNodeEbene = -1 Then
                n = New TreeNode(Inhalt.Titel, 0, 0)
                n.Tag = Inhalt
                TV.Nodes.Add(n)
                i += 1
            ElseIf Inhalt.Ebene = RootNodeEbene + 1 Then
                n = New TreeNode(Inhalt.Titel, 0, 0)
                n.Tag = Inhalt
                RootNode.Nodes.Add(n)
                i += 1
            ElseIf Inhalt.Ebene > RootNodeEbene Then
                n.ImageIndex = 1
                n.SelectedImageIndex = 1
                Tree_eintragen(n, i)
            Else
                Exit Sub
            End If
        Loop

    End Sub

    ''' <summary>
    ''' Fügt die Inhaltsinhalte in den Tree-View ein.
    ''' </summary>
    ''' <remarks>Benutzt i für den Composite-Pattern Aufruf.</remarks>
    Public Sub TreeView_Fuellen()
        ' One counter shared by all recursion levels, starting at the first entry.
        Dim i As Integer = 0
        ' Cleared first, so refilling does not duplicate nodes.
        TV.Nodes.Clear()
        Tree_eintragen(Nothing, i)
    End Sub


    ''' <summary>
    ''' Setzt das Symbol des Knotens auf das geschlossene Buch.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub TV_BeforeCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles TV.BeforeCollapse
        ' Indices follow the IL keys: 0 is HelpFile, 1 is book_angle, 2 is book_open.
        e.Node.ImageIndex = 1
        e.Node.SelectedImageIndex = 1
    End Sub

    ''' <summary>
    ''' Setzt das Symbol des Knotens auf das geöffnete Buch.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub TV_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles TV.BeforeExpand
        e.Node.ImageIndex = 2
        e.Node.SelectedImageIndex = 2
    End Sub

    ''' <summary>
    ''' Löst die Navigation bei der Auswahl eines Eintrags aus.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub TV_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TV.AfterSelect
        If e.Node Is Nothing Then Exit Sub
        ' Nodes without a file only group their children and never navigate.
        Dim IC As classHilfeInfo.cInfos.cInhaltInfo = e.Node.Tag
        If IC IsNot Nothing And IC.Datei <> "" Then
            RaiseEvent doNavigate(Webaufruf_zusammenbauen(IC.Datei))
        End If

    End Sub


    ''' <summary>
    ''' Sucht einen Nodeeintrag in allen Nodes.
    ''' </summary>
    ''' <param name="Nodes"></param>
    ''' <param name="Seite">Seite inkl. Ankerelement, wonach in den Nodes gesucht werden soll.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Node_Suchen(ByVal Nodes As TreeNodeCollection, ByVal Seite As String) As Boolean

        ' Prefix match, so a Datei carrying an anchor is still found. For example, "intro.htm"
        ' matches "intro.htm#top". The first match in pre-order wins.
        For Each ni As TreeNode In Nodes
            Dim Inhalt As classHilfeInfo.cInfos.cInhaltInfo = ni.Tag
            If Inhalt.Datei.StartsWith(Seite) Then
                TV.SelectedNode = ni
                ' Opens the found node's children. Unlike Waehle_Node, it leaves the rest of the
                ' tree as it is.
                ni.Expand()
                Return True
            End If
            If ni.Nodes IsNot Nothing Then
                If Node_Suchen(ni.Nodes, Seite) Then Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Wird von aussen aufgerufen, um eine Seite im Tree zu suchen.
    ''' </summary>
    ''' <param name="Seite"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Eintrag_anwaehlen(ByVal Seite As String) As Boolean
        Return Node_Suchen(TV.Nodes, Seite)
    End Function


    ''' <summary>
    ''' Klappt den gesamten Inhaltbaum zu.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ToolStripButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton2.Click
        TV.CollapseAll()
    End Sub

    ''' <summary>
    ''' Klappt den gesamten Inhaltbaum auf.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ToolStripButton3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton3.Click
        TV.ExpandAll()
    End Sub
End Class
