Imports System.IO

''' <summary>
''' The configuration of the running program: the user's options, the descriptions in the user's
''' language, the constants, the standard images and the standard look of the windows.
''' </summary>
Public Class ConfigurazioniSoftware

    Public ReadOnly Property CurrentOptions As New Opzioni
    Public ReadOnly Property DescrizioniInLingua As Descrizioni
    Public ReadOnly Property Constants As New Costanti
    ''' <summary>The standard toolbar images, by key: HELP, NUOVO, EXCEL.</summary>
    Public ReadOnly Property imlStandard As New ImageList

    ''' <summary>The help file that Help_Avvia opens.</summary>
    Public Property FileHelp As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Guida.chm")

    Public Sub New()
        DescrizioniInLingua = New Descrizioni(CurrentOptions)
        For Each chiave As String In {"HELP", "NUOVO", "EXCEL"}
            Dim immagine As New Bitmap(16, 16)
            Using g As Graphics = Graphics.FromImage(immagine)
                g.Clear(Color.Gainsboro)
                g.DrawRectangle(Pens.Gray, 0, 0, 15, 15)
            End Using
            imlStandard.Images.Add(chiave, immagine)
        Next
    End Sub

    ''' <summary>The standard image of that key.</summary>
    Public Function ToolbarImageList(ByVal chiave As String) As Image
        Return imlStandard.Images(chiave)
    End Function

    ''' <summary>
    ''' The standard look of a window; KeyPreview lets the window's KeyDown see the help key. A
    ''' title, when given, becomes the window's text.
    ''' </summary>
    Public Sub DefinizioneObjStd(ByVal form As Form, Optional ByVal titolo As String = "")
        With form
            .KeyPreview = True
            .Font = New Font("Microsoft Sans Serif", 8.25!)
            .FormBorderStyle = FormBorderStyle.FixedDialog
            .MaximizeBox = False
            .MinimizeBox = False
            .StartPosition = FormStartPosition.CenterScreen
            If titolo.Length > 0 Then .Text = titolo
        End With
    End Sub

    ''' <summary>
    ''' Gives the controls their texts from IndiceDescrizione (labels, toolbar tooltips, grid
    ''' headers), fits each grid to its visible columns and lays out the controls that have a
    ''' PosizioneRiga in rows under the toolbar. Without a list, it takes the form's controls.
    ''' </summary>
    Public Sub ConfigurazioneStandardOggetti(ByVal form As Form, Optional ByVal controlli As Control.ControlCollection = Nothing)
        If controlli Is Nothing Then controlli = form.Controls
        Testi(controlli)
        Dim sommita As Integer = 0
        For Each c As Control In controlli
            If TypeOf c Is ToolBar OrElse TypeOf c Is MyBubbleBar Then sommita = Math.Max(sommita, c.Bottom)
        Next
        Disponi(controlli, CInt(sommita + 5 * Constants.Screen.Height_FattoreMoltiplicativo), CInt(10 * Constants.Screen.Width_FattoreMoltiplicativo))
    End Sub

    Private Sub Testi(ByVal controlli As Control.ControlCollection)
        For Each c As Control In controlli
            If TypeOf c Is MyLabel AndAlso CType(c, MyLabel).IndiceDescrizione > 0 Then
                c.Text = DescrizioniInLingua(CType(c, MyLabel).IndiceDescrizione)
            ElseIf TypeOf c Is MyToolBar Then
                For Each b As ToolBarButton In CType(c, MyToolBar).Buttons
                    Dim bottone As MyToolBarButton = TryCast(b, MyToolBarButton)
                    If bottone IsNot Nothing AndAlso bottone.IndiceDescrizione > 0 Then bottone.ToolTipText = DescrizioniInLingua(bottone.IndiceDescrizione)
                Next
            ElseIf TypeOf c Is MyDataGrid Then
                Dim larghezza As Integer = 2 + SystemInformation.VerticalScrollBarWidth
                For Each colonna As DataGridViewColumn In CType(c, MyDataGrid).Columns
                    Dim testo As MyDataGridTextColumn = TryCast(colonna, MyDataGridTextColumn)
                    If testo IsNot Nothing AndAlso testo.IndiceDescrizione > 0 Then testo.HeaderText = DescrizioniInLingua(testo.IndiceDescrizione)
                    If colonna.Visible Then larghezza += colonna.Width
                Next
                c.Width = larghezza
            End If
            If c.HasChildren Then Testi(c.Controls)
        Next
    End Sub

    ''' <summary>
    ''' Places the controls with a PosizioneRiga row by row from the top given, each row's controls
    ''' left to right by PosizioneColonna, with the gap between them; a panel first lays out its
    ''' own children and takes their size.
    ''' </summary>
    Private Sub Disponi(ByVal controlli As Control.ControlCollection, ByVal sommita As Integer, ByVal margine As Integer)
        Dim posizionati = controlli.OfType(Of Control).Where(Function(c) TypeOf c Is IPosizione AndAlso CType(c, IPosizione).PosizioneRiga > 0).ToList()
        For Each pannello As MyPanel In posizionati.OfType(Of MyPanel)
            Disponi(pannello.Controls, 0, margine)
            Dim figli = pannello.Controls.OfType(Of Control)
            If figli.Any Then pannello.Size = New Size(figli.Max(Function(c) c.Right), figli.Max(Function(c) c.Bottom))
        Next
        Dim y As Integer = sommita
        For Each riga In posizionati.GroupBy(Function(c) CType(c, IPosizione).PosizioneRiga).OrderBy(Function(g) g.Key)
            Dim altezza As Integer = riga.Max(Function(c) c.Height)
            Dim x As Integer = If(sommita = 0, 0, margine)
            For Each c As Control In riga.OrderBy(Function(o) CType(o, IPosizione).PosizioneColonna)
                c.Location = New Point(x, y + (altezza - c.Height) \ 2)
                x += c.Width + margine
            Next
            y += altezza + CInt(5 * Constants.Screen.Height_FattoreMoltiplicativo)
        Next
    End Sub

    ''' <summary>
    ''' Opens the help file at that topic.
    ''' </summary>
    Public Sub Help_Avvia(ByVal argomento As String)
        Help.ShowHelp(Nothing, FileHelp, argomento)
    End Sub

    ''' <summary>
    ''' The user's options, saved in the user's application-data folder and read back by the next
    ''' ConfigurazioniSoftware.
    ''' </summary>
    Public Class Opzioni
        Public Property LinguaUtente As String = "ITALIANO"
        Public Property RicercaDipendenteTipo As RicercaTipoEnum = RicercaTipoEnum.StringaIniziale
        Public Property RicercaDipendenteSort As String = String.Empty
        ''' <summary>The background image of the windows; empty for none.</summary>
        Public Property FileSfondo As String = String.Empty

        Public Shared ReadOnly Property FileOpzioni As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Configurazioni", "Opzioni.txt")

        Public Sub New()
            If Not File.Exists(FileOpzioni) Then Exit Sub
            For Each riga As String In File.ReadAllLines(FileOpzioni)
                Dim parti() As String = riga.Split({"="c}, 2)
                If parti.Length < 2 Then Continue For
                Select Case parti(0)
                    Case "LinguaUtente" : LinguaUtente = parti(1)
                    Case "RicercaDipendenteTipo" : RicercaDipendenteTipo = CType(CInt(parti(1)), RicercaTipoEnum)
                    Case "RicercaDipendenteSort" : RicercaDipendenteSort = parti(1)
                    Case "FileSfondo" : FileSfondo = parti(1)
                End Select
            Next
        End Sub

        Public Sub Save()
            Directory.CreateDirectory(Path.GetDirectoryName(FileOpzioni))
            File.WriteAllLines(FileOpzioni, {
                "LinguaUtente=" & LinguaUtente,
                "RicercaDipendenteTipo=" & CInt(RicercaDipendenteTipo),
                "RicercaDipendenteSort=" & RicercaDipendenteSort,
                "FileSfondo=" & FileSfondo})
        End Sub
    End Class

    ''' <summary>
    ''' The texts of the description indexes in the user's language, read from Descrizioni.txt:
    ''' index, Italian text and English text, separated by tabs.
    ''' </summary>
    Public Class Descrizioni
        Private ReadOnly Opzioni As Opzioni
        Private ReadOnly Testi As New Dictionary(Of Integer, String())

        Friend Sub New(ByVal opzioni As Opzioni)
            Me.Opzioni = opzioni
            Dim file As String = Path.Combine(Path.GetDirectoryName(New Uri(GetType(Descrizioni).Assembly.CodeBase).LocalPath), "Descrizioni.txt")
            For Each riga As String In IO.File.ReadAllLines(file)
                Dim parti() As String = riga.Split(ControlChars.Tab)
                If parti.Length = 3 Then Testi(CInt(parti(0))) = {parti(1), parti(2)}
            Next
        End Sub

        ''' <summary>The text of that index in the user's language; empty for an unknown index.</summary>
        Default Public ReadOnly Property Item(ByVal indice As Integer) As String
            Get
                If Not Testi.ContainsKey(indice) Then Return String.Empty
                Return Testi(indice)(If(Opzioni.LinguaUtente = "ITALIANO", 0, 1))
            End Get
        End Property
    End Class

    Public Class Costanti
        Public ReadOnly Property Application As New CostantiApplicazione
        Public ReadOnly Property Key As New CostantiTasti
        Public ReadOnly Property Screen As New CostantiSchermo
        Public ReadOnly Property StandardDescriptions As New CostantiDescrizioni
    End Class

    Public Class CostantiApplicazione
        ''' <summary>The running program's version.</summary>
        Public ReadOnly Property Versione As String = If(Reflection.Assembly.GetEntryAssembly(), Reflection.Assembly.GetExecutingAssembly()).GetName().Version.ToString()
    End Class

    Public Class CostantiTasti
        Public ReadOnly Property Help As Keys = Keys.F1
    End Class

    ''' <summary>The screen's size over the 1024 x 768 that the windows are designed on.</summary>
    Public Class CostantiSchermo
        Public ReadOnly Property Width_FattoreMoltiplicativo As Double = Windows.Forms.Screen.PrimaryScreen.Bounds.Width / 1024
        Public ReadOnly Property Height_FattoreMoltiplicativo As Double = Windows.Forms.Screen.PrimaryScreen.Bounds.Height / 768
    End Class

    Public Class CostantiDescrizioni
        Public ReadOnly Property Annulla As Integer = 9
        Public ReadOnly Property OK As Integer = 17
    End Class

End Class
