''' <summary>
''' The working-hour search, used as a user does.
''' </summary>
Public Class OrariTest

    ''' <summary>
    ''' Three shifts by default, each with background and text colors as ARGB integers. righe
    ''' replaces those rows.
    ''' </summary>
    Private Shared Function Finestra(Optional ByVal righe()() As Object = Nothing) As Ricerca.Orari
        Dim f = Apri(New Ricerca.Orari With {.ConfigurazioniSoftware = Configurazione(), .dtOrari = Tabella("Descrizione,ColoreVisualizza,ColoreSfondo:Int32,ColoreTesto:Int32",
            If(righe, New Object()() {New Object() {"Turno notte", "Notte", Color.Navy.ToArgb, Color.White.ToArgb}, New Object() {"Turno mattina", "Mattina", Color.Yellow.ToArgb, Color.Black.ToArgb},
            New Object() {"Giornata intera", "Intera", Color.LightGreen.ToArgb, Color.Black.ToArgb}}))})
        Campo(Of TextBox)(f, "txtRicerca").Focus()
        Return f
    End Function

    <Fact>
    Sub ScegliUnOrarioDigitando()
        Dim f = Finestra()
        Assert.StartsWith("Ricerca orari (Versione ", f.Text)
        ' "turno n" with its space matches only "Turno notte", whatever the case, and the typed
        ' text is kept as typed.
        Digita(f, "turno n")
        Assert.Equal("turno n", Campo(Of TextBox)(f, "txtRicerca").Text)
        Campo(Of Button)(f, "btnOK").PerformClick()
        Assert.True(f.bSeleziona)
        Assert.Equal("Notte", f.RowOrario("ColoreVisualizza"))
    End Sub

    <Fact>
    Sub TastieraNumericaCercaLaCifra()
        ' After "turno ", keypad 2 adds "2", which picks "Turno 2" over "Turno 1".
        Dim f = Finestra(New Object()() {New Object() {"Turno 1", "Uno", 0, 0}, New Object() {"Turno 2", "Due", 0, 0}})
        Digita(f, "turno ")
        Premi(f, Keys.NumPad2, "2"c)
        Campo(Of Button)(f, "btnOK").PerformClick()
        Assert.Equal("Due", f.RowOrario("ColoreVisualizza"))
    End Sub

    <Fact>
    Sub TabellaVuotaApreEConfermaLasciaAperto()
        ' No rows at all.
        Dim f = Finestra(New Object()() {})
        Digita(f, "a")
        Campo(Of Button)(f, "btnOK").PerformClick()
        Assert.True(f.Visible)
        f.Close()
        Assert.False(f.bSeleziona)
    End Sub

    <Fact>
    Sub ColoriDipintiDaiValoriDellaRiga()
        Dim f = Finestra()
        Dim griglia = Campo(Of DataGridView)(f, "gridRicerca")
        ' The two color-value columns are hidden. Each row's display cell must be painted with
        ' that row's ColoreSfondo, sampled 3 pixels inside the cell.
        Assert.False(griglia.Columns(2).Visible Or griglia.Columns(3).Visible)
        Using immagine As New Bitmap(griglia.Width, griglia.Height)
            griglia.DrawToBitmap(immagine, New Rectangle(Point.Empty, griglia.Size))
            For Each riga As DataGridViewRow In griglia.Rows
                Dim cella As Rectangle = griglia.GetCellDisplayRectangle(1, riga.Index, False)
                Assert.Equal(CInt(riga.Cells(2).Value), immagine.GetPixel(cella.Left + 3, cella.Top + 3).ToArgb)
            Next
        End Using
        f.Close()
    End Sub

    <Fact>
    Sub F1ApreLAiutoUnaVolta()
        Dim file As String = ViewerHelp()
        Dim f = Finestra()
        Premi(f, Keys.F1)
        Assert.EndsWith("::/Ricerca Orari", Letto(file))
        ' After a second's wait the output file still holds one line, so one F1 press started the
        ' viewer once.
        Threading.Thread.Sleep(1000)
        Assert.Single(IO.File.ReadAllLines(file))
        f.Close()
    End Sub

End Class
