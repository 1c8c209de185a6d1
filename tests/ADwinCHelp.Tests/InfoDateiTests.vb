Imports ADwinCHelp
Imports Info = ADwinCHelp.classHilfeInfo.cInfos

''' <summary>The info file built from the help's source files, and the rules it reads them by.</summary>
<Collection("Hilfe")>
Public Class InfoDateiTests
    Implements IDisposable
    Private ReadOnly H As HelpFixture
    ''' <summary>
    ''' A new folder for each test instance, made unique by a GUID, holds the source files; Dispose
    ''' deletes it with everything in it.
    ''' </summary>
    Private ReadOnly Ordner As String = IO.Path.Combine(IO.Path.GetTempPath(), "ADwinCHelpTest" & Guid.NewGuid.ToString("N"))
    Private ReadOnly Datei As String

    Public Sub New(ByVal H As HelpFixture)
        Me.H = H
        IO.Directory.CreateDirectory(Ordner)
        ' The info file's path; tests that build it pass the same name with the .chm extension as
        ' the help file.
        Datei = IO.Path.Combine(Ordner, "Hilfe.chmi")
        ' The help file is empty; the sources beside it share its base name "Hilfe".
        Schreiben("Hilfe.chm", "")
        ' The header holds a line without a define, a define with extra spaces and a trailing
        ' comment, and "ohne_datei", which has no alias in the .hha.
        Schreiben("m2rhids.h", "// IDs", "#define einfuehrung 0x20001", "#define add 0x2004", "#define sleep   0x2001 // Zeit", "#define ohne_datei 0x2002")
        ' The aliases include "SLEEP" in capitals, "neu", which has no define, and "a=b=c" with
        ' two equals signs, which does not appear among the results.
        Schreiben("Hilfe.hha", "[ALIAS]", "einfuehrung=intro.htm", "add=op_add.htm", "SLEEP=sleep.htm", "neu=neu.htm", "a=b=c")
        ' Index: the first entry has two names and one Local, its child has two Locals, and FPar
        ' has only a See Also.
        Schreiben("Hilfe.hhk", "<ul>", "<li><object type=""text/sitemap"">", "<param name=""Name"" value=""Sleep"">", "<param name=""Name"" value=""Warten"">",
                  "<param name=""Local"" value=""sleep.htm"">", "</object>", "<ul>", "<li><object type=""text/sitemap"">", "<param name=""Name"" value=""P_Sleep"">",
                  "<param name=""Local"" value=""p_sleep.htm"">", "<param name=""Local"" value=""sleep.htm"">", "</object>", "</ul>",
                  "<li><object type=""text/sitemap"">", "<param name=""Name"" value=""FPar"">", "<param name=""See Also"" value=""Par"">", "</object>", "</ul>")
        ' Contents: the book "Funktionen" has no Local, and the last entry has no Name.
        Schreiben("Hilfe.hhc", "<ul>", "<li><object type=""text/sitemap"">", "<param name=""Name"" value=""Einführung"">", "<param name=""Local"" value=""intro.htm"">", "</object>",
                  "<li><object type=""text/sitemap"">", "<param name=""Name"" value=""Funktionen"">", "</object>", "<ul>", "<li><object type=""text/sitemap"">",
                  "<param name=""Name"" value=""Sleep"">", "<param name=""Local"" value=""sleep.htm"">", "</object>", "</ul>",
                  "<li><object type=""text/sitemap"">", "<param name=""Local"" value=""x.htm"">", "</object>", "</ul>")
        Schreiben("intro.htm", "<html><head><title>Einführung</title></head><body>ADwin Echtzeit</body></html>")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.Directory.Delete(Ordner, True)
    End Sub

    Private Sub Schreiben(ByVal Name As String, ParamArray Zeilen As String())
        IO.File.WriteAllLines(IO.Path.Combine(Ordner, Name), Zeilen)
    End Sub

    <Fact>
    Public Sub InfoDatei_Erzeugen_runs_the_build_and_a_cancelled_build_leaves_no_file()
        ' Mono's browser never completes a page, so the HTML pass (the second stage) waits until
        ' it is cancelled from the progress window, as a user would.
        Dim Fortschritt As New List(Of String)
        ' The timer is created and started on the UI thread, so its Tick runs there and may touch
        ' the progress form.
        Dim T As System.Windows.Forms.Timer = H.UI(Function() New System.Windows.Forms.Timer With {.Interval = 200})
        AddHandler T.Tick, Sub()
                               ' Every 200 ms the text of each visible progress form is recorded;
                               ' once the file pass starts, the cancel button is clicked.
                               For Each F As FHilfeInfo In Application.OpenForms.OfType(Of FHilfeInfo).Where(Function(x) x.Visible)
                                   Fortschritt.Add(F.LInfo.Text)
                                   If F.LInfo.Text.StartsWith("Verarbeite Datei") Then F.BAbbruch.PerformClick()
                               Next
                           End Sub
        H.UI(Sub() T.Start())
        Dim Vorher As Integer = H.Meldungen.Count
        Try
            ' An old info file is written first, so the final check shows that a cancelled build
            ' removes it rather than just not creating one.
            IO.File.WriteAllText(Datei, "alt")
            ' The test relies on this IPC call returning only after the build has stopped, here
            ' through the timer's cancel.
            H.Help.InfoDatei_Erzeugen(IO.Path.ChangeExtension(Datei, ".chm"))
        Finally
            H.UI(Sub() T.Dispose())
        End Try
        ' "0 von 1": there is one page, intro.htm, and none has been done when the cancel comes.
        Assert.Contains(Fortschritt, Function(s) s.StartsWith("Verarbeite Datei 0 von 1"))
        ' Exactly one message box, captioned "Error", is expected from the cancelled build.
        Assert.Equal({"Error"}, H.Meldungen.Skip(Vorher))
        Assert.False(IO.File.Exists(Datei))
    End Sub

    <Fact>
    Public Sub Sources_give_jump_ids_index_and_contents()
        Dim I As New Info
        Dim Fehler As New List(Of String)
        AddHandler I.Fehlerausgabe, Sub(s) Fehler.Add(s)
        ' The constructors do the reading, each filling its own list of the shared I; hex defines
        ' become decimal IDs, so 0x20001 gives 131073, 0x2004 gives 8196 and 0x2001 gives 8193.
        Dim E As New classHilfeInfo.cEinsprungErzeugung(Datei, I)
        Dim K As New classHilfeInfo.cIndexErzeugung(Datei, I)
        Dim C As New classHilfeInfo.cInhaltErzeugung(Datei, I)
        ' Names lower case, operator names as their symbol, also where the .hha names the file.
        Assert.Equal({"einfuehrung 131073 intro.htm", "+ 8196 op_add.htm", "sleep 8193 sleep.htm", "ohne_datei 8194 ", "neu 0 neu.htm"},
                     I.EinsprungInfo.Select(Function(x) x.Name & " " & x.ID & " " & x.Datei))
        ' A define with no .hha alias is kept with an empty file and reported with its decimal ID,
        ' 0x2002 being 8194.
        Assert.Contains("  ID: 8194  Name: ohne_datei", Fehler)
        ' Level by <ul> nesting; the first Name of an entry, each Local an entry; See Also names an entry.
        Assert.Equal({"Sleep sleep.htm 1", "P_Sleep p_sleep.htm 2", "P_Sleep sleep.htm 2", "FPar Par 1"},
                     I.IndexInfos.Select(Function(x) x.Titel & " " & x.Datei & " " & x.Ebene))
        ' Contents from level 0; an entry without a name is dropped, one without a page kept.
        Assert.Equal({"Einführung intro.htm 0", "Funktionen  0", "Sleep sleep.htm 1"},
                     I.Inhaltinfos.Select(Function(x) x.Titel & " " & x.Datei & " " & x.Ebene))
        ' Lookup ignores case: "SLEEP" finds sleep.htm.
        Assert.Equal("sleep.htm", New classHilfeInfo With {.Infos = I}.Suche_Einsprung("SLEEP"))
    End Sub

    <Fact>
    Public Sub Jump_ids_fail_as_a_whole_on_a_define_without_hex_number_or_a_missing_file()
        ' A fresh info set on each call, so a failed read shows up as an empty list.
        Dim Leer As Func(Of Boolean) = Function()
                                           Dim I As New Info
                                           Dim E As New classHilfeInfo.cEinsprungErzeugung(Datei, I)
                                           Return I.EinsprungInfo.Count = 0
                                       End Function
        Dim Vorher As Integer = H.Meldungen.Count
        ' Without the .hha, the read is expected to give nothing at all, not the IDs from the
        ' header alone.
        IO.File.Delete(IO.Path.Combine(Ordner, "Hilfe.hha"))
        Assert.True(H.UI(Leer))
        ' "add 12" has no hex number, so the whole list stays empty even though the sleep define
        ' is valid.
        Schreiben("m2rhids.h", "#define sleep 0x2001", "#define add 12")
        Assert.True(H.UI(Leer))
        ' The missing .hha is reported under the caption "ADwin help" and the bad define under
        ' "Fehler", in that order.
        Assert.Equal({"ADwin help", "Fehler"}, H.Meldungen.Skip(Vorher))
    End Sub

    <Fact>
    Public Sub Missing_help_file_is_reported_and_tried_again_on_the_next_call()
        Dim Vorher As Integer = H.Meldungen.Count
        ' Tab 2 is selected first so the test can show that the failed call leaves the selected
        ' tab alone.
        H.UI(Sub() H.F.TC.SelectedIndex = 2)
        H.Help.Hilfe_Reiter_aktivieren("C:\ADwin\Fehlt.chm", IPC_ADwinCHelp.IPC_ADwinCHelp.eReiter.Index)
        Assert.Equal(2, H.UI(Function() H.F.TC.SelectedIndex))
        ' Two message boxes are expected: one with an empty caption, then one captioned "ADwin
        ' help".
        Assert.Equal({"", "ADwin help"}, H.Meldungen.Skip(Vorher))
        ' The current file name is cleared, so a later call with the same file tries to load it
        ' again rather than taking it as already loaded.
        Assert.Equal("", H.UI(Function() mGlobal.Aktuelle_Hilfedatei))
    End Sub
End Class
