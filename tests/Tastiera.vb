''' <summary>
''' Types on a shown window as a user does: each key goes, as Windows messages, to the control
''' that has the focus (key down, its character, key up), through the window's own key handling.
''' </summary>
Module Tastiera

    Private ReadOnly ProceduraFinestra As Reflection.MethodInfo = GetType(Control).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)

    Function ConFuoco(ByVal c As Control) As Control
        If c.Focused Then Return c
        For Each figlio As Control In c.Controls
            Dim trovato As Control = ConFuoco(figlio)
            If trovato IsNot Nothing Then Return trovato
        Next
        Return Nothing
    End Function

    Private Sub Invia(ByVal destinatario As Control, ByVal messaggio As Integer, ByVal parametro As Integer)
        Dim m As Message = Message.Create(destinatario.Handle, messaggio, New IntPtr(parametro), IntPtr.Zero)
        If messaggio = &H102 OrElse Not destinatario.PreProcessMessage(m) Then
            Dim argomenti() As Object = {m}
            ProceduraFinestra.Invoke(destinatario, argomenti)
        End If
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Presses a key; carattere is the character it types, if any (Backspace, Enter and Escape type
    ''' their control characters, as in Windows).
    ''' </summary>
    Sub Premi(ByVal finestra As Form, ByVal tasto As Keys, Optional ByVal carattere As Char = Nothing)
        Application.DoEvents()
        If carattere = Nothing AndAlso (tasto = Keys.Back OrElse tasto = Keys.Enter OrElse tasto = Keys.Escape) Then carattere = ChrW(tasto)
        Dim destinatario As Control = If(ConFuoco(finestra), finestra)
        Invia(destinatario, &H100, tasto)
        If carattere <> Nothing AndAlso Not destinatario.IsDisposed Then Invia(destinatario, &H102, AscW(carattere))
        If Not destinatario.IsDisposed Then Invia(destinatario, &H101, tasto)
    End Sub

    ''' <summary>Types letters, digits and spaces.</summary>
    Sub Digita(ByVal finestra As Form, ByVal testo As String)
        For Each c As Char In testo
            Premi(finestra, CType(AscW(Char.ToUpper(c)), Keys), c)
        Next
    End Sub

End Module
