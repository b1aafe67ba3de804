' Stand-in for DevComponents DotNetBar (a commercial control suite that can't be had here): the
' label with its background style, and the bubble bar with its tab and buttons, built on Windows
' Forms controls.
Namespace DevComponents.DotNetBar

    Public Enum eStyleTextAlignment
        Near
        Center
        Far
    End Enum

    Public Enum eStyleBorderType
        None
        Solid
    End Enum

    ''' <summary>
    ''' The style behind a label's BackgroundStyle: it aligns the label's text and frames it.
    ''' </summary>
    Public Class ElementStyle
        Private ReadOnly Etichetta As Label
        Private _TextAlignment As eStyleTextAlignment = eStyleTextAlignment.Near
        Private _Border As eStyleBorderType = eStyleBorderType.None

        Friend Sub New(etichetta As Label)
            Me.Etichetta = etichetta
        End Sub

        Public Property TextAlignment As eStyleTextAlignment
            Get
                Return _TextAlignment
            End Get
            Set(value As eStyleTextAlignment)
                _TextAlignment = value
                Select Case value
                    Case eStyleTextAlignment.Center
                        Etichetta.TextAlign = ContentAlignment.MiddleCenter
                    Case eStyleTextAlignment.Far
                        Etichetta.TextAlign = ContentAlignment.MiddleRight
                    Case Else
                        Etichetta.TextAlign = ContentAlignment.MiddleLeft
                End Select
            End Set
        End Property

        Public Property Border As eStyleBorderType
            Get
                Return _Border
            End Get
            Set(value As eStyleBorderType)
                _Border = value
                Etichetta.BorderStyle = If(value = eStyleBorderType.Solid, BorderStyle.FixedSingle, BorderStyle.None)
            End Set
        End Property
    End Class

    Public Class LabelX
        Inherits Label

        Public ReadOnly Property BackgroundStyle As ElementStyle

        Public Sub New()
            BackgroundStyle = New ElementStyle(Me)
            TextAlign = ContentAlignment.MiddleLeft
        End Sub
    End Class

    ''' <summary>
    ''' A bar docked at the top of its form that shows the buttons of its tab side by side.
    ''' </summary>
    Public Class BubbleBar
        Inherits Panel

        Public Sub New()
            Dock = DockStyle.Top
            Height = 36
        End Sub
    End Class

    Public Class BubbleBarTab
        Public ReadOnly Property Buttons As BubbleButtonCollection

        Public Sub New(bar As BubbleBar)
            Buttons = New BubbleButtonCollection(bar)
        End Sub
    End Class

    ''' <summary>
    ''' Adding a button puts it on the bar, to the right of the buttons already there.
    ''' </summary>
    Public Class BubbleButtonCollection
        Inherits System.Collections.ObjectModel.Collection(Of BubbleButton)

        Private ReadOnly Bar As BubbleBar

        Friend Sub New(bar As BubbleBar)
            Me.Bar = bar
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As BubbleButton)
            MyBase.InsertItem(index, item)
            Dim x As Integer = 2
            For Each b As BubbleButton In Me
                b.SetBounds(x, 2, Bar.Height - 4, Bar.Height - 4)
                x += b.Width + 2
            Next
            Bar.Controls.Add(item)
        End Sub
    End Class

    Public Class BubbleButton
        Inherits Button

        Public Property TooltipText As String = String.Empty

        Public Sub New()
            FlatStyle = FlatStyle.Flat
            FlatAppearance.BorderSize = 0
            TabStop = False
        End Sub
    End Class

End Namespace
