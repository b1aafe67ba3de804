''' <summary>
''' Opens one search window on a data file, as the host program does, and prints what the caller
''' reads once it closes.
''' Esempio.exe Commesse|Dipendenti|MovimentoConfigura|Orari data.xml [n]
''' n: TipoMovimento (MovimentoConfigura) or CodiceEvidenziato (Dipendenti).
''' </summary>
Module Esempio

    ''' <summary>
    ''' Windows Forms dialogs need a single-threaded apartment, so Main must keep this attribute.
    ''' </summary>
    <STAThread>
    Function Main(ByVal args() As String) As Integer
        ' The exit code is 2 for a usage error or an unknown window name, and 0 after a window has
        ' closed.
        If args.Length < 2 Then
            Console.WriteLine("Esempio.exe <Commesse|Dipendenti|MovimentoConfigura|Orari> <data.xml> [n]")
            Return 2
        End If
        ' The third argument is optional and defaults to 0; CInt throws when it is not numeric.
        Dim n As Integer = If(args.Length > 2, CInt(args(2)), 0)
        ' The constructor reads Descrizioni.txt beside the assembly, so that file must exist
        ' before any window opens.
        Dim configurazioni As New Configurazioni.ConfigurazioniSoftware
        Dim tabella As New DataTable
        ' The XML must carry its own schema, because DataTable.ReadXml does not infer one.
        tabella.ReadXml(args(1))

        Dim bSeleziona As Boolean
        Dim riga As DataRow
        Select Case args(0)
            Case "Commesse"
                Dim finestra As New Ricerca.Commesse With {.ConfigurazioniSoftware = configurazioni, .dtRicerca = tabella}
                finestra.ShowDialog()
                bSeleziona = finestra.bSeleziona
                riga = finestra.RowCommessa
            Case "Dipendenti"
                Dim finestra As New Ricerca.Dipendenti With {.ConfigurazioniSoftware = configurazioni, .dtDipendenti = tabella, .CodiceEvidenziato = n}
                finestra.ShowDialog()
                bSeleziona = finestra.bSeleziona
                riga = finestra.RowDipendente
            Case "MovimentoConfigura"
                Dim finestra As New Ricerca.MovimentoConfigura With {.ConfigurazioniSoftware = configurazioni, .dtMovimenti = tabella, .TipoMovimento = n}
                finestra.ShowDialog()
                bSeleziona = finestra.bSeleziona
                riga = finestra.RowSpesa
            Case "Orari"
                Dim finestra As New Ricerca.Orari With {.ConfigurazioniSoftware = configurazioni, .dtOrari = tabella}
                finestra.ShowDialog()
                bSeleziona = finestra.bSeleziona
                riga = finestra.RowOrario
            Case Else
                Console.WriteLine("Unknown window: " & args(0))
                Return 2
        End Select

        Console.WriteLine("bSeleziona: " & bSeleziona)
        ' A True bSeleziona with no row is reported as "New"; any returned row is printed column
        ' by column, whatever bSeleziona is.
        If bSeleziona AndAlso riga Is Nothing Then
            Console.WriteLine("New")
        ElseIf riga IsNot Nothing Then
            For Each colonna As DataColumn In riga.Table.Columns
                Console.WriteLine(colonna.ColumnName & ": " & riga(colonna).ToString())
            Next
        End If
        Return 0
    End Function

End Module
