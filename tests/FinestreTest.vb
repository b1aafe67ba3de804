''' <summary>
''' Each window opens, as the example opens it, and its grid lists the table's rows.
''' </summary>
Public Class FinestreTest

    ''' <summary>
    ''' Each table is given out of order, so the expected lists show that every grid sorts its rows
    ''' rather than copying them.
    ''' </summary>
    <Fact>
    Sub OgniFinestraElencaLeRigheDellaTabella()
        Dim commesse = Apri(New Ricerca.Commesse With {.ConfigurazioniSoftware = Configurazione(), .dtRicerca = Tabella("Codice:Int32,Descrizione,Cliente", {1, "Tetto", "Neri"}, {2, "Caldaia", "Verdi"})})
        Assert.Equal({"Caldaia", "Tetto"}, Colonna(Campo(Of DataGridView)(commesse, "gridRicerca"), "Descrizione"))
        commesse.Close()

        Dim dipendenti = Apri(New Ricerca.Dipendenti With {.ConfigurazioniSoftware = Configurazione(), .dtDipendenti = Tabella("Codice:Int32,Cognome,Nome,Telefono,Squadra", {7, "Rossi", "Mario", "051", ""}, {3, "Bianchi", "Luca", "052", ""})})
        Assert.Equal({"Bianchi", "Rossi"}, Colonna(Campo(Of DataGridView)(dipendenti, "gridRicerca"), "Cognome"))
        dipendenti.Close()

        ' Both rows have TipoMovimento 0, and both must be listed.
        Dim spese = Apri(New Ricerca.MovimentoConfigura With {.ConfigurazioniSoftware = Configurazione(), .dtMovimenti = Tabella("TipoMovimento:Int32,Codice:Int32,Descrizione,Importo:Double,DataInizio:DateTime,DataFine:DateTime,DataFineSeleziona:Int32", {0, 1, "Trasferta", 10.0, #1/2/2026#, #3/4/2026#, 1}, {0, 2, "Carburante", 5.0, #1/2/2026#, #3/4/2026#, 1})})
        Assert.Equal({"Carburante", "Trasferta"}, Colonna(Campo(Of DataGridView)(spese, "gridRicerca"), "Descrizione"))
        spese.Close()

        ' ColoreSfondo and ColoreTesto hold colors as integer ARGB values.
        Dim orari = Apri(New Ricerca.Orari With {.ConfigurazioniSoftware = Configurazione(), .dtOrari = Tabella("Descrizione,ColoreVisualizza,ColoreSfondo:Int32,ColoreTesto:Int32", {"Notte", "N", -1, -16777216}, {"Mattina", "M", -1, -16777216})})
        Assert.Equal({"Mattina", "Notte"}, Colonna(Campo(Of DataGridView)(orari, "gridRicerca"), "Descrizione"))
        orari.Close()
    End Sub

End Class
