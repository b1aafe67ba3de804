' Shows a picker for the rows of dtMovimenti whose TipoMovimento matches the form's TipoMovimento,
' in a sortable grid with a type-ahead search on the current sort column. On load, DefinizioneGrid
' copies the matching rows into a display table. Its DataView feeds both the grid and an
' off-screen combo box, so the combo's selected index drives the grid row. Focus is always sent to
' the combo, whose key events run the text box handlers that build the search prefix. Callers set
' ConfigurazioniSoftware, dtMovimenti and TipoMovimento before showing the form, then read
' bSeleziona and RowSpesa after it closes.
Imports FunzioniComuni.FunzioniComuni_Module
Imports System.Windows.Forms
Imports DevComponents.DotNetBar
Imports Configurazioni.Configurazioni_Module
Imports Configurazioni
Imports C1.Win.C1TrueDBGrid

Public Class MovimentoConfigura
    Inherits MyForm
    ''' <summary>
    ''' Must be set before the form loads, because Form_Load and DefinizioneGrid read it on their
    ''' first lines.
    ''' </summary>
    Private _ConfigurazioniSoftware As ConfigurazioniSoftware

    Private ReadOnly FunzioniStringhe As New FunzioniComuni.FormattaStringhe
    ''' <summary>
    ''' Read only in Form_Load, so changing it after the form has loaded does not add or remove the
    ''' Nuovo button.
    ''' </summary>
    Private _VisualizzaToolBar As Boolean = True
    ''' <summary>
    ''' The source rows must carry TipoMovimento, Codice, Descrizione, Importo, DataInizio, DataFine
    ''' and DataFineSeleziona, all read in DefinizioneGrid.
    ''' </summary>
    Private _dtMovimenti As New DataTable
    Private _TipoMovimento As Integer = 0

#Region "Private Declarations"
    ''' <summary>
    ''' Prefix handed to cmbRicerca.FindString; KeyDown builds it and KeyPress may replace it.
    ''' </summary>
    Private strRicerca As String = String.Empty
    ''' <summary>
    ''' Declared WithEvents so that a sort change on the grid, which raises ListChanged, resets the
    ''' search field and label.
    ''' </summary>
    Private WithEvents dvRicerca As DataView

    ''' <summary>
    ''' Name of the column the view is sorted on, used as the key into collIntestazioni and checked
    ''' for the no-typing fields.
    ''' </summary>
    Private CampoRicerca As String
    ''' <summary>
    ''' Set in KeyDown and read in the KeyPress that follows: whether the typed character is
    ''' appended or swallowed.
    ''' </summary>
    Private bAccettaChar As Boolean
    ''' <summary>
    ''' Also passed from KeyDown to KeyPress: whether a FindString lookup runs for this key.
    ''' </summary>
    Private bRicerca As Boolean

    Private WithEvents gridRicerca As New MyDataGrid
    Private ReadOnly gridRicerca_colDescrizione As New MyDataGridTextColumn
    Private ReadOnly gridRicerca_colImporto As New MyDataGridTextColumn
    Private ReadOnly gridRicerca_colDataInizio As New MyDataGridTextColumn
    Private ReadOnly gridRicerca_colDataFine As New MyDataGridTextColumn
    Private ReadOnly lblRicerca As New MyLabel(1)
    Private WithEvents txtRicerca As New MyTextBox(1)
    Private WithEvents cmbRicerca As New MyComboBox(1)
    ''' <summary>
    ''' Last index the combo selected; it starts at 0, is restored when a search finds nothing and
    ''' is the row btnOK returns.
    ''' </summary>
    Private oldRowSelected As Integer
    Private ReadOnly tlbStandard As New MyBubbleBar()
    Private ReadOnly tlbBtnHelp As New MyBubbleBarButton
    Private ReadOnly tlbBtnNuovo As New MyBubbleBarButton

    ''' <summary>
    ''' Maps each of the four displayed DataFields to its localized header. dvRicerca_ListChanged
    ''' indexes it by the sort column, so a sort on a column not added here would raise
    ''' KeyNotFoundException.
    ''' </summary>
    Private ReadOnly collIntestazioni As New Dictionary(Of String, String)
    Private ReadOnly btnOK As New MyButton(1)

    Private ReadOnly btnAnnulla As New MyButton(1)
#End Region

#Region "Declarations"
    ''' <summary>
    ''' Output for the caller: True once a row was chosen or Nuovo was pressed, and False if the
    ''' form was just closed.
    ''' </summary>
    Public bSeleziona As Boolean = False
    ''' <summary>
    ''' Output row from dtMovimenti, or Nothing after Nuovo.
    ''' </summary>
    Public RowSpesa As DataRow

#End Region

    Public Property ConfigurazioniSoftware() As ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(ByVal Value As ConfigurazioniSoftware)
            _ConfigurazioniSoftware = Value
        End Set
    End Property

    Public Property dtMovimenti() As DataTable
        Get
            Return _dtMovimenti
        End Get
        Set(value As DataTable)
            _dtMovimenti = value
        End Set
    End Property

    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click
        AddHandler btnOK.Click, AddressOf btnOK_Click

        ' Kept hidden while controls are created and sized, then shown once the layout is final.
        Visible = False
        With ConfigurazioniSoftware
            .DefinizioneObjStd(Me, "")
            Text = .DescrizioniInLingua(37) & " (" & .DescrizioniInLingua(1) & " " & .Constants.Application.Versione & ")"

        End With

        With tlbBtnHelp
            .TooltipText = ConfigurazioniSoftware.DescrizioniInLingua(3) & " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
            .Image = ConfigurazioniSoftware.ToolbarImageList("HELP")
        End With
        tlbStandard.MenuBarTab.Buttons.Add(tlbBtnHelp)
        AddHandler tlbBtnHelp.Click, AddressOf tlbBtnHelp_Click

        If VisualizzaToolBar Then
            With tlbBtnNuovo
                .TooltipText = ConfigurazioniSoftware.DescrizioniInLingua(21)
                .Image = ConfigurazioniSoftware.ToolbarImageList("NUOVO")
            End With
            tlbStandard.MenuBarTab.Buttons.Add(tlbBtnNuovo)
            AddHandler tlbBtnNuovo.Click, AddressOf tlbBtnNuovo_Click
        End If
        Controls.Add(tlbStandard)

        With txtRicerca
            ' Every pixel value is multiplied by the screen factors, so the layout scales with the
            ' display.
            .Top = 40 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Width = 300 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        End With
        Controls.Add(txtRicerca)

        With lblRicerca
            .Text = String.Empty
            ' Centres the label vertically on the text box; with a text box 20 high and a label 14
            ' high, the label sits 3 lower than the box's top.
            .Top = txtRicerca.Top + (txtRicerca.Height - .Height) / 2
        End With
        Controls.Add(lblRicerca)

        ' Placed off-screen rather than hidden, so that it can take the focus and the typed keys.
        cmbRicerca.Location = New Point(-1000, -1000)
        Controls.Add(cmbRicerca)

        ' Must run before the buttons and form size are set, because both are measured from the
        ' grid's position and size.
        DefinizioneGrid()

        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        With btnAnnulla
            .Text = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Annulla)
            .Top = gridRicerca.Top + gridRicerca.Height + 5 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Left = gridRicerca.Left + gridRicerca.Width - .Width
        End With
        Controls.Add(btnAnnulla)

        With btnOK
            .Text = ConfigurazioniSoftware.DescrizioniInLingua(19)
            .Top = btnAnnulla.Top
            .Left = btnAnnulla.Left - .Width - 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        End With
        Controls.Add(btnOK)

        ' The form is sized from the grid width and the button row, plus margins.
        Width = gridRicerca.Width + 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Height = btnAnnulla.Top + btnAnnulla.Height + 35 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

        tlbStandard.ToolTip.Left = Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height

        CenterToScreen()
        ' Assigning dvRicerca does not raise ListChanged, so this call sets the label, the combo's
        ' DisplayMember and the first selection for the initial Descrizione sort.
        dvRicerca_ListChanged(Nothing, Nothing)
        Visible = True
    End Sub

    ''' <summary>
    ''' The Help key opens the same topic as the toolbar help button, chosen by the user's language.
    ''' </summary>
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Ricerca Spesa")
            Else
                ConfigurazioniSoftware.Help_Avvia("Expense Search")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unbinds the grid and combo and disposes the view. dtMovimenti is left alone, so RowSpesa
    ''' still refers to a live row of the caller's table.
    ''' </summary>
    Private Sub Form_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing
        gridRicerca.DataSource = Nothing
        cmbRicerca.DataSource = Nothing

        collIntestazioni.Clear()

        dvRicerca.Dispose()
        Me.Dispose()
    End Sub

    Private Sub btnAnnulla_Click(sender As Object, e As EventArgs)
        Close()
    End Sub

    ''' <summary>
    ''' Builds the columns, positions the grid, and fills a display table with the rows of the
    ''' selected TipoMovimento. Calling it twice would raise ArgumentException on the duplicate
    ''' collIntestazioni keys.
    ''' </summary>
    Private Sub DefinizioneGrid()
        With gridRicerca_colDescrizione
            ' The description header depends on the movement type; for any value other than 0 or
            ' 1, IndiceDescrizione keeps whatever the column already held.
            Select Case TipoMovimento
                Case 0
                    .IndiceDescrizione = 28
                Case 1
                    .IndiceDescrizione = 819
            End Select
            .DataField = "Descrizione"
            .Allineamento = MyDataGridTextColumn.valAllineamento.Sinistra
            .Width = 400 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With

        With gridRicerca_colImporto
            .IndiceDescrizione = 29
            .DataField = "Importo"
            .Allineamento = MyDataGridTextColumn.valAllineamento.Destra
            .Width = 150 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With

        With gridRicerca_colDataInizio
            .IndiceDescrizione = 32
            .DataField = "DataInizio"
            .NumberFormat = "Short Date"
            .Allineamento = MyDataGridTextColumn.valAllineamento.Centro
            .Width = 120 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With

        With gridRicerca_colDataFine
            .IndiceDescrizione = 53
            .DataField = "DataFine"
            .Allineamento = MyDataGridTextColumn.valAllineamento.Sinistra
            .Width = 120 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With

        With gridRicerca
            ' Placed 10 scaled units below the search text box, with the buttons later placed
            ' under it.
            .Top = txtRicerca.Top + txtRicerca.Height + 10 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Left = 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .Height = 600 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .AllowAddNew = False
            .EditActive = False
            .AllowSort = True
            .MarqueeStyle = MarqueeEnum.HighlightRow
            .FlatStyle = FlatModeEnum.Flat

            .Columns.Add(gridRicerca_colDescrizione)
            .Columns.Add(gridRicerca_colImporto)
            .Columns.Add(gridRicerca_colDataInizio)
            .Columns.Add(gridRicerca_colDataFine)
        End With
        Controls.Add(gridRicerca)

        ' DataFine is typed as String so that it can hold either a short date or a localized text
        ' for rows without an end date.
        Dim dt As New DataTable
        With dt.Columns
            .Add("TipoMovimento", GetType(Integer))
            .Add("Codice", GetType(Integer))
            .Add("Descrizione", GetType(String))
            .Add("Importo", GetType(Double))
            .Add("DataInizio", GetType(DateTime))
            .Add("DataFine", GetType(String))
        End With
        For Each row As DataRow In dtMovimenti.Rows
            ' DirectCast requires an Integer in TipoMovimento; a DBNull or another type there
            ' throws InvalidCastException.
            If DirectCast(row("TipoMovimento"), Integer) = TipoMovimento Then
                With dt.Rows.Add
                    .Item("Codice") = row("Codice")
                    .Item("Descrizione") = row("Descrizione")
                    .Item("Importo") = row("Importo")
                    .Item("DataInizio") = row("DataInizio")
                    ' When DataFineSeleziona is 0 the end date is shown as description 54;
                    ' otherwise DataFine must hold a DateTime, shown as a short date.
                    If DirectCast(row("DataFineSeleziona"), Integer) = 0 Then
                        .Item("DataFine") = ConfigurazioniSoftware.DescrizioniInLingua(54)
                    Else
                        .Item("DataFine") = DirectCast(row("DataFine"), DateTime).ToShortDateString
                    End If
                End With
            End If
        Next

        ' The initial sort on Descrizione makes Descrizione the first search field.
        dvRicerca = New DataView(dt, String.Empty, "Descrizione", DataViewRowState.CurrentRows)
        gridRicerca.SetDataBinding(dvRicerca, String.Empty, True)
        ' The combo shares the grid's view, so combo index i and grid row i always point to the
        ' same record under any sort.
        cmbRicerca.DataSource = dvRicerca
    End Sub

    ''' <summary>
    ''' Focus is moved to the off-screen combo so that every keystroke reaches the combo's key
    ''' handlers.
    ''' </summary>
    Private Sub gridRicerca_GotFocus(sender As Object, e As EventArgs) Handles gridRicerca.GotFocus, txtRicerca.GotFocus
        cmbRicerca.Focus()
    End Sub

    Private Sub gridRicerca_Click(sender As Object, e As EventArgs) Handles gridRicerca.Click
        ' Moving the combo index raises SelectedIndexChanged, which records the clicked row in
        ' oldRowSelected.
        If gridRicerca.Row <> cmbRicerca.SelectedIndex Then cmbRicerca.SelectedIndex = gridRicerca.Row
    End Sub

    ''' <summary>
    ''' Derives the sort column from the Sort string. For example, "[Importo] DESC" loses " DESC" to
    ''' give "[Importo]", then its brackets to give "Importo", which becomes the search field.
    ''' </summary>
    Private Sub dvRicerca_ListChanged(sender As Object, e As System.ComponentModel.ListChangedEventArgs) Handles dvRicerca.ListChanged
        Dim strAppoggio As String

        ' During the first ListChanged calls the grid is not yet bound, so nothing is laid out.
        If gridRicerca.DataSource Is Nothing Then Exit Sub

        If FunzioniStringhe.Stringa_Destra(dvRicerca.Sort, 5).ToUpper = " DESC" Then
            strAppoggio = dvRicerca.Sort.Substring(0, dvRicerca.Sort.Length - 5)
        Else
            strAppoggio = dvRicerca.Sort
        End If

        If strAppoggio.Substring(0, 1) = "[" Then
            strAppoggio = strAppoggio.Substring(1, strAppoggio.Length - 2)
        End If

        CampoRicerca = strAppoggio
        lblRicerca.Text = collIntestazioni(CampoRicerca)
        With txtRicerca
            .Visible = False
            ' Switching the sort column discards any partial search text.
            .Text = String.Empty
            .Visible = True
        End With

        ' Centres the label and text box pair over the grid. With the grid at left 10 and width
        ' 790, a label 80 wide, a text box 300 wide and a gap of 10, the label goes at
        ' (800-80-300-10)/2 = 205.
        lblRicerca.Left = (gridRicerca.Width + gridRicerca.Left - lblRicerca.Width - txtRicerca.Width - 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo) / 2
        txtRicerca.Left = lblRicerca.Left + lblRicerca.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        With cmbRicerca
            ' FindString matches against DisplayMember, so the search compares the typed prefix
            ' with the sort column's text.
            .DisplayMember = strAppoggio
            ' Jumps back to the first row of the new order.
            If .Items.Count > 0 Then .SelectedIndex = 0
        End With
        gridRicerca.AllowColSelect = False

    End Sub

    Private Sub txtRicerca_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtRicerca.KeyDown
        If e.KeyCode = Keys.Escape OrElse e.KeyCode = Keys.Enter Then
            bAccettaChar = False
            Exit Sub
        End If

        ' KeyDown sets bAccettaChar and bRicerca for the KeyPress that follows. Escape and Enter
        ' reject the character and leave bRicerca as the previous key set it.
        bAccettaChar = True
        ' Sorting on Codice or Telefono turns type-ahead off: keys are swallowed and no search
        ' runs.
        Select Case CampoRicerca.ToUpper
            Case "CODICE", "TELEFONO"
                bAccettaChar = False
                bRicerca = False
            Case Else
                Select Case e.KeyCode
                    Case Keys.Back
                        bRicerca = True
                        bAccettaChar = False
                        If txtRicerca.Text.Length > 0 Then
                            ' Backspace is applied by hand, because KeyPress swallows the key when
                            ' bAccettaChar is False.
                            txtRicerca.Text = txtRicerca.Text.Substring(0, txtRicerca.Text.Length - 1)
                            strRicerca = txtRicerca.Text
                        End If
                    Case Else
                        bRicerca = True
                        bAccettaChar = True
                        ' strRicerca is built ahead of KeyPress from the current text plus the
                        ' pressed key; KeyPress replaces it with the text as shown.
                        strRicerca = txtRicerca.Text & ChrW(e.KeyCode)
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Appends the character if KeyDown accepted it, then runs the prefix search.
    ''' </summary>
    Private Sub txtRicerca_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles txtRicerca.KeyPress
        Dim intPos As Integer

        If Not bAccettaChar Then
            e.Handled = True
        Else
            ' The text box never keeps focus, so accepted characters are appended by hand, and the
            ' search runs on the text as shown.
            txtRicerca.Text &= e.KeyChar
            strRicerca = txtRicerca.Text
        End If

        If bRicerca Then
            ' ComboBox.FindString returns the first item whose text starts with the prefix,
            ' ignoring case. With rows "Abc" and "Acq", "AC" gives index 1.
            intPos = cmbRicerca.FindString(strRicerca)
            If intPos = -1 Then
                ' With no match the selection returns to the last confirmed row, and the text
                ' still shows the unmatched prefix.
                If oldRowSelected <> -1 AndAlso cmbRicerca.Items.Count > 0 Then cmbRicerca.SelectedIndex = oldRowSelected
            Else
                cmbRicerca.SelectedIndex = intPos
            End If
        End If
    End Sub

    Private Sub cmbRicerca_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles cmbRicerca.KeyDown
        ' Puts back the last confirmed row, if the list has rows, before the key goes through the
        ' search logic.
        If cmbRicerca.Items.Count > 0 Then cmbRicerca.SelectedIndex = oldRowSelected
        ' Forwards the key so that the combo's own keys go through the same search state as the
        ' text box.
        txtRicerca_KeyDown(txtRicerca, e)
    End Sub

    Private Sub cmbRicerca_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles cmbRicerca.KeyPress
        ' Same forwarding for KeyPress, so the character is appended to txtRicerca and not handled
        ' by the combo's built-in search.
        txtRicerca_KeyPress(txtRicerca, e)
    End Sub

    ''' <summary>
    ''' The only place that moves the grid row and updates oldRowSelected; -1, for no selection, is
    ''' ignored.
    ''' </summary>
    Private Sub cmbRicerca_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbRicerca.SelectedIndexChanged
        Dim RowSelect As Integer = cmbRicerca.SelectedIndex
        If RowSelect <> -1 Then
            gridRicerca.Row = RowSelect
            oldRowSelected = RowSelect
        End If
    End Sub

    Private Sub tlbBtnHelp_Click(sender As Object, e As EventArgs)
        If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
            ConfigurazioniSoftware.Help_Avvia("Ricerca Spesa")
        Else
            ConfigurazioniSoftware.Help_Avvia("Expense Search")
        End If
    End Sub

    Private Sub tlbBtnNuovo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Nothing together with bSeleziona True tells the caller to create a new item instead of
        ' using an existing row.
        Me.RowSpesa = Nothing
        Me.bSeleziona = True
        Me.Close()
    End Sub

    Private Sub gridRicerca_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridRicerca.MouseDoubleClick
        ' Only a left double click confirms, with the same result as OK.
        If e.Button = MouseButtons.Left Then btnOK_Click(sender, e)
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The Codice of the chosen view row is used to look up the source row in dtMovimenti. The
        ' caller gets the original row, not the display copy in which DataFine is text. With no row
        ' the form stays open.
        If dvRicerca.Count = 0 Then Exit Sub
        ' The Select filter takes the Codice as a number and returns matching rows. Index 0 relies
        ' on the display row having been copied from dtMovimenti; with duplicate Codice values,
        ' the first match is returned.
        Me.RowSpesa = dtMovimenti.Select(String.Format("Codice = {0}", dvRicerca(oldRowSelected)("Codice").ToString))(0)
        bSeleziona = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Set before showing the form; it only controls whether the Nuovo button is created.
    ''' </summary>
    Public Property VisualizzaToolBar As Boolean
        Get
            Return _VisualizzaToolBar
        End Get
        Set(value As Boolean)
            If value <> _VisualizzaToolBar Then _VisualizzaToolBar = value
        End Set
    End Property

    ''' <summary>
    ''' Set before showing the form. DefinizioneGrid reads it once, to filter the rows and pick the
    ''' description header.
    ''' </summary>
    Public Property TipoMovimento As Integer
        Get
            Return _TipoMovimento
        End Get
        Set(value As Integer)
            _TipoMovimento = value
        End Set
    End Property
End Class
