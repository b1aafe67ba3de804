''' <summary>
''' Helpers on strings.
''' </summary>
Public Class FormattaStringhe

    ''' <summary>
    ''' The last n characters of the text, or the whole text when it is shorter.
    ''' </summary>
    Public Function Stringa_Destra(ByVal testo As String, ByVal n As Integer) As String
        If testo.Length <= n Then Return testo
        Return testo.Substring(testo.Length - n)
    End Function

End Class
