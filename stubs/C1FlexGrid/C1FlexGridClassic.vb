' Stand-in for the C1FlexGrid Classic grid control (C1.Win.C1FlexGrid.Classic.C1FlexGridClassic),
' a commercial grid that cannot be had here. It is a real DataGridView with only the members that
' FrmFarmsSynchronise and FrmYearsSynchronise use, written from those callers.
' Grid coordinates follow the FlexGrid model: row 0 is the fixed heading row (the column headers),
' grid row r >= 1 is DataGridView row r - 1, and column c is DataGridView column c.
Namespace C1.Win.C1FlexGrid

    Public Enum SubtotalPositionEnum
        AboveData
    End Enum

    ''' <summary>Raised after the user sorts a column.</summary>
    Public Class SortColEventArgs
        Inherits EventArgs

        Public ReadOnly Property Col As Integer
        Public ReadOnly Property Order As SortOrder

        Public Sub New(ByVal col As Integer, ByVal order As SortOrder)
            Me.Col = col
            Me.Order = order
        End Sub
    End Class

    ''' <summary>Raised after the user resizes a column (Row is -1) or a row (Col is -1).</summary>
    Public Class RowColEventArgs
        Inherits EventArgs

        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Col As Integer

        Public Sub New(ByVal row As Integer, ByVal col As Integer)
            Me.Row = row
            Me.Col = col
        End Sub
    End Class

End Namespace

Namespace C1.Win.C1FlexGrid.Classic

    Public Enum OutlineBarSettings
        flexOutlineBarComplete
        flexOutlineBarSymbolsLeaf
    End Enum

    Public Enum GridStyleSettings
        flexGridNone
    End Enum

    Public Enum MergeSettings
        flexMergeSpill
    End Enum

    Public Enum AllowUserResizeSettings
        flexResizeColumns
    End Enum

    Public Enum SelModeSettings
        flexSelectionByRow
    End Enum

    Public Enum CellPropertySettings
        flexcpText
        flexcpFontBold
    End Enum

    Public Class C1FlexGridClassic
        Inherits DataGridView

        ''' <summary>Outline data kept on each DataGridViewRow's Tag, so it follows the row when sorted.</summary>
        Private Class RowInfo
            Public IsSubtotal As Boolean
            Public OutlineLevel As Integer
            ' Set just before a sort: the heading above the row, and the row's place.
            Public Group As Integer
            Public Position As Integer
        End Class

        ''' <summary>Sorts rows by one column within their headings; a heading stays above its rows.</summary>
        Private Class GroupSorter
            Implements System.Collections.IComparer

            Private ReadOnly mCol As Integer
            Private ReadOnly mDescending As Boolean

            Public Sub New(ByVal col As Integer, ByVal descending As Boolean)
                mCol = col
                mDescending = descending
            End Sub

            Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
                Dim a As DataGridViewRow = DirectCast(x, DataGridViewRow), b As DataGridViewRow = DirectCast(y, DataGridViewRow)
                Dim ia As RowInfo = InfoOf(a), ib As RowInfo = InfoOf(b)
                If ia.Group <> ib.Group Then Return ia.Group.CompareTo(ib.Group)
                If ia.IsSubtotal <> ib.IsSubtotal Then Return If(ia.IsSubtotal, -1, 1)
                Dim ta As String = CStr(a.Cells(mCol).Value), tb As String = CStr(b.Cells(mCol).Value)
                Dim result As Integer
                If IsNumeric(ta) AndAlso IsNumeric(tb) Then
                    result = CDbl(ta).CompareTo(CDbl(tb))
                Else
                    result = String.Compare(ta, tb, StringComparison.CurrentCultureIgnoreCase)
                End If
                If mDescending Then result = -result
                Return If(result <> 0, result, ia.Position.CompareTo(ib.Position))
            End Function
        End Class

        Private mGridLines As GridStyleSettings
        Private mAllowUserResizing As AllowUserResizeSettings
        Private mSelectionMode As SelModeSettings
        Private mExtendLastCol As Boolean
        ' Nonzero while this class changes widths itself, so only user resizes raise events.
        Private mProgrammatic As Integer
        ' The last visible column and its width before ExtendLastCol widened it.
        Private mBaseColumn As DataGridViewColumn
        Private mBaseWidth As Integer
        ' True while a click that did not land on the current cell is being raised.
        Private mClickOffCell As Boolean
        ' Current cell (Col, Row) last reported by RowColChange.
        Private mLastRowCol As Point = New Point(-1, -1)
        Private mKeepCurrentCell As Boolean
        Private mSortCol As Integer = -1
        Private mSortDescending As Boolean

        Public Event RowColChange As EventHandler
        Public Event AfterSort As EventHandler(Of C1.Win.C1FlexGrid.SortColEventArgs)
        Public Event AfterResizeColumn As EventHandler(Of C1.Win.C1FlexGrid.RowColEventArgs)
        Public Event AfterResizeRow As EventHandler(Of C1.Win.C1FlexGrid.RowColEventArgs)

        Public Sub New()
            AllowUserToAddRows = False
            AllowUserToDeleteRows = False
            AllowUserToResizeRows = False
            RowHeadersVisible = False
            MyBase.ReadOnly = True ' Text is not typed in; EditCell toggles the tick boxes.
            MultiSelect = False
            BackgroundColor = SystemColors.Window
            MyBase.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        End Sub

        ' ---- Designer and setup settings, most only kept ----

        Public Property AllowBigSelection As Boolean
        ''' <summary>
        ''' ColumnInfo and StyleInfo are stored as given and never applied. C1FlexGrid reads column
        ''' and style settings from these strings.
        ''' </summary>
        Public Property ColumnInfo As String
        Public Property GridColorFixed As Color
        ''' <summary>
        ''' MergeCells has no effect here, so long text is cut off at the cell edge. In C1FlexGrid,
        ''' flexMergeSpill lets such text run into empty neighbouring cells.
        ''' </summary>
        Public Property MergeCells As MergeSettings
        ''' <summary>
        ''' NodeClosedPicture, NodeOpenPicture, OutlineBar, OutlineCol, SubtotalPosition and
        ''' TreeColor are only stored, and no outline tree is drawn. C1FlexGrid uses them to draw
        ''' the tree and its expand and collapse buttons.
        ''' </summary>
        Public Property NodeClosedPicture As Image
        Public Property NodeOpenPicture As Image
        Public Property OutlineBar As OutlineBarSettings
        Public Property OutlineCol As Integer
        Public Property StyleInfo As String
        Public Property SubtotalPosition As C1.Win.C1FlexGrid.SubtotalPositionEnum
        Public Property TreeColor As Color

        Public Property AllowSelection As Boolean
            Get
                Return MultiSelect
            End Get
            Set(ByVal value As Boolean)
                MultiSelect = value
            End Set
        End Property

        Public Property AllowUserResizing As AllowUserResizeSettings
            Get
                Return mAllowUserResizing
            End Get
            Set(ByVal value As AllowUserResizeSettings)
                mAllowUserResizing = value
                AllowUserToResizeColumns = (value = AllowUserResizeSettings.flexResizeColumns)
                AllowUserToResizeRows = False
            End Set
        End Property

        Public Property GridLines As GridStyleSettings
            Get
                Return mGridLines
            End Get
            Set(ByVal value As GridStyleSettings)
                mGridLines = value
                CellBorderStyle = DataGridViewCellBorderStyle.None
            End Set
        End Property

        Public Shadows Property SelectionMode As SelModeSettings
            Get
                Return mSelectionMode
            End Get
            Set(ByVal value As SelModeSettings)
                mSelectionMode = value
                MyBase.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            End Set
        End Property

        ''' <summary>The last visible column is widened to fill the grid.</summary>
        Public Property ExtendLastCol As Boolean
            Get
                Return mExtendLastCol
            End Get
            Set(ByVal value As Boolean)
                mExtendLastCol = value
                ApplyExtendLastCol()
            End Set
        End Property

        ' ---- Size and cells ----

        ''' <summary>Row count including the fixed heading row 0.</summary>
        Public Shadows Property Rows As Integer
            Get
                Return MyBase.Rows.Count + 1
            End Get
            Set(ByVal value As Integer)
                Dim wanted As Integer = Math.Max(value - 1, 0)
                While MyBase.Rows.Count > wanted
                    MyBase.Rows.RemoveAt(MyBase.Rows.Count - 1)
                End While
                If MyBase.Rows.Count < wanted Then MyBase.Rows.Add(wanted - MyBase.Rows.Count)
            End Set
        End Property

        Public Property Cols As Integer
            Get
                Return Columns.Count
            End Get
            Set(ByVal value As Integer)
                mProgrammatic += 1
                While Columns.Count > value
                    Columns.RemoveAt(Columns.Count - 1)
                End While
                While Columns.Count < value
                    Columns.Add(New DataGridViewTextBoxColumn() With {.SortMode = DataGridViewColumnSortMode.Programmatic})
                End While
                mProgrammatic -= 1
                ApplyExtendLastCol()
            End Set
        End Property

        Public Property ColHidden(ByVal col As Integer) As Boolean
            Get
                Return Not Columns(col).Visible
            End Get
            Set(ByVal value As Boolean)
                Columns(col).Visible = Not value
                ApplyExtendLastCol()
            End Set
        End Property

        ''' <summary>GetType(Boolean) turns the column into tick boxes; the texts are kept.</summary>
        Public Property ColDataType(ByVal col As Integer) As Type
            Get
                If TypeOf Columns(col) Is DataGridViewCheckBoxColumn Then Return GetType(Boolean)
                Return If(Columns(col).ValueType, GetType(String))
            End Get
            Set(ByVal value As Type)
                If (value Is GetType(Boolean)) = (TypeOf Columns(col) Is DataGridViewCheckBoxColumn) Then
                    Columns(col).ValueType = value
                    Return
                End If
                Dim texts As New List(Of String)
                For r As Integer = 1 To Rows - 1
                    texts.Add(TextMatrix(r, col))
                Next
                Dim old As DataGridViewColumn = Columns(col)
                Dim column As DataGridViewColumn
                If value Is GetType(Boolean) Then
                    column = New DataGridViewCheckBoxColumn()
                Else
                    column = New DataGridViewTextBoxColumn()
                    column.ValueType = value
                End If
                column.SortMode = DataGridViewColumnSortMode.Programmatic
                column.HeaderText = old.HeaderText
                column.Visible = old.Visible
                column.Width = old.Width
                mProgrammatic += 1
                Columns.RemoveAt(col)
                Columns.Insert(col, column)
                mProgrammatic -= 1
                For r As Integer = 1 To Rows - 1
                    If IsSubtotal(r) Then ShowAsHeading(MyBase.Rows(r - 1))
                    TextMatrix(r, col) = texts(r - 1)
                Next
            End Set
        End Property

        ''' <summary>Cell text; a tick box reads "True" or "False".</summary>
        Public Property TextMatrix(ByVal row As Integer, ByVal col As Integer) As String
            Get
                If row = 0 Then Return Columns(col).HeaderText
                Dim v As Object = MyBase.Rows(row - 1).Cells(col).Value
                If v Is Nothing OrElse IsDBNull(v) Then Return ""
                If TypeOf v Is Boolean Then Return If(CBool(v), "True", "False")
                Return CStr(v)
            End Get
            Set(ByVal value As String)
                If row = 0 Then
                    Columns(col).HeaderText = value
                    Return
                End If
                Dim cell As DataGridViewCell = MyBase.Rows(row - 1).Cells(col)
                If TypeOf cell Is DataGridViewCheckBoxCell Then
                    Dim ticked As Boolean
                    If Boolean.TryParse(value, ticked) Then
                        cell.Value = ticked
                    ElseIf IsNumeric(value) Then
                        cell.Value = CDbl(value) <> 0
                    Else
                        cell.Value = Nothing
                    End If
                Else
                    cell.Value = value
                End If
            End Set
        End Property

        Public Property Cell(ByVal setting As CellPropertySettings, ByVal row As Integer, ByVal col As Integer) As Object
            Get
                If setting = CellPropertySettings.flexcpText Then Return TextMatrix(row, col)
                Dim f As Font = CellStyle(row, col).Font
                Return f IsNot Nothing AndAlso f.Bold
            End Get
            Set(ByVal value As Object)
                If setting = CellPropertySettings.flexcpText Then
                    TextMatrix(row, col) = CStr(value)
                    Return
                End If
                Dim style As DataGridViewCellStyle = CellStyle(row, col)
                Dim f As Font = If(style.Font, If(DefaultCellStyle.Font, Font))
                style.Font = New Font(f, If(CBool(value), f.Style Or FontStyle.Bold, f.Style And Not FontStyle.Bold))
            End Set
        End Property

        Private Function CellStyle(ByVal row As Integer, ByVal col As Integer) As DataGridViewCellStyle
            If row = 0 Then Return Columns(col).HeaderCell.Style
            Return MyBase.Rows(row - 1).Cells(col).Style
        End Function

        ''' <summary>Appends a row after the last; the tab-separated values fill columns 0, 1, ...</summary>
        Public Sub AddItem(ByVal item As String)
            Dim values() As String = item.Split(ControlChars.Tab)
            MyBase.Rows.Add()
            Dim r As Integer = Rows - 1
            For c As Integer = 0 To Math.Min(values.Length, Cols) - 1
                TextMatrix(r, c) = values(c)
            Next
        End Sub

        ' ---- Outline ----

        Private Function Info(ByVal row As Integer) As RowInfo
            Return InfoOf(MyBase.Rows(row - 1))
        End Function

        Private Shared Function InfoOf(ByVal gridRow As DataGridViewRow) As RowInfo
            If gridRow.Tag Is Nothing Then gridRow.Tag = New RowInfo()
            Return DirectCast(gridRow.Tag, RowInfo)
        End Function

        ''' <summary>A subtotal row is shown as a heading: shaded, with no tick boxes.</summary>
        Public Property IsSubtotal(ByVal row As Integer) As Boolean
            Get
                Return row > 0 AndAlso Info(row).IsSubtotal
            End Get
            Set(ByVal value As Boolean)
                Info(row).IsSubtotal = value
                If value Then ShowAsHeading(MyBase.Rows(row - 1))
            End Set
        End Property

        Private Sub ShowAsHeading(ByVal gridRow As DataGridViewRow)
            gridRow.DefaultCellStyle.BackColor = SystemColors.ControlLight
            For Each column As DataGridViewColumn In Columns
                If TypeOf gridRow.Cells(column.Index) Is DataGridViewCheckBoxCell Then
                    gridRow.Cells(column.Index) = New DataGridViewTextBoxCell()
                End If
            Next
        End Sub

        ''' <summary>
        ''' The outline level is only recorded on the row, and neither indenting nor node buttons
        ''' follow from it. In C1FlexGrid, levels set on subtotal rows build the outline tree that
        ''' the user can collapse.
        ''' </summary>
        Public Property RowOutlineLevel(ByVal row As Integer) As Integer
            Get
                Return If(row > 0, Info(row).OutlineLevel, 0)
            End Get
            Set(ByVal value As Integer)
                Info(row).OutlineLevel = value
            End Set
        End Property

        ''' <summary>All rows stay shown, so collapsing to a level changes nothing.</summary>
        Public Sub Outline(ByVal level As Integer)
        End Sub

        ''' <summary>Fits columns col1 to col2 to their contents plus extraSpace pixels.</summary>
        Public Sub AutoSizeCols(ByVal col1 As Integer, ByVal col2 As Integer, ByVal extraSpace As Integer)
            mProgrammatic += 1
            For c As Integer = col1 To col2
                If Columns(c).Visible Then
                    AutoResizeColumn(c, DataGridViewAutoSizeColumnMode.AllCells)
                    Columns(c).Width += extraSpace
                End If
            Next
            mProgrammatic -= 1
            mBaseColumn = Nothing
            ApplyExtendLastCol()
        End Sub

        Private Function LastVisibleColumn() As DataGridViewColumn
            For c As Integer = Columns.Count - 1 To 0 Step -1
                If Columns(c).Visible Then Return Columns(c)
            Next
            Return Nothing
        End Function

        Private Function FirstVisibleColumn() As Integer
            For c As Integer = 0 To Columns.Count - 1
                If Columns(c).Visible Then Return c
            Next
            Return -1
        End Function

        Private Sub ApplyExtendLastCol()
            Dim last As DataGridViewColumn = LastVisibleColumn()
            If Not mExtendLastCol OrElse last Is Nothing Then Return
            If last IsNot mBaseColumn Then
                mBaseColumn = last
                mBaseWidth = last.Width
            End If
            Dim others As Integer = 0
            For Each column As DataGridViewColumn In Columns
                If column.Visible AndAlso column IsNot last Then others += column.Width
            Next
            Dim room As Integer = ClientSize.Width - others - 2
            If VerticalScrollBar.Visible Then room -= VerticalScrollBar.Width
            mProgrammatic += 1
            last.Width = Math.Max(Math.Max(room, mBaseWidth), last.MinimumWidth)
            mProgrammatic -= 1
        End Sub

        ' ---- Current cell and editing ----

        ''' <summary>Grid row of the current cell, -1 when there is none; setting it selects that row.</summary>
        Public Property Row As Integer
            Get
                Return If(CurrentCell Is Nothing, -1, CurrentCell.RowIndex + 1)
            End Get
            Set(ByVal value As Integer)
                If value < 1 OrElse value >= Rows Then Throw New ArgumentOutOfRangeException("Row")
                Dim c As Integer = Col
                If c < 0 OrElse Not Columns(c).Visible Then c = FirstVisibleColumn()
                CurrentCell = MyBase.Rows(value - 1).Cells(c)
            End Set
        End Property

        ''' <summary>
        ''' Col is read-only here, so the cursor can only be moved to another column by setting
        ''' CurrentCell. In C1FlexGrid, Col can also be set.
        ''' </summary>
        Public ReadOnly Property Col As Integer
            Get
                Return If(CurrentCell Is Nothing, -1, CurrentCell.ColumnIndex)
            End Get
        End Property

        ''' <summary>Edits the current cell: a tick box (not on a heading row) changes its tick.</summary>
        Public Sub EditCell()
            If CurrentCell Is Nothing OrElse mClickOffCell Then Return
            If TypeOf CurrentCell Is DataGridViewCheckBoxCell Then
                TextMatrix(Row, Col) = If(TextMatrix(Row, Col) = "True", "False", "True")
            Else
                ' Because the constructor makes the grid read-only, BeginEdit opens no editor on a
                ' text cell, so only tick boxes change through EditCell. C1FlexGrid's EditCell
                ' opens the cell editor.
                BeginEdit(True)
            End If
        End Sub

        Protected Overrides Sub OnClick(ByVal e As EventArgs)
            ' A click on a heading or an empty area must not toggle the tick of the current row.
            Dim p As Point = PointToClient(MousePosition)
            Dim hit As HitTestInfo = HitTest(p.X, p.Y)
            mClickOffCell = CurrentCell Is Nothing OrElse hit.Type <> DataGridViewHitTestType.Cell _
                OrElse hit.RowIndex <> CurrentCell.RowIndex OrElse hit.ColumnIndex <> CurrentCell.ColumnIndex
            Try
                MyBase.OnClick(e)
            Finally
                mClickOffCell = False
            End Try
        End Sub

        Protected Overrides Sub OnCurrentCellChanged(ByVal e As EventArgs)
            MyBase.OnCurrentCellChanged(e)
            If Not mKeepCurrentCell Then RaiseRowColChange()
        End Sub

        Private Sub RaiseRowColChange()
            If CurrentCell Is Nothing Then Return
            Dim now As New Point(Col, Row)
            If now = mLastRowCol Then Return
            mLastRowCol = now
            RaiseEvent RowColChange(Me, EventArgs.Empty)
        End Sub

        ' Mono's DataGridView moves the current cell to the first row when its handle is made and
        ' when its binding context changes; the cell set by Row is put back.
        Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
            KeepCurrentCell(Sub() MyBase.OnHandleCreated(e))
        End Sub

        Protected Overrides Sub OnBindingContextChanged(ByVal e As EventArgs)
            KeepCurrentCell(Sub() MyBase.OnBindingContextChanged(e))
        End Sub

        Private Sub KeepCurrentCell(ByVal action As Action)
            Dim keep As Point = mLastRowCol
            mKeepCurrentCell = True
            Try
                action()
                If keep.Y >= 1 AndAlso keep.Y < Rows AndAlso keep.X < Cols AndAlso Columns(keep.X).Visible Then
                    CurrentCell = MyBase.Rows(keep.Y - 1).Cells(keep.X)
                End If
            Finally
                mKeepCurrentCell = False
            End Try
            RaiseRowColChange()
        End Sub

        ' ---- User sorting and resizing ----

        ''' <summary>A click on a column heading sorts by that column (again: the other way).</summary>
        Protected Overrides Sub OnColumnHeaderMouseClick(ByVal e As DataGridViewCellMouseEventArgs)
            MyBase.OnColumnHeaderMouseClick(e)
            If e.Button <> MouseButtons.Left OrElse e.ColumnIndex < 0 OrElse MyBase.Rows.Count = 0 Then Return
            mSortDescending = (e.ColumnIndex = mSortCol) AndAlso Not mSortDescending
            mSortCol = e.ColumnIndex
            Dim group As Integer = 0
            For Each gridRow As DataGridViewRow In MyBase.Rows
                Dim rowInfo As RowInfo = InfoOf(gridRow)
                If rowInfo.IsSubtotal Then group += 1
                rowInfo.Group = group
                rowInfo.Position = gridRow.Index
            Next
            Dim keepRow As DataGridViewRow = CurrentRow, keepCol As Integer = Col
            Sort(New GroupSorter(mSortCol, mSortDescending))
            If keepRow IsNot Nothing AndAlso keepRow.Index >= 0 Then CurrentCell = keepRow.Cells(keepCol)
            Dim order As SortOrder = If(mSortDescending, SortOrder.Descending, SortOrder.Ascending)
            For Each column As DataGridViewColumn In Columns
                column.HeaderCell.SortGlyphDirection = If(column.Index = mSortCol, order, SortOrder.None)
            Next
            RaiseRowColChange()
            RaiseEvent AfterSort(Me, New C1.Win.C1FlexGrid.SortColEventArgs(mSortCol, order))
        End Sub

        Protected Overrides Sub OnColumnWidthChanged(ByVal e As DataGridViewColumnEventArgs)
            MyBase.OnColumnWidthChanged(e)
            If mProgrammatic > 0 Then Return
            If e.Column Is mBaseColumn Then mBaseWidth = e.Column.Width
            RaiseEvent AfterResizeColumn(Me, New C1.Win.C1FlexGrid.RowColEventArgs(-1, e.Column.Index))
            ApplyExtendLastCol()
        End Sub

        Protected Overrides Sub OnRowHeightChanged(ByVal e As DataGridViewRowEventArgs)
            MyBase.OnRowHeightChanged(e)
            If mProgrammatic = 0 AndAlso AllowUserToResizeRows Then
                RaiseEvent AfterResizeRow(Me, New C1.Win.C1FlexGrid.RowColEventArgs(e.Row.Index + 1, -1))
            End If
        End Sub

        Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
            MyBase.OnSizeChanged(e)
            ApplyExtendLastCol()
        End Sub

    End Class

End Namespace
