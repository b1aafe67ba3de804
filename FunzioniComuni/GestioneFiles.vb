''' <summary>
''' Helpers on files and folders.
''' </summary>
Public Class GestioneFiles

    Public ReadOnly Property File As New FunzioniFile

    Public Class FunzioniFile

        ''' <summary>
        ''' Whether the file exists.
        ''' </summary>
        Public Function TestaEsistenza(ByVal percorso As String) As Boolean
            Return IO.File.Exists(percorso)
        End Function

    End Class

End Class
