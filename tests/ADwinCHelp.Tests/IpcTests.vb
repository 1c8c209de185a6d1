Imports IPC_ADwinCHelp.IPC_ADwinCHelp
Imports ADwinCHelp

''' <summary>
''' Sharing the "Hilfe" collection keeps these tests from running in parallel with the other classes
''' that use the same help fixture and its help object.
''' </summary>
<Collection("Hilfe")>
Public Class IpcTests
    Private ReadOnly H As HelpFixture
    Public Sub New(ByVal H As HelpFixture)
        Me.H = H
        ' xUnit builds a new instance of this class for every test, so Laden runs before each test
        ' method and not only once.
        H.Laden()
    End Sub

    <Fact>
    Public Sub Serves_the_extension_over_IPC()
        ' A non-empty Version shows that the proxy reaches the help object before any help call is
        ' sent.
        Assert.False(String.IsNullOrEmpty(H.Help.Version))
        ' F1 on "Sleep" as the extension sends it for ADwinX: X_Sleep is no topic here, Sleep is.
        H.Help.Hilfe_Aufrufen(eADwinCompiler.ADwinC, eADwinSystem.ADwinX, "C:\ADwin\ADwinC_ger.chm",
            {New cAufr(cAufr.etyp.pString, "X_Sleep"), New cAufr(cAufr.etyp.pString, "Sleep"), New cAufr(131203)})
        Assert.EndsWith("::/sleep.htm", H.UI(Function() H.F.UcBrowser1.Letzte_URL))
        Assert.Equal("Sleep", H.UI(Function() H.F.UcInhalt1.TV.SelectedNode.Text))
        ' This call has only numeric entries and no string to look up; the page expected
        ' afterwards is intro.htm.
        H.Help.Hilfe_Aufrufen(eADwinCompiler.ADwinC, eADwinSystem.ADwinX, "ADwinC_ger.chm", {New cAufr(4711), New cAufr(387072)})
        Assert.EndsWith("::/intro.htm", H.UI(Function() H.F.UcBrowser1.Letzte_URL))
        ' A Site entry names the page itself, so the browser URL ends with exactly the file name
        ' given here.
        H.Help.Hilfe_Aufrufen(eADwinCompiler.ADwinC, eADwinSystem.ADwinX, "ADwinC_ger.chm", {New cAufr(cAufr.etyp.Site, "par.htm")})
        Assert.EndsWith("::/par.htm", H.UI(Function() H.F.UcBrowser1.Letzte_URL))
        ' eReiter.Index is expected to select tab 1 of TC, and eReiter.Inhalt tab 0.
        H.Help.Hilfe_Reiter_aktivieren("ADwinC_ger.chm", eReiter.Index)
        Assert.Equal(1, H.UI(Function() H.F.TC.SelectedIndex))
        H.Help.Hilfe_Reiter_aktivieren("ADwinC_ger.chm", eReiter.Inhalt)
        Assert.Equal(0, H.UI(Function() H.F.TC.SelectedIndex))
    End Sub
End Class
