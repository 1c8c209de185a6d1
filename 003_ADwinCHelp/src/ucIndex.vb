''' <summary>
''' Index list of help topics. Typing selects the first prefix match, and any selection either opens
''' a page or jumps to another entry.
''' </summary>
Public Class ucIndex

    Private Info As classHilfeInfo.cInfos
    ''' <summary>The entries whose reference is being followed, so that a cycle ends.</summary>
    Private Verweiskette As New List(Of classHilfeInfo.cInfos.cIndexInfo)

    ''wird ausgelöst, wenn im Index ein Knoten aktiviert wurde
    Public Event doNavigate(ByVal UrlString As String)

    Public Sub Init(ByVal Info As classHilfeInfo.cInfos)
        Me.Info = Info
        Listbox_Fuellen()

    End Sub

    ''******************************************************************************
    Public Sub Listbox_Fuellen()

        ''Die Indexbezeichner in die Indexliste übernehmen
        LB.Items.Clear()
        For Each I As classHilfeInfo.cInfos.cIndexInfo In Me.Info.IndexInfos
            LB.Items.Add(I)
        Next

    End Sub

    Private Sub LB_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LB.SelectedIndexChanged
        If LB.SelectedItem Is Nothing = False Then
            ''Eine .htm Datei wurde ausgewählt
            Dim I As classHilfeInfo.cInfos.cIndexInfo = LB.SelectedItem
            ' An entry without ".htm" names another index entry. Selecting that entry raises this
            ' handler again, so the chain ends at a page, or at an entry already in the chain.
            If I.Datei.IndexOf(".htm") >= 0 Then
                ''Der Aufruf einer htm Datei aus dem Index heraus beinhaltet auch schon 
                ''den Aufruf der passenden Seite eines Registerbaumes!
                RaiseEvent doNavigate(Webaufruf_zusammenbauen(I.Datei))

            ElseIf Not Verweiskette.Contains(I) Then
                Verweiskette.Add(I)
                Eintrag_suchen_und_markieren(I.Datei)
                Verweiskette.Remove(I)
            End If

        End If
    End Sub

#Region "suchen"
    ''**************************************************************************
    ''in der Indexliste den angegebenen Text suche
    ''Der gefundene wird markiert
    Public Sub Eintrag_suchen_und_markieren(ByVal Eintrag As String)

        If Eintrag <> "" Then
            ''Sonderzeichen, die Inhalt des Datensatzes sind entfernen
            Dim P As Integer = Eintrag.IndexOf(":"c)
            ' "Name:extra" becomes "Name". A colon at position 0 is kept.
            If P > 0 Then Eintrag = Eintrag.Substring(0, P)

            For Each O As Object In LB.Items
                Dim I As classHilfeInfo.cInfos.cIndexInfo = CType(O, classHilfeInfo.cInfos.cIndexInfo)

                ' The first entry whose text matches exactly, ignoring case, wins.
                If I.ToString().ToUpper() = Eintrag.ToUpper().Trim Then
                    LB.SelectedItem = I
                    ''Sorgen, daß der füher Eintrag auch sichtbar wird
                    Dim z As Integer = LB.SelectedIndex - 5
                    If z < 0 Then z = 0
                    LB.TopIndex = z

                    Exit For
                End If
            Next
        End If

    End Sub
    Public Sub Eintrag_Suchen(ByVal Text As String)

        ' A blank search box leaves the current selection unchanged.
        If TBSuche.Text.Trim <> "" Then

            For Each O As Object In Me.LB.Items
                Dim I As classHilfeInfo.cInfos.cIndexInfo = CType(O, classHilfeInfo.cInfos.cIndexInfo)
                If I.ToString.ToUpper.StartsWith(Text.Trim.ToUpper) Then
                    ' Setting the selection raises SelectedIndexChanged, so each matching
                    ' keystroke also opens that entry.
                    Me.LB.SelectedItem = I
                    ''Sorgen, daß der füher Eintrag auch sichtbar wird
                    Dim z As Integer = LB.SelectedIndex - 5
                    If z < 0 Then z = 0
                    LB.TopIndex = z

                    Exit For
                End If
            Next
        End If
    End Sub

    Private Sub TBSuche_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TBSuche.TextChanged
        Call Eintrag_Suchen(TBSuche.Text)
    End Sub

#End Region

End Class
