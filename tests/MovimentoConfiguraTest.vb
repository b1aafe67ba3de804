''' <summary>
''' The expense search, used as a user does.
''' </summary>
Public Class MovimentoConfiguraTest

    ''' <summary>
    ''' Five movements: three of type 0 and two of type 1. The window lists only the rows of the
    ''' tipo it is given. A row whose DataFineSeleziona is 0 shows its end date as "Nessuna".
    ''' </summary>
    Private Shared Function Finestra(ByVal tipo As Integer) As Ricerca.MovimentoConfigura
        Dim f = Apri(New Ricerca.MovimentoConfigura With {.ConfigurazioniSoftware = Configurazione(), .TipoMovimento = tipo,
            .dtMovimenti = Tabella("TipoMovimento:Int32,Codice:Int32,Descrizione,Importo:Double,DataInizio:DateTime,DataFine:DateTime,DataFineSeleziona:Int32",
                {0, 1, "Trasferta", 120.5, #1/10/2026#, #12/31/2026#, 1}, {0, 2, "Buoni pasto", 7.0, #2/1/2026#, #2/1/2026#, 0},
                {0, 3, "Carburante", 65.3, #3/15/2026#, #6/30/2026#, 1}, {1, 4, "Anticipo", 500.0, #4/1/2026#, #4/1/2026#, 0},
                {1, 5, "Rimborso", 42.8, #5/1/2026#, #9/30/2026#, 1})})
        Campo(Of TextBox)(f, "txtRicerca").Focus()
        Return f
    End Function

    <Fact>
    Sub ScegliUnaSpesaDigitando()
        Dim f = Finestra(0)
        ' "tx", then Backspace, then "r" leaves "tr", which matches only "Trasferta" (code 1,
        ' ending 12/31/2026).
        Digita(f, "tx")
        Premi(f, Keys.Back)
        Digita(f, "r")
        Assert.Equal("tr", Campo(Of TextBox)(f, "txtRicerca").Text)
        Campo(Of Button)(f, "btnOK").PerformClick()
        Assert.True(f.bSeleziona)
        Assert.Equal(1, f.RowSpesa("Codice"))
        Assert.Equal(#12/31/2026#, f.RowSpesa("DataFine"))
    End Sub

    <Fact>
    Sub SoloIlTipoMovimentoConLaDataFineInChiaro()
        Dim f = Finestra(1)
        Dim griglia = Campo(Of DataGridView)(f, "gridRicerca")
        Assert.Equal({"Anticipo", "Rimborso"}, Colonna(griglia, "Descrizione"))
        ' Anticipo has DataFineSeleziona 0, so its end date reads "Nessuna". Rimborso shows its
        ' short date.
        Assert.Equal({"Nessuna", #9/30/2026#.ToShortDateString}, Colonna(griglia, "DataFine"))
        Assert.Equal(#4/1/2026#.ToShortDateString, Colonna(griglia, "DataInizio")(0))
        ' For type 1 the description header reads "Descrizione movimento". For type 0 the label
        ' reads "Descrizione spesa".
        Assert.Equal("Descrizione movimento", griglia.Columns(0).HeaderText)
        f.Close()
    End Sub

    <Fact>
    Sub OrdinamentoDallIntestazioneConLEtichetta()
        Dim f = Finestra(0)
        Dim griglia = Campo(Of DataGridView)(f, "gridRicerca")
        Assert.Equal("Descrizione spesa", Campo(Of Label)(f, "lblRicerca").Text)
        ' The first click sorts by amount ascending (7.0, 65.3, 120.5) and relabels the search
        ' "Importo". Keypad 6 then finds 65.3, Carburante.
        ClicIntestazione(griglia, "Importo")
        Assert.Equal("Importo", Campo(Of Label)(f, "lblRicerca").Text)
        Assert.Equal({"Buoni pasto", "Carburante", "Trasferta"}, Colonna(griglia, "Descrizione"))
        Premi(f, Keys.NumPad6, "6"c)
        Assert.Equal("Carburante", griglia.CurrentRow.Cells(0).Value)
        ' A second click reverses the order, and "6" still lands on Carburante.
        ClicIntestazione(griglia, "Importo")
        Assert.Equal({"Trasferta", "Carburante", "Buoni pasto"}, Colonna(griglia, "Descrizione"))
        Digita(f, "6")
        Assert.Equal("Carburante", griglia.CurrentRow.Cells(0).Value)
        f.Close()
    End Sub

    <Fact>
    Sub NessunMovimentoDelTipoDigitareEConfermaLascianoAperto()
        ' No movement has type 2, so the grid is empty.
        Dim f = Finestra(2)
        Digita(f, "a")
        Campo(Of Button)(f, "btnOK").PerformClick()
        Assert.True(f.Visible)
        f.Close()
        Assert.False(f.bSeleziona)
    End Sub

End Class
