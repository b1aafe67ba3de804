''' <summary>
''' An item of a list bound to a combo: ID or Key is its value, Descrizione its text.
''' </summary>
Public Class GenericListClass
    Public Property ID As Integer
    Public Property Key As String
    Public Property Descrizione As String
End Class

''' <summary>
''' How typed text is searched: from the start of the sort column, or anywhere in it.
''' </summary>
Public Enum RicercaTipoEnum
    StringaIniziale = 0
    StringaContenuta = 1
End Enum
