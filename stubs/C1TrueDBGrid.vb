' Stand-in for the ComponentOne TrueDBGrid (outside code, not available here): only the members
' this program calls, built on a DataGridView below a band that draws the split captions.
Namespace C1.Win.C1TrueDBGrid

    ''' <summary>
    ''' A grid of C1DataColumns grouped in Splits. SetDataBinding binds and builds one
    ''' DataGridView column per column visible in a split, split by split; Rebind rebuilds those
    ''' columns after captions, widths or visibility changed. Each split's caption is drawn above
    ''' the range of its columns.
    ''' </summary>
    Public Class C1TrueDBGrid
        Inherits UserControl

        Public ReadOnly Property Grid As New DataGridView
        Public ReadOnly Property Columns As C1DataColumnCollection
        Public ReadOnly Property Splits As New SplitCollection
        Public ReadOnly Property HScrollBar As GridScrollBar
        Public ReadOnly Property VScrollBar As GridScrollBar
        ''' <summary>Stored only.</summary>
        Public Property AllowColSelect As Boolean = True

        Public Event ButtonClick(sender As Object, e As ColEventArgs)
        Public Event BeforeColUpdate(sender As Object, e As BeforeColUpdateEventArgs)

        Private ReadOnly _band As New CaptionBand
        Private _source As Object
        Private _member As String = ""
        Private _list As System.ComponentModel.IBindingList
        Private _allowAddNew As Boolean
        ' The blank row offered for a new record (see SyncPending).
        Private _pending As DataRowView
        Private _marquee As MarqueeEnum = MarqueeEnum.DottedCellBorder
        Private Shared ReadOnly NoImage As New Bitmap(1, 1)

        Public Sub New()
            Columns = New C1DataColumnCollection(Me)
            Splits.Add(New Split(Me))
            HScrollBar = New GridScrollBar(AddressOf ApplyScrollBars)
            VScrollBar = New GridScrollBar(AddressOf ApplyScrollBars)
            With Grid
                .Dock = DockStyle.Fill
                .BorderStyle = BorderStyle.None
                .AutoGenerateColumns = False
                .SelectionMode = DataGridViewSelectionMode.CellSelect
                .MultiSelect = False
                .AllowUserToResizeRows = False
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False
                .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
                .ColumnHeadersHeight = 18
            End With
            _band.Dock = DockStyle.Top
            _band.Height = 0
            Controls.Add(Grid)
            Controls.Add(_band)
            BorderStyle = BorderStyle.FixedSingle
            AddHandler _band.Paint, AddressOf PaintBand
            AddHandler Grid.Scroll, AddressOf InvalidateBand
            AddHandler Grid.Resize, AddressOf InvalidateBand
            AddHandler Grid.RowHeadersWidthChanged, AddressOf InvalidateBand
            AddHandler Grid.ColumnDisplayIndexChanged, AddressOf InvalidateBand
            AddHandler Grid.ColumnWidthChanged, AddressOf Grid_ColumnWidthChanged
            AddHandler Grid.CellFormatting, AddressOf Grid_CellFormatting
            AddHandler Grid.CellClick, AddressOf Grid_CellClick
            AddHandler Grid.CellValidating, AddressOf Grid_CellValidating
            AddHandler Grid.CellValueChanged, AddressOf Grid_CellValueChanged
            AddHandler Grid.DataError, AddressOf Grid_DataError
            AddHandler Grid.EditingControlShowing, AddressOf Grid_EditingControlShowing
        End Sub

#Region " Settings "

        ''' <summary>A blank row at the end takes a new record.</summary>
        Public Property AllowAddNew As Boolean
            Get
                Return _allowAddNew
            End Get
            Set(value As Boolean)
                _allowAddNew = value
                SyncPending()
            End Set
        End Property

        Public Property AllowDelete As Boolean
            Get
                Return Grid.AllowUserToDeleteRows
            End Get
            Set(value As Boolean)
                Grid.AllowUserToDeleteRows = value
            End Set
        End Property

        Public Property AllowColMove As Boolean
            Get
                Return Grid.AllowUserToOrderColumns
            End Get
            Set(value As Boolean)
                Grid.AllowUserToOrderColumns = value
            End Set
        End Property

        ''' <summary>HighlightRow selects the whole current row; the other styles select a cell.</summary>
        Public Property MarqueeStyle As MarqueeEnum
            Get
                Return _marquee
            End Get
            Set(value As MarqueeEnum)
                _marquee = value
                If value = MarqueeEnum.HighlightRow Then
                    Grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
                    If Grid.CurrentRow IsNot Nothing Then Grid.CurrentRow.Selected = True
                Else
                    Grid.SelectionMode = DataGridViewSelectionMode.CellSelect
                End If
            End Set
        End Property

        Public Property RowHeight As Integer
            Get
                Return Grid.RowTemplate.Height
            End Get
            Set(value As Integer)
                Grid.RowTemplate.Height = value
                For Each r As DataGridViewRow In Grid.Rows
                    r.Height = value
                Next
            End Set
        End Property

        ''' <summary>Row headers shown.</summary>
        Public Property RecordSelectors As Boolean
            Get
                Return Grid.RowHeadersVisible
            End Get
            Set(value As Boolean)
                Grid.RowHeadersVisible = value
            End Set
        End Property

        Public Property RecordSelectorWidth As Integer
            Get
                Return Grid.RowHeadersWidth
            End Get
            Set(value As Integer)
                Grid.RowHeadersWidth = value
            End Set
        End Property

        ''' <summary>Data rows shown, without the new-row placeholder.</summary>
        Public ReadOnly Property RowCount As Integer
            Get
                Dim cm As CurrencyManager = Manager()
                Return If(cm Is Nothing, Grid.Rows.Count, cm.Count) - If(HasPending(), 1, 0)
            End Get
        End Property

        ''' <summary>Index of the current row.</summary>
        Public ReadOnly Property Row As Integer
            Get
                Dim cm As CurrencyManager = Manager()
                Return If(cm Is Nothing, Grid.CurrentCellAddress.Y, cm.Position)
            End Get
        End Property

        ''' <summary>Index in Columns of the current cell's column; -1 when there is none.</summary>
        Public ReadOnly Property Col As Integer
            Get
                Dim d As C1DisplayColumn = If(Grid.CurrentCell Is Nothing, Nothing, DisplayOf(Grid.CurrentCell.OwningColumn))
                Return If(d Is Nothing, -1, Columns.IndexOf(d.DataColumn))
            End Get
        End Property

        ''' <summary>Deletes the current row from the bound data.</summary>
        Public Sub Delete()
            Dim cm As CurrencyManager = Manager()
            If cm IsNot Nothing AndAlso cm.Position >= 0 Then cm.RemoveAt(cm.Position)
        End Sub

        Public Sub InsertHorizontalSplit(index As Integer)
            Splits.Insert(index, New Split(Me))
            UpdateCaptionBand()
        End Sub

        Private Sub ApplyScrollBars()
            If HScrollBar Is Nothing OrElse VScrollBar Is Nothing Then Return
            Dim h As Boolean = HScrollBar.Style <> ScrollBarStyleEnum.None
            Dim v As Boolean = VScrollBar.Style <> ScrollBarStyleEnum.None
            Grid.ScrollBars = If(h, If(v, ScrollBars.Both, ScrollBars.Horizontal), If(v, ScrollBars.Vertical, ScrollBars.None))
        End Sub

#End Region

#Region " Binding and columns "

        ''' <summary>Binds to a DataTable or DataView and builds the grid's columns.</summary>
        Public Sub SetDataBinding(source As Object, member As String, holdFields As Boolean)
            If BindingContext Is Nothing Then BindingContext = New BindingContext()
            If HasPending() Then _pending.CancelEdit()
            _pending = Nothing
            If _list IsNot Nothing Then RemoveHandler _list.ListChanged, AddressOf List_ListChanged
            Grid.DataSource = Nothing
            _source = source
            _member = If(member, "")
            Rebind()
            Grid.DataMember = _member
            Grid.DataSource = source
            _list = TryCast(Manager()?.List, System.ComponentModel.IBindingList)
            If _list IsNot Nothing Then AddHandler _list.ListChanged, AddressOf List_ListChanged
            SyncPending()
        End Sub

        ''' <summary>Rebuilds the grid's columns from Columns, Splits and their display settings.</summary>
        Public Sub Rebind()
            ' Mono drops the rows with the columns, so the source is detached and set again.
            Dim cm As CurrencyManager = Manager()
            Dim position As Integer = If(cm Is Nothing, -1, cm.Position)
            Dim source As Object = Grid.DataSource
            Grid.DataSource = Nothing
            Grid.Columns.Clear()
            For Each sp As Split In Splits
                For Each c As C1DataColumn In Columns
                    Dim d As C1DisplayColumn = sp.DisplayColumns(c)
                    If d.Visible Then Grid.Columns.Add(MakeColumn(d))
                Next
            Next
            If source IsNot Nothing Then
                Grid.DataSource = source
                If position >= 0 AndAlso position < cm.Count Then cm.Position = position
            End If
            UpdateCaptionBand()
        End Sub

        Private Shared Function MakeColumn(d As C1DisplayColumn) As DataGridViewColumn
            Dim c As C1DataColumn = d.DataColumn
            Dim col As DataGridViewColumn
            If d.Button OrElse d.ButtonAlways Then
                col = New DataGridViewImageColumn With {.ReadOnly = True}
            ElseIf c.ValueItems.Presentation = PresentationEnum.CheckBox Then
                col = New DataGridViewCheckBoxColumn With {.DataPropertyName = c.DataField}
            ElseIf c.ValueItems.Values.Any(Function(v) TypeOf v.DisplayValue Is Image) Then
                col = New DataGridViewImageColumn With {.DataPropertyName = c.DataField, .ReadOnly = True}
            Else
                Dim t As New DataGridViewTextBoxColumn With {.DataPropertyName = c.DataField, .CellTemplate = New TextCell}
                If c.DataWidth > 0 Then t.MaxInputLength = c.DataWidth
                col = t
            End If
            col.Tag = d
            col.HeaderText = c.Caption
            col.SortMode = DataGridViewColumnSortMode.NotSortable
            If d.Width > 0 Then col.Width = d.Width
            If d.Locked Then col.ReadOnly = True
            col.DefaultCellStyle.Format = If(c.NumberFormat = "Short Date", "d", c.NumberFormat)
            Select Case d.Style.HorizontalAlignment
                Case AlignHorzEnum.Near, AlignHorzEnum.Justify : col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                Case AlignHorzEnum.Center : col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                Case AlignHorzEnum.Far : col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            End Select
            Return col
        End Function

        ''' <summary>
        ''' A text cell whose emptied text stores a null value. (Mono's grid hands "" to the number or
        ''' date converter, which fails, and keeps the cell in edit: the user could not leave it.)
        ''' </summary>
        Private Class TextCell
            Inherits DataGridViewTextBoxCell

            Public Overrides Function ParseFormattedValue(formattedValue As Object, cellStyle As DataGridViewCellStyle, formattedValueTypeConverter As System.ComponentModel.TypeConverter, valueTypeConverter As System.ComponentModel.TypeConverter) As Object
                If ValueType IsNot GetType(String) AndAlso TypeOf formattedValue Is String AndAlso String.IsNullOrWhiteSpace(CStr(formattedValue)) Then Return DBNull.Value
                Return MyBase.ParseFormattedValue(formattedValue, cellStyle, formattedValueTypeConverter, valueTypeConverter)
            End Function
        End Class

        Private Shared Function DisplayOf(col As DataGridViewColumn) As C1DisplayColumn
            Return TryCast(col.Tag, C1DisplayColumn)
        End Function

        Private Shared Function IsButton(d As C1DisplayColumn) As Boolean
            Return d IsNot Nothing AndAlso (d.Button OrElse d.ButtonAlways)
        End Function

        Private Function Manager() As CurrencyManager
            If _source Is Nothing OrElse Grid.BindingContext Is Nothing Then Return Nothing
            Return TryCast(Grid.BindingContext(_source, _member), CurrencyManager)
        End Function

        ''' <summary>
        ''' Commits the cell being edited and the current row into the data source; a refused value
        ''' gives way to the old one.
        ''' </summary>
        Public Sub UpdateData()
            If Not Grid.EndEdit() Then Grid.CancelEdit()
            Dim cm As CurrencyManager = Manager()
            If cm IsNot Nothing AndAlso cm.Position >= 0 AndAlso Not (HasPending() AndAlso cm.Current Is _pending AndAlso IsBlank(_pending.Row)) Then cm.EndCurrentEdit()
            Grid.Invalidate()
        End Sub

#End Region

#Region " New row "

        ' The DataGridView's own new row is off: under Mono it adds rows to a DataView several
        ' times over. Instead, while AllowAddNew is on, the list gets one blank row (AddNew) that
        ' is committed like any row when the user leaves it; an untouched one is dropped again.

        Private Function HasPending() As Boolean
            Return _pending IsNot Nothing AndAlso _pending.IsNew
        End Function

        Private Function IsPendingRow(rowIndex As Integer) As Boolean
            Return HasPending() AndAlso Grid.Rows(rowIndex).DataBoundItem Is _pending
        End Function

        Private Shared Function IsBlank(row As DataRow) As Boolean
            Return row.Table.Columns.Cast(Of DataColumn)().All(Function(c) c.AutoIncrement OrElse Object.Equals(row(c), c.DefaultValue))
        End Function

        Private Sub SyncPending()
            If _allowAddNew Then
                If Not HasPending() AndAlso _list IsNot Nothing AndAlso _list.AllowNew Then _pending = TryCast(_list.AddNew(), DataRowView)
            ElseIf HasPending() Then
                _pending.CancelEdit()
                _pending = Nothing
            End If
        End Sub

        Private Sub List_ListChanged(sender As Object, e As System.ComponentModel.ListChangedEventArgs)
            If _pending Is Nothing OrElse _pending.IsNew Then Return
            ' The blank row was committed (or cancelled): drop it when nothing was typed, and offer
            ' a new one once the grid has finished moving.
            Dim row As DataRow = _pending.Row
            _pending = Nothing
            Dim tidy As Action = Sub()
                                     If row.RowState = DataRowState.Added AndAlso IsBlank(row) Then row.Delete()
                                     ' Mono's grid adds the committed row a second time: rebuild its rows.
                                     Dim cm As CurrencyManager = Manager()
                                     If cm IsNot Nothing Then
                                         Dim at As Point = Grid.CurrentCellAddress
                                         cm.Refresh()
                                         If at.X >= 0 AndAlso at.X < Grid.Columns.Count AndAlso at.Y >= 0 AndAlso at.Y < Grid.Rows.Count Then Grid.CurrentCell = Grid(at.X, at.Y)
                                     End If
                                     SyncPending()
                                 End Sub
            If Grid.IsHandleCreated Then Grid.BeginInvoke(tidy) Else tidy()
        End Sub

        ''' <summary>
        ''' A value typed into the blank row makes it a record, with a new blank row below it, as in
        ''' the C1 grid: the user can go on to the next record without leaving the grid.
        ''' </summary>
        Private Sub Grid_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs)
            If e.RowIndex < 0 OrElse Not IsPendingRow(e.RowIndex) OrElse IsBlank(_pending.Row) Then Return
            Dim row As DataRowView = _pending
            Dim commit As Action = Sub() If row.IsNew Then row.EndEdit()
            If Grid.IsHandleCreated Then Grid.BeginInvoke(commit) Else commit()
        End Sub

#End Region

#Region " Current row values "

        Private Function CurrentItem() As DataRowView
            Dim r As DataGridViewRow = Grid.CurrentRow
            If r IsNot Nothing Then Return TryCast(r.DataBoundItem, DataRowView)
            Dim cm As CurrencyManager = Manager()
            If cm IsNot Nothing AndAlso cm.Position >= 0 AndAlso cm.Position < cm.Count Then Return TryCast(cm.Current, DataRowView)
            Return Nothing
        End Function

        Private Shared Function HasField(drv As DataRowView, c As C1DataColumn) As Boolean
            Return drv IsNot Nothing AndAlso Not String.IsNullOrEmpty(c.DataField) AndAlso drv.Row.Table.Columns.Contains(c.DataField)
        End Function

        Private Function CurrentCellOf(c As C1DataColumn) As DataGridViewCell
            Dim r As DataGridViewRow = Grid.CurrentRow
            If r Is Nothing Then Return Nothing
            For Each col As DataGridViewColumn In Grid.Columns
                Dim d As C1DisplayColumn = DisplayOf(col)
                If d IsNot Nothing AndAlso d.DataColumn Is c Then Return r.Cells(col.Index)
            Next
            Return Nothing
        End Function

        ''' <summary>The text being edited in the column's current cell, else the text it shows.</summary>
        Friend Function GetColumnText(c As C1DataColumn) As String
            Dim cell As DataGridViewCell = CurrentCellOf(c)
            If cell Is Nothing Then Return ""
            If cell.IsInEditMode AndAlso Grid.EditingControl IsNot Nothing Then Return Grid.EditingControl.Text
            Return Convert.ToString(cell.FormattedValue)
        End Function

        Friend Function GetColumnValue(c As C1DataColumn) As Object
            Dim drv As DataRowView = CurrentItem()
            If HasField(drv, c) Then Return drv(c.DataField)
            Dim cell As DataGridViewCell = CurrentCellOf(c)
            If cell Is Nothing OrElse cell.Value Is Nothing Then Return DBNull.Value
            Return cell.Value
        End Function

        ''' <summary>Writes into the current row; UpdateData (or leaving the row) commits it.</summary>
        Friend Sub SetColumnValue(c As C1DataColumn, value As Object)
            If value Is Nothing Then value = DBNull.Value
            Dim drv As DataRowView = CurrentItem()
            If HasField(drv, c) Then
                drv.BeginEdit()
                drv(c.DataField) = value
            Else
                Dim cell As DataGridViewCell = CurrentCellOf(c)
                If cell IsNot Nothing Then cell.Value = value
            End If
            Grid.Invalidate()
        End Sub

#End Region

#Region " Grid events "

        ''' <summary>
        ''' An edited cell is about to be committed: raises BeforeColUpdate when its value changed.
        ''' (Mono passes the parsed value here and .NET the formatted one, so both are compared.)
        ''' </summary>
        Private Sub Grid_CellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs)
            If Not Grid.IsCurrentCellInEditMode OrElse e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
            Dim cell As DataGridViewCell = Grid(e.ColumnIndex, e.RowIndex)
            If Object.Equals(e.FormattedValue, cell.Value) OrElse Object.Equals(e.FormattedValue, cell.FormattedValue) Then Return
            Dim d As C1DisplayColumn = DisplayOf(cell.OwningColumn)
            If d Is Nothing Then Return
            Dim args As New BeforeColUpdateEventArgs(d)
            OnBeforeColUpdate(args)
            If args.Cancel Then
                ' Keep the cell, then put its old value back once validation is over.
                e.Cancel = True
                If Grid.IsHandleCreated Then Grid.BeginInvoke(New Action(Sub()
                                                                            Grid.CancelEdit()
                                                                            Grid.Focus()
                                                                        End Sub))
            End If
        End Sub

        Protected Overridable Sub OnBeforeColUpdate(e As BeforeColUpdateEventArgs)
            RaiseEvent BeforeColUpdate(Me, e)
        End Sub

        ''' <summary>A value the cell can't take is refused: the cell gets its old value back.</summary>
        Private Sub Grid_DataError(sender As Object, e As DataGridViewDataErrorEventArgs)
            e.ThrowException = False
            If Grid.IsCurrentCellInEditMode Then Grid.CancelEdit()
            e.Cancel = False
            Grid.Focus()
        End Sub

        ''' <summary>Keys typed into a cell reach the grid's KeyPress, as in the C1 grid.</summary>
        Private Sub Grid_EditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs)
            RemoveHandler e.Control.KeyPress, AddressOf Editor_KeyPress
            AddHandler e.Control.KeyPress, AddressOf Editor_KeyPress
        End Sub

        Private Sub Editor_KeyPress(sender As Object, e As KeyPressEventArgs)
            OnKeyPress(e)
        End Sub

        Private Sub Grid_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs)
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
            Dim col As DataGridViewColumn = Grid.Columns(e.ColumnIndex)
            Dim d As C1DisplayColumn = DisplayOf(col)
            If d Is Nothing Then Return
            If IsButton(d) Then
                e.Value = If(IsPendingRow(e.RowIndex), Nothing, d.Style.ForegroundImage)
            ElseIf d.DataColumn.ValueItems.Presentation = PresentationEnum.Normal AndAlso d.DataColumn.ValueItems.Values.Count > 0 Then
                Dim key As String = Convert.ToString(e.Value)
                Dim item As ValueItem = d.DataColumn.ValueItems.Values.FirstOrDefault(Function(v) Convert.ToString(v.Value) = key)
                If TypeOf col Is DataGridViewImageColumn Then
                    e.Value = If(item Is Nothing, Nothing, TryCast(item.DisplayValue, Image))
                ElseIf item IsNot Nothing AndAlso TypeOf item.DisplayValue Is String Then
                    e.Value = item.DisplayValue
                Else
                    Return
                End If
            Else
                Return
            End If
            If e.Value Is Nothing Then e.Value = NoImage
            e.FormattingApplied = True
        End Sub

        Private Sub Grid_CellClick(sender As Object, e As DataGridViewCellEventArgs)
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 OrElse IsPendingRow(e.RowIndex) Then Return
            Dim d As C1DisplayColumn = DisplayOf(Grid.Columns(e.ColumnIndex))
            If Not IsButton(d) Then Return
            Dim cell As DataGridViewCell = Grid(e.ColumnIndex, e.RowIndex)
            If Grid.CurrentCell IsNot cell Then Grid.CurrentCell = cell
            RaiseEvent ButtonClick(Me, New ColEventArgs(d))
        End Sub

        Private Sub Grid_ColumnWidthChanged(sender As Object, e As DataGridViewColumnEventArgs)
            Dim d As C1DisplayColumn = DisplayOf(e.Column)
            If d IsNot Nothing Then d.Width = e.Column.Width
            _band.Invalidate()
        End Sub

#End Region

#Region " Caption band "

        ''' <summary>The band is as high as the highest split caption, or 0 when no split has one.</summary>
        Friend Sub UpdateCaptionBand()
            Dim h As Integer = 0
            If Splits.Any(Function(s) s.Caption <> "") Then h = Splits.Max(Function(s) s.CaptionHeight)
            _band.Height = h
            _band.Invalidate()
        End Sub

        Private Sub InvalidateBand(sender As Object, e As EventArgs)
            _band.Invalidate()
        End Sub

        Private Sub PaintBand(sender As Object, e As PaintEventArgs)
            Dim g As Graphics = e.Graphics
            Dim h As Integer = _band.Height
            g.Clear(SystemColors.Control)
            ' Left and right edge of each split's visible columns, in grid coordinates.
            Dim lefts(Splits.Count - 1), rights(Splits.Count - 1) As Integer
            For i As Integer = 0 To Splits.Count - 1
                lefts(i) = Integer.MaxValue
                rights(i) = Integer.MinValue
            Next
            Dim rowHeader As Integer = If(Grid.RowHeadersVisible, Grid.RowHeadersWidth, 0)
            Dim cols As List(Of DataGridViewColumn) = Grid.Columns.Cast(Of DataGridViewColumn)().Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex).ToList()
            ' Left edge of the first column, found from the first one displayed (Mono scrolls by
            ' whole columns, so HorizontalScrollingOffset does not tell where they are drawn).
            Dim x As Integer = rowHeader
            Dim before As Integer = 0
            For Each col As DataGridViewColumn In cols
                Dim r As Rectangle = Grid.GetColumnDisplayRectangle(col.Index, False)
                If r.Width > 0 Then
                    x = r.X - before
                    Exit For
                End If
                before += col.Width
            Next
            For Each col As DataGridViewColumn In cols
                Dim d As C1DisplayColumn = DisplayOf(col)
                Dim s As Integer = If(d Is Nothing, -1, Splits.IndexOf(d.OwnerSplit))
                If s >= 0 Then
                    lefts(s) = Math.Min(lefts(s), x)
                    rights(s) = Math.Max(rights(s), x + col.Width)
                End If
                x += col.Width
            Next
            Dim font As Font = If(Grid.ColumnHeadersDefaultCellStyle.Font, Grid.Font)
            Using pen As New Pen(SystemColors.ControlDark), brush As New SolidBrush(Grid.ColumnHeadersDefaultCellStyle.ForeColor), sf As New StringFormat()
                sf.LineAlignment = StringAlignment.Center
                For i As Integer = 0 To Splits.Count - 1
                    If rights(i) <= lefts(i) Then Continue For
                    Dim r As New Rectangle(lefts(i), 0, rights(i) - lefts(i) - 1, h - 1)
                    g.DrawRectangle(pen, r)
                    Select Case Splits(i).CaptionStyle.HorizontalAlignment
                        Case AlignHorzEnum.Near : sf.Alignment = StringAlignment.Near
                        Case AlignHorzEnum.Far : sf.Alignment = StringAlignment.Far
                        Case Else : sf.Alignment = StringAlignment.Center
                    End Select
                    g.DrawString(Splits(i).Caption, font, brush, New RectangleF(r.X + 2, r.Y, r.Width - 4, r.Height), sf)
                Next
                If rowHeader > 0 Then
                    g.FillRectangle(SystemBrushes.Control, 0, 0, rowHeader, h)
                    g.DrawRectangle(pen, 0, 0, rowHeader - 1, h - 1)
                End If
            End Using
        End Sub

        Private Class CaptionBand
            Inherits Panel

            Public Sub New()
                DoubleBuffered = True
                ResizeRedraw = True
            End Sub
        End Class

#End Region

    End Class

End Namespace
