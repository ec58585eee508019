' Stand-in for the commercial grid library C1.Win.C1TrueDBGrid, written from what this project calls:
' one WinForms DataGridView per shown split, side by side, all bound through the grid's BindingContext.

Namespace C1.Win.C1TrueDBGrid

    Public Enum AlignHorzEnum
        Near
        Center
        Far
    End Enum
    Public Enum ScrollBarStyleEnum
        Automatic
        None
        ''' <summary>
        ''' Always is handled the same as Automatic in this stub, because LayoutSplits only switches
        ''' the DataGridView's bar on, and that bar still shows only when the rows overflow; in
        ''' C1TrueDBGrid, Always keeps the bar shown at all times.
        ''' </summary>
        Always
    End Enum
    Public Enum SizeModeEnum
        Scalable
        NumberOfColumns
    End Enum
    Public Enum MarqueeEnum
        DottedCellBorder
        HighlightRow
    End Enum
    Public Enum ColumnMergeEnum
        None
        Free
    End Enum

    ''' <summary>Colours of a cell; wrapping of a display column; alignment of a split caption.</summary>
    Public Class Style
        Friend Changed As Action
        Private _wrap As Boolean
        Private _align As AlignHorzEnum
        Public Property ForeColor As Color
        Public Property BackColor As Color
        Public Property WrapText As Boolean
            Get
                Return _wrap
            End Get
            Set(value As Boolean)
                _wrap = value : Changed?.Invoke()
            End Set
        End Property
        Public Property HorizontalAlignment As AlignHorzEnum
            Get
                Return _align
            End Get
            Set(value As AlignHorzEnum)
                _align = value : Changed?.Invoke()
            End Set
        End Property
    End Class

    Public Class FetchCellStyleEventArgs
        Inherits EventArgs
        Public ReadOnly Property Row As Integer
        ''' <summary>Index of the column in the grid's Columns.</summary>
        Public ReadOnly Property Col As Integer
        Public ReadOnly Property CellStyle As Style
        Public Sub New(row As Integer, col As Integer, cellStyle As Style)
            Me.Row = row : Me.Col = col : Me.CellStyle = cellStyle
        End Sub
    End Class

    Public Class BeforeColUpdateEventArgs
        Inherits EventArgs
        ''' <summary>Index of the column in the grid's Columns.</summary>
        Public ReadOnly Property ColIndex As Integer
        Public ReadOnly Property Column As C1DataColumn
        Public ReadOnly Property OldValue As Object
        ''' <summary>True puts OldValue back into the cell.</summary>
        Public Property Cancel As Boolean
        Public Sub New(colIndex As Integer, column As C1DataColumn, oldValue As Object)
            Me.ColIndex = colIndex : Me.Column = column : Me.OldValue = oldValue
        End Sub
    End Class

    ''' <summary>A field of the bound list; Value is its value in the current row (or DBNull).</summary>
    Public Class C1DataColumn
        Friend Grid As C1TrueDBGrid
        Private _field As String = ""
        Private _caption As String = ""
        Public Property DataField As String
            Get
                Return _field
            End Get
            Set(value As String)
                _field = If(value, "") : Grid?.MarkDirty()
            End Set
        End Property
        Public Property Caption As String
            Get
                Return _caption
            End Get
            Set(value As String)
                _caption = If(value, "") : Grid?.MarkDirty()
            End Set
        End Property
        Public Property Value As Object
            Get
                If Grid Is Nothing Then Return DBNull.Value
                Return Grid.GetValue(-1, _field)
            End Get
            Set(value As Object)
                Grid?.SetCurrentValue(_field, value)
            End Set
        End Property
    End Class

    Public Class C1DataColumnCollection
        Inherits Collection(Of C1DataColumn)
        Private ReadOnly _grid As C1TrueDBGrid
        Friend Sub New(grid As C1TrueDBGrid)
            _grid = grid
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As C1DataColumn)
            MyBase.InsertItem(index, item)
            item.Grid = _grid : _grid.MarkDirty()
        End Sub
        Protected Overrides Sub RemoveItem(index As Integer)
            _grid.Forget(Me(index))
            MyBase.RemoveItem(index)
            _grid.MarkDirty()
        End Sub
        Protected Overrides Sub ClearItems()
            For Each c As C1DataColumn In Me.ToList()
                _grid.Forget(c)
            Next
            MyBase.ClearItems()
            _grid.MarkDirty()
        End Sub
    End Class

    ''' <summary>How a column shows in one split. Every change rebuilds the grid.</summary>
    Public Class C1DisplayColumn
        Private ReadOnly _grid As C1TrueDBGrid
        Private _visible As Boolean = True, _locked, _fetch As Boolean
        Private _width As Integer = 100
        Private _merge As ColumnMergeEnum
        Public ReadOnly Property Style As New Style
        Friend Sub New(grid As C1TrueDBGrid)
            _grid = grid : Style.Changed = AddressOf grid.MarkDirty
        End Sub
        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                _visible = value : _grid.MarkDirty()
            End Set
        End Property
        Public Property Width As Integer
            Get
                Return _width
            End Get
            Set(value As Integer)
                _width = value : _grid.MarkDirty()
            End Set
        End Property
        Public Property Locked As Boolean
            Get
                Return _locked
            End Get
            Set(value As Boolean)
                _locked = value : _grid.MarkDirty()
            End Set
        End Property
        Public Property FetchStyle As Boolean
            Get
                Return _fetch
            End Get
            Set(value As Boolean)
                _fetch = value : _grid.MarkDirty()
            End Set
        End Property
        Public Property Merge As ColumnMergeEnum
            Get
                Return _merge
            End Get
            Set(value As ColumnMergeEnum)
                _merge = value : _grid.MarkDirty()
            End Set
        End Property
    End Class

    ''' <summary>A band of the grid with its own caption and view of the columns.</summary>
    Public Class Split
        Friend ReadOnly Grid As C1TrueDBGrid
        Friend View As DataGridView
        Friend Head As Label
        Friend ReadOnly Display As New Dictionary(Of C1DataColumn, C1DisplayColumn)
        Private _caption As String = ""
        Private _captionHeight As Integer = -1, _size As Integer = 1
        Private _marquee As MarqueeEnum
        Public ReadOnly Property CaptionStyle As New Style
        Public ReadOnly Property VScrollBar As New Util.SBar
        Public ReadOnly Property HScrollBar As New Util.SBar
        ''' <summary>Kept only: a split is as wide as its columns.</summary>
        Public Property SplitSizeMode As SizeModeEnum
        Public Property MinWidth As Integer
        Friend Sub New(grid As C1TrueDBGrid)
            Me.Grid = grid
            CaptionStyle.Changed = AddressOf grid.MarkDirty
        End Sub
        Public Property Caption As String
            Get
                Return _caption
            End Get
            Set(value As String)
                _caption = If(value, "") : Grid.MarkDirty()
            End Set
        End Property
        ''' <summary>The grid's RowHeight until set.</summary>
        Public Property CaptionHeight As Integer
            Get
                Return If(_captionHeight >= 0, _captionHeight, Grid.RowHeight)
            End Get
            Set(value As Integer)
                _captionHeight = value : Grid.MarkDirty()
            End Set
        End Property
        ''' <summary>0 hides the split; any other value shows it.</summary>
        Public Property SplitSize As Integer
            Get
                Return _size
            End Get
            Set(value As Integer)
                _size = value : Grid.MarkDirty()
            End Set
        End Property
        Public Property MarqueeStyle As MarqueeEnum
            Get
                Return _marquee
            End Get
            Set(value As MarqueeEnum)
                _marquee = value : Grid.MarkDirty()
            End Set
        End Property
        Public ReadOnly Property DisplayColumns(column As C1DataColumn) As C1DisplayColumn
            Get
                Dim d As C1DisplayColumn = Nothing
                If Not Display.TryGetValue(column, d) Then
                    d = New C1DisplayColumn(Grid)
                    Display(column) = d
                End If
                Return d
            End Get
        End Property
    End Class

    Public Class SplitCollection
        Inherits ReadOnlyCollection(Of Split)
        Friend Sub New(list As IList(Of Split))
            MyBase.New(list)
        End Sub
        ''' <summary>Splits side by side: all of them.</summary>
        Public ReadOnly Property ColCount As Integer
            Get
                Return Count
            End Get
        End Property
    End Class

    Namespace Util
        ''' <summary>A split's scroll bar: None hides it at the next rebuild.</summary>
        Public Class SBar
            Public Property Style As ScrollBarStyleEnum
        End Class
    End Namespace

    ''' <summary>
    ''' Changes only mark the grid dirty; its DataGridViews are rebuilt when it is or becomes visible,
    ''' on its next paint, or on Refresh, so that many hidden grids stay cheap to set up.
    ''' </summary>
    Public Class C1TrueDBGrid
        Inherits UserControl

        Private ReadOnly _splitList As New List(Of Split)
        Private _source As Object
        Private _member As String = ""
        Private _table As DataTable
        Private _rowHeight As Integer
        ''' <summary>Above 0 while the grid itself writes values: no BeforeColUpdate then.</summary>
        Private _busy As Integer
        ''' <summary>First row shown by every split.</summary>
        Private _top As Integer
        Private _dirty As Boolean = True, _building, _posted, _syncing As Boolean
        Private _addNew As Boolean, _colMove As Boolean = True
        Private _oldRow As DataRow, _oldField As String, _oldValue As Object

        Public ReadOnly Property Columns As C1DataColumnCollection
        Public ReadOnly Property Splits As SplitCollection
        ''' <summary>Kept only.</summary>
        Public Property AllowColSelect As Boolean = True

        Public Event FetchCellStyle(sender As Object, e As FetchCellStyleEventArgs)
        Public Event BeforeColUpdate(sender As Object, e As BeforeColUpdateEventArgs)

        ''' <summary>With its own BindingContext and a single border.</summary>
        Public Sub New()
            BindingContext = New BindingContext()
            BorderStyle = BorderStyle.FixedSingle
            Columns = New C1DataColumnCollection(Me)
            _splitList.Add(New Split(Me))
            Splits = New SplitCollection(_splitList)
        End Sub

        Public Sub InsertHorizontalSplit(index As Integer)
            _splitList.Insert(Math.Max(0, Math.Min(index, _splitList.Count)), New Split(Me))
            MarkDirty()
        End Sub

        ''' <summary>Binds a DataTable or a DataView (dataMember ""); the columns stay.</summary>
        Public Sub SetDataBinding(dataSource As Object, dataMember As String, holdFields As Boolean)
            Manager?.EndCurrentEdit()
            If _table IsNot Nothing Then RemoveHandler _table.ColumnChanging, AddressOf TableColumnChanging
            _source = dataSource : _member = If(dataMember, "")
            _table = If(TryCast(dataSource, DataTable), TryCast(dataSource, DataView)?.Table)
            If _table IsNot Nothing Then AddHandler _table.ColumnChanging, AddressOf TableColumnChanging
            MarkDirty()
        End Sub

        ''' <summary>The bound DataTable or DataView; Nothing unbinds.</summary>
        Public Property DataSource As Object
            Get
                Return _source
            End Get
            Set(value As Object)
                SetDataBinding(value, "", True)
            End Set
        End Property

        Public Property AllowAddNew As Boolean
            Get
                Return _addNew
            End Get
            Set(value As Boolean)
                _addNew = value : MarkDirty()
            End Set
        End Property
        Public Property AllowColMove As Boolean
            Get
                Return _colMove
            End Get
            Set(value As Boolean)
                _colMove = value : MarkDirty()
            End Set
        End Property
        ''' <summary>Height of each data row and of the column-header row.</summary>
        Public Property RowHeight As Integer
            Get
                Return If(_rowHeight > 0, _rowHeight, Font.Height + 9)
            End Get
            Set(value As Integer)
                _rowHeight = value : MarkDirty()
            End Set
        End Property

        ''' <summary>Value at a row of the list as shown, in the field of Columns(col), or DBNull.</summary>
        Default Public ReadOnly Property Item(row As Integer, col As Integer) As Object
            Get
                Return GetValue(row, Columns(col).DataField)
            End Get
        End Property

        Protected Overridable Sub OnBeforeColUpdate(e As BeforeColUpdateEventArgs)
            RaiseEvent BeforeColUpdate(Me, e)
        End Sub

        Public Overrides Sub Refresh()
            EnsureBuilt()
            MyBase.Refresh()
        End Sub

#Region " Data "
        Private ReadOnly Property Manager As CurrencyManager
            Get
                If _source Is Nothing Then Return Nothing
                Return TryCast(BindingContext(_source, _member), CurrencyManager)
            End Get
        End Property

        Private Function Field(name As String) As PropertyDescriptor
            Dim cm As CurrencyManager = Manager
            If cm Is Nothing OrElse String.IsNullOrEmpty(name) Then Return Nothing
            Return cm.GetItemProperties().Find(name, True)
        End Function

        ''' <summary>The value of a field at a row of the list; row -1 is the current row.</summary>
        Friend Function GetValue(row As Integer, name As String) As Object
            Dim p As PropertyDescriptor = Field(name)
            If p Is Nothing Then Return DBNull.Value
            Dim cm As CurrencyManager = Manager
            If row = -1 Then row = cm.Position
            If row < 0 OrElse row >= cm.List.Count Then Return DBNull.Value
            Return If(p.GetValue(cm.List(row)), DBNull.Value)
        End Function

        Friend Sub SetCurrentValue(name As String, value As Object)
            Dim p As PropertyDescriptor = Field(name), cm As CurrencyManager = Manager
            If p Is Nothing OrElse cm.Position < 0 OrElse cm.Position >= cm.Count Then Return
            _busy += 1
            Try
                p.SetValue(cm.Current, If(value, DBNull.Value))
            Finally
                _busy -= 1
            End Try
            InvalidateViews()
        End Sub

        Private Sub TableColumnChanging(sender As Object, e As DataColumnChangeEventArgs)
            If _busy > 0 Then Return
            _oldRow = e.Row : _oldField = e.Column.ColumnName
            Try
                _oldValue = e.Row(e.Column)
            Catch ex As Exception
                _oldValue = DBNull.Value
            End Try
        End Sub
#End Region

#Region " Views "
        Friend Sub Forget(column As C1DataColumn)
            column.Grid = Nothing
            For Each s As Split In _splitList
                s.Display.Remove(column)
            Next
        End Sub

        Friend Sub MarkDirty()
            _dirty = True
            If Not _posted AndAlso IsHandleCreated AndAlso Visible Then
                _posted = True
                BeginInvoke(New MethodInvoker(AddressOf PostedBuild))
            End If
        End Sub

        Private Sub PostedBuild()
            _posted = False
            If Not IsDisposed Then EnsureBuilt()
        End Sub

        Private Sub EnsureBuilt()
            If _dirty AndAlso Not _building Then Build()
        End Sub

        Private Sub InvalidateViews()
            For Each s As Split In _splitList
                s.View?.Invalidate()
            Next
        End Sub

        Private Sub Build()
            _dirty = False : _building = True : _busy += 1 : _top = 0
            SuspendLayout()
            Try
                For Each c As Control In Controls.Cast(Of Control).ToList()
                    c.Dispose()
                Next
                For Each s As Split In _splitList
                    s.View = Nothing : s.Head = Nothing
                    Dim shown As List(Of C1DataColumn) = Columns.Where(Function(c) s.DisplayColumns(c).Visible AndAlso s.DisplayColumns(c).Width > 0).ToList()
                    If s.SplitSize = 0 OrElse shown.Count = 0 Then Continue For
                    Dim highlight As Boolean = s.MarqueeStyle = MarqueeEnum.HighlightRow
                    Dim g As New DataGridView With {.Tag = s, .AutoGenerateColumns = False, .RowHeadersVisible = False,
                        .AllowUserToAddRows = _addNew, .AllowUserToDeleteRows = False, .AllowUserToOrderColumns = _colMove,
                        .AllowUserToResizeRows = False, .AllowUserToResizeColumns = False, .MultiSelect = False,
                        .BorderStyle = BorderStyle.None, .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing,
                        .SelectionMode = If(highlight, DataGridViewSelectionMode.FullRowSelect, DataGridViewSelectionMode.CellSelect)}
                    g.ColumnHeadersHeight = RowHeight
                    g.RowTemplate.Height = RowHeight
                    If Not highlight Then
                        ' The dotted-border marquee: the current cell keeps its colours.
                        g.DefaultCellStyle.SelectionBackColor = SystemColors.Window
                        g.DefaultCellStyle.SelectionForeColor = SystemColors.WindowText
                    End If
                    For Each c As C1DataColumn In shown
                        Dim d As C1DisplayColumn = s.DisplayColumns(c)
                        Dim gc As New DataGridViewTextBoxColumn With {.Tag = c, .HeaderText = c.Caption, .MinimumWidth = 2,
                            .Width = Math.Max(2, d.Width), .ReadOnly = d.Locked, .SortMode = DataGridViewColumnSortMode.NotSortable}
                        If Field(c.DataField) IsNot Nothing Then gc.DataPropertyName = c.DataField
                        If d.Style.WrapText Then gc.DefaultCellStyle.WrapMode = DataGridViewTriState.True
                        g.Columns.Add(gc)
                    Next
                    AddHandler g.CellFormatting, AddressOf ViewCellFormatting
                    AddHandler g.CellValueChanged, AddressOf ViewCellValueChanged
                    AddHandler g.DataError, AddressOf ViewDataError
                    AddHandler g.EditingControlShowing, AddressOf ViewEditing
                    AddHandler g.Scroll, AddressOf ViewMoved
                    AddHandler g.Paint, AddressOf ViewMoved
                    Controls.Add(g)
                    If Manager IsNot Nothing Then
                        g.DataSource = _source
                        If _member.Length > 0 Then g.DataMember = _member
                    End If
                    s.View = g
                Next
                Dim shownSplits As List(Of Split) = _splitList.Where(Function(s) s.View IsNot Nothing).ToList()
                If shownSplits.Any(Function(s) s.Caption.Length > 0) Then
                    For Each s As Split In shownSplits
                        s.Head = New Label With {.Text = s.Caption, .BorderStyle = BorderStyle.FixedSingle, .AutoSize = False,
                            .TextAlign = {ContentAlignment.MiddleLeft, ContentAlignment.MiddleCenter, ContentAlignment.MiddleRight}(s.CaptionStyle.HorizontalAlignment)}
                        Controls.Add(s.Head)
                    Next
                End If
            Finally
                _building = False : _busy -= 1
                ResumeLayout(False)
            End Try
            LayoutSplits()
        End Sub

        ''' <summary>
        ''' Side by side under the caption band: each split exactly as wide as its columns, the last
        ''' one the rest of the control, and the only one with a vertical scroll bar.
        ''' </summary>
        Private Sub LayoutSplits()
            Dim shown As List(Of Split) = _splitList.Where(Function(s) s.View IsNot Nothing).ToList()
            Dim band As Integer = If(shown.Any(Function(s) s.Head IsNot Nothing), shown.Max(Function(s) s.CaptionHeight), 0)
            Dim x As Integer = 0
            For i As Integer = 0 To shown.Count - 1
                Dim s As Split = shown(i), last As Boolean = i = shown.Count - 1
                Dim w As Integer = s.View.Columns.Cast(Of DataGridViewColumn).Sum(Function(c) c.Width)
                If last Then w = Math.Max(1, ClientSize.Width - x)
                s.View.ScrollBars = If(Not last, ScrollBars.None,
                    If(s.VScrollBar.Style = ScrollBarStyleEnum.None, ScrollBars.None, ScrollBars.Vertical) Or
                    If(s.HScrollBar.Style = ScrollBarStyleEnum.None, ScrollBars.None, ScrollBars.Horizontal))
                s.Head?.SetBounds(Math.Max(0, x - 1), 0, w + Math.Min(1, x), band)
                s.View.SetBounds(x, band, w, Math.Max(1, ClientSize.Height - band))
                x += w
            Next
        End Sub

        Protected Overrides Sub OnVisibleChanged(e As EventArgs)
            If Visible Then EnsureBuilt()
            MyBase.OnVisibleChanged(e)
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            EnsureBuilt()
            MyBase.OnPaint(e)
        End Sub

        Protected Overrides Sub OnResize(e As EventArgs)
            MyBase.OnResize(e)
            If Not _dirty Then LayoutSplits()
        End Sub

        Protected Overrides Sub OnFontChanged(e As EventArgs)
            MyBase.OnFontChanged(e)
            MarkDirty()
        End Sub

        Private Sub ViewCellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs)
            Dim g As DataGridView = CType(sender, DataGridView), cm As CurrencyManager = Manager
            If _dirty OrElse e.RowIndex < 0 OrElse e.ColumnIndex < 0 OrElse cm Is Nothing OrElse e.RowIndex >= cm.List.Count Then Return
            Dim s As Split = CType(g.Tag, Split), c As C1DataColumn = CType(g.Columns(e.ColumnIndex).Tag, C1DataColumn)
            Dim ci As Integer = Columns.IndexOf(c), d As C1DisplayColumn = s.DisplayColumns(c)
            If ci < 0 Then Return
            ' Free only blanks a cell whose value equals the one in the row above. The cells stay
            ' separate boxes with their own borders, while C1TrueDBGrid draws such a run as one
            ' merged cell.
            If d.Merge = ColumnMergeEnum.Free AndAlso e.RowIndex > 0 AndAlso Equals(Item(e.RowIndex - 1, ci), Item(e.RowIndex, ci)) Then
                e.Value = "" : e.FormattingApplied = True
            End If
            If Not d.FetchStyle Then Return
            Dim st As New Style With {.ForeColor = e.CellStyle.ForeColor, .BackColor = e.CellStyle.BackColor}
            RaiseEvent FetchCellStyle(Me, New FetchCellStyleEventArgs(e.RowIndex, ci, st))
            e.CellStyle.ForeColor = st.ForeColor : e.CellStyle.BackColor = st.BackColor
            If s.MarqueeStyle <> MarqueeEnum.HighlightRow Then
                e.CellStyle.SelectionForeColor = st.ForeColor : e.CellStyle.SelectionBackColor = st.BackColor
            End If
        End Sub

        ''' <summary>
        ''' Under mono a window waiting in a DoEvents loop gets no dialog keys, so Enter and Tab would
        ''' not end an edit: the editing box ends it itself and moves to the next cell.
        ''' </summary>
        Private Sub ViewEditing(sender As Object, e As DataGridViewEditingControlShowingEventArgs)
            RemoveHandler e.Control.KeyDown, AddressOf EditKeyDown
            AddHandler e.Control.KeyDown, AddressOf EditKeyDown
        End Sub

        Private Sub EditKeyDown(sender As Object, e As KeyEventArgs)
            If e.KeyCode <> Keys.Enter AndAlso e.KeyCode <> Keys.Tab Then Return
            Dim g As DataGridView = CType(sender, IDataGridViewEditingControl).EditingControlDataGridView
            g.EndEdit()
            Dim c As DataGridViewCell = g.CurrentCell
            If c IsNot Nothing AndAlso c.ColumnIndex < g.ColumnCount - 1 Then g.CurrentCell = g(c.ColumnIndex + 1, c.RowIndex)
        End Sub

        ''' <summary>
        ''' A committed edit, by the user or by code through a cell's Value: the new value is in the
        ''' row, which becomes the current one; then BeforeColUpdate, then the row is committed.
        ''' </summary>
        Private Sub ViewCellValueChanged(sender As Object, e As DataGridViewCellEventArgs)
            If _busy > 0 OrElse e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
            Dim c As C1DataColumn = TryCast(CType(sender, DataGridView).Columns(e.ColumnIndex).Tag, C1DataColumn)
            Dim cm As CurrencyManager = Manager, ci As Integer = Columns.IndexOf(c)
            If ci < 0 OrElse Field(c.DataField) Is Nothing OrElse e.RowIndex >= cm.Count Then Return
            _busy += 1
            Try
                If cm.Position <> e.RowIndex Then cm.Position = e.RowIndex
                Dim old As Object = DBNull.Value, drv As DataRowView = TryCast(cm.Current, DataRowView)
                If drv IsNot Nothing AndAlso drv.Row Is _oldRow AndAlso String.Equals(_oldField, c.DataField, StringComparison.OrdinalIgnoreCase) Then old = _oldValue
                Dim a As New BeforeColUpdateEventArgs(ci, c, old)
                OnBeforeColUpdate(a)
                If a.Cancel Then c.Value = a.OldValue
                cm.EndCurrentEdit()
            Finally
                _busy -= 1 : _oldRow = Nothing
            End Try
            InvalidateViews()
        End Sub

        ''' <summary>Text that can't be parsed for the column's type is dropped quietly.</summary>
        Private Sub ViewDataError(sender As Object, e As DataGridViewDataErrorEventArgs)
            e.ThrowException = False
            Dim g As DataGridView = CType(sender, DataGridView)
            If g.IsCurrentCellInEditMode Then g.CancelEdit()
        End Sub

        ''' <summary>
        ''' A split that scrolled, or whose FirstDisplayedScrollingRowIndex was set, brings the others
        ''' to the same first row. Mono's DataGridView keeps that property as a plain field, scrolls
        ''' only on its vertical bar's Scroll event and tells its position by VerticalScrollingOffset,
        ''' so under mono the bar's event is raised as well.
        ''' </summary>
        Private Sub ViewMoved(sender As Object, e As EventArgs)
            Dim g As DataGridView = CType(sender, DataGridView), top As Integer = g.FirstDisplayedScrollingRowIndex
            If BarScroll IsNot Nothing AndAlso (top = _top OrElse top < 0) Then top = g.VerticalScrollingOffset \ Math.Max(1, g.RowTemplate.Height)
            If Not _syncing AndAlso Not _building AndAlso top >= 0 AndAlso top <> _top Then ScrollAll(top)
        End Sub

        Private Shared ReadOnly BarScroll As Reflection.MethodInfo = If(Type.GetType("Mono.Runtime") Is Nothing, Nothing,
            GetType(ScrollBar).GetMethod("OnScroll", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance))

        ''' <summary>Shows row top first in every split.</summary>
        Private Sub ScrollAll(top As Integer)
            _top = top : _syncing = True
            Try
                For Each s As Split In _splitList
                    Dim g As DataGridView = s.View
                    If g Is Nothing OrElse g.RowCount = 0 Then Continue For
                    Dim row As Integer = Math.Max(0, Math.Min(top, g.RowCount - 1))
                    g.FirstDisplayedScrollingRowIndex = row
                    Dim bar As VScrollBar = g.Controls.OfType(Of VScrollBar)().FirstOrDefault()
                    If BarScroll Is Nothing OrElse bar Is Nothing Then Continue For
                    Dim offset As Integer = row * g.RowTemplate.Height
                    bar.Value = Math.Max(bar.Minimum, Math.Min(offset, bar.Maximum))
                    BarScroll.Invoke(bar, {New ScrollEventArgs(ScrollEventType.ThumbPosition, offset, ScrollOrientation.VerticalScroll)})
                Next
            Finally
                _syncing = False
            End Try
        End Sub
#End Region

    End Class

End Namespace
