' Checks that the Excel button of the employee search writes the rows the grid shows, in the
' grid's order, and that cancelling writes no file. Esporta starts a timer before pressing the
' button. Its ticks find the open export window, record whether the search window is hidden, and
' let the test fill in and close the export window. The test then reads the workbook back with
' ClosedXML.
Imports ClosedXML.Excel

''' <summary>
''' The Excel button exports what the grid shows.
''' </summary>
Public Class ExportGridTest

    ''' <summary>
    ''' Presses the toolbar's Excel button; once the export window is open, risposta fills it in and
    ''' closes it, while the search window stays hidden.
    ''' </summary>
    Private Shared Sub Esporta(ByVal f As Form, ByVal risposta As Action(Of Excel.ExportGrid))
        ' Set inside the tick handler and checked once the button call returns.
        Dim nascosta As Boolean
        Dim orologio As New Timer With {.Interval = 50}
        AddHandler orologio.Tick, Sub()
                                      Dim export = Application.OpenForms.OfType(Of Excel.ExportGrid).FirstOrDefault()
                                      ' Ticks every 50 ms until the export window is visible. The
                                      ' timer stops before risposta runs, so it runs once.
                                      If export Is Nothing OrElse Not export.Visible Then Exit Sub
                                      orologio.Stop()
                                      nascosta = Not f.Visible
                                      risposta(export)
                                  End Sub
        orologio.Start()
        Dim barra = Campo(Of ToolBar)(f, "tlbStandard")
        ' The assertions below rely on this call returning only after the export window has
        ' closed, so nascosta is set by then and the search window is shown again.
        GetType(ToolBar).GetMethod("OnButtonClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(barra, {New ToolBarButtonClickEventArgs(Campo(Of ToolBarButton)(f, "tlbBtnExcel"))})
        Assert.True(nascosta)
        Assert.True(f.Visible)
    End Sub

    <Fact>
    Sub EsportaLaGrigliaFiltrataEOrdinata()
        Dim f = Apri(New Ricerca.Dipendenti With {.ConfigurazioniSoftware = Configurazione(Configurazioni.RicercaTipoEnum.StringaContenuta),
            .dtDipendenti = Tabella("Codice:Int32,Cognome,Nome,Telefono,Squadra", {7, "Rossi", "Mario", "0511", ""}, {3, "Bianchi", "Luca", "0522", ""},
                                    {9, "Verdi", "Anna", "0533", ""}, {12, "Russo", "Paolo", "0544", ""})})
        ' The window opens sorted by surname, so clicking that header reverses the order. After
        ' "ss" the grid shows Russo, then Rossi, which is the order the sheet must have.
        ClicIntestazione(Campo(Of DataGridView)(f, "gridRicerca"), "Cognome")
        Digita(f, "ss")
        Dim file As String = IO.Path.GetTempFileName() & ".xlsx"
        Esporta(f, Sub(export)
                       Campo(Of TextBox)(export, "txtFile").Text = file
                       Campo(Of Button)(export, "btnOK").PerformClick()
                   End Sub)
        Using cartella As New XLWorkbook(file)
            Dim foglio = cartella.Worksheet(1)
            ' Every team is empty, so the Squadra column is hidden and is not exported.
            Assert.Equal({"Codice", "Cognome", "Nome", "Telefono"}, foglio.Row(1).CellsUsed().Select(Function(c) c.GetString()).ToArray())
            Assert.Equal({"Russo", "Rossi"}, {foglio.Cell(2, 2).GetString(), foglio.Cell(3, 2).GetString()})
            Assert.Equal(12, foglio.Cell(2, 1).GetValue(Of Integer))
            ' Only the two filtered rows follow the header.
            Assert.True(foglio.Row(4).IsEmpty())
        End Using
        Dim annullato As String = file & ".annullato.xlsx"
        Esporta(f, Sub(export)
                       Campo(Of TextBox)(export, "txtFile").Text = annullato
                       Campo(Of Button)(export, "btnAnnulla").PerformClick()
                   End Sub)
        ' Cancelling must write no file.
        Assert.False(IO.File.Exists(annullato))
        f.Close()
    End Sub

End Class
