''' <summary>
''' Selection dialog over the caller's dtOrari. ConfigurazioniSoftware must be assigned before the
''' form loads, and VisualizzaToolBar must be set before then to take effect. The caller reads the
''' outcome from bSeleziona and RowOrario after the form closes.
''' </summary>
Public Class Orari
    Inherits Configurazioni.MyForm

#Region "   Dichiarazioni"
    '
    ' Dichiarazione delle proprieta'.
    '
    Public Property ConfigurazioniSoftware() As Configurazioni.ConfigurazioniSoftware
    '
    ' Dichiarazione degli oggetti.
    '
    Private ReadOnly FunzioniStringhe As New FunzioniComuni.FormattaStringhe
    ''' <summary>
    ''' In this form it is used only to check that the background image file exists before it is
    ''' loaded.
    ''' </summary>
    Private ReadOnly FunzioniFiles As New FunzioniComuni.GestioneFiles
    '
    ' Dichiarazione di variabili.
    '
    Public Property VisualizzaToolBar As Boolean = True
    '
    ' Dichiarazione delle collection.
    '
    Public Property dtOrari As New DataTable
    '
    ' Dichiarazione delle variabili di LOCALI DI QUESTA FORM.
    '
    Private strRicerca As String = String.Empty
    ''' <summary>
    ''' Single view over dtOrari, shared by the grid and the hidden combo, so a row index means the
    ''' same record in both. Its ListChanged event resets the search field.
    ''' </summary>
    Private WithEvents dvRicerca As DataView
    ''' <summary>
    ''' Name of the column the view is currently sorted on, with any " DESC" suffix and square
    ''' brackets removed. It is both the combo's DisplayMember and the key into collIntestazioni.
    ''' </summary>
    Private CampoRicerca As String
    ''' <summary>
    ''' Set in txtRicerca_KeyDown and read in txtRicerca_KeyPress; it decides whether the pressed
    ''' character is appended to the search text.
    ''' </summary>
    Private bAccettaChar As Boolean
    ''' <summary>
    ''' Set in txtRicerca_KeyDown; when False, txtRicerca_KeyPress skips the lookup in the combo.
    ''' </summary>
    Private bRicerca As Boolean
    '
    ' Dichiarazioni degli oggetti.
    '
    Private WithEvents gridRicerca As New Configurazioni.MyDataGrid
    ''' <summary>
    ''' Column positions follow the order of Columns.Add in DefinizioneGrid: 0 Descrizione, 1
    ''' ColoreVisualizza, 2 ColoreSfondo, 3 ColoreTesto.
    ''' </summary>
    Private ReadOnly gridRicerca_colDescrizione As New Configurazioni.MyDataGridTextColumn
    Private ReadOnly gridRicerca_colColore As New Configurazioni.MyDataGridTextColumn
    ''' <summary>
    ''' Hidden column whose cell value is read as an ARGB integer to paint the background of the
    ''' colour column.
    ''' </summary>
    Private ReadOnly gridRicerca_colColoreSfondo As New Configurazioni.MyDataGridTextColumn
    ''' <summary>
    ''' Hidden column whose cell value is read as an ARGB integer to paint the text of the colour
    ''' column.
    ''' </summary>
    Private ReadOnly gridRicerca_colColoreTesto As New Configurazioni.MyDataGridTextColumn
    '
    Private nCol_ColoreSfondo As Short
    ''' <summary>
    ''' Must match the position of gridRicerca_colColoreTesto in the grid's column list, because
    ''' FetchCellStyle reads cells by this index.
    ''' </summary>
    Private nCol_ColoreTesto As Short
    '
    Private ReadOnly lblRicerca As New Configurazioni.MyLabel(1)
    Private WithEvents txtRicerca As New Configurazioni.MyTextBox(1)
    ''' <summary>
    ''' Placed off-screen at load and bound to dvRicerca. It receives the focus and provides
    ''' FindString prefix matching on the sort column.
    ''' </summary>
    Private WithEvents cmbRicerca As New Configurazioni.MyComboBox(1)
    ''' <summary>
    ''' Last valid combo/grid index. btnOK_Click reads it to pick the record, and a failed search
    ''' falls back to it.
    ''' </summary>
    Private oldRowSelected As Integer = 0
    '
    Private ReadOnly lblRecord As New Configurazioni.MyLabel(1)
    Private ReadOnly txtRecord As New Configurazioni.MyLabel(1)
    '
    Private WithEvents tlbStandard As New Configurazioni.MyToolBar
    ''' <summary>
    ''' Its Tag value selects the branch in tlbStandard_ButtonClick.
    ''' </summary>
    Private ReadOnly tlbBtnHelp As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnNuovo As New Configurazioni.MyToolBarButton
    '
    '
    Private collIntestazioni As New Dictionary(Of String, String)
    '
    Private WithEvents btnOK As New Configurazioni.MyButton(1)
    ''' <summary>
    ''' Closing through this button leaves bSeleziona False and RowOrario Nothing, which the caller
    ''' treats as no choice.
    ''' </summary>
    Private WithEvents btnAnnulla As New Configurazioni.MyButton(1)
    '
    ' Variabili pubbliche.
    '
    Public bSeleziona As Boolean = False : Public RowOrario As DataRow
#End Region

#Region "   Form_Load"
    ''' <summary>
    ''' Controls are built in dependency order: the view before the combo binds to it, the grid
    ''' before the buttons placed under it, and the grid binding last.
    ''' </summary>
    Private Sub Orari_Load(
                        ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Keeps the form hidden while controls are created and positioned; it is shown again at
        ' the end of the handler.
        Me.Visible = False
        '
        ConfigurazioniSoftware.DefinizioneObjStd(Me, "")
        Me.Text = ConfigurazioniSoftware.DescrizioniInLingua(78) & " (" & _
                  ConfigurazioniSoftware.DescrizioniInLingua(1) & " " & _
                  ConfigurazioniSoftware.Constants.Application.Versione & ")"
        '
        ' Definizione ToolBar.
        '
        With tlbStandard
            With .Buttons
                .Add(tlbBtnHelp)
                ' The "new" button exists only when VisualizzaToolBar is True.
                If VisualizzaToolBar Then
                    .Add(tlbBtnNuovo)
                End If
            End With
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
            End If
            Me.Controls.Add(Me.tlbStandard)
        End With
        '
        ' dvRicerca.
        '
        dvRicerca = New DataView(dtOrari, String.Empty, String.Empty, DataViewRowState.CurrentRows)
        '
        ' txtRicerca.
        '
        With txtRicerca
            ' Sizes are design units scaled by the screen factors; for example, a width of 300
            ' with a factor of 1.25 gives 375 pixels.
            .Top = 40 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Width = 300 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        End With
        Me.Controls.Add(Me.txtRicerca)
        '
        ' lblRicerca.
        '
        With lblRicerca
            .Text = String.Empty
            ' Centres the label vertically on the textbox; for example, heights of 24 and 18 put
            ' the label 3 pixels lower.
            .Top = txtRicerca.Top + (txtRicerca.Height - .Height) / 2
        End With
        Me.Controls.Add(Me.lblRicerca)
        '
        ' cmbRicerca.
        '
        With cmbRicerca
            .Top = -1000
            .Left = -1000
            .DataSource = dvRicerca
        End With
        Me.Controls.Add(Me.cmbRicerca)
        '
        ' gridRicerca.
        '
        Call DefinizioneGrid()
        '
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)
        '
        tlbBtnHelp.ToolTipText = tlbBtnHelp.ToolTipText & " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
        '
        With btnAnnulla
            .Text = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Annulla)
            ' The buttons sit 5 scaled units below the grid, with Annulla right-aligned to the
            ' grid's right edge.
            .Top = gridRicerca.Top + gridRicerca.Height + 5 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Left = gridRicerca.Left + gridRicerca.Width - .Width
        End With
        Me.Controls.Add(Me.btnAnnulla)
        '
        With btnOK
            .Text = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.OK)
            .Top = btnAnnulla.Top
            ' OK sits to the left of Annulla with a 30-unit scaled gap.
            .Left = btnAnnulla.Left - .Width - 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        End With
        Me.Controls.Add(Me.btnOK)
        '
        ' lblRecord.
        '
        With lblRecord
            .Top = btnAnnulla.Top + (btnAnnulla.Height - .Height) / 2
            .Left = gridRicerca.Left
            .AutoSize = True
            .BackgroundStyle.TextAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Center
            .Text = ConfigurazioniSoftware.DescrizioniInLingua(79)
        End With
        Me.Controls.Add(Me.lblRecord)
        '
        ' txtRecord.
        '
        With txtRecord
            .Top = lblRecord.Top
            .Left = lblRecord.Left + lblRecord.Width + 5 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .AutoSize = True
            ' The record count is written only here, from the view's count at load.
            .Text = dvRicerca.Count.ToString
            .BackgroundStyle.Border = DevComponents.DotNetBar.eStyleBorderType.Solid
        End With
        Me.Controls.Add(Me.txtRecord)
        '
        ' Visualizza la form.
        '
        Me.Width = gridRicerca.Width + 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        ' The form size is derived from the grid width and the bottom edge of the buttons, each
        ' plus a scaled margin.
        Me.Height = btnAnnulla.Top + btnAnnulla.Height + 35 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
        '
        If ConfigurazioniSoftware.CurrentOptions.FileSfondo.Length > 0 AndAlso _
           FunzioniFiles.File.TestaEsistenza(ConfigurazioniSoftware.CurrentOptions.FileSfondo) Then
            ' The background image is used only when the option path is non-empty and the file
            ' exists.
            Me.BackgroundImage = System.Drawing.Image.FromFile(ConfigurazioniSoftware.CurrentOptions.FileSfondo)
        End If
        '
        tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height
        '
        Me.CenterToScreen()
        '
        gridRicerca.SetDataBinding(dvRicerca, String.Empty, True)
        ' Descrizione is the default sort; it has a header entry in collIntestazioni for the
        ' search label.
        dvRicerca.Sort = "Descrizione"
        '
        dvRicerca_ListChanged(Nothing, Nothing)
        Me.Visible = True
    End Sub
#End Region

#Region "   Form_KeyDown"
    Private Sub Orari_KeyDown(
        ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        ' The help topic is chosen by an exact match on "ITALIANO"; any other language opens the
        ' English topic.
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                Call ConfigurazioniSoftware.Help_Avvia("Ricerca Orari")
            Else
                Call ConfigurazioniSoftware.Help_Avvia("Working Hour Search")
            End If
        End If
    End Sub
#End Region

#Region "   Form_Closing"
    Private Sub Orari_FormClosing(
                        ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        ' Both controls are unbound before the shared view is disposed.
        gridRicerca.DataSource = Nothing
        cmbRicerca.DataSource = Nothing
        '
        collIntestazioni = Nothing
        dvRicerca.Dispose()
        '
        Me.Dispose()
    End Sub
#End Region

    Private Sub btnAnnulla_Click(
                            ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAnnulla.Click

        Me.Close()
    End Sub

#Region "   Ricerca"
    '
    ' Funzione che definisce la datagrid da visualizzare, creandone gli stili di colonna.
    '
    Private Sub DefinizioneGrid()

        ' IndiceDescrizione indexes the localized descriptions. The resulting header is stored
        ' under the DataField, so the search label can be found from the sort column's name.
        With gridRicerca_colDescrizione
            .IndiceDescrizione = 74
            .DataField = "Descrizione"
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Sinistra
            .Width = 350 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            '
            collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With
        '
        With gridRicerca_colColore
            .IndiceDescrizione = 75
            ' This is the column painted with each row's stored colours through FetchCellStyle.
            .DataField = "ColoreVisualizza"
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Centro
            .Width = 200 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            '
            collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With
        '
        nCol_ColoreSfondo = 2
        ' The colour columns have no header entry in collIntestazioni and are not visible.
        With gridRicerca_colColoreSfondo
            .DataField = "ColoreSfondo"
            .Visibile = False
        End With
        '
        nCol_ColoreTesto = 3
        With gridRicerca_colColoreTesto
            .DataField = "ColoreTesto"
            .Visibile = False
        End With
        '
        With gridRicerca
            .Top = txtRicerca.Top + txtRicerca.Height + 10 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Left = 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .Height = 600 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            '
            .AllowAddNew = False
            .EditActive = False
            .AllowSort = True
            .MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
            .FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Flat
            '
            .Columns.Add(gridRicerca_colDescrizione)
            .Columns.Add(gridRicerca_colColore)
            .Columns.Add(gridRicerca_colColoreSfondo)
            .Columns.Add(gridRicerca_colColoreTesto)
            '
            Me.Controls.Add(Me.gridRicerca)
            '
            .Splits.Item(0).DisplayColumns.Item(gridRicerca_colColore).FetchStyle = True
        End With
    End Sub
    '
    ' Procedure per la gestione della griglia di RICERCA.
    '
    Private Sub gridRicerca_GotFocus(
                            ByVal sender As Object, ByVal e As System.EventArgs) Handles gridRicerca.GotFocus, txtRicerca.GotFocus

        ' Focus on the grid or the textbox moves to the hidden combo. All typing therefore reaches
        ' cmbRicerca_KeyDown and cmbRicerca_KeyPress, which forward to the textbox handlers that
        ' write the text in code.
        cmbRicerca.Focus()
    End Sub
    '
    Private Sub gridRicerca_FetchCellStyle(
                        ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchCellStyleEventArgs) Handles gridRicerca.FetchCellStyle

        With e.CellStyle
            ' FetchStyle is enabled only on the colour column. For example, a stored value of
            ' -65536 (0xFFFF0000) paints opaque red.
            .ForeColor = Color.FromArgb(gridRicerca.Item(e.Row, nCol_ColoreTesto))
            .BackColor = Color.FromArgb(gridRicerca.Item(e.Row, nCol_ColoreSfondo))
        End With
    End Sub
    '
    Private Sub gridRicerca_Click(
                        ByVal sender As Object, ByVal e As System.EventArgs) Handles gridRicerca.Click

        ' Keeps the combo aligned with the clicked grid row; its SelectedIndexChanged handler then
        ' records oldRowSelected.
        If gridRicerca.Row <> cmbRicerca.SelectedIndex Then
            cmbRicerca.SelectedIndex = gridRicerca.Row
        End If
    End Sub
    '
    ' Gestione del LITSCHANGE del dataview per rinominare il campo di ricerca e la combobox.
    '
    Private Sub dvRicerca_ListChanged(
                        ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Handles dvRicerca.ListChanged

        ' Exits until the grid is bound near the end of the load handler, so view changes during
        ' setup are ignored.
        If gridRicerca.DataSource Is Nothing Then Exit Sub
        '
        Dim Sort As String
        ' For example, "Descrizione DESC" becomes "Descrizione", and "[ColoreVisualizza]" becomes
        ' "ColoreVisualizza".
        If FunzioniStringhe.Stringa_Destra(dvRicerca.Sort, 5).ToUpper = " DESC" Then
            Sort = dvRicerca.Sort.Substring(0, dvRicerca.Sort.Length - 5)
        Else
            Sort = dvRicerca.Sort
        End If
        If Sort.Substring(0, 1) = "[" Then
            Sort = Sort.Substring(1, Sort.Length - 2)
        End If
        '
        CampoRicerca = Sort
        ' The label shows the localized header of the sort column.
        lblRicerca.Text = collIntestazioni.Item(CampoRicerca)
        '
        With txtRicerca
            ' Clears the search text so a new search starts whenever the view changes.
            .Visible = False
            .Text = String.Empty
            .Visible = True
        End With
        ' Centres label, gap and textbox over the grid. For example, with a grid left of 10, a
        ' grid width of 550, a label of 80, a textbox of 300 and a gap of 10, the label goes at
        ' (560 - 80 - 300 - 10) / 2 = 85 and the textbox at 175.
        lblRicerca.Left = (gridRicerca.Width + gridRicerca.Left - lblRicerca.Width - txtRicerca.Width - 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo) / 2
        txtRicerca.Left = lblRicerca.Left + lblRicerca.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        '
        With cmbRicerca
            ' FindString now matches on the column the rows are ordered by. Selecting index 0
            ' moves the grid to the first row through SelectedIndexChanged.
            .DisplayMember = Sort
            If .Items.Count > 0 Then .SelectedIndex = 0
        End With
        '
        gridRicerca.AllowColSelect = False
    End Sub
    '
    Private Sub txtRicerca_KeyDown(
                        ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtRicerca.KeyDown

        ' Escape and Enter block appending but leave bRicerca as the previous key set it.
        If e.KeyCode = System.Windows.Forms.Keys.Escape OrElse e.KeyCode = System.Windows.Forms.Keys.Enter Then
            bAccettaChar = False
            Exit Sub
        Else
            bAccettaChar = True
        End If
        '
        If CampoRicerca.ToUpper = String.Empty Then
            bAccettaChar = False
            bRicerca = False
            Exit Sub
        End If
        '
        Select Case e.KeyCode
            ' Backspace is applied here and bAccettaChar is cleared, so KeyPress does not also
            ' append the backspace character.
            Case System.Windows.Forms.Keys.Back
                bRicerca = True
                bAccettaChar = False
                If txtRicerca.Text.Length > 0 Then
                    txtRicerca.Text = txtRicerca.Text.Substring(0, txtRicerca.Text.Length - 1)
                    strRicerca = txtRicerca.Text
                Else
                    Exit Sub
                End If
            Case Else
                bRicerca = True
                bAccettaChar = True
                ' The search string is built from the key code, so typing "a" yields "A"; KeyPress
                ' then replaces it with the text as shown. ComboBox.FindString ignores case.
                strRicerca = txtRicerca.Text & ChrW(e.KeyCode)
        End Select
    End Sub
    '
    Private Sub txtRicerca_KeyPress(
                        ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtRicerca.KeyPress

        ' When the character is accepted, the handler appends it itself, and the search runs on the
        ' text as shown.
        If bAccettaChar = False Then
            e.Handled = True
        Else
            txtRicerca.Text &= e.KeyChar
            strRicerca = txtRicerca.Text
        End If
        '
        If bRicerca = False Then Exit Sub
        '
        Dim rowSelezionata As Integer = cmbRicerca.FindString(strRicerca)
        If rowSelezionata = -1 Then
            ' With no match, the selection returns to the last valid row. If there is none, or the
            ' list is empty, the selection is left unchanged.
            If oldRowSelected = -1 OrElse cmbRicerca.Items.Count = 0 Then
                Exit Sub
            Else
                cmbRicerca.SelectedIndex = oldRowSelected
            End If
        Else
            cmbRicerca.SelectedIndex = rowSelezionata
        End If
    End Sub
    '
    Private Sub cmbRicerca_KeyDown(
                        ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmbRicerca.KeyDown

        ' Restores the last recorded row, if the list has rows, before the key is processed, then
        ' runs the textbox logic with the same key data.
        If cmbRicerca.Items.Count > 0 Then cmbRicerca.SelectedIndex = oldRowSelected

        txtRicerca_KeyDown(txtRicerca, e)
    End Sub
    '
    Private Sub cmbRicerca_KeyPress(
                        ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cmbRicerca.KeyPress

        txtRicerca_KeyPress(txtRicerca, e)
    End Sub
    '
    Private Sub cmbRicerca_SelectedIndexChanged(
                        ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbRicerca.SelectedIndexChanged

        Dim row As Integer = cmbRicerca.SelectedIndex
        ' A value of -1 is ignored, so oldRowSelected always keeps a real row index.
        If row = -1 Then Exit Sub
        '
        gridRicerca.Row = row
        oldRowSelected = row
    End Sub
#End Region

    Private Sub tlbStandard_ButtonClick(
                    ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tlbStandard.ButtonClick

        Select Case e.Button.Tag.ToString
            Case "NUOVO"
                ' bSeleziona True with RowOrario Nothing tells the caller to create a new
                ' schedule; this differs from cancelling, where bSeleziona stays False.
                RowOrario = Nothing
                bSeleziona = True
                Me.Close()
                '
            Case "HELP"
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    Call ConfigurazioniSoftware.Help_Avvia("Ricerca Orari")
                Else
                    Call ConfigurazioniSoftware.Help_Avvia("Working Hour Search")
                End If
        End Select
    End Sub

    Private Sub gridRicerca_MouseDoubleClick(
                                    ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridRicerca.MouseDoubleClick

        ' Only a left-button double-click confirms the row.
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            btnOK_Click(sender, e)
        End If
    End Sub

    Private Sub btnOK_Click(
                            ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click

        ' oldRowSelected is a position in the sorted view, so it is mapped through the view to the
        ' underlying dtOrari row. For example, view position 2 may be table row 7. With no row the
        ' form stays open.
        If dvRicerca.Count = 0 Then Exit Sub
        RowOrario = dvRicerca.Item(oldRowSelected).Row
        bSeleziona = True
        Me.Close()
    End Sub
End Class
