''' <summary>
''' Hosts the job order search: the caller sets dtRicerca and ConfigurazioniSoftware, and optionally
''' VisualizzaToolBar, then shows the form and reads bSeleziona and RowCommessa once it closes.
''' </summary>
Public Class Commesse
    Inherits Configurazioni.MyForm

    ''' <summary>
    ''' E' la proprietà in cui andare a passare l'oggetto contenente le informazioni di configurazione
    ''' associato al database attualmente aperto. Tutte le form, dovranno avere proprietà simile, in quanto
    ''' tutte le informazioni 'particolari' relative ad un certo database, dovranno essere lette dall'
    ''' oggetto in questione.
    ''' </summary>
    Public Property ConfigurazioniSoftware() As Configurazioni.ConfigurazioniSoftware

    ''' <summary>
    ''' Used only by dvRicerca_ListChanged, to read the last five characters of the sort string.
    ''' </summary>
    Private ReadOnly FunzioniStringhe As New FunzioniComuni.FormattaStringhe
    ''' <summary>
    ''' Used only to check that the background image file exists before loading it.
    ''' </summary>
    Private ReadOnly FunzioniFiles As New FunzioniComuni.GestioneFiles

#Region "V A R I A B I L I   L O C A L I"

    'Proprietà relative alla toolbasre standard
    Private _VisualizzaToolBar As Boolean = True

    'DataTable contentente i record dell'anagrafica
    Private _dtRicerca As New DataTable

    ''' <summary>
    ''' Built by txtRicerca_KeyDown as the box text plus the key being pressed, then consumed by
    ''' txtRicerca_KeyPress.
    ''' </summary>
    Private strRicerca As String = String.Empty 'Servirà per gestire il carattere della ricerca (Lettera per lettera)
    ''' <summary>
    ''' Wraps dtRicerca in Load. The grid and cmbRicerca both bind to it, so a position in
    ''' cmbRicerca is also a position in the grid and in this view.
    ''' </summary>
    Private WithEvents dvRicerca As DataView 'DataView per l'operazione di filtro
    ''' <summary>
    ''' Set by dvRicerca_ListChanged to the current sort field. Searches always run on the column
    ''' the list is sorted by.
    ''' </summary>
    Private CampoRicerca As String 'Conterrà il nome 'fisico' della colonna su cui effettuare la ricerca
    ''' <summary>
    ''' Set in txtRicerca_KeyDown and read in txtRicerca_KeyPress. When False, the character is
    ''' marked handled and never reaches the text box.
    ''' </summary>
    Private bAccettaChar As Boolean
    ''' <summary>
    ''' Once set True it stays True, except when the search field is Codice, where typed characters
    ''' never trigger a search.
    ''' </summary>
    Private bRicerca As Boolean 'Nel campo ricerca ho readdizionato un carattere per cui devo rieffettuare la ricerca

    ''' <summary>
    ''' WithEvents plus its Handles clauses. Load also wires its Click and GotFocus again with
    ''' AddHandler.
    ''' </summary>
    Private WithEvents gridRicerca As New Configurazioni.MyDataGrid 'Griglia di visualizzazione della ricerca

    'Dichiarazione delle colonne della griglia
    Private ReadOnly gridRicerca_colCodice As New Configurazioni.MyDataGridNumericColumn
    ''' <summary>
    ''' Description and customer columns, in the same order they are added to the grid.
    ''' </summary>
    Private ReadOnly gridRicerca_colDescrizione As New Configurazioni.MyDataGridTextColumn
    ''' <summary>
    ''' The DataField of each column is also the key used for the sort choices in cmbSort.
    ''' </summary>
    Private ReadOnly gridRicerca_colCliente As New Configurazioni.MyDataGridTextColumn

    ''' <summary>
    ''' Row 1 of the layout. It holds the search label, the sort combo, the search box and the
    ''' search type combo, and is centred horizontally at the end of Load.
    ''' </summary>
    Private ReadOnly panelRicerca As New Configurazioni.MyPanel
    ''' <summary>
    ''' The numeric argument passed to these constructors is repeated unchanged on every control of
    ''' this kind in the form.
    ''' </summary>
    Private ReadOnly lblRicerca As New Configurazioni.MyLabel(1)
    Private ReadOnly lblRicercaTipo As New Configurazioni.MyLabel(1)
    'Il codice è incomprensibile ma niente era riuscito a risolvere il problema 
    'salvo metterci questa stupidaggine!!!!!
    Private ReadOnly cmbSort As New Configurazioni.MyComboBox(1)
    ''' <summary>
    ''' Shows the text the user has searched for. The KeyDown and KeyPress handlers decide which
    ''' keys may change it.
    ''' </summary>
    Private ReadOnly txtRicerca As New Configurazioni.MyTextBox(1)
    ''' <summary>
    ''' Hidden combo bound to dvRicerca. Its DisplayMember follows the sort field, so FindString can
    ''' locate the first row matching the typed prefix. Its SelectedIndex mirrors the grid row.
    ''' </summary>
    Private ReadOnly cmbRicerca As New Configurazioni.MyComboBox(1)
    ''' <summary>
    ''' Offers the two search modes. The chosen value decides both how typed text is searched and
    ''' how btnOK picks the row.
    ''' </summary>
    Private ReadOnly cmbRicercaTipo As New Configurazioni.MyComboBox(1)

    ''' <summary>
    ''' Starts at 0 and is updated only when cmbRicerca has a valid index. btnOK_Click uses it as
    ''' the view position of the chosen row, and failed prefix searches fall back to it.
    ''' </summary>
    Private oldRowSelected As Integer 'Mi tiene traccia dell'ultimo record selezionato nella grid

    ''' <summary>
    ''' Its ButtonClick handler dispatches on each button's Tag string, not on the button object.
    ''' </summary>
    Private WithEvents tlbStandard As New Configurazioni.MyToolBar 'Toolbar con i bottoni base
    ''' <summary>
    ''' Help is always added. New and Excel are added only when VisualizzaToolBar is True at load
    ''' time.
    ''' </summary>
    Private ReadOnly tlbBtnHelp As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnNuovo As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnExcel As New Configurazioni.MyToolBarButton

    ''' <summary>
    ''' Label next to txtRecord. txtRecord shows dvRicerca.Count, which is written only once, during
    ''' Load.
    ''' </summary>
    Private ReadOnly lblRecord As New Configurazioni.MyLabel(1)
    Private ReadOnly txtRecord As New Configurazioni.MyLabel(1)

    ''' <summary>
    ''' Maps each column's DataField to its translated header. It is filled by DefinizioneGrid and
    ''' turned into the cmbSort items. Dictionary.Add would throw if a DataField were added twice.
    ''' </summary>
    Private collIntestazioni As New Dictionary(Of String, String)

    ''' <summary>
    ''' OK and Cancel are placed under the grid. Cancel sits against the grid's right edge and OK
    ''' sits to its left.
    ''' </summary>
    Private WithEvents btnOK As New Configurazioni.MyButton(1)
    Private WithEvents btnAnnulla As New Configurazioni.MyButton(1)

    ''' <summary>
    ''' The caller reads this after the form closes. True with RowCommessa set means a job was
    ''' chosen, True with RowCommessa Nothing means New was pressed, and False means the form was
    ''' cancelled.
    ''' </summary>
    Public bSeleziona As Boolean = False 'Mi indica che è stato selezionato un record per cui posso dare indietro il controllo
#End Region

    ''' <summary>
    ''' Only builds the designer container. All controls are created and laid out in the Load
    ''' handler, so the properties must be assigned before the form is shown.
    ''' </summary>
    Public Sub New()

        'Procedura necessaria per la finestre di progettazione. 
        InitializeComponent()

        'Aggiungere il codice dell'inizializzazione dopo la chiamata a InitializeComponent 
    End Sub

#Region "P R O C E D U R E ,  E V E N T I  e  F U N Z I O N I"

    ''' <summary>
    ''' Builds the whole form while it is hidden. Handlers are wired first, then toolbar, search
    ''' panel, grid, buttons and size, then the view is bound and sorted, and finally the form is
    ''' shown.
    ''' </summary>
    Private Sub Commesse_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AddHandler cmbSort.SelectedIndexChanged, AddressOf cmbSort_SelectedIndexChanged
        AddHandler gridRicerca.Click, AddressOf gridRicerca_Click
        AddHandler gridRicerca.GotFocus, AddressOf gridRicerca_GotFocus
        AddHandler txtRicerca.GotFocus, AddressOf gridRicerca_GotFocus
        AddHandler txtRicerca.KeyDown, AddressOf txtRicerca_KeyDown
        AddHandler txtRicerca.KeyPress, AddressOf txtRicerca_KeyPress
        AddHandler cmbRicerca.KeyDown, AddressOf cmbRicerca_KeyDown
        AddHandler cmbRicerca.KeyPress, AddressOf cmbRicerca_KeyPress
        AddHandler cmbRicerca.SelectedIndexChanged, AddressOf cmbRicerca_SelectedIndexChanged
        AddHandler cmbRicercaTipo.SelectedIndexChanged, AddressOf cmbRicercaTipo_SelectedIndexChanged

        ' The sort and search-type handlers check Me.Visible and do nothing while the form is
        ' hidden. This keeps the selections made during construction from saving options or
        ' resetting the search.
        Me.Visible = False

        'Definizione degli oggetti standard
        ConfigurazioniSoftware.DefinizioneObjStd(Me, "")
        ' The title is the translated form name followed by a translated label and the application
        ' version in brackets.
        Me.Text = ConfigurazioniSoftware.DescrizioniInLingua(787) & " (" & ConfigurazioniSoftware.DescrizioniInLingua(1) & " " & ConfigurazioniSoftware.Constants.Application.Versione & ")"

        'Imposto la toolbar standard 
        With tlbStandard.Buttons
            .Add(tlbBtnHelp)
            ' VisualizzaToolBar is read only here. Changing it after Load has no effect on the
            ' toolbar.
            If VisualizzaToolBar Then
                .Add(tlbBtnNuovo)
                .Add(tlbBtnExcel)
            End If
        End With
        ' Each ImageKey must exist in the shared image list. The Tag values must match the Case
        ' labels in tlbStandard_ButtonClick.
        tlbStandard.ImageList = ConfigurazioniSoftware.imlStandard
        With tlbBtnHelp
            .ImageKey = "HELP"
            .IndiceDescrizione = 3
            .Tag = "HELP"
        End With
        If VisualizzaToolBar Then
            With tlbBtnNuovo
                .ImageKey = "NUOVO"
                .IndiceDescrizione = 39
                .Tag = "NUOVO"
            End With
            With tlbBtnExcel
                .ImageKey = "EXCEL"
                .IndiceDescrizione = 749
                .Tag = "EXCEL"
            End With
        End If
        Me.Controls.Add(Me.tlbStandard)

        'posso definire qui il dataview disponendo del datatable
        dvRicerca = New DataView(dtRicerca, String.Empty, String.Empty, DataViewRowState.CurrentRows)
        panelRicerca.PosizioneRiga = 1
        Me.Controls.Add(panelRicerca)

        With Me.lblRicerca
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            .IndiceDescrizione = 869
            .AutoSize = False
            ' Widths are fractions of the screen width. For example, on a 1920-pixel screen this
            ' label is 288 pixels and cmbSort is 249.
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.15)
            panelRicerca.Controls.Add(Me.lblRicerca)
        End With

        With Me.cmbSort
            .PosizioneRiga = lblRicerca.PosizioneRiga
            .PosizioneColonna = lblRicerca.PosizioneColonna + 1
            .DropDownStyle = Telerik.WinControls.RadDropDownStyle.DropDownList
            .AutoSize = False
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.13)
            panelRicerca.Controls.Add(Me.cmbSort)
        End With

        With txtRicerca
            .PosizioneRiga = lblRicerca.PosizioneRiga
            .PosizioneColonna = cmbSort.PosizioneColonna + 1
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.2)
            panelRicerca.Controls.Add(txtRicerca)
        End With

        With Me.lblRicercaTipo
            .IndiceDescrizione = 866
            .PosizioneRiga = lblRicerca.PosizioneRiga
            .PosizioneColonna = txtRicerca.PosizioneColonna + 1
            panelRicerca.Controls.Add(Me.lblRicercaTipo)
        End With

        With Me.cmbRicercaTipo
            .PosizioneRiga = lblRicercaTipo.PosizioneRiga
            .PosizioneColonna = lblRicercaTipo.PosizioneColonna + 1
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.07)
            .DropDownStyle = Telerik.WinControls.RadDropDownStyle.DropDownList
            panelRicerca.Controls.Add(Me.cmbRicercaTipo)
            ' The list of search modes is built in code, with ID 1 for the description text and ID
            ' 0 for the code text. The starting selection comes from the saved
            ' RicercaDipendenteTipo option.
            Dim lstCriteriRicerca As New List(Of Configurazioni.GenericListClass)
            Dim item As Configurazioni.GenericListClass
            '********** PER DESCRIZIONE *************
            item = New Configurazioni.GenericListClass
            item.ID = 1
            item.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(868)
            lstCriteriRicerca.Add(item)
            '********** PER CODICE *************
            item = New Configurazioni.GenericListClass
            item.ID = 0
            item.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(867)
            lstCriteriRicerca.Add(item)
            '*********************************
            With cmbRicercaTipo
                .DisplayMember = "Descrizione"
                .ValueMember = "ID"
                .DataSource = lstCriteriRicerca
                .SelectedValue = CInt(ConfigurazioniSoftware.CurrentOptions.RicercaDipendenteTipo)
            End With
        End With

        ' cmbRicerca is added directly to the form and kept invisible. It serves only as the
        ' positioning and prefix-search helper for the view.
        With cmbRicerca
            .Visible = False
            .DataSource = dvRicerca
            Me.Controls.Add(cmbRicerca)
        End With

        ' Must run before the button layout below, which reads the grid's Top, Height, Left and
        ' Width.
        DefinizioneGrid()

        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        tlbBtnHelp.ToolTipText = tlbBtnHelp.ToolTipText & " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"

        With btnAnnulla
            .Text = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Annulla)
            ' The vertical and horizontal gaps are scaled by the screen factors, like every other
            ' fixed size in this form.
            .Top = CInt(gridRicerca.Top + gridRicerca.Height + (5 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo))
            .Left = CInt(gridRicerca.Left + gridRicerca.Width - .Width)
        End With
        Me.Controls.Add(btnAnnulla)

        With btnOK
            .Text = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.OK)
            .Top = btnAnnulla.Top
            .Left = CInt(btnAnnulla.Left - .Width - (30.0 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo))
        End With
        Me.Controls.Add(btnOK)

        With lblRecord
            .Top = CInt(btnAnnulla.Top + (btnAnnulla.Height - .Height) / 2)
            .Left = gridRicerca.Left
            .AutoSize = True
            .BackgroundStyle.TextAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Center
            .Text = ConfigurazioniSoftware.DescrizioniInLingua(803)
        End With
        Me.Controls.Add(lblRecord)
        With txtRecord
            .Top = lblRecord.Top
            .Left = CInt(lblRecord.Left + lblRecord.Width + 5.0 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
            .AutoSize = True
            .Text = dvRicerca.Count.ToString 'Inizializzazione 
            .BackgroundStyle.Border = DevComponents.DotNetBar.eStyleBorderType.Solid
        End With
        Me.Controls.Add(txtRecord)

        'Ora dovrei essere in grado di poter definire la full v dell'oggetto
        Me.Width = CInt(gridRicerca.Width + 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        Me.Height = CInt(btnAnnulla.Top + btnAnnulla.Height + 35 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)

        'Aggiunta dell'immagine di sfondo 
        If ConfigurazioniSoftware.CurrentOptions.FileSfondo.Length > 0 Then
            If FunzioniFiles.File.TestaEsistenza(ConfigurazioniSoftware.CurrentOptions.FileSfondo) Then
                Me.BackgroundImage = Image.FromFile(ConfigurazioniSoftware.CurrentOptions.FileSfondo)
            End If
        End If

        Me.tlbStandard.ToolTip.Left = Me.Width - Me.tlbStandard.ToolTip.Width
        Me.tlbStandard.ToolTip.Height = Me.tlbStandard.Height

        Me.CenterToScreen()

        Me.panelRicerca.Left = CType((Me.Width - panelRicerca.Width) / 2, Integer)

        ' Binding happens after sizing, and before Sort is set, so that dvRicerca_ListChanged
        ' finds a DataSource and does not exit early.
        Me.gridRicerca.SetDataBinding(dvRicerca, String.Empty, True)
        ' The list always opens sorted by Descrizione. Setting Sort raises ListChanged, which runs
        ' the sort bookkeeping.
        dvRicerca.Sort = "Descrizione"

        ' Turns the header dictionary into Key/Descrizione items. The sort combo's values are
        ' therefore exactly the grid DataField names.
        Dim collItems As New List(Of Configurazioni.GenericListClass)
        For Each str As String In collIntestazioni.Keys
            Dim item As New Configurazioni.GenericListClass
            item.Key = str
            item.Descrizione = collIntestazioni.Item(str)
            collItems.Add(item)
        Next

        With cmbSort
            .ValueMember = "Key"
            .DisplayMember = "Descrizione"
            .DataSource = collItems
            ' Matches the initial sort. The index change is ignored here because the form is still
            ' hidden.
            .SelectedValue = dvRicerca.Sort
        End With

        ' Runs the sort bookkeeping again explicitly. It acts only if the field or direction
        ' differs from the last one recorded.
        dvRicerca_ListChanged(Nothing, Nothing)

        Me.Visible = True

    End Sub

    ''' <summary>
    ''' The help key opens the Italian help topic when the user language is ITALIANO, and the
    ''' English one for any other language. The toolbar Help button does the same.
    ''' </summary>
    Private Sub Commesse_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        'Richiamo dell'help 
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Ricerca Commesse")
            Else
                ConfigurazioniSoftware.Help_Avvia("Job Search")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unbinds the grid and the hidden combo before disposing the view they use. The form itself is
    ''' then disposed, so it cannot be shown again.
    ''' </summary>
    Private Sub Commesse_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Me.gridRicerca.DataSource = Nothing
        Me.cmbRicerca.DataSource = Nothing
        Me.collIntestazioni = Nothing
        Me.dvRicerca.Dispose()
        Me.Dispose()
    End Sub

    Private Sub btnAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAnnulla.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Sets up the three columns, recording each DataField and translated header in
    ''' collIntestazioni. It then places the grid on layout row 2, under the search panel, and makes
    ''' it read-only, sortable and highlighted by whole row.
    ''' </summary>
    Private Sub DefinizioneGrid()

        With Me.gridRicerca_colCodice
            .IndiceDescrizione = 788 'Codice 
            .DataField = "Codice"
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Centro
            .Width = CInt(50 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        End With
        collIntestazioni.Add(gridRicerca_colCodice.DataField, ConfigurazioniSoftware.DescrizioniInLingua(gridRicerca_colCodice.IndiceDescrizione))

        With Me.gridRicerca_colDescrizione
            .IndiceDescrizione = 789 'Descrizione 
            .DataField = "Descrizione"
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Sinistra
            .Width = CInt(350 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        End With
        collIntestazioni.Add(gridRicerca_colDescrizione.DataField, ConfigurazioniSoftware.DescrizioniInLingua(gridRicerca_colDescrizione.IndiceDescrizione))

        With Me.gridRicerca_colCliente
            .IndiceDescrizione = 790 'Cliente 
            .DataField = "Cliente"
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Sinistra
            .Width = CInt(300 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        End With
        collIntestazioni.Add(gridRicerca_colCliente.DataField, ConfigurazioniSoftware.DescrizioniInLingua(gridRicerca_colCliente.IndiceDescrizione))

        With Me.gridRicerca
            .PosizioneRiga = panelRicerca.PosizioneRiga + 1
            .Left = CInt(10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
            .Height = CInt(600 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)
            .AllowAddNew = False
            .EditActive = False
            .AllowSort = True
            .MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
            .FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Flat
            .Columns.Add(gridRicerca_colCodice)
            .Columns.Add(gridRicerca_colDescrizione)
            .Columns.Add(gridRicerca_colCliente)
        End With
        Me.Controls.Add(gridRicerca)

    End Sub

    ''' <summary>
    ''' Applies the chosen column as the view's sort and runs the sort bookkeeping, which clears the
    ''' search and jumps to the first row. Empty values are ignored.
    ''' </summary>
    Private Sub cmbSort_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If Me.Visible Then
            If Me.cmbSort.SelectedValue.ToString.Length = 0 Then
                Exit Sub
            End If
            dvRicerca.Sort = Me.cmbSort.SelectedValue.ToString
            dvRicerca_ListChanged(Nothing, Nothing)
            Me.txtRicerca.Focus()
        End If

    End Sub

    Private Sub cmbRicercaTipo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If Me.Visible Then
            ' Clearing LastSortingField forces dvRicerca_ListChanged to redo its bookkeeping even
            ' though the sort has not changed. That empties the search box and re-selects the
            ' first row.
            dvRicerca.RowFilter = String.Empty
            LastSortingField = String.Empty
            dvRicerca_ListChanged(Nothing, Nothing)
            ' The chosen mode is saved at once, so the next search window opens with it.
            ConfigurazioniSoftware.CurrentOptions.RicercaDipendenteTipo = CType(Me.cmbRicercaTipo.SelectedValue, Configurazioni.RicercaTipoEnum)
            ConfigurazioniSoftware.CurrentOptions.Save()
            txtRicerca.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Both the grid and the search box are wired to this handler. Focus goes to cmbRicerca, whose
    ''' key handlers forward to the search box handlers.
    ''' </summary>
    Private Sub gridRicerca_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridRicerca.GotFocus
        cmbRicerca.Focus()
    End Sub

    Private Sub gridRicerca_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridRicerca.Click
        ' Propagates a clicked grid row to cmbRicerca. cmbRicerca_SelectedIndexChanged then
        ' records it in oldRowSelected.
        If gridRicerca.Row <> cmbRicerca.SelectedIndex Then cmbRicerca.SelectedIndex = gridRicerca.Row
    End Sub

    ''' <summary>
    ''' These remember the last sort seen. Only a real change of field or direction resets the
    ''' search, so re-entrant ListChanged events, such as the one raised by clearing RowFilter
    ''' below, do nothing.
    ''' </summary>
    Private LastSortingField As String = String.Empty
    Private LastSortingDirection As String = String.Empty
    ''' <summary>
    ''' Parses dvRicerca.Sort into a field and a direction, and on a change resets the search to
    ''' that field. For example, "Cliente DESC" gives field Cliente with direction DESC, "Codice"
    ''' gives Codice with no direction, and "[Codice] DESC" is stripped down to Codice.
    ''' </summary>
    Private Sub dvRicerca_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Handles dvRicerca.ListChanged
        If gridRicerca.DataSource Is Nothing Then Exit Sub

        Dim strSortingField As String = String.Empty
        Dim strSortingDirection As String = String.Empty
        ' A suffix can only be " DESC" when the sort string is longer than its five characters.
        If dvRicerca.Sort.Length > 5 Then
            If Me.FunzioniStringhe.Stringa_Destra(dvRicerca.Sort, 5).ToUpper = " DESC" Then
                strSortingField = dvRicerca.Sort.Substring(0, dvRicerca.Sort.Length - 5)
                strSortingDirection = "DESC"
            Else
                strSortingField = dvRicerca.Sort
            End If
        Else
            strSortingField = dvRicerca.Sort
        End If

        ' Removes the surrounding square brackets that a sort on a column name may carry.
        If strSortingField.Substring(0, 1) = "[" Then strSortingField = strSortingField.Substring(1, strSortingField.Length - 2)
        If LastSortingField <> strSortingField OrElse LastSortingDirection <> strSortingDirection Then
            LastSortingField = strSortingField
            LastSortingDirection = strSortingDirection

            ' The sort field is saved to the options on every change.
            ConfigurazioniSoftware.CurrentOptions.RicercaDipendenteSort = strSortingField
            ConfigurazioniSoftware.CurrentOptions.Save()

            dvRicerca.RowFilter = String.Empty

            CampoRicerca = strSortingField
            txtRicerca.Text = String.Empty
            With cmbRicerca
                ' Pointing DisplayMember at the sort field lets FindString match typed text
                ' against the same column the list is ordered by.
                .DisplayMember = strSortingField
                If .Items.Count > 0 Then .SelectedIndex = 0
                gridRicerca.AllowColSelect = False
            End With
        End If

    End Sub

    ''' <summary>
    ''' Escape cancels, Enter confirms, and Up or Down move one row within bounds. Any other key
    ''' builds strRicerca for the KeyPress handler that follows. The caret is always left at the end
    ''' of the search box.
    ''' </summary>
    Private Sub txtRicerca_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Escape Then
            'Esci
            bAccettaChar = False
            btnAnnulla_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Enter Then
            '*************************** ESEGUI 
            bAccettaChar = False
            btnOK_Click(btnOK, e)
        ElseIf e.KeyCode = Keys.Up Then
            bAccettaChar = False
            If cmbRicerca.SelectedIndex > 0 Then
                cmbRicerca.SelectedIndex -= 1
                ' Called explicitly so the grid row and oldRowSelected follow the new index.
                cmbRicerca_SelectedIndexChanged(Nothing, Nothing)
            End If
        ElseIf e.KeyCode = Keys.Down Then
            bAccettaChar = False
            If cmbRicerca.SelectedIndex < cmbRicerca.Items.Count - 1 Then
                cmbRicerca.SelectedIndex += 1
                cmbRicerca_SelectedIndexChanged(Nothing, Nothing)
            End If
        Else
            'Il resto devo andare a selezionarmi il primo valore a partire dalla lettera 
            bAccettaChar = True
            Select Case Me.CampoRicerca.ToUpper
                ' When sorted by Codice, typed characters are rejected and no search is run.
                Case "CODICE"
                    bAccettaChar = False
                    bRicerca = False
                Case Else
                    Select Case e.KeyCode
                        Case Keys.Back
                            bRicerca = True
                            bAccettaChar = False
                            If Me.txtRicerca.Text.Length > 0 Then
                                ' Backspace is applied here by hand. The KeyPress that follows is
                                ' swallowed because bAccettaChar is False, and the search then
                                ' runs on the shortened text.
                                Me.txtRicerca.Text = Me.txtRicerca.Text.Substring(0, Me.txtRicerca.Text.Length - 1)
                                Me.strRicerca = Me.txtRicerca.Text
                            End If
                        Case Else
                            bRicerca = True
                            bAccettaChar = True
                            ' The Oem4 key, the apostrophe key of an Italian keyboard, appends an
                            ' apostrophe to strRicerca.
                            If e.KeyValue = Keys.Oem4 Then
                                Me.strRicerca = Me.txtRicerca.Text & "'"
                            ElseIf (e.KeyCode >= Keys.D0 AndAlso e.KeyCode <= Keys.D9) OrElse (e.KeyCode >= Keys.NumPad0 AndAlso e.KeyCode <= Keys.NumPad9) Then
                                ' Top-row digits use their key code directly. Numpad digits are
                                ' shifted down by 48: for example, NumPad5 has key code 101, which
                                ' becomes 53, the character "5".
                                Me.strRicerca = Me.txtRicerca.Text & ChrW(If(e.KeyCode >= Keys.NumPad0, e.KeyCode - 48, e.KeyCode))
                            Else
                                ' Uses the first character of the key's name. For example, Keys.A
                                ' gives "A", in upper case whatever the Shift state.
                                Me.strRicerca = Me.txtRicerca.Text & CChar(e.KeyCode.ToString())
                            End If
                    End Select
            End Select
        End If
        Me.txtRicerca.Focus()
        Me.txtRicerca.SelectionStart = Me.txtRicerca.Text.Length
    End Sub

    ''' <summary>
    ''' Runs after txtRicerca_KeyDown has prepared strRicerca; an accepted key puts the character
    ''' it types at the end. It either jumps to the first row whose sort field starts with the
    ''' text, or filters the view to rows containing it, depending on the search type.
    ''' </summary>
    Private Sub txtRicerca_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If Not bAccettaChar Then
            e.Handled = True
        Else
            Me.strRicerca = Me.txtRicerca.Text & e.KeyChar
            cmbRicerca.Focus()
        End If
        If bRicerca Then
            'Dovrei andare a posizionarmi sulla stringa
            Select Case CType(Me.cmbRicercaTipo.SelectedValue, Configurazioni.RicercaTipoEnum)
                Case Configurazioni.RicercaTipoEnum.StringaIniziale
                    'Controllo intervallo
                    Dim index As Integer = cmbRicerca.FindString(strRicerca)
                    If index <> -1 Then
                        cmbRicerca.SelectedIndex = index
                    Else
                        ' When nothing matches, the selection goes back to the last valid row.
                        ' That row is kept only if it is not -1 and the list has rows.
                        If Me.oldRowSelected <> -1 AndAlso Me.cmbRicerca.Items.Count > 0 Then
                            Me.cmbRicerca.SelectedIndex = Me.oldRowSelected
                        End If
                    End If
                Case Configurazioni.RicercaTipoEnum.StringaContenuta
                    ' Filters on the sort field with a contains match, bracketing wildcards and
                    ' brackets and doubling any apostrophes. For example, O'B* on Descrizione gives
                    ' Descrizione LIKE '%O''B[*]%'.
                    Me.dvRicerca.RowFilter = Me.CampoRicerca & " LIKE '%" & System.Text.RegularExpressions.Regex.Replace(strRicerca, "[\[\]*%]", "[$0]").Replace("'", "''") & "%'"
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Puts back the last recorded row before forwarding, in case the key moved the combo's own
    ''' selection.
    ''' </summary>
    Private Sub cmbRicerca_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If cmbRicerca.Items.Count > 0 Then cmbRicerca.SelectedIndex = Me.oldRowSelected
        Me.txtRicerca_KeyDown(Me.txtRicerca, e)
    End Sub

    Private Sub cmbRicerca_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Me.txtRicerca_KeyPress(Me.txtRicerca, e)
    End Sub

    ''' <summary>
    ''' Keeps the grid row and oldRowSelected in step with the hidden combo. Index -1, meaning no
    ''' selection, is ignored.
    ''' </summary>
    Private Sub cmbRicerca_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim index As Integer = cmbRicerca.SelectedIndex
        If index <> -1 Then
            gridRicerca.Row = index
            Me.oldRowSelected = index
        End If
    End Sub

    Private Sub tlbStandard_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tlbStandard.ButtonClick

        Select Case e.Button.Tag.ToString
            Case "NUOVO"
                ' New closes the form with bSeleziona True and no row, which the caller can tell
                ' apart from both a choice and a cancel.
                Me.RowCommessa = Nothing
                bSeleziona = True
                Me.Close()
            Case "HELP"
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("Ricerca Commesse")
                Else
                    ConfigurazioniSoftware.Help_Avvia("Job Search")
                End If
            Case "EXCEL"
                ' The search form is hidden while the modal export dialog works on this grid, and
                ' shown again once the dialog closes.
                Me.Visible = False
                Dim form As New Excel.ExportGrid
                form.ConfigurazioniSoftware = ConfigurazioniSoftware
                form.GridToExport = gridRicerca
                form.ShowDialog()
                Me.Visible = True
        End Select

    End Sub

    Private Sub gridRicerca_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridRicerca.MouseDoubleClick
        ' Only a left double-click confirms the row.
        If e.Button <> MouseButtons.Left Then Exit Sub
        btnOK_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Picks the chosen row and closes. In the prefix mode it takes the view row at oldRowSelected.
    ''' In the filter mode it refilters the view to the code shown in the current code cell and
    ''' takes the first match, so code text 125 gives Codice = 125. If nothing matches, the form
    ''' stays open and bSeleziona is not set.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If Me.dvRicerca.Count = 0 Then Exit Sub
        Select Case CType(Me.cmbRicercaTipo.SelectedValue, Configurazioni.RicercaTipoEnum)
            Case Configurazioni.RicercaTipoEnum.StringaIniziale
                Me.RowCommessa = dvRicerca.Item(oldRowSelected).Row
            Case Configurazioni.RicercaTipoEnum.StringaContenuta
                Me.dvRicerca.RowFilter = "Codice = " & Me.gridRicerca_colCodice.Text
                If Me.dvRicerca.Count = 0 Then Exit Sub
                Me.RowCommessa = dvRicerca.Item(0).Row
        End Select
        bSeleziona = True
        Me.Close()
    End Sub

#End Region

    ''' <summary>
    ''' Read only during Load, so it must be set before the form is shown.
    ''' </summary>
    Property VisualizzaToolBar() As Boolean
        Get
            Return Me._VisualizzaToolBar
        End Get
        Set(ByVal Value As Boolean)
            If Value <> _VisualizzaToolBar Then
                Me._VisualizzaToolBar = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Must be assigned before Load, where dvRicerca is built over it. Replacing the table
    ''' afterwards leaves the view on the old one.
    ''' </summary>
    Property dtRicerca() As DataTable
        Get
            Return Me._dtRicerca
        End Get
        Set(ByVal Value As DataTable)
            Me._dtRicerca = Value
        End Set
    End Property

    ''' <summary>
    ''' The chosen row, taken from the view's underlying table. It is Nothing after New or when the
    ''' form is closed without choosing.
    ''' </summary>
    Public RowCommessa As DataRow

End Class
