' Drives the job-order search window as a user would and checks what it returns and whether it
' stays open. Finestra opens the window on a four-row table and focuses the search box, so the
' keys that follow go to the text box. Each test builds a configuration with Configurazione, which
' saves its options. Saved options are shared state that a new configuration reads back, so the
' assembly runs tests one at a time. Choosing a row sets bSeleziona and RowCommessa; cancelling
' leaves bSeleziona False.
Imports Configurazioni

''' <summary>
''' The job-order search, used as a user does.
''' </summary>
Public Class CommesseTest

    Private Shared Function Finestra(ByVal configurazione As ConfigurazioniSoftware) As Ricerca.Commesse
        ' The rows are not in description order, and 105 comes before 104, so a test can tell the
        ' grid's sorted order from the table's order.
        Dim f = Apri(New Ricerca.Commesse With {.ConfigurazioniSoftware = configurazione, .dtRicerca = Tabella("Codice:Int32,Descrizione,Cliente",
            {101, "Ristrutturazione uffici", "Rossi"}, {102, "Impianto elettrico", "Bianchi"},
            {105, "Impianto fotovoltaico", "Gialli"}, {104, "Rifacimento tetto", "Neri"})})
        Campo(Of TextBox)(f, "txtRicerca").Focus()
        Return f
    End Function

    <Fact>
    Sub ScegliUnaCommessaDigitando()
        Dim f = Finestra(Configurazione())
        ' With the default start-of-text search, "rif" matches only "Rifacimento tetto", so Enter
        ' returns code 104.
        Digita(f, "rif")
        Premi(f, Keys.Enter)
        Assert.True(f.bSeleziona)
        Assert.Equal(104, f.RowCommessa("Codice"))
    End Sub

    <Fact>
    Sub RicercaContenutaRestituisceLaCommessaPerCodice()
        Dim f = Finestra(Configurazione(RicercaTipoEnum.StringaContenuta))
        ' A contained search for "impianto" keeps both Impianto rows, in description order.
        Digita(f, "impianto")
        Assert.Equal({"Impianto elettrico", "Impianto fotovoltaico"}, Colonna(Campo(Of DataGridView)(f, "gridRicerca"), "Descrizione"))
        ' Down moves from "Impianto elettrico" to "Impianto fotovoltaico", so Enter returns 105
        ' and not the first match.
        Premi(f, Keys.Down)
        Premi(f, Keys.Enter)
        Assert.Equal(105, f.RowCommessa("Codice"))
    End Sub

    <Fact>
    Sub DoppioClicSceglieLaRigaSottoIlMouse()
        Dim f = Finestra(Configurazione())
        ' Sorted by description, the grid lists the two Impianto rows first, so row 2 is
        ' "Rifacimento tetto" (104).
        DoppioClic(Campo(Of DataGridView)(f, "gridRicerca"), 2)
        Assert.True(f.bSeleziona)
        Assert.Equal(104, f.RowCommessa("Codice"))
    End Sub

    <Fact>
    Sub RicercaContenutaSenzaRigheOKLasciaAperto()
        Dim f = Finestra(Configurazione(RicercaTipoEnum.StringaContenuta))
        Digita(f, "piscina")
        Assert.Empty(Colonna(Campo(Of DataGridView)(f, "gridRicerca"), "Descrizione"))
        ' With no rows left, OK must not close the window; Annulla then closes it with no
        ' selection.
        Campo(Of Button)(f, "btnOK").PerformClick()
        Assert.True(f.Visible)
        Campo(Of Button)(f, "btnAnnulla").PerformClick()
        Assert.False(f.bSeleziona)
    End Sub

    <Fact>
    Sub RicercaContenutaCercaIlTestoDigitato()
        Dim f = Finestra(Configurazione(RicercaTipoEnum.StringaContenuta))
        ' The trailing space counts as text: "Ristrutturazione uffici" has no "to " and drops out,
        ' while the other three rows stay.
        Digita(f, "to ")
        Assert.Equal({"Impianto elettrico", "Impianto fotovoltaico", "Rifacimento tetto"}, Colonna(Campo(Of DataGridView)(f, "gridRicerca"), "Descrizione"))
        ' A typed "*" counts as a literal character and not as a wildcard, so "to *e" matches no
        ' row.
        Premi(f, Keys.D8, "*"c)
        Digita(f, "e")
        Assert.Empty(Colonna(Campo(Of DataGridView)(f, "gridRicerca"), "Descrizione"))
        f.Close()
    End Sub

    <Fact>
    Sub TabellaVuotaDigitareEInvioLascianoAperto()
        ' The table has its columns but no rows.
        Dim f = Apri(New Ricerca.Commesse With {.ConfigurazioniSoftware = Configurazione(), .dtRicerca = Tabella("Codice:Int32,Descrizione,Cliente")})
        Campo(Of TextBox)(f, "txtRicerca").Focus()
        Digita(f, "ab")
        Premi(f, Keys.Enter)
        Assert.True(f.Visible)
        f.Close()
        Assert.False(f.bSeleziona)
    End Sub

    <Fact>
    Sub DigitareSuCodiceNonCerca()
        Dim f = Finestra(Configurazione())
        ' With the Codice sort the first row is 101. Typing "105" must neither fill the search box
        ' nor move the current row.
        Campo(Of ComboBox)(f, "cmbSort").SelectedValue = "Codice"
        Assert.Equal("101", Campo(Of DataGridView)(f, "gridRicerca").CurrentRow.Cells(0).FormattedValue)
        Digita(f, "105")
        Assert.Equal(String.Empty, Campo(Of TextBox)(f, "txtRicerca").Text)
        Assert.Equal(0, Campo(Of DataGridView)(f, "gridRicerca").CurrentRow.Index)
        f.Close()
    End Sub

    <Fact>
    Sub ImmagineDiSfondoSeIlFileEsiste()
        ' Writes a real 4x4 PNG for the first window. The second window gets a path to no file and
        ' must open without a background.
        Dim immagine As String = IO.Path.GetTempFileName() & ".png"
        Using b As New Bitmap(4, 4)
            b.Save(immagine, Imaging.ImageFormat.Png)
        End Using
        Dim f = Finestra(Configurazione(sfondo:=immagine))
        Assert.NotNull(f.BackgroundImage)
        f.Close()
        f = Finestra(Configurazione(sfondo:=immagine & ".manca"))
        Assert.Null(f.BackgroundImage)
        f.Close()
    End Sub

End Class
