<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Opens the windows as the host program does and reaches their controls.
''' </summary>
Module Aiuti

    ''' <summary>A table of those columns ("Nome:Tipo", String when no type) and rows.</summary>
    Function Tabella(ByVal colonne As String, ParamArray righe()() As Object) As DataTable
        Dim dt As New DataTable
        For Each colonna As String In colonne.Split(","c)
            Dim parti() As String = colonna.Split(":"c)
            dt.Columns.Add(parti(0), If(parti.Length > 1, Type.GetType("System." & parti(1)), GetType(String)))
        Next
        For Each riga As Object() In righe
            dt.Rows.Add(riga)
        Next
        Return dt
    End Function

    ''' <summary>A configuration with the options saved as given.</summary>
    Function Configurazione(Optional ByVal tipo As Configurazioni.RicercaTipoEnum = Configurazioni.RicercaTipoEnum.StringaIniziale, Optional ByVal sort As String = "", Optional ByVal lingua As String = "ITALIANO", Optional ByVal sfondo As String = "") As Configurazioni.ConfigurazioniSoftware
        Dim c As New Configurazioni.ConfigurazioniSoftware
        With c.CurrentOptions
            .RicercaDipendenteTipo = tipo
            .RicercaDipendenteSort = sort
            .LinguaUtente = lingua
            .FileSfondo = sfondo
            .Save()
        End With
        Return c
    End Function

    ''' <summary>A private field of the window (WithEvents fields have a leading underscore).</summary>
    Function Campo(Of T)(ByVal finestra As Form, ByVal nome As String) As T
        Dim tipo As Type = finestra.GetType()
        Dim f As Reflection.FieldInfo = If(tipo.GetField(nome, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance), tipo.GetField("_" & nome, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance))
        Return CType(f.GetValue(finestra), T)
    End Function

    Function Apri(Of T As Form)(ByVal finestra As T) As T
        finestra.Show()
        Application.DoEvents()
        Return finestra
    End Function

    ''' <summary>The values of one column of the grid, in the order shown.</summary>
    Function Colonna(ByVal griglia As DataGridView, ByVal nome As String) As String()
        Return griglia.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(griglia.Columns.Cast(Of DataGridViewColumn).First(Function(c) c.DataPropertyName = nome).Index).FormattedValue.ToString()).ToArray()
    End Function

    ''' <summary>Clicks a column header, as the user does.</summary>
    Sub ClicIntestazione(ByVal griglia As DataGridView, ByVal nome As String)
        Dim indice As Integer = griglia.Columns.Cast(Of DataGridViewColumn).First(Function(c) c.DataPropertyName = nome).Index
        Dim clic As Reflection.MethodInfo = GetType(DataGridView).GetMethod("OnColumnHeaderMouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        clic.Invoke(griglia, {New DataGridViewCellMouseEventArgs(indice, -1, 5, 5, New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))})
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Double-clicks the middle of a row with the left button, as Windows sends it to the grid: down,
    ''' up, double-click, up.
    ''' </summary>
    Sub DoppioClic(ByVal griglia As DataGridView, ByVal riga As Integer)
        Dim cella As Rectangle = griglia.GetCellDisplayRectangle(0, riga, False)
        Dim punto As New IntPtr((cella.Top + cella.Height \ 2) << 16 Or (cella.Left + cella.Width \ 2))
        For Each messaggio As Integer In {&H201, &H202, &H203, &H202}
            Dim argomenti() As Object = {Message.Create(griglia.Handle, messaggio, New IntPtr(If(messaggio = &H202, 0, 1)), punto)}
            GetType(Control).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(griglia, argomenti)
            Application.DoEvents()
        Next
    End Sub

    ''' <summary>
    ''' Points the help viewer at a script that writes a line of what it is given at each start;
    ''' returns the file it writes.
    ''' </summary>
    Function ViewerHelp() As String
        Dim uscita As String = IO.Path.GetTempFileName()
        Dim script As String = uscita & ".sh"
        IO.File.WriteAllText(script, "#!/bin/sh" & vbLf & "echo ""$@"" >> " & uscita & vbLf)
        Process.Start("chmod", "+x " & script).WaitForExit()
        IO.File.Delete(uscita)
        Environment.SetEnvironmentVariable("MONO_HELP_VIEWER", script)
        Return uscita
    End Function

    ''' <summary>What the help viewer was given, waiting for it to write.</summary>
    Function Letto(ByVal file As String) As String
        For i As Integer = 1 To 50
            If IO.File.Exists(file) AndAlso New IO.FileInfo(file).Length > 0 Then Return IO.File.ReadAllText(file).Trim()
            Threading.Thread.Sleep(100)
        Next
        Return String.Empty
    End Function

End Module
