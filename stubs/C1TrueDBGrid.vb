' Stand-in for ComponentOne True DBGrid (a commercial control suite that can't be had here): the
' grid, its columns, splits and cell-style event, built on the Windows Forms DataGridView.
Namespace C1.Win.C1TrueDBGrid

    Public Enum MarqueeEnum
        DottedCellBorder
        HighlightRow
    End Enum

    Public Enum FlatModeEnum
        Standard
        Flat
    End Enum

    Public Class FetchCellStyleEventArgs
        Inherits EventArgs

        ''' <summary>The row of the cell, in the order shown.</summary>
        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Col As Integer
        ''' <summary>The style the cell is painted with.</summary>
        Public ReadOnly Property CellStyle As DataGridViewCellStyle

        Public Sub New(row As Integer, col As Integer, cellStyle As DataGridViewCellStyle)
            Me.Row = row
            Me.Col = col
            Me.CellStyle = cellStyle
        End Sub
    End Class

    Public Delegate Sub FetchCellStyleEventHandler(sender As Object, e As FetchCellStyleEventArgs)

    Public Class C1TrueDBGrid
        Inherits DataGridView

        Private _MarqueeStyle As MarqueeEnum = MarqueeEnum.DottedCellBorder
        Private _FlatStyle As FlatModeEnum = FlatModeEnum.Standard

        ''' <summary>
        ''' Raised for each cell of a column whose display column has FetchStyle set; the cell keeps
        ''' the colours given also when its row is highlighted.
        ''' </summary>
        Public Event FetchCellStyle As FetchCellStyleEventHandler

        ''' <summary>When True, a click on a column header sorts the bound DataView by that column.</summary>
        Public Property AllowSort As Boolean = True
        ''' <summary>When True, a click on a column header selects the column instead of sorting.</summary>
        Public Property AllowColSelect As Boolean = True
        Public ReadOnly Property Splits As New List(Of Split)

        Public Sub New()
            Splits.Add(New Split())
            AutoGenerateColumns = False
            AllowUserToResizeRows = False
            MultiSelect = False
            RowHeadersVisible = False
            BackgroundColor = SystemColors.Window
        End Sub

        ''' <summary>
        ''' Binds the grid; with holdFields only the columns already defined are shown. The current
        ''' row follows the position that other controls bound to the same list set.
        ''' </summary>
        Public Sub SetDataBinding(dataSource As Object, dataMember As String, holdFields As Boolean)
            AutoGenerateColumns = Not holdFields
            Me.DataMember = dataMember
            Me.DataSource = dataSource
            If BindingContext Is Nothing Then Exit Sub
            Dim gestore As CurrencyManager = CType(BindingContext(dataSource, dataMember), CurrencyManager)
            AddHandler gestore.PositionChanged, Sub() Row = gestore.Position
        End Sub

        ''' <summary>The current row, as a position in the bound view.</summary>
        Public Property Row As Integer
            Get
                Return If(CurrentRow Is Nothing, -1, CurrentRow.Index)
            End Get
            Set(value As Integer)
                If value < 0 OrElse value >= Rows.Count Then Exit Property
                Dim colonna As DataGridViewColumn = Columns.GetFirstColumn(DataGridViewElementStates.Visible)
                If colonna IsNot Nothing Then CurrentCell = Rows(value).Cells(colonna.Index)
            End Set
        End Property

        ''' <summary>The value of a cell, by row and column position.</summary>
        Public Shadows ReadOnly Property Item(row As Integer, col As Integer) As Object
            Get
                Return Rows(row).Cells(col).Value
            End Get
        End Property

        Public Property AllowAddNew As Boolean
            Get
                Return AllowUserToAddRows
            End Get
            Set(value As Boolean)
                AllowUserToAddRows = value
            End Set
        End Property

        Public Property EditActive As Boolean
            Get
                Return Not [ReadOnly]
            End Get
            Set(value As Boolean)
                [ReadOnly] = Not value
            End Set
        End Property

        Public Property MarqueeStyle As MarqueeEnum
            Get
                Return _MarqueeStyle
            End Get
            Set(value As MarqueeEnum)
                _MarqueeStyle = value
                SelectionMode = If(value = MarqueeEnum.HighlightRow, DataGridViewSelectionMode.FullRowSelect, DataGridViewSelectionMode.CellSelect)
            End Set
        End Property

        Public Property FlatStyle As FlatModeEnum
            Get
                Return _FlatStyle
            End Get
            Set(value As FlatModeEnum)
                _FlatStyle = value
                EnableHeadersVisualStyles = (value <> FlatModeEnum.Flat)
                ColumnHeadersBorderStyle = If(value = FlatModeEnum.Flat, DataGridViewHeaderBorderStyle.Single, DataGridViewHeaderBorderStyle.Raised)
            End Set
        End Property

        Protected Overrides Sub OnColumnAdded(e As DataGridViewColumnEventArgs)
            e.Column.SortMode = DataGridViewColumnSortMode.Programmatic
            MyBase.OnColumnAdded(e)
        End Sub

        ''' <summary>
        ''' Sorts the view by the clicked column: "[Column]", or "[Column] DESC" when it is already
        ''' sorted ascending by it.
        ''' </summary>
        Protected Overrides Sub OnColumnHeaderMouseClick(e As DataGridViewCellMouseEventArgs)
            MyBase.OnColumnHeaderMouseClick(e)
            Dim vista As DataView = TryCast(DataSource, DataView)
            If Not AllowSort OrElse AllowColSelect OrElse vista Is Nothing OrElse e.Button <> MouseButtons.Left Then Exit Sub
            Dim campo As String = Columns(e.ColumnIndex).DataPropertyName
            Dim crescente As String = "[" & campo & "]"
            vista.Sort = If(vista.Sort = crescente OrElse vista.Sort = campo, crescente & " DESC", crescente)
        End Sub

        Protected Overrides Sub OnCellFormatting(e As DataGridViewCellFormattingEventArgs)
            MyBase.OnCellFormatting(e)
            Dim colonna As C1DataColumn = TryCast(Columns(e.ColumnIndex), C1DataColumn)
            If e.RowIndex >= 0 AndAlso colonna IsNot Nothing AndAlso colonna.FetchStyle Then
                RaiseEvent FetchCellStyle(Me, New FetchCellStyleEventArgs(e.RowIndex, e.ColumnIndex, e.CellStyle))
                e.CellStyle.SelectionBackColor = e.CellStyle.BackColor
                e.CellStyle.SelectionForeColor = e.CellStyle.ForeColor
            End If
        End Sub
    End Class

    Public Class C1DataColumn
        Inherits DataGridViewTextBoxColumn

        Private _NumberFormat As String = String.Empty
        Friend FetchStyle As Boolean

        ''' <summary>The column of the bound view that the column shows.</summary>
        Public Property DataField As String
            Get
                Return DataPropertyName
            End Get
            Set(value As String)
                DataPropertyName = value
            End Set
        End Property

        ''' <summary>"Short Date" shows a date without its time; another text is a .NET format.</summary>
        Public Property NumberFormat As String
            Get
                Return _NumberFormat
            End Get
            Set(value As String)
                _NumberFormat = value
                DefaultCellStyle.Format = If(value = "Short Date", "d", value)
            End Set
        End Property

        ''' <summary>The text of this column's cell in the current row.</summary>
        Public ReadOnly Property Text As String
            Get
                If DataGridView Is Nothing OrElse DataGridView.CurrentRow Is Nothing Then Return String.Empty
                Return CStr(DataGridView.CurrentRow.Cells(Index).FormattedValue)
            End Get
        End Property
    End Class

    Public Class Split
        Public ReadOnly Property DisplayColumns As New C1DisplayColumnCollection
    End Class

    Public Class C1DisplayColumnCollection
        Default Public ReadOnly Property Item(column As C1DataColumn) As C1DisplayColumn
            Get
                Return New C1DisplayColumn(column)
            End Get
        End Property
    End Class

    ''' <summary>How a column is shown: locked cells can't be edited, FetchStyle raises FetchCellStyle.</summary>
    Public Class C1DisplayColumn
        Private ReadOnly Colonna As C1DataColumn

        Friend Sub New(colonna As C1DataColumn)
            Me.Colonna = colonna
        End Sub

        Public Property Locked As Boolean
            Get
                Return Colonna.ReadOnly
            End Get
            Set(value As Boolean)
                Colonna.ReadOnly = value
            End Set
        End Property

        Public Property FetchStyle As Boolean
            Get
                Return Colonna.FetchStyle
            End Get
            Set(value As Boolean)
                Colonna.FetchStyle = value
            End Set
        End Property
    End Class

End Namespace
