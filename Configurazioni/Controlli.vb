''' <summary>
''' A control that ConfigurazioneStandardOggetti places: rows under the toolbar (PosizioneRiga),
''' columns left to right (PosizioneColonna). Row 0 leaves the control where it is.
''' </summary>
Public Interface IPosizione
    Property PosizioneRiga As Integer
    Property PosizioneColonna As Integer
End Interface

Public Class MyForm
    Inherits Form
End Class

Public Class MyLabel
    Inherits DevComponents.DotNetBar.LabelX
    Implements IPosizione

    Public Property PosizioneRiga As Integer Implements IPosizione.PosizioneRiga
    Public Property PosizioneColonna As Integer Implements IPosizione.PosizioneColonna
    ''' <summary>The description shown as the label's text.</summary>
    Public Property IndiceDescrizione As Integer

    Public Sub New()
        AutoSize = True
    End Sub

    ''' <summary>The windows pass a number that changes nothing.</summary>
    Public Sub New(ByVal stile As Integer)
        Me.New()
    End Sub
End Class

Public Class MyComboBox
    Inherits Telerik.WinControls.UI.RadDropDownList
    Implements IPosizione

    Public Property PosizioneRiga As Integer Implements IPosizione.PosizioneRiga
    Public Property PosizioneColonna As Integer Implements IPosizione.PosizioneColonna

    Public Sub New()
    End Sub

    ''' <summary>The windows pass a number that changes nothing.</summary>
    Public Sub New(ByVal stile As Integer)
        Me.New()
    End Sub
End Class

Public Class MyTextBox
    Inherits TextBox
    Implements IPosizione

    Public Property PosizioneRiga As Integer Implements IPosizione.PosizioneRiga
    Public Property PosizioneColonna As Integer Implements IPosizione.PosizioneColonna

    Public Sub New()
    End Sub

    ''' <summary>The windows pass a number that changes nothing.</summary>
    Public Sub New(ByVal stile As Integer)
        Me.New()
    End Sub
End Class

Public Class MyButton
    Inherits Button
    Implements IPosizione

    Public Property PosizioneRiga As Integer Implements IPosizione.PosizioneRiga
    Public Property PosizioneColonna As Integer Implements IPosizione.PosizioneColonna

    Public Sub New()
    End Sub

    ''' <summary>The windows pass a number that changes nothing.</summary>
    Public Sub New(ByVal stile As Integer)
        Me.New()
    End Sub
End Class

''' <summary>
''' Lays out its children as the form does and fits them.
''' </summary>
Public Class MyPanel
    Inherits Panel
    Implements IPosizione

    Public Property PosizioneRiga As Integer Implements IPosizione.PosizioneRiga
    Public Property PosizioneColonna As Integer Implements IPosizione.PosizioneColonna
End Class

Public Class MyToolBarButton
    Inherits ToolBarButton

    ''' <summary>The description shown as the button's tooltip.</summary>
    Public Property IndiceDescrizione As Integer
End Class

''' <summary>
''' A toolbar whose ToolTip label, at its right end, shows the tooltip of the button under the mouse.
''' </summary>
Public Class MyToolBar
    Inherits ToolBar

    Public ReadOnly ToolTip As New Label With {.AutoSize = False, .Width = 300, .TextAlign = ContentAlignment.MiddleLeft}

    Public Sub New()
        Appearance = ToolBarAppearance.Flat
        ShowToolTips = False
        Controls.Add(ToolTip)
    End Sub

    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        ToolTip.Text = String.Empty
        For Each b As ToolBarButton In Buttons
            If b.Rectangle.Contains(e.Location) Then ToolTip.Text = b.ToolTipText
        Next
    End Sub

    Protected Overrides Sub OnMouseLeave(e As EventArgs)
        MyBase.OnMouseLeave(e)
        ToolTip.Text = String.Empty
    End Sub
End Class

Public Class MyBubbleBarButton
    Inherits DevComponents.DotNetBar.BubbleButton
End Class

''' <summary>
''' A bubble bar with one tab, MenuBarTab, and a ToolTip label that shows the tooltip of the button
''' under the mouse.
''' </summary>
Public Class MyBubbleBar
    Inherits DevComponents.DotNetBar.BubbleBar

    Public ReadOnly MenuBarTab As DevComponents.DotNetBar.BubbleBarTab
    Public ReadOnly ToolTip As New Label With {.AutoSize = False, .Width = 300, .TextAlign = ContentAlignment.MiddleLeft}

    Public Sub New()
        MenuBarTab = New DevComponents.DotNetBar.BubbleBarTab(Me)
        Controls.Add(ToolTip)
    End Sub

    Protected Overrides Sub OnControlAdded(e As ControlEventArgs)
        MyBase.OnControlAdded(e)
        Dim bottone As MyBubbleBarButton = TryCast(e.Control, MyBubbleBarButton)
        If bottone Is Nothing Then Exit Sub
        AddHandler bottone.MouseEnter, Sub() ToolTip.Text = bottone.TooltipText
        AddHandler bottone.MouseLeave, Sub() ToolTip.Text = String.Empty
    End Sub
End Class

Public Class MyDataGridTextColumn
    Inherits C1.Win.C1TrueDBGrid.C1DataColumn

    Public Enum valAllineamento
        Sinistra
        Centro
        Destra
    End Enum

    Private _Allineamento As valAllineamento = valAllineamento.Sinistra

    ''' <summary>The description shown as the column's header.</summary>
    Public Property IndiceDescrizione As Integer

    Public Property Allineamento As valAllineamento
        Get
            Return _Allineamento
        End Get
        Set(value As valAllineamento)
            _Allineamento = value
            DefaultCellStyle.Alignment = {DataGridViewContentAlignment.MiddleLeft, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleRight}(value)
        End Set
    End Property

    Public Property Visibile As Boolean
        Get
            Return Visible
        End Get
        Set(value As Boolean)
            Visible = value
        End Set
    End Property
End Class

Public Class MyDataGridNumericColumn
    Inherits MyDataGridTextColumn
End Class

Public Class MyDataGrid
    Inherits C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Implements IPosizione

    Private _MaxRow As Integer

    Public Property PosizioneRiga As Integer Implements IPosizione.PosizioneRiga
    Public Property PosizioneColonna As Integer Implements IPosizione.PosizioneColonna

    ''' <summary>The number of rows shown; the grid's height fits them under the headers.</summary>
    Public Property MaxRow As Integer
        Get
            Return _MaxRow
        End Get
        Set(value As Integer)
            _MaxRow = value
            Height = ColumnHeadersHeight + value * RowTemplate.Height + 2
        End Set
    End Property
End Class
