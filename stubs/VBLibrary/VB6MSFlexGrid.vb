' Replacement for the VB6 compatibility runtime (VBLibrary): VB6MSFlexGrid, the MSFlexGrid of the
' session-information form, drawn by a DataGridView.

Imports System.ComponentModel
Imports System.Drawing

Namespace VBLibrary

    ''' <summary>
    ''' An MSFlexGrid: Rows x Cols text cells addressed by Row/Col (Text) or TextMatrix(r, c);
    ''' widths in twips. The first FixedRows rows and FixedCols columns are drawn as headings.
    ''' VB6 errors 30009/30010 for a row or column outside the grid.
    ''' </summary>
    Public Class VB6MSFlexGrid
        Inherits Control
        Implements ISupportInitialize

        Private ReadOnly _grid As New DataGridView
        Private _row As Integer
        Private _col As Integer
        Private _fixedRows As Integer = 1
        Private _fixedCols As Integer = 1
        Private _allowBigSelection As Boolean = True
        Private _highLight As MSFlexGridLib.HighLightSettings = CType(1, MSFlexGridLib.HighLightSettings)
        Private _selectionMode As MSFlexGridLib.SelectionModeSettings = CType(0, MSFlexGridLib.SelectionModeSettings)

        Public Sub New()
            MyBase.New()
            With _grid
                .Dock = DockStyle.Fill
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False
                .AllowUserToResizeRows = False
                .ReadOnly = True
                .RowHeadersVisible = False
                .ColumnHeadersVisible = False
                .MultiSelect = True
                .SelectionMode = DataGridViewSelectionMode.CellSelect
            End With
            Controls.Add(_grid)
            Cols = 2
            Rows = 2
            ApplyStyles()
        End Sub

        ''' <summary>The DataGridView that shows the grid.</summary>
        Public ReadOnly Property DataGridView As DataGridView
            Get
                Return _grid
            End Get
        End Property

        Public Property Rows As Integer
            Get
                Return _grid.RowCount
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then Err.Raise(30009)
                While _grid.RowCount < value
                    _grid.Rows.Add()
                End While
                While _grid.RowCount > value
                    _grid.Rows.RemoveAt(_grid.RowCount - 1)
                End While
                If _row >= value Then _row = Math.Max(value - 1, 0)
                ApplyStyles()
            End Set
        End Property

        Public Property Cols As Integer
            Get
                Return _grid.ColumnCount
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then Err.Raise(30010)
                While _grid.ColumnCount < value
                    Dim column As New DataGridViewTextBoxColumn
                    column.SortMode = DataGridViewColumnSortMode.NotSortable
                    column.Width = TwipsToPixels(960)
                    _grid.Columns.Add(column)
                End While
                While _grid.ColumnCount > value
                    _grid.Columns.RemoveAt(_grid.ColumnCount - 1)
                End While
                If _col >= value Then _col = Math.Max(value - 1, 0)
                ApplyStyles()
            End Set
        End Property

        ''' <summary>The current row.</summary>
        Public Property Row As Integer
            Get
                Return _row
            End Get
            Set(ByVal value As Integer)
                If value < 0 OrElse value >= Rows Then Err.Raise(30009, Nothing, "Invalid Row value")
                ' Only the stored index changes. The DataGridView's current cell and selection
                ' stay where they were, so RowSel can still report an old corner. In MSFlexGrid,
                ' by contrast, setting Row also resets RowSel to the new row.
                _row = value
            End Set
        End Property

        ''' <summary>The current column.</summary>
        Public Property Col As Integer
            Get
                Return _col
            End Get
            Set(ByVal value As Integer)
                If value < 0 OrElse value >= Cols Then Err.Raise(30010, Nothing, "Invalid Col value")
                _col = value
            End Set
        End Property

        ''' <summary>The other corner of the selected range, which starts at Row.</summary>
        Public Property RowSel As Integer
            Get
                Return SelectionCorner(True)
            End Get
            Set(ByVal value As Integer)
                If value < 0 OrElse value >= Rows Then Err.Raise(30009, Nothing, "Invalid Row value")
                SelectRange(value, SelectionCorner(False))
            End Set
        End Property

        ''' <summary>The other corner of the selected range, which starts at Col.</summary>
        Public Property ColSel As Integer
            Get
                Return SelectionCorner(False)
            End Get
            Set(ByVal value As Integer)
                If value < 0 OrElse value >= Cols Then Err.Raise(30010, Nothing, "Invalid Col value")
                SelectRange(SelectionCorner(True), value)
            End Set
        End Property

        ''' <summary>The text of the current cell (Row, Col).</summary>
        Public Overrides Property Text As String
            Get
                Return TextMatrix(_row, _col)
            End Get
            Set(ByVal value As String)
                TextMatrix(_row, _col) = value
            End Set
        End Property

        Public Property TextMatrix(ByVal Row As Integer, ByVal Col As Integer) As String
            Get
                Return CStr(Cell(Row, Col).Value & "")
            End Get
            Set(ByVal value As String)
                Cell(Row, Col).Value = value
            End Set
        End Property

        ''' <summary>Column width in twips; -1 restores the default width.</summary>
        Public WriteOnly Property ColWidth(ByVal Index As Integer) As Integer
            Set(ByVal value As Integer)
                ' ColWidth can only be set here, and a width cannot be read back. In MSFlexGrid,
                ' ColWidth, ColAlignment, FixedAlignment and CellAlignment can all be both read
                ' and written.
                If value < -1 Then Err.Raise(380)
                Column(Index).Width = TwipsToPixels(If(value = -1, 960, value))
            End Set
        End Property

        ''' <summary>Alignment of the non-fixed cells of column Index.</summary>
        Public WriteOnly Property ColAlignment(ByVal Index As Integer) As MSFlexGridLib.AlignmentSettings
            Set(ByVal value As MSFlexGridLib.AlignmentSettings)
                Dim alignment As DataGridViewContentAlignment = AlignmentOf(value)
                For r As Integer = _fixedRows To Rows - 1
                    Cell(r, Index).Style.Alignment = alignment
                Next
                Column(Index).DefaultCellStyle.Alignment = alignment
            End Set
        End Property

        ''' <summary>Alignment of the fixed (heading) cells of column Index.</summary>
        Public WriteOnly Property FixedAlignment(ByVal Index As Integer) As MSFlexGridLib.AlignmentSettings
            Set(ByVal value As MSFlexGridLib.AlignmentSettings)
                Dim alignment As DataGridViewContentAlignment = AlignmentOf(value)
                For r As Integer = 0 To Math.Min(_fixedRows, Rows) - 1
                    Cell(r, Index).Style.Alignment = alignment
                Next
            End Set
        End Property

        ''' <summary>Alignment of the current cell.</summary>
        Public WriteOnly Property CellAlignment As MSFlexGridLib.AlignmentSettings
            Set(ByVal value As MSFlexGridLib.AlignmentSettings)
                Cell(_row, _col).Style.Alignment = AlignmentOf(value)
            End Set
        End Property

        Public Property FixedRows As Integer
            Get
                Return _fixedRows
            End Get
            Set(ByVal value As Integer)
                If value < 0 OrElse value > Rows Then Err.Raise(30011)
                ' FixedRows and FixedCols only change the colours that ApplyStyles gives. The
                ' cells are not frozen, so they scroll away with the others, unlike MSFlexGrid's
                ' fixed rows and columns, which stay in view.
                _fixedRows = value
                ApplyStyles()
            End Set
        End Property

        Public Property FixedCols As Integer
            Get
                Return _fixedCols
            End Get
            Set(ByVal value As Integer)
                If value < 0 OrElse value > Cols Then Err.Raise(30012)
                _fixedCols = value
                ApplyStyles()
            End Set
        End Property

        ''' <summary>Kept only: a click on a heading selects nothing here.</summary>
        Public Property AllowBigSelection As Boolean
            Get
                Return _allowBigSelection
            End Get
            Set(ByVal value As Boolean)
                ' The value is stored but nothing reads it. In MSFlexGrid, True lets a click on a
                ' fixed heading select its whole row or column.
                _allowBigSelection = value
            End Set
        End Property

        ''' <summary>0 never highlights the selection; otherwise the selection is shown.</summary>
        Public Property HighLight As MSFlexGridLib.HighLightSettings
            Get
                Return _highLight
            End Get
            Set(ByVal value As MSFlexGridLib.HighLightSettings)
                _highLight = value
                ApplyStyles()
            End Set
        End Property

        ''' <summary>0 free, 1 whole rows, 2 whole columns.</summary>
        Public Property SelectionMode As MSFlexGridLib.SelectionModeSettings
            Get
                Return _selectionMode
            End Get
            Set(ByVal value As MSFlexGridLib.SelectionModeSettings)
                Select Case CInt(value)
                    Case 0 : _grid.SelectionMode = DataGridViewSelectionMode.CellSelect
                    Case 1 : _grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
                    Case 2 : _grid.SelectionMode = DataGridViewSelectionMode.FullColumnSelect
                    Case Else : Err.Raise(380)
                End Select
                _selectionMode = value
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Protected Overrides Sub OnBackColorChanged(ByVal e As EventArgs)
            MyBase.OnBackColorChanged(e)
            ApplyStyles()
        End Sub

        Protected Overrides Sub OnForeColorChanged(ByVal e As EventArgs)
            MyBase.OnForeColorChanged(e)
            ApplyStyles()
        End Sub

        Private Function Cell(ByVal r As Integer, ByVal c As Integer) As DataGridViewCell
            If r < 0 OrElse r >= Rows Then Err.Raise(30009, Nothing, "Invalid Row value")
            If c < 0 OrElse c >= Cols Then Err.Raise(30010, Nothing, "Invalid Col value")
            Return _grid.Rows(r).Cells(c)
        End Function

        Private Function Column(ByVal c As Integer) As DataGridViewColumn
            If c < 0 OrElse c >= Cols Then Err.Raise(30010, Nothing, "Invalid Col value")
            Return _grid.Columns(c)
        End Function

        ' Selects the cells from (Row, Col) to (toRow, toCol).
        Private Sub SelectRange(ByVal toRow As Integer, ByVal toCol As Integer)
            _grid.ClearSelection()
            For r As Integer = Math.Min(_row, toRow) To Math.Max(_row, toRow)
                For c As Integer = Math.Min(_col, toCol) To Math.Max(_col, toCol)
                    _grid.Rows(r).Cells(c).Selected = True
                Next
            Next
        End Sub

        ' The selected corner away from (Row, Col); (Row, Col) itself when nothing else is selected.
        Private Function SelectionCorner(ByVal ofRow As Boolean) As Integer
            Dim corner As Integer = If(ofRow, _row, _col)
            For Each selected As DataGridViewCell In _grid.SelectedCells
                Dim value As Integer = If(ofRow, selected.RowIndex, selected.ColumnIndex)
                Dim origin As Integer = If(ofRow, _row, _col)
                If Math.Abs(value - origin) > Math.Abs(corner - origin) Then corner = value
            Next
            Return corner
        End Function

        ' Fixed rows and columns look like headings; HighLight 0 hides the selection.
        Private Sub ApplyStyles()
            _grid.BackgroundColor = BackColor
            _grid.DefaultCellStyle.BackColor = BackColor
            _grid.DefaultCellStyle.ForeColor = ForeColor
            ' Only setting 0 is told apart. Setting 2 (flexHighlightWithFocus) shows the selection
            ' even when the grid has no focus, unlike MSFlexGrid, which hides it then.
            If _highLight = MSFlexGridLib.HighLightSettings.flexHighlightNever Then
                _grid.DefaultCellStyle.SelectionBackColor = BackColor
                _grid.DefaultCellStyle.SelectionForeColor = ForeColor
            Else
                _grid.DefaultCellStyle.SelectionBackColor = SystemColors.Highlight
                _grid.DefaultCellStyle.SelectionForeColor = SystemColors.HighlightText
            End If
            For r As Integer = 0 To _grid.RowCount - 1
                For c As Integer = 0 To _grid.ColumnCount - 1
                    Dim fixedCell As Boolean = r < _fixedRows OrElse c < _fixedCols
                    Dim style As DataGridViewCellStyle = _grid.Rows(r).Cells(c).Style
                    style.BackColor = If(fixedCell, SystemColors.Control, Color.Empty)
                    style.SelectionBackColor = If(fixedCell, SystemColors.Control, Color.Empty)
                    style.SelectionForeColor = If(fixedCell, SystemColors.ControlText, Color.Empty)
                Next
            Next
        End Sub

        Private Shared Function AlignmentOf(ByVal value As MSFlexGridLib.AlignmentSettings) As DataGridViewContentAlignment
            Select Case CInt(value)
                Case 0 : Return DataGridViewContentAlignment.TopLeft
                Case 1 : Return DataGridViewContentAlignment.MiddleLeft
                Case 2 : Return DataGridViewContentAlignment.BottomLeft
                Case 3 : Return DataGridViewContentAlignment.TopCenter
                Case 4 : Return DataGridViewContentAlignment.MiddleCenter
                Case 5 : Return DataGridViewContentAlignment.BottomCenter
                Case 6 : Return DataGridViewContentAlignment.TopRight
                Case 7 : Return DataGridViewContentAlignment.MiddleRight
                Case 8 : Return DataGridViewContentAlignment.BottomRight
                ' 9 is flexAlignGeneral, which MSFlexGrid treats as left for text and right for
                ' numbers. NotSet here leaves the cell to the inherited style, so numbers are not
                ' right-aligned.
                Case 9 : Return DataGridViewContentAlignment.NotSet
            End Select
            Err.Raise(380)
            Return DataGridViewContentAlignment.NotSet
        End Function

        Private Shared Function TwipsToPixels(ByVal twips As Integer) As Integer
            Return CInt(twips / VisualBasic6_Support.Screen6.TwipsPerPixelX)
        End Function

    End Class

End Namespace
