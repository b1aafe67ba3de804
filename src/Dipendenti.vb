Imports System.Collections.Generic
Imports Configurazioni
Imports System.Windows.Forms
Imports C1.Win.C1TrueDBGrid
Imports FunzioniComuni
Imports System.Drawing
Imports System

''' <summary>
''' Hosts a picker in which a hidden combo box, bound to the same DataView as the grid, serves as
''' the row locator: its SelectedIndex is the position in the sorted or filtered view, and the grid
''' row follows it. The caller fills the public properties before showing the form. After the form
''' closes, the caller reads bSeleziona and RowDipendente.
''' </summary>
Public Class Dipendenti

#Region " Dichiarazioni "

    ''' <summary>
    ''' Load reads this object from its first steps, so it must be assigned before the form is
    ''' shown.
    ''' </summary>
    Property ConfigurazioniSoftware As ConfigurazioniSoftware
    ReadOnly FunzioniStringhe As New FormattaStringhe
    ''' <summary>
    ''' When False, only the Help button is added to the toolbar, so the new-entry and export
    ''' buttons never appear; it must be set before Load.
    ''' </summary>
    Property VisualizzaToolBar As Boolean = True
    ''' <summary>
    ''' Codice of the row to preselect at load; when no row matches, the selection stays on the
    ''' first row chosen by ListChanged.
    ''' </summary>
    Property CodiceEvidenziato As Integer
    ''' <summary>
    ''' Load builds the view over this table, so it must already hold its rows; the grid and the
    ''' filters expect columns Codice (convertible to Integer), Cognome, Nome, Telefono and Squadra.
    ''' </summary>
    Property dtDipendenti As DataTable = New DataTable
    ''' <summary>
    ''' Holds the text to search for, assembled in KeyDown from the box text plus the pressed key,
    ''' because KeyDown runs before the box inserts the character.
    ''' </summary>
    Dim strRicerca As String = String.Empty
    ''' <summary>
    ''' Declared WithEvents so that every change of Sort or RowFilter reaches dvRicerca_ListChanged.
    ''' </summary>
    Dim WithEvents dvRicerca As DataView
    ''' <summary>
    ''' Name of the current sort column, which is also the column searched; it is set only in
    ''' ListChanged.
    ''' </summary>
    Dim CampoRicerca As String
    ''' <summary>
    ''' Set by KeyDown and read by the following KeyPress, which discards the character when this is
    ''' False.
    ''' </summary>
    Dim bAccettaChar As Boolean
    ''' <summary>
    ''' Tells KeyPress whether the last KeyDown asked for a search; KeyPress never resets it.
    ''' </summary>
    Dim bRicerca As Boolean

    ReadOnly gridRicerca As New MyDataGrid
    ReadOnly gridRicerca_colCodice As New MyDataGridNumericColumn
    ReadOnly gridRicerca_colCognome As New MyDataGridTextColumn
    ReadOnly gridRicerca_colNome As New MyDataGridTextColumn
    ReadOnly gridRicerca_colTelefono As New MyDataGridTextColumn
    ReadOnly gridRicerca_colSquadra As New MyDataGridTextColumn

    ReadOnly panelRicerca As New MyPanel
    ReadOnly lblRicerca As New MyLabel
    ReadOnly lblRicercaTipo As New MyLabel
    ReadOnly cmbSort As New MyComboBox
    ReadOnly txtRicerca As New MyTextBox
    ReadOnly cmbRicerca As New MyComboBox
    ReadOnly cmbRicercaTipo As New MyComboBox
    ''' <summary>
    ''' Last valid index of the hidden combo; a failed prefix search restores it, and OK returns
    ''' this row in prefix mode.
    ''' </summary>
    Dim oldRowSelected As Integer = 0

    ReadOnly lblRecord As New MyLabel
    ReadOnly txtRecord As New MyLabel

    ReadOnly tlbStandard As New MyToolBar
    ReadOnly tlbBtnHelp As New MyToolBarButton
    ReadOnly tlbBtnNuovo As New MyToolBarButton
    ReadOnly tlbBtnExcel As New MyToolBarButton

    ''' <summary>
    ''' Maps each column DataField to its localized header, in grid column order, and feeds the sort
    ''' combo; adding a key twice would throw, so DefinizioneGrid runs once per form.
    ''' </summary>
    ReadOnly collIntestazioni As New Dictionary(Of String, String)

    ReadOnly btnOK As New MyButton
    ReadOnly btnAnnulla As New MyButton

    ''' <summary>
    ''' True after OK or the new-entry button; True together with RowDipendente = Nothing means a
    ''' new entry was asked for.
    ''' </summary>
    Public bSeleziona As Boolean = False
    Public RowDipendente As DataRow

#End Region

    ''' <summary>
    ''' Handlers are attached here instead of with Handles. The order matters: the view must exist
    ''' before DefinizioneGrid, and the grid must be bound before Sort is set so that ListChanged
    ''' does its work.
    ''' </summary>
    Private Sub Dipendenti_Load(sender As Object, e As EventArgs) Handles Me.Load

        AddHandler cmbSort.SelectedIndexChanged, AddressOf cmbSort_SelectedIndexChanged
        AddHandler gridRicerca.MouseDoubleClick, AddressOf gridRicerca_MouseDoubleClick
        AddHandler gridRicerca.Click, AddressOf gridRicerca_Click
        AddHandler gridRicerca.GotFocus, AddressOf gridRicerca_GotFocus
        AddHandler txtRicerca.GotFocus, AddressOf gridRicerca_GotFocus
        AddHandler txtRicerca.KeyDown, AddressOf txtRicerca_KeyDown
        AddHandler txtRicerca.KeyPress, AddressOf txtRicerca_KeyPress
        AddHandler cmbRicerca.KeyDown, AddressOf cmbRicerca_KeyDown
        AddHandler cmbRicerca.KeyPress, AddressOf cmbRicerca_KeyPress
        AddHandler cmbRicerca.SelectedIndexChanged, AddressOf cmbRicerca_SelectedIndexChanged
        AddHandler cmbRicercaTipo.SelectedIndexChanged, AddressOf cmbRicercaTipo_SelectedIndexChanged
        AddHandler tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click
        AddHandler btnOK.Click, AddressOf btnOK_Click

        ' While the form is hidden, the sort and mode combo handlers check Me.Visible and do
        ' nothing, so setting their values below neither re-sorts nor saves options.
        Me.Visible = False

        With ConfigurazioniSoftware
            .DefinizioneObjStd(Me)
            Me.Text = .DescrizioniInLingua.Item(60) & " (" & .DescrizioniInLingua.Item(1) & " " & .Constants.Application.Versione & ")"
        End With

        'Definizione della toolbar
        With tlbStandard
            .Buttons.Add(tlbBtnHelp)
            If VisualizzaToolBar Then
                .Buttons.Add(tlbBtnNuovo)
                .Buttons.Add(tlbBtnExcel)
            End If
            .ImageList = ConfigurazioniSoftware.imlStandard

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

            Me.Controls.Add(tlbStandard)
        End With

        'dvRicerca viene riempito esternamente a questo form
        dvRicerca = New DataView(dtDipendenti, String.Empty, String.Empty, DataViewRowState.CurrentRows)

        'DEFINIZIONE PANNELLO D'INSERIMENTO RICERCA
        With panelRicerca
            .PosizioneRiga = 1
            Me.Controls.Add(panelRicerca)
        End With

        With lblRicerca
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            .IndiceDescrizione = 869
            .AutoSize = False
            ' Widths are fractions of the screen width; for example, a 1920 px screen gives this
            ' label 1920 × 0.15 = 288 px.
            .Width = My.Computer.Screen.Bounds.Width * 0.15
            panelRicerca.Controls.Add(lblRicerca)
        End With

        With cmbSort
            .PosizioneRiga = lblRicerca.PosizioneRiga
            .PosizioneColonna = lblRicerca.PosizioneColonna + 1
            .DropDownStyle = Telerik.WinControls.RadDropDownStyle.DropDownList
            .AutoSize = False
            .Width = My.Computer.Screen.Bounds.Width * 0.13
            panelRicerca.Controls.Add(cmbSort)
        End With

        With txtRicerca
            .PosizioneRiga = lblRicerca.PosizioneRiga
            .PosizioneColonna = cmbSort.PosizioneColonna + 1
            .Width = My.Computer.Screen.Bounds.Width * 0.2
            panelRicerca.Controls.Add(txtRicerca)
        End With

        With lblRicercaTipo
            .IndiceDescrizione = 866
            .PosizioneRiga = lblRicerca.PosizioneRiga
            .PosizioneColonna = txtRicerca.PosizioneColonna + 1
            panelRicerca.Controls.Add(lblRicercaTipo)
        End With

        With cmbRicercaTipo
            .PosizioneRiga = lblRicercaTipo.PosizioneRiga
            .PosizioneColonna = lblRicercaTipo.PosizioneColonna + 1
            .Width = My.Computer.Screen.Bounds.Width * 0.07
            .DropDownStyle = Telerik.WinControls.RadDropDownStyle.DropDownList
            panelRicerca.Controls.Add(cmbRicercaTipo)
        End With

        'Carico la descrizione dell'enumerativo da visualizzare nella combobox
        Dim collStandardList As New List(Of GenericListClass)
        Dim temp As GenericListClass

        ' Item IDs 1 and 0 are the values cast to RicercaTipoEnum wherever the mode is read.
        temp = New GenericListClass
        temp.ID = 1
        temp.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(868)
        collStandardList.Add(temp)

        temp = New GenericListClass
        temp.ID = 0
        temp.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(867)
        collStandardList.Add(temp)

        With cmbRicercaTipo
            .DisplayMember = "Descrizione"
            .ValueMember = "ID"
            .DataSource = collStandardList

            ' Restores the saved search mode by matching its numeric value against the item IDs.
            .SelectedValue = CType(ConfigurazioniSoftware.CurrentOptions.RicercaDipendenteTipo, Integer)
        End With

        ' The combo stays invisible; FindString searches it on its DisplayMember, which
        ' ListChanged sets to the sort column.
        With cmbRicerca
            .Visible = False
            .DataSource = dvRicerca
            Me.Controls.Add(cmbRicerca)
        End With

        ' Must run before the buttons below are placed, because they read the grid's Top, Height
        ' and Width.
        DefinizioneGrid()

        'Standards
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me)

        tlbBtnHelp.ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"

        With btnAnnulla
            .Text = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Annulla)
            .Top = gridRicerca.Top + gridRicerca.Height + 5 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Left = gridRicerca.Left + gridRicerca.Width - .Width
            Me.Controls.Add(btnAnnulla)
        End With

        With btnOK
            .Text = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.OK)
            .Top = btnAnnulla.Top
            .Left = btnAnnulla.Left - .Width - 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            Me.Controls.Add(btnOK)
        End With

        'Record
        With lblRecord
            ' Centers the label vertically on the button; for example, a 30 px button and a 20 px
            ' label give an offset of (30 − 20) / 2 = 5.
            .Top = btnAnnulla.Top + (btnAnnulla.Height - .Height) / 2
            .Left = gridRicerca.Left
            .AutoSize = True
            .BackgroundStyle.TextAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Center
            .Text = ConfigurazioniSoftware.DescrizioniInLingua(748)
            Me.Controls.Add(lblRecord)
        End With
        With txtRecord
            .Top = lblRecord.Top
            .Left = lblRecord.Left + lblRecord.Width + 5 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .AutoSize = True
            ' Set only here, so it shows the count of the unfiltered view at load.
            .Text = dvRicerca.Count.ToString
            .BackgroundStyle.Border = DevComponents.DotNetBar.eStyleBorderType.Solid
            Me.Controls.Add(txtRecord)
        End With

        'Grandezza Form Padre
        Me.Width = gridRicerca.Width + 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Me.Height = btnAnnulla.Top + btnAnnulla.Height + 35 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
        tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height

        CenterToScreen()

        ' Runs after the form width is final; a 1000 px form and a 600 px panel give Left = 200.
        panelRicerca.Left = (Me.Width - panelRicerca.Width) / 2

        ' ListChanged ignores events while the grid has no DataSource, so binding first lets the
        ' Sort assignment below trigger the search reset.
        gridRicerca.SetDataBinding(dvRicerca, String.Empty, True)

        ' The saved option holds only a column name, never a direction, so a descending sort comes
        ' back ascending; an unknown column falls back to Cognome.
        If dtDipendenti.Columns.Contains(ConfigurazioniSoftware.CurrentOptions.RicercaDipendenteSort) Then
            dvRicerca.Sort = ConfigurazioniSoftware.CurrentOptions.RicercaDipendenteSort
        Else
            dvRicerca.Sort = "Cognome"
        End If

        'Caricamento dei controlli che visualizzeranno i record inseriti
        Dim collSortList As New List(Of GenericListClass)

        ' Each item's Key is the column name, which matches dvRicerca.Sort when the sort is a bare
        ' name.
        For Each chiave As String In collIntestazioni.Keys
            temp = New GenericListClass
            temp.Key = chiave
            temp.Descrizione = collIntestazioni.Item(chiave)
            collSortList.Add(temp)
        Next

        With cmbSort
            .ValueMember = "Key"
            .DisplayMember = "Descrizione"
            .DataSource = collSortList

            .SelectedValue = dvRicerca.Sort
        End With

        ' When the Sort assignment already raised ListChanged, LastSortingField matches and this
        ' call changes nothing; otherwise it sets CampoRicerca and the combo display column here.
        dvRicerca_ListChanged(Nothing, Nothing)
        ' Finds the position of CodiceEvidenziato in the sorted view; for sorted codes 7, 3, 9 and
        ' CodiceEvidenziato = 3 it selects index 1, and the combo's handler moves the grid there.
        Dim i As Integer = 0
        For Each r As DataRowView In dvRicerca
            If CType(r.Item("Codice"), Integer) = CodiceEvidenziato Then
                cmbRicerca.SelectedIndex = i
                Exit For
            End If
            i += 1
        Next

        Me.Visible = True

        ' Every key goes through txtRicerca, because focus on the grid is bounced back to it.
        txtRicerca.Focus()

    End Sub

    Private Sub Dipendenti_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        'Apertura dell'Help
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            ' Only the exact value ITALIANO opens the Italian topic; any other language opens the
            ' English one.
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Ricerca Dipendenti")
            Else
                ConfigurazioniSoftware.Help_Avvia("Employee Search")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Disposing here raises Disposed; RowDipendente points to a row of dtDipendenti, which the
    ''' form does not dispose, so the caller can still read it.
    ''' </summary>
    Private Sub Dipendenti_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Me.Dispose()
    End Sub

    Private Sub Form_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' Unbinds the grid before the view is disposed.
        gridRicerca.DataSource = Nothing
        dvRicerca.Dispose()
        collIntestazioni.Clear()
    End Sub

    Private Sub btnAnnulla_Click(sender As Object, e As EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Builds the five read-only columns, records their headers for the sort combo, and shows
    ''' Squadra only when at least one row has a non-empty value in that column.
    ''' </summary>
    Private Sub DefinizioneGrid()

        With gridRicerca_colCodice
            .IndiceDescrizione = 50
            .DataField = "Codice"
            .Allineamento = MyDataGridTextColumn.valAllineamento.Destra
            .Width = My.Computer.Screen.Bounds.Width * 0.05
            collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With

        With gridRicerca_colCognome
            .IndiceDescrizione = 51
            .DataField = "Cognome"
            .Allineamento = MyDataGridTextColumn.valAllineamento.Sinistra
            .Width = My.Computer.Screen.Bounds.Width * 0.25
            collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With

        With gridRicerca_colNome
            .IndiceDescrizione = 52
            .DataField = "Nome"
            .Allineamento = MyDataGridTextColumn.valAllineamento.Sinistra
            .Width = My.Computer.Screen.Bounds.Width * 0.25
            collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With

        With gridRicerca_colTelefono
            .IndiceDescrizione = 57
            .DataField = "Telefono"
            .Allineamento = MyDataGridTextColumn.valAllineamento.Sinistra
            .Width = My.Computer.Screen.Bounds.Width * 0.12
            collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With

        With gridRicerca_colSquadra
            .IndiceDescrizione = 900
            .DataField = "Squadra"
            .Allineamento = MyDataGridTextColumn.valAllineamento.Sinistra
            .Width = My.Computer.Screen.Bounds.Width * 0.12
            ' The temporary filter only counts rows; it is cleared at once so the view starts
            ' unfiltered. ListChanged does nothing here because the grid is not yet bound.
            dvRicerca.RowFilter = "Squadra <> ''"
            .Visibile = (dvRicerca.Count > 0)
            dvRicerca.RowFilter = String.Empty
            collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With

        With gridRicerca
            .PosizioneRiga = panelRicerca.PosizioneRiga + 1
            .Left = 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .MaxRow = 30
            .AllowAddNew = False
            .EditActive = False
            .AllowSort = True
            .MarqueeStyle = MarqueeEnum.HighlightRow
            .FlatStyle = FlatModeEnum.Flat
            .Columns.Add(gridRicerca_colCodice)
            .Columns.Add(gridRicerca_colCognome)
            .Columns.Add(gridRicerca_colNome)
            .Columns.Add(gridRicerca_colTelefono)
            .Columns.Add(gridRicerca_colSquadra)
            With .Splits.Item(0)
                .DisplayColumns.Item(gridRicerca_colCodice).Locked = True
                .DisplayColumns.Item(gridRicerca_colCognome).Locked = True
                .DisplayColumns.Item(gridRicerca_colNome).Locked = True
                .DisplayColumns.Item(gridRicerca_colTelefono).Locked = True
                .DisplayColumns.Item(gridRicerca_colSquadra).Locked = True
            End With
            Me.Controls.Add(gridRicerca)
        End With

    End Sub

    ''' <summary>
    ''' Sends focus back to the text box so typing always searches; mouse clicks still reach the
    ''' grid's Click handler.
    ''' </summary>
    Private Sub gridRicerca_GotFocus(sender As Object, e As EventArgs)
        txtRicerca.Focus()
    End Sub

    ''' <summary>
    ''' Moves the hidden combo to the clicked grid row, so that oldRowSelected and the OK result
    ''' follow the click; a combo index of -1 means nothing is selected, and then nothing is synced.
    ''' </summary>
    Private Sub gridRicerca_Click(sender As Object, e As EventArgs)
        If cmbRicerca.SelectedIndex > -1 Then
            If gridRicerca.Row <> cmbRicerca.SelectedIndex Then cmbRicerca.SelectedIndex = gridRicerca.Row
        End If
    End Sub

    ''' <summary>
    ''' The last sort seen, so that ListChanged resets the search only when the column or the
    ''' direction changes, not on every RowFilter change.
    ''' </summary>
    Dim LastSortingField As String = String.Empty
    Dim LastSortingDirection As String = String.Empty

    ''' <summary>
    ''' Splits Sort into column and direction; for example, "[Cognome] DESC" gives "[Cognome]" and
    ''' DESC, then "Cognome". When the sort has changed, it saves the column, clears the filter and
    ''' the text, and selects the first row. Clearing RowFilter raises ListChanged again, but the
    ''' field and direction then match, so the handler stops there.
    ''' </summary>
    Private Sub dvRicerca_ListChanged(sender As Object, e As System.ComponentModel.ListChangedEventArgs) Handles dvRicerca.ListChanged
        If Not gridRicerca.DataSource Is Nothing Then
            Dim campo As String = String.Empty
            Dim direzione As String = String.Empty
            ' Only a sort longer than five characters can end with " DESC"; for example, "Nome" (4
            ' characters) goes straight to the else branch.
            If dvRicerca.Sort.Length > 5 Then
                If FunzioniStringhe.Stringa_Destra(dvRicerca.Sort, 5).ToUpper = " DESC" Then
                    campo = dvRicerca.Sort.Substring(0, dvRicerca.Sort.Length - 5)
                    direzione = "DESC"
                Else
                    campo = dvRicerca.Sort
                End If
            Else
                campo = dvRicerca.Sort
            End If
            'tolgo le parentesi quadre (copiate dal control che ho inserito nella form, ne aggiunge alcune non necessarie) se presenti
            If campo.Substring(0, 1) = "[" Then campo = campo.Substring(1, campo.Length - 2)
            If (LastSortingField <> campo OrElse LastSortingDirection <> direzione) Then
                LastSortingField = campo
                LastSortingDirection = direzione
                ConfigurazioniSoftware.CurrentOptions.RicercaDipendenteSort = campo
                ConfigurazioniSoftware.CurrentOptions.Save()
                dvRicerca.RowFilter = String.Empty
                CampoRicerca = campo
                txtRicerca.Text = String.Empty
                With cmbRicerca
                    .DisplayMember = campo
                    If .Items.Count > 0 Then .SelectedIndex = 0
                End With
                gridRicerca.AllowColSelect = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Escape cancels and Enter confirms. Up and Down step the hidden combo and then run its
    ''' handler directly. Other keys build strRicerca as the text the box will hold after the key.
    ''' When the sort is on Codice or Telefono, typing is blocked entirely.
    ''' </summary>
    Private Sub txtRicerca_KeyDown(sender As Object, e As KeyEventArgs)
        If e.KeyCode = System.Windows.Forms.Keys.Escape Then
            bAccettaChar = False
            btnAnnulla_Click(Nothing, Nothing)
        ElseIf e.KeyCode = System.Windows.Forms.Keys.Enter Then
            bAccettaChar = False
            btnOK_Click(btnOK, e)
        ElseIf e.KeyCode = System.Windows.Forms.Keys.Up Then
            bAccettaChar = False
            If cmbRicerca.SelectedIndex > 0 Then
                cmbRicerca.SelectedIndex -= 1
                cmbRicerca_SelectedIndexChanged(Nothing, Nothing)
            End If
        ElseIf e.KeyCode = System.Windows.Forms.Keys.Down Then
            bAccettaChar = False
            If cmbRicerca.SelectedIndex < cmbRicerca.Items.Count - 1 Then
                cmbRicerca.SelectedIndex += 1
                cmbRicerca_SelectedIndexChanged(Nothing, Nothing)
            End If
        Else
            bAccettaChar = True
            Select Case CampoRicerca.ToUpper
                Case "CODICE", "TELEFONO"
                    bAccettaChar = False
                    bRicerca = False
                Case Else
                    Select Case e.KeyCode
                        Case System.Windows.Forms.Keys.Back
                            bRicerca = True
                            bAccettaChar = False
                            ' Backspace trims the text by hand and KeyPress suppresses the key, so
                            ' the box and strRicerca stay equal.
                            If txtRicerca.Text.Length > 0 Then
                                txtRicerca.Text = txtRicerca.Text.Substring(0, txtRicerca.Text.Length - 1)
                                strRicerca = txtRicerca.Text
                            End If
                        Case Else
                            bRicerca = True
                            bAccettaChar = True
                            ' The Oem4 key, the apostrophe key of an Italian keyboard, appends an
                            ' apostrophe to the search text.
                            If e.KeyValue = System.Windows.Forms.Keys.Oem4 Then
                                strRicerca = txtRicerca.Text & "'"
                            ElseIf ((e.KeyCode >= System.Windows.Forms.Keys.D0 AndAlso e.KeyCode <= System.Windows.Forms.Keys.D9) OrElse (e.KeyCode >= System.Windows.Forms.Keys.NumPad0 AndAlso e.KeyCode <= System.Windows.Forms.Keys.NumPad9)) Then
                                ' For digit keys the character comes from the key code, shifted
                                ' down by 48 for the keypad: NumPad5 (101) gives "5" (53).
                                strRicerca = txtRicerca.Text & ChrW(If(e.KeyCode >= System.Windows.Forms.Keys.NumPad0, e.KeyCode - 48, e.KeyCode))
                            Else
                                ' Other keys take the first character of the key's name; for
                                ' example, Keys.M gives "M".
                                strRicerca = txtRicerca.Text & CChar(e.KeyCode.ToString)
                            End If
                    End Select
            End Select
        End If
        txtRicerca.Focus()
        ' Keeps the caret at the end so that the next character is appended.
        txtRicerca.SelectionStart = txtRicerca.Text.Length
    End Sub

    ''' <summary>
    ''' Completes what KeyDown started: it drops the character when bAccettaChar is False, else
    ''' puts the character typed at the end of strRicerca, then searches with strRicerca according
    ''' to the current mode.
    ''' </summary>
    Private Sub txtRicerca_KeyPress(sender As Object, e As KeyPressEventArgs)

        If Not bAccettaChar Then
            e.Handled = True
        Else
            strRicerca = txtRicerca.Text & e.KeyChar
            cmbRicerca.Focus()
        End If

        If bRicerca Then

            Select Case CType(cmbRicercaTipo.SelectedValue, RicercaTipoEnum)

                Case RicercaTipoEnum.StringaIniziale
                    ' The combo lists the view in sort order, so FindString returns the first row
                    ' whose sort column starts with the text; when nothing matches, the previous
                    ' row is kept.
                    Dim nRow As Integer = cmbRicerca.FindString(strRicerca)
                    If nRow <> -1 Then
                        cmbRicerca.SelectedIndex = nRow
                    Else
                        If oldRowSelected <> -1 AndAlso cmbRicerca.Items.Count > 0 Then
                            cmbRicerca.SelectedIndex = oldRowSelected
                        End If
                    End If

                Case RicercaTipoEnum.StringaContenuta
                    ' Bracketing wildcards and brackets and doubling apostrophes keeps the LIKE
                    ' literal valid; for example, D'A% gives Cognome LIKE '%D''A[%]%'. The sort does
                    ' not change, so ListChanged does not reset the text.
                    dvRicerca.RowFilter = CampoRicerca & " LIKE '%" & System.Text.RegularExpressions.Regex.Replace(strRicerca, "[\[\]*%]", "[$0]").Replace("'", "''") & "%'"

            End Select

        End If

    End Sub

    Private Sub cmbSort_SelectedIndexChanged(sender As Object, e As EventArgs)
        ' Ignored while the form is hidden, so the selection made during Load neither re-sorts nor
        ' saves.
        If Me.Visible AndAlso cmbSort.SelectedValue.ToString.Length <> 0 Then
            dvRicerca.Sort = cmbSort.SelectedValue.ToString
            dvRicerca_ListChanged(Nothing, Nothing)
            txtRicerca.Focus()
        End If
    End Sub

    Private Sub cmbRicercaTipo_SelectedIndexChanged(sender As Object, e As EventArgs)
        If Me.Visible Then
            dvRicerca.RowFilter = String.Empty
            ' Blanking the last field forces ListChanged to reset the text and the selection even
            ' though the sort is unchanged.
            LastSortingField = String.Empty
            dvRicerca_ListChanged(Nothing, Nothing)
            ConfigurazioniSoftware.CurrentOptions.RicercaDipendenteTipo = CType(cmbRicercaTipo.SelectedValue, RicercaTipoEnum)
            ConfigurazioniSoftware.CurrentOptions.Save()
            txtRicerca.Focus()
        End If
    End Sub

    Private Sub cmbRicerca_KeyDown(sender As Object, e As KeyEventArgs)
        ' Undoes any index change made by the combo's own key handling before passing the key to
        ' the text box logic.
        If cmbRicerca.Items.Count > 0 Then cmbRicerca.SelectedIndex = oldRowSelected
        txtRicerca_KeyDown(txtRicerca, e)
    End Sub

    Private Sub cmbRicerca_KeyPress(sender As Object, e As KeyPressEventArgs)
        txtRicerca_KeyPress(txtRicerca, e)
    End Sub

    Private Sub cmbRicerca_SelectedIndexChanged(sender As Object, e As EventArgs)
        ' Only prefix mode moves the grid and records oldRowSelected; in contains mode the
        ' selection comes from the grid itself when OK is pressed.
        If CType(cmbRicercaTipo.SelectedValue, RicercaTipoEnum) <> RicercaTipoEnum.StringaContenuta Then
            Dim nRow As Integer = cmbRicerca.SelectedIndex
            If nRow <> -1 Then
                gridRicerca.Row = nRow
                oldRowSelected = nRow
            End If
        End If
    End Sub

    ''' <summary>
    ''' Dispatches on the button Tag. The new-entry button closes the form with bSeleziona True and
    ''' no row, so the caller can tell a new entry from a pick.
    ''' </summary>
    Private Sub tlbStandard_ButtonClick(sender As Object, e As ToolBarButtonClickEventArgs)
        Select Case e.Button.Tag.ToString
            Case "NUOVO"
                RowDipendente = Nothing
                bSeleziona = True
                Me.Close()
            Case "HELP"
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("Ricerca Dipendenti")
                Else
                    ConfigurazioniSoftware.Help_Avvia("Employee Search")
                End If
            Case "EXCEL"
                ' Hiding the form also makes the combo handlers ignore changes while the modal
                ' export window is open.
                Me.Visible = False
                Dim wnd As New Excel.ExportGrid
                wnd.ConfigurazioniSoftware = ConfigurazioniSoftware
                wnd.GridToExport = gridRicerca
                wnd.ShowDialog()
                Me.Visible = True
            Case Else
        End Select
    End Sub

    Private Sub gridRicerca_MouseDoubleClick(sender As Object, e As MouseEventArgs)
        ' A left double-click confirms exactly as OK does.
        If e.Button = MouseButtons.Left Then
            btnOK_Click(sender, e)
        End If
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs)
        ' With an empty view, nothing happens and the form stays open.
        If dvRicerca.Count <> 0 Then
            Select Case CType(cmbRicercaTipo.SelectedValue, RicercaTipoEnum)
                Case RicercaTipoEnum.StringaIniziale
                    ' In prefix mode, the result is the view row at the last combo index.
                    RowDipendente = dvRicerca(oldRowSelected).Row
                Case RicercaTipoEnum.StringaContenuta
                    'Il DataView viene filtrato per evitare che ci sia lo stesso codice cliente presente più di una volta nella griglia
                    dvRicerca.RowFilter = "Codice = " & gridRicerca_colCodice.Text
                    If dvRicerca.Count = 0 Then Exit Sub
                    RowDipendente = dvRicerca(0).Row
            End Select
            bSeleziona = True
            Me.Close()
        End If

    End Sub

End Class
