' Drives the employee search window as a user would. The tests cover its opening order, title,
' count and team column, start-of-text and contained search, and the saved sort and search type.
' They also cover the Nuovo button, Escape, and F1 help in each language. Finestra opens the
' window on the four rows from Dipendenti unless another table is given. Its codice argument sets
' CodiceEvidenziato, the row highlighted at opening. Options saved by the window are read back
' through new ConfigurazioniSoftware instances.
Imports Configurazioni

''' <summary>
''' The employee search, used as a user does.
''' </summary>
Public Class DipendentiTest

    ''' <summary>
    ''' Only two rows have a team ("E1", "5A"), so the tests can search by team and check when the
    ''' team column shows.
    ''' </summary>
    Private Shared Function Dipendenti() As DataTable
        Return Tabella("Codice:Int32,Cognome,Nome,Telefono,Squadra",
                       {7, "Rossi", "Mario", "0511", "E1"}, {3, "Bianchi", "Luca", "0522", ""},
                       {9, "Verdi", "Anna", "0533", "5A"}, {12, "Russo", "Paolo", "0544", ""})
    End Function

    Private Shared Function Finestra(ByVal configurazione As ConfigurazioniSoftware, Optional ByVal tabella As DataTable = Nothing, Optional ByVal codice As Integer = 0) As Ricerca.Dipendenti
        Dim f = Apri(New Ricerca.Dipendenti With {.ConfigurazioniSoftware = configurazione, .dtDipendenti = If(tabella, Dipendenti()), .CodiceEvidenziato = codice})
        Return f
    End Function

    Private Shared Function Griglia(ByVal f As Form) As DataGridView
        Return Campo(Of DataGridView)(f, "gridRicerca")
    End Function

    <Fact>
    Sub ScegliUnDipendenteDigitando()
        Dim f = Finestra(Configurazione())
        Digita(f, "ve")
        Premi(f, Keys.Enter)
        Assert.True(f.bSeleziona)
        Assert.Equal("Verdi", f.RowDipendente("Cognome"))
    End Sub

    <Fact>
    Sub AperturaOrdinataConTitoloConteggioESquadraSeUsata()
        ' Sorted by surname the rows are Bianchi, Rossi, Russo, Verdi, so code 12 (Russo) must be
        ' highlighted at index 2.
        Dim f = Finestra(Configurazione(), codice:=12)
        Assert.Equal({"Bianchi", "Rossi", "Russo", "Verdi"}, Colonna(Griglia(f), "Cognome"))
        Assert.StartsWith("Ricerca dipendenti (Versione ", f.Text)
        Assert.Equal("4", Campo(Of Label)(f, "txtRecord").Text)
        ' Column 4 is Squadra. It shows while any row has a team and hides once every team is
        ' emptied.
        Assert.True(Griglia(f).Columns(4).Visible)
        Assert.Equal(2, Griglia(f).CurrentRow.Index)
        f.Close()
        Dim senzaSquadra As DataTable = Dipendenti()
        For Each r As DataRow In senzaSquadra.Rows
            r("Squadra") = ""
        Next
        f = Finestra(Configurazione(), senzaSquadra)
        Assert.False(Griglia(f).Columns(4).Visible)
        f.Close()
    End Sub

    <Fact>
    Sub RicercaPerInizioTastieraNumericaBackspaceEFrecce()
        ' With the Squadra sort, keypad 5 types "5", which matches the start of "5A".
        Dim f = Finestra(Configurazione(sort:="Squadra"))
        Premi(f, Keys.NumPad5, "5"c)
        Assert.Equal("5A", Griglia(f).CurrentRow.Cells(4).Value)
        ' An "x" that matches no team leaves the highlight on 5A. Backspace then brings the text
        ' back to "5".
        Digita(f, "x")
        Assert.Equal("5A", Griglia(f).CurrentRow.Cells(4).Value)
        Premi(f, Keys.Back)
        Assert.Equal("5", Campo(Of TextBox)(f, "txtRicerca").Text)
        Assert.Equal("5A", Griglia(f).CurrentRow.Cells(4).Value)
        ' In team order, the row after 5A is E1, so Down then Enter returns the E1 row.
        Premi(f, Keys.Down)
        Premi(f, Keys.Enter)
        Assert.Equal("E1", f.RowDipendente("Squadra"))
    End Sub

    <Fact>
    Sub RicercaContenutaFiltraERestituisceLaRigaEvidenziata()
        Dim f = Finestra(Configurazione(RicercaTipoEnum.StringaContenuta))
        ' "zz" matches nothing, so Enter must leave the window open, undisposed and unselected.
        Digita(f, "zz")
        Premi(f, Keys.Enter)
        Assert.False(f.bSeleziona Or f.IsDisposed)
        ' Two Backspaces empty the search box and bring back all four rows.
        Premi(f, Keys.Back)
        Premi(f, Keys.Back)
        Assert.Equal(4, Griglia(f).Rows.Count)
        ' "ss" is contained only in Rossi and Russo. Down moves to Russo, which Enter returns.
        Digita(f, "ss")
        Assert.Equal({"Rossi", "Russo"}, Colonna(Griglia(f), "Cognome"))
        Premi(f, Keys.Down)
        Premi(f, Keys.Enter)
        Assert.Equal("Russo", f.RowDipendente("Cognome"))
    End Sub

    <Fact>
    Sub SpazioEJollyCercanoIlTestoDigitato()
        ' "Desideri" and "De Luca" both start with "de", so only a space taken literally can tell
        ' them apart.
        Dim cognomi As DataTable = Tabella("Codice:Int32,Cognome,Nome,Telefono,Squadra", {1, "Desideri", "Ugo", "01", ""}, {2, "De Luca", "Ada", "02", ""})
        Dim f = Finestra(Configurazione(sort:="Cognome"), cognomi)
        ' In a start-of-text search, "de " lands on "De Luca".
        Digita(f, "de ")
        Assert.Equal("De Luca", Griglia(f).CurrentRow.Cells(1).Value)
        f.Close()
        f = Finestra(Configurazione(RicercaTipoEnum.StringaContenuta, "Cognome"), cognomi)
        Digita(f, "de ")
        Assert.Equal({"De Luca"}, Colonna(Griglia(f), "Cognome"))
        ' "%" counts as a literal character, so "de %l" matches no row.
        Premi(f, Keys.D5, "%"c)
        Digita(f, "l")
        Assert.Empty(Colonna(Griglia(f), "Cognome"))
        f.Close()
    End Sub

    <Fact>
    Sub TabellaVuotaDigitareEInvioLascianoAperto()
        ' The table has its columns but no rows.
        Dim f = Finestra(Configurazione(), Tabella("Codice:Int32,Cognome,Nome,Telefono,Squadra"))
        Digita(f, "ab")
        Premi(f, Keys.Enter)
        Assert.True(f.Visible)
        f.Close()
        Assert.False(f.bSeleziona)
    End Sub

    <Fact>
    Sub OrdinamentoScelto_SalvatoERiusato_ETipoSalvato()
        Dim f = Finestra(Configurazione())
        ' Value 1 picks the contained search. Closing saves both choices, and a new
        ' ConfigurazioniSoftware reads them back.
        Campo(Of ComboBox)(f, "cmbSort").SelectedValue = "Nome"
        Campo(Of ComboBox)(f, "cmbRicercaTipo").SelectedValue = 1
        f.Close()
        Dim letta As New ConfigurazioniSoftware
        Assert.Equal("Nome", letta.CurrentOptions.RicercaDipendenteSort)
        Assert.Equal(RicercaTipoEnum.StringaContenuta, letta.CurrentOptions.RicercaDipendenteTipo)
        f = Finestra(letta)
        Assert.Equal({"Anna", "Luca", "Mario", "Paolo"}, Colonna(Griglia(f), "Nome"))
        ' Clicking the Cognome header sorts by surname ascending and saves "Cognome" as the sort
        ' at once, before the window closes.
        ClicIntestazione(Griglia(f), "Cognome")
        Assert.Equal({"Bianchi", "Rossi", "Russo", "Verdi"}, Colonna(Griglia(f), "Cognome"))
        Assert.Equal("Cognome", New ConfigurazioniSoftware().CurrentOptions.RicercaDipendenteSort)
        f.Close()
    End Sub

    <Fact>
    Sub DigitareSuCodiceOTelefonoNonCerca()
        ' Under both the Codice and the Telefono sort, typing must leave the search box empty and
        ' the current row where it was.
        For Each ordine As String In {"Codice", "Telefono"}
            Dim f = Finestra(Configurazione(sort:=ordine))
            Dim riga As Integer = Griglia(f).CurrentRow.Index
            Digita(f, "05")
            Assert.Equal(String.Empty, Campo(Of TextBox)(f, "txtRicerca").Text)
            Assert.Equal(riga, Griglia(f).CurrentRow.Index)
            f.Close()
        Next
    End Sub

    <Fact>
    Sub NuovoContraAnnulla()
        Dim f = Finestra(Configurazione())
        Dim barra = Campo(Of ToolBar)(f, "tlbStandard")
        ' Raises the toolbar's button click for Nuovo, as a click would. Nuovo closes with a
        ' selection but no row.
        GetType(ToolBar).GetMethod("OnButtonClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(barra, {New ToolBarButtonClickEventArgs(Campo(Of ToolBarButton)(f, "tlbBtnNuovo"))})
        Assert.True(f.bSeleziona)
        Assert.Null(f.RowDipendente)
        ' Escape cancels: the window is disposed and bSeleziona stays False.
        f = Finestra(Configurazione())
        Premi(f, Keys.Escape)
        Assert.False(f.bSeleziona)
        Assert.True(f.IsDisposed)
    End Sub

    <Fact>
    Sub HelpInItalianoOInglese()
        ' The F1 topic passed to the help viewer follows the configured language.
        Dim file As String = ViewerHelp()
        Dim f = Finestra(Configurazione())
        Premi(f, Keys.F1)
        Assert.EndsWith("::/Ricerca Dipendenti", Letto(file))
        f.Close()
        file = ViewerHelp()
        f = Finestra(Configurazione(lingua:="ENGLISH"))
        Premi(f, Keys.F1)
        Assert.EndsWith("::/Employee Search", Letto(file))
        f.Close()
    End Sub

End Class
