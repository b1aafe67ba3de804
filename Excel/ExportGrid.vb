' Exports a MyDataGrid to an .xlsx workbook through ClosedXML, after asking for the file name in a
' small dialog. The caller must set ConfigurazioniSoftware and GridToExport before showing the
' form. Load builds the controls, adds them to the form and lets ConfigurazioneStandardOggetti
' give them their texts and place them. The form then fits itself around them. OK writes the
' workbook and closes with DialogResult.OK.
Imports ClosedXML.Excel
Imports Configurazioni

''' <summary>
''' Asks for a file name and, on OK, writes the grid's visible columns (headers as the grid shows
''' them) and its rows, in the order and filter shown, to an .xlsx workbook. Annulla writes nothing.
''' </summary>
Public Class ExportGrid
    Inherits MyForm

    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware
    Public Property GridToExport As MyDataGrid

    ''' <summary>
    ''' Label and text box share row 1, and the buttons share row 2; columns order them left to
    ''' right.
    ''' </summary>
    Private ReadOnly lblFile As New MyLabel With {.PosizioneRiga = 1, .PosizioneColonna = 1, .IndiceDescrizione = 750}
    Private ReadOnly txtFile As New MyTextBox With {.PosizioneRiga = 1, .PosizioneColonna = 2}
    Private ReadOnly btnOK As New MyButton With {.PosizioneRiga = 2, .PosizioneColonna = 1}
    Private ReadOnly btnAnnulla As New MyButton With {.PosizioneRiga = 2, .PosizioneColonna = 2}

    Private Sub ExportGrid_Load(sender As Object, e As EventArgs) Handles Me.Load
        AddHandler btnOK.Click, AddressOf btnOK_Click
        AddHandler btnAnnulla.Click, Sub() Close()
        With ConfigurazioniSoftware
            .DefinizioneObjStd(Me, .DescrizioniInLingua(749))
            ' The width is 400 on a 1024-wide screen and scales with it, so a 1920-wide screen
            ' gives 750.
            txtFile.Width = CInt(400 * .Constants.Screen.Width_FattoreMoltiplicativo)
            txtFile.Text = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "Export.xlsx")
            btnOK.Text = .DescrizioniInLingua(.Constants.StandardDescriptions.OK)
            btnAnnulla.Text = .DescrizioniInLingua(.Constants.StandardDescriptions.Annulla)
            ' The controls must be added first, because ConfigurazioneStandardOggetti lays out
            ' only form.Controls.
            Controls.AddRange({lblFile, txtFile, btnOK, btnAnnulla})
            .ConfigurazioneStandardOggetti(Me)
        End With
        ' The label's left and top, which set the first margins, are reused as the right and
        ' bottom margins.
        ClientSize = New Size(txtFile.Right + lblFile.Left, btnOK.Bottom + lblFile.Top)
        AcceptButton = btnOK
        CancelButton = btnAnnulla
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs)
        ' A blank name leaves the dialog open and writes nothing.
        If txtFile.Text.Trim.Length = 0 Then Exit Sub
        Using cartella As New XLWorkbook
            Dim foglio As IXLWorksheet = cartella.Worksheets.Add(Text)
            ' Columns follow DisplayIndex so the sheet matches the order shown, while cells are
            ' read by Index.
            Dim colonne = GridToExport.Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex).ToList()
            For c As Integer = 0 To colonne.Count - 1
                foglio.Cell(1, c + 1).Value = colonne(c).HeaderText
            Next
            Dim r As Integer = 2
            For Each riga As DataGridViewRow In GridToExport.Rows
                If riga.IsNewRow Then Continue For
                For c As Integer = 0 To colonne.Count - 1
                    Dim valore As Object = riga.Cells(colonne(c).Index).Value
                    ' DBNull values leave the cell empty.
                    If valore IsNot DBNull.Value Then foglio.Cell(r, c + 1).Value = valore
                Next
                r += 1
            Next
            ' If SaveAs throws, DialogResult is never set and the form stays open.
            cartella.SaveAs(txtFile.Text.Trim)
        End Using
        DialogResult = DialogResult.OK
        Close()
    End Sub

End Class
