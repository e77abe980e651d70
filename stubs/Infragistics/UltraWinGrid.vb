' Stand-in for the Infragistics WinForms library (commercial, served by no registry):
' namespace Infragistics.Win.UltraWinGrid — a grid bound to a DataTable, DataView or DataSet,
' with a band per table and relation, drawn by itself. Only the members that COM_Kit calls are here.

Namespace Infragistics.Win.UltraWinGrid

    Public Enum ChildRow
        First
        Last
    End Enum

    Public Enum SiblingRow
        First
        Last
        [Next]
        Previous
    End Enum

    Public Enum RowSelectorHeaderStyle
        [Default]
        None
        SeparateElement
        ExtendFirstColumn
    End Enum

    Public Enum RowConnectorStyle
        [Default]
        None
    End Enum

    Public Enum AllowColMoving
        [Default]
        NotAllowed
    End Enum

    Public Enum AllowColSizing
        [Default]
        None
    End Enum

    Public Enum RowSizing
        [Default]
        Fixed
        Free
        AutoFixed
        AutoFree
    End Enum

    Public Enum HeaderClickAction
        [Default]
        ExternalSortMulti
    End Enum

    Public Class InitializeLayoutEventArgs
        Inherits EventArgs
        Public Sub New(ByVal layout As UltraGridLayout)
            Me.Layout = layout
        End Sub
        Public ReadOnly Property Layout As UltraGridLayout
    End Class

    ''' <summary>Settings shared by all bands of a grid.</summary>
    Public Class UltraGridOverride
        Public ReadOnly Property HeaderAppearance As New Appearance
        Public ReadOnly Property RowSelectorAppearance As New Appearance
        Public ReadOnly Property CellAppearance As New Appearance
        Public ReadOnly Property RowAppearance As New Appearance
        Public Property RowSelectorHeaderStyle As RowSelectorHeaderStyle
        Public Property BorderStyleHeader As UIElementBorderStyle
        Public Property BorderStyleRow As UIElementBorderStyle
        Public Property BorderStyleCell As UIElementBorderStyle
        ' The grid moves and sizes no column by mouse, whatever these two say.
        Public Property AllowColMoving As AllowColMoving
        Public Property AllowColSizing As AllowColSizing
        ''' <summary>0 or less: the cell font's height plus a margin.</summary>
        Public Property DefaultRowHeight As Integer
        ''' <summary>Fixed and Free keep every row at the default height; the others also fit
        ''' the text of multi-line cells.</summary>
        Public Property RowSizing As RowSizing
        Public Property RowSelectors As DefaultableBoolean
        ' A header click sorts nothing here: the sort is left to the caller, as ExternalSortMulti asks.
        Public Property HeaderClickAction As HeaderClickAction
    End Class

    ''' <summary>The strip above the headers that invites grouping (grouping itself is not done here).</summary>
    Public Class GroupByBox
        Public Property Hidden As Boolean
        Public Property Prompt As String = "Drag a column header here to group by that column."
        Public ReadOnly Property PromptAppearance As New Appearance
    End Class

    ''' <summary>The bands, rows and look of one grid.</summary>
    Public Class UltraGridLayout
        Friend Sub New(ByVal grid As UltraGrid)
            Me.Grid = grid
        End Sub
        Friend ReadOnly Grid As UltraGrid
        Public ReadOnly Property Bands As New BandsCollection
        Public Property Rows As RowsCollection
            Get
                Return _rows
            End Get
            Friend Set(ByVal value As RowsCollection)
                _rows = value
            End Set
        End Property
        Private _rows As New RowsCollection
        Public ReadOnly Property Override As New UltraGridOverride
        Public ReadOnly Property Appearance As New Appearance
        Public ReadOnly Property CaptionAppearance As New Appearance
        Public ReadOnly Property GroupByBox As New GroupByBox
        Public Property BorderStyle As UIElementBorderStyle
        Public Property BorderStyleCaption As UIElementBorderStyle
        ' Child rows are drawn indented, without connector lines.
        Public Property RowConnectorStyle As RowConnectorStyle
        ' The grid has one scroll region of each kind.
        Public Property MaxColScrollRegions As Integer = 1
        Public Property MaxRowScrollRegions As Integer = 1
    End Class

    Public Class BandsCollection
        Inherits ObjectModel.Collection(Of UltraGridBand)
    End Class

    ''' <summary>Items found by index or by key (ignoring case).</summary>
    Public MustInherit Class KeyedItemsCollection(Of T As Class)
        Inherits ObjectModel.Collection(Of T)

        Protected MustOverride Function KeyOf(ByVal item As T) As String

        Default Public Overloads ReadOnly Property Item(ByVal key As String) As T
            Get
                Dim x As T = Find(key)
                If x Is Nothing Then Throw New ArgumentException("No item with key '" & key & "'.", "key")
                Return x
            End Get
        End Property

        Public Function Exists(ByVal key As String) As Boolean
            Return Find(key) IsNot Nothing
        End Function

        Private Function Find(ByVal key As String) As T
            For Each x As T In Me
                If String.Equals(KeyOf(x), key, StringComparison.OrdinalIgnoreCase) Then Return x
            Next
            Return Nothing
        End Function
    End Class

    ''' <summary>The columns of a band, keyed by their keys.</summary>
    Public Class ColumnsCollection
        Inherits KeyedItemsCollection(Of UltraGridColumn)

        Protected Overrides Function KeyOf(ByVal item As UltraGridColumn) As String
            Return item.Key
        End Function
    End Class

    ''' <summary>The rows of one band under one parent row (or the grid's top rows).</summary>
    Public Class RowsCollection
        Inherits ObjectModel.Collection(Of UltraGridRow)
    End Class

    ''' <summary>The cells of a row, keyed by their columns' keys.</summary>
    Public Class CellsCollection
        Inherits KeyedItemsCollection(Of UltraGridCell)

        Protected Overrides Function KeyOf(ByVal item As UltraGridCell) As String
            Return item.Column.Key
        End Function
    End Class

    ''' <summary>One table of the data source: the top table, or the child table of a relation.</summary>
    Public Class UltraGridBand
        Friend Sub New(ByVal layout As UltraGridLayout, ByVal key As String, ByVal relation As DataRelation)
            Me.Layout = layout
            Me.Key = key
            Me.Relation = relation
        End Sub
        Public ReadOnly Property Layout As UltraGridLayout
        Public ReadOnly Property Key As String
        Friend ReadOnly Relation As DataRelation
        Friend ReadOnly ChildBands As New List(Of UltraGridBand)
        Public ReadOnly Property Columns As New ColumnsCollection
        ''' <summary>How far this band's rows are drawn right of its parent band's.</summary>
        Public Property Indentation As Integer = 20
        Public Property ColHeaderLines As Integer = 1

        Public ReadOnly Property Index As Integer
            Get
                Return Layout.Bands.IndexOf(Me)
            End Get
        End Property

        ''' <summary>The columns not hidden, in their visible order.</summary>
        Friend Function ShownColumns() As List(Of UltraGridColumn)
            Dim l As New List(Of UltraGridColumn)
            For Each c As UltraGridColumn In Columns
                If Not c.Hidden Then l.Add(c)
            Next
            l.Sort(Function(a, b) a.Header.VisiblePosition.CompareTo(b.Header.VisiblePosition))
            Return l
        End Function

        Public Overrides Function ToString() As String
            Return Key
        End Function
    End Class

    Public Class ColumnHeader
        Friend Sub New(ByVal column As UltraGridColumn)
            Me.Column = column
            Caption = column.Key
        End Sub
        Public ReadOnly Property Column As UltraGridColumn
        Public Property Caption As String
        Public ReadOnly Property Appearance As New Appearance
        Friend Position As Integer

        ''' <summary>The column's place among its band's columns; setting it moves the column
        ''' there and renumbers the others.</summary>
        Public Property VisiblePosition As Integer
            Get
                Return Position
            End Get
            Set(ByVal value As Integer)
                Dim order As New List(Of UltraGridColumn)(Column.Band.Columns)
                order.Sort(Function(a, b) a.Header.Position.CompareTo(b.Header.Position))
                order.Remove(Column)
                order.Insert(Math.Max(0, Math.Min(value, order.Count)), Column)
                For i As Integer = 0 To order.Count - 1
                    order(i).Header.Position = i
                Next
            End Set
        End Property
    End Class

    Public Class UltraGridColumn
        Friend Sub New(ByVal band As UltraGridBand, ByVal key As String)
            Me.Band = band
            Me.Key = key
            Header = New ColumnHeader(Me)
            Header.Position = band.Columns.Count
        End Sub
        Public ReadOnly Property Band As UltraGridBand
        Public ReadOnly Property Key As String
        Public ReadOnly Property Header As ColumnHeader
        Public Property Hidden As Boolean
        Public Property Tag As Object
        Public Property Width As Integer = 100
        ''' <summary>The format string a formattable cell value is shown with.</summary>
        Public Property Format As String = ""
        ''' <summary>What a null cell shows.</summary>
        Public Property NullText As String = ""
        ''' <summary>True wraps the cell text over several lines.</summary>
        Public Property CellMultiLine As DefaultableBoolean

        Public ReadOnly Property Index As Integer
            Get
                Return Band.Columns.IndexOf(Me)
            End Get
        End Property

        ''' <summary>The text a value is shown as in this column.</summary>
        Friend Function TextOf(ByVal value As Object) As String
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return NullText
            If Format <> "" AndAlso TypeOf value Is IFormattable Then Return CType(value, IFormattable).ToString(Format, Nothing)
            Return value.ToString
        End Function

        Public Overrides Function ToString() As String
            Return Key
        End Function
    End Class

    ''' <summary>One data row of a band.</summary>
    Public Class UltraGridRow
        Friend ReadOnly Siblings As RowsCollection
        Friend ReadOnly ChildRows As New List(Of RowsCollection)
        Private _appearance As Appearance

        Friend Sub New(ByVal band As UltraGridBand, ByVal item As DataRowView, ByVal siblings As RowsCollection)
            Me.Band = band
            ListObject = item
            Me.Siblings = siblings
            For Each c As UltraGridColumn In band.Columns
                Cells.Add(New UltraGridCell(Me, c))
            Next
        End Sub

        Public ReadOnly Property Band As UltraGridBand
        Public ReadOnly Property ListObject As Object
        Public ReadOnly Property Cells As New CellsCollection

        Public ReadOnly Property Index As Integer
            Get
                Return Siblings.IndexOf(Me)
            End Get
        End Property

        ''' <summary>This grid makes no group-by rows.</summary>
        Public ReadOnly Property IsGroupByRow As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>Colours for this row only, over the band's row and cell appearances.</summary>
        Public ReadOnly Property Appearance As Appearance
            Get
                If _appearance Is Nothing Then _appearance = New Appearance
                Return _appearance
            End Get
        End Property

        Friend ReadOnly Property AppearanceIfSet As Appearance
            Get
                Return _appearance
            End Get
        End Property

        Public Function HasChild() As Boolean
            Return GetChild(ChildRow.First) IsNot Nothing
        End Function

        ''' <summary>The first row of the first child band that has rows, or the last row of the
        ''' last such band.</summary>
        Public Function GetChild(ByVal child As ChildRow) As UltraGridRow
            If child = ChildRow.First Then
                For Each rows As RowsCollection In ChildRows
                    If rows.Count > 0 Then Return rows(0)
                Next
            Else
                For i As Integer = ChildRows.Count - 1 To 0 Step -1
                    If ChildRows(i).Count > 0 Then Return ChildRows(i)(ChildRows(i).Count - 1)
                Next
            End If
            Return Nothing
        End Function

        Public Function HasNextSibling() As Boolean
            Return Index < Siblings.Count - 1
        End Function

        ''' <summary>A row of the same band under the same parent.</summary>
        Public Function GetSibling(ByVal sibling As SiblingRow) As UltraGridRow
            Dim i As Integer = Index
            Select Case sibling
                Case SiblingRow.First : i = 0
                Case SiblingRow.Last : i = Siblings.Count - 1
                Case SiblingRow.Next : i += 1
                Case SiblingRow.Previous : i -= 1
            End Select
            If i < 0 OrElse i >= Siblings.Count Then Return Nothing
            Return Siblings(i)
        End Function

        ''' <summary>The row's height: the default row height, or more when RowSizing lets
        ''' multi-line cells fit their text.</summary>
        Public ReadOnly Property Height As Integer
            Get
                Dim layout As UltraGridLayout = Band.Layout
                Dim o As UltraGridOverride = layout.Override
                Dim f As Font = Win.Appearance.MakeFont(layout.Grid.Font, o.CellAppearance)
                Dim h As Integer = If(o.DefaultRowHeight > 0, o.DefaultRowHeight, f.Height + 6)
                If o.RowSizing <> RowSizing.Fixed AndAlso o.RowSizing <> RowSizing.Free Then
                    For Each c As UltraGridColumn In Band.ShownColumns()
                        If c.CellMultiLine = DefaultableBoolean.True Then
                            Dim text As String = Cells(c.Index).Text
                            If text <> "" Then
                                Dim sz As Size = TextRenderer.MeasureText(text, f, New Size(Math.Max(1, c.Width - 6), Integer.MaxValue), TextFormatFlags.WordBreak Or TextFormatFlags.NoPrefix)
                                h = Math.Max(h, sz.Height + 6)
                            End If
                        End If
                    Next
                End If
                If f IsNot layout.Grid.Font Then f.Dispose()
                Return h
            End Get
        End Property
    End Class

    Public Class UltraGridCell
        Friend Sub New(ByVal row As UltraGridRow, ByVal column As UltraGridColumn)
            Me.Row = row
            Me.Column = column
        End Sub
        Public ReadOnly Property Row As UltraGridRow
        Public ReadOnly Property Column As UltraGridColumn

        Public ReadOnly Property Band As UltraGridBand
            Get
                Return Column.Band
            End Get
        End Property

        ''' <summary>The value in the bound data row; setting it writes the data row.</summary>
        Public Property Value As Object
            Get
                Return CType(Row.ListObject, DataRowView)(Column.Key)
            End Get
            Set(ByVal value As Object)
                CType(Row.ListObject, DataRowView)(Column.Key) = value
            End Set
        End Property

        ''' <summary>The value as shown, with the column's Format and NullText.</summary>
        Public ReadOnly Property Text As String
            Get
                Return Column.TextOf(Value)
            End Get
        End Property

        Public ReadOnly Property Height As Integer
            Get
                Return Row.Height
            End Get
        End Property
    End Class

    ''' <summary>A grid that shows the rows of its DataSource (a DataTable, DataView or DataSet,
    ''' whose relations give child bands) under column headers, and keeps the row and cell
    ''' last clicked as ActiveRow and ActiveCell.</summary>
    Public Class UltraGrid
        Inherits UltraControlBase
        Private _source As Object
        Private WithEvents _view As DataView
        Private _activeRow As UltraGridRow
        Private _activeCell As UltraGridCell
        ' Where the last paint put each row, in content coordinates, for the mouse to find.
        Private ReadOnly _rowRects As New List(Of KeyValuePair(Of Rectangle, UltraGridRow))
        Private ReadOnly _cellRects As New Dictionary(Of UltraGridRow, List(Of KeyValuePair(Of Rectangle, UltraGridColumn)))

        Public Event InitializeLayout As EventHandler(Of InitializeLayoutEventArgs)

        Public Sub New()
            DisplayLayout = New UltraGridLayout(Me)
            BackColor = SystemColors.Window
            AutoScroll = True
        End Sub

        Public ReadOnly Property DisplayLayout As UltraGridLayout

        Public ReadOnly Property Rows As RowsCollection
            Get
                Return DisplayLayout.Rows
            End Get
        End Property

        Public Property DataSource As Object
            Get
                Return _source
            End Get
            Set(ByVal value As Object)
                _source = value
                Bind()
            End Set
        End Property

        Public Property ActiveRow As UltraGridRow
            Get
                Return _activeRow
            End Get
            Set(ByVal value As UltraGridRow)
                If _activeCell IsNot Nothing AndAlso _activeCell.Row IsNot value Then _activeCell = Nothing
                _activeRow = value
                Invalidate()
            End Set
        End Property

        Public Property ActiveCell As UltraGridCell
            Get
                Return _activeCell
            End Get
            Set(ByVal value As UltraGridCell)
                _activeCell = value
                If value IsNot Nothing Then _activeRow = value.Row
                Invalidate()
            End Set
        End Property

        Public Function GetRow(ByVal child As ChildRow) As UltraGridRow
            If Rows.Count = 0 Then Return Nothing
            Return If(child = ChildRow.First, Rows(0), Rows(Rows.Count - 1))
        End Function

        ''' <summary>Makes the bands and columns from the source's tables and relations, then the
        ''' rows, and raises InitializeLayout.</summary>
        Private Sub Bind()
            Dim layout As UltraGridLayout = DisplayLayout
            layout.Bands.Clear()
            _view = Nothing
            If TypeOf _source Is DataView Then
                _view = CType(_source, DataView)
            ElseIf TypeOf _source Is DataTable Then
                _view = CType(_source, DataTable).DefaultView
            ElseIf TypeOf _source Is DataSet AndAlso CType(_source, DataSet).Tables.Count > 0 Then
                _view = CType(_source, DataSet).Tables(0).DefaultView
            End If
            If _view IsNot Nothing Then AddBand(_view.Table, _view.Table.TableName, Nothing, Nothing)
            BuildRows()
            ' Only InitializeLayout is raised, once for each binding that finds a view; no
            ' InitializeRow is raised for the rows, unlike the real grid, which raises it for each
            ' row it makes.
            If _view IsNot Nothing Then RaiseEvent InitializeLayout(Me, New InitializeLayoutEventArgs(layout))
        End Sub

        Private Sub AddBand(ByVal table As DataTable, ByVal key As String, ByVal parent As UltraGridBand, ByVal relation As DataRelation)
            Dim band As New UltraGridBand(DisplayLayout, key, relation)
            DisplayLayout.Bands.Add(band)
            If parent IsNot Nothing Then parent.ChildBands.Add(band)
            For Each dc As DataColumn In table.Columns
                band.Columns.Add(New UltraGridColumn(band, dc.ColumnName))
            Next
            For Each rel As DataRelation In table.ChildRelations
                AddBand(rel.ChildTable, rel.RelationName, band, rel)
            Next
        End Sub

        Private Sub BuildRows()
            _activeRow = Nothing
            _activeCell = Nothing
            If _view Is Nothing OrElse DisplayLayout.Bands.Count = 0 Then
                DisplayLayout.Rows = New RowsCollection
            Else
                DisplayLayout.Rows = MakeRows(_view, DisplayLayout.Bands(0))
            End If
            Invalidate()
        End Sub

        Private Function MakeRows(ByVal view As DataView, ByVal band As UltraGridBand) As RowsCollection
            Dim rows As New RowsCollection
            For Each drv As DataRowView In view
                Dim row As New UltraGridRow(band, drv, rows)
                rows.Add(row)
                For Each child As UltraGridBand In band.ChildBands
                    row.ChildRows.Add(MakeRows(drv.CreateChildView(child.Relation), child))
                Next
            Next
            Return rows
        End Function

        ' Only the top view is watched: a change in a child table shows once the top rows change
        ' or the DataSource is set again.
        Private Sub _view_ListChanged(ByVal sender As Object, ByVal e As ComponentModel.ListChangedEventArgs) Handles _view.ListChanged
            If e.ListChangedType = ComponentModel.ListChangedType.ItemChanged Then
                Invalidate()
            ElseIf e.ListChangedType = ComponentModel.ListChangedType.PropertyDescriptorAdded OrElse e.ListChangedType = ComponentModel.ListChangedType.PropertyDescriptorDeleted OrElse e.ListChangedType = ComponentModel.ListChangedType.PropertyDescriptorChanged Then
                Bind()
            Else
                BuildRows()
            End If
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim g As Graphics = e.Graphics
            Dim layout As UltraGridLayout = DisplayLayout
            Dim o As UltraGridOverride = layout.Override
            Dim scroll As Point = AutoScrollPosition
            g.Clear(Win.Appearance.Back(BackColor, layout.Appearance))
            g.TranslateTransform(scroll.X, scroll.Y)
            _rowRects.Clear()
            _cellRects.Clear()
            Dim y As Integer = 0, right As Integer = 0

            If Text <> "" Then
                Dim f As Font = Win.Appearance.MakeFont(Font, layout.CaptionAppearance)
                Dim r As New Rectangle(0, 0, Math.Max(ClientSize.Width, 1), f.Height + 8)
                Using b As New SolidBrush(Win.Appearance.Back(SystemColors.ActiveCaption, layout.CaptionAppearance))
                    g.FillRectangle(b, r)
                End Using
                TextRenderer.DrawText(g, Text, f, Rectangle.Inflate(r, -4, 0), Win.Appearance.Fore(SystemColors.ActiveCaptionText, layout.CaptionAppearance), Win.Appearance.Flags(HAlign.Center, VAlign.Middle, False, layout.CaptionAppearance))
                If layout.BorderStyleCaption <> UIElementBorderStyle.None Then g.DrawLine(SystemPens.ControlDark, 0, r.Bottom - 1, r.Right, r.Bottom - 1)
                If f IsNot Font Then f.Dispose()
                y = r.Bottom
            End If

            If Not layout.GroupByBox.Hidden Then
                Dim a As Appearance = layout.GroupByBox.PromptAppearance
                Dim r As New Rectangle(0, y, Math.Max(ClientSize.Width, 1), Font.Height + 16)
                Using b As New SolidBrush(Win.Appearance.Back(SystemColors.ControlDark, a))
                    g.FillRectangle(b, r)
                End Using
                TextRenderer.DrawText(g, layout.GroupByBox.Prompt, Font, Rectangle.Inflate(r, -6, 0), Win.Appearance.Fore(SystemColors.ControlLightLight, a), TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine)
                y = r.Bottom
            End If

            If layout.Bands.Count > 0 Then
                Dim headerFont As Font = Win.Appearance.MakeFont(Font, o.HeaderAppearance)
                Dim cellFont As Font = Win.Appearance.MakeFont(Font, o.CellAppearance)
                PaintRows(g, layout.Rows, layout.Bands(0), 0, y, right, headerFont, cellFont)
                If headerFont IsNot Font Then headerFont.Dispose()
                If cellFont IsNot Font Then cellFont.Dispose()
            End If

            g.ResetTransform()
            If layout.BorderStyle <> UIElementBorderStyle.None Then ControlPaint.DrawBorder(g, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid)
            Dim needed As New Size(right, y)
            If AutoScrollMinSize <> needed Then AutoScrollMinSize = needed
        End Sub

        ''' <summary>Draws a band's header and its rows, each followed by its child rows.</summary>
        Private Sub PaintRows(ByVal g As Graphics, ByVal rows As RowsCollection, ByVal band As UltraGridBand, ByVal x As Integer, ByRef y As Integer, ByRef right As Integer, ByVal headerFont As Font, ByVal cellFont As Font)
            Dim o As UltraGridOverride = DisplayLayout.Override
            Dim cols As List(Of UltraGridColumn) = band.ShownColumns()
            Dim selector As Integer = If(o.RowSelectors = DefaultableBoolean.False, 0, 16)
            Dim cellBorder As Color = Win.Appearance.Border(SystemColors.ControlLight, o.CellAppearance, o.RowAppearance)

            ' Header
            Dim hh As Integer = band.ColHeaderLines * headerFont.Height + 6
            Dim cx As Integer = x + selector
            If selector > 0 AndAlso o.RowSelectorHeaderStyle <> RowSelectorHeaderStyle.ExtendFirstColumn AndAlso o.RowSelectorHeaderStyle <> RowSelectorHeaderStyle.None Then
                Using b As New SolidBrush(Win.Appearance.Back(SystemColors.Control, o.RowSelectorAppearance))
                    g.FillRectangle(b, x, y, selector, hh)
                End Using
            End If
            For i As Integer = 0 To cols.Count - 1
                Dim c As UltraGridColumn = cols(i)
                Dim r As New Rectangle(cx, y, c.Width, hh)
                If i = 0 AndAlso o.RowSelectorHeaderStyle = RowSelectorHeaderStyle.ExtendFirstColumn Then r = New Rectangle(x, y, c.Width + selector, hh)
                Using b As New SolidBrush(Win.Appearance.Back(SystemColors.Control, c.Header.Appearance, o.HeaderAppearance))
                    g.FillRectangle(b, r)
                End Using
                Dim f As Font = Win.Appearance.MakeFont(headerFont, c.Header.Appearance)
                TextRenderer.DrawText(g, c.Header.Caption, f, Rectangle.Inflate(r, -3, 0), Win.Appearance.Fore(SystemColors.ControlText, c.Header.Appearance, o.HeaderAppearance), Win.Appearance.Flags(HAlign.Left, VAlign.Middle, band.ColHeaderLines > 1, c.Header.Appearance, o.HeaderAppearance))
                If f IsNot headerFont Then f.Dispose()
                If o.BorderStyleHeader <> UIElementBorderStyle.None Then
                    Using p As New Pen(Win.Appearance.Border(SystemColors.ControlDark, c.Header.Appearance, o.HeaderAppearance))
                        g.DrawRectangle(p, r.X, r.Y, r.Width - 1, r.Height - 1)
                    End Using
                End If
                cx += c.Width
            Next
            right = Math.Max(right, cx)
            y += hh

            ' Rows
            For Each row As UltraGridRow In rows
                Dim rh As Integer = row.Height
                Dim active As Boolean = row Is _activeRow
                Dim rowRect As New Rectangle(x, y, cx - x, rh)
                _rowRects.Add(New KeyValuePair(Of Rectangle, UltraGridRow)(rowRect, row))
                Dim cells As New List(Of KeyValuePair(Of Rectangle, UltraGridColumn))
                _cellRects(row) = cells
                If selector > 0 Then
                    Using b As New SolidBrush(Win.Appearance.Back(SystemColors.Control, o.RowSelectorAppearance))
                        g.FillRectangle(b, x, y, selector, rh)
                    End Using
                    If active Then g.FillPolygon(SystemBrushes.ControlText, {New Point(x + 5, y + rh \ 2 - 4), New Point(x + 9, y + rh \ 2), New Point(x + 5, y + rh \ 2 + 4)})
                End If
                Dim back As Color = Win.Appearance.Back(Color.Empty, row.AppearanceIfSet, o.RowAppearance, o.CellAppearance)
                Dim fore As Color = Win.Appearance.Fore(ForeColor, row.AppearanceIfSet, o.RowAppearance, o.CellAppearance)
                If active Then back = SystemColors.Highlight : fore = SystemColors.HighlightText
                cx = x + selector
                For Each c As UltraGridColumn In cols
                    Dim r As New Rectangle(cx, y, c.Width, rh)
                    cells.Add(New KeyValuePair(Of Rectangle, UltraGridColumn)(r, c))
                    If Not back.IsEmpty Then
                        Using b As New SolidBrush(back)
                            g.FillRectangle(b, r)
                        End Using
                    End If
                    ' Every cell is drawn as plain text from TextOf, so a Boolean column shows its
                    ' value as text rather than the check box the real grid draws for it, and no
                    ' cell ever has an editor.
                    TextRenderer.DrawText(g, row.Cells(c.Index).Text, cellFont, Rectangle.Inflate(r, -3, -3), fore, Win.Appearance.Flags(HAlign.Left, If(c.CellMultiLine = DefaultableBoolean.True, VAlign.Top, VAlign.Middle), c.CellMultiLine = DefaultableBoolean.True, o.CellAppearance))
                    If _activeCell IsNot Nothing AndAlso _activeCell.Row Is row AndAlso _activeCell.Column Is c AndAlso Focused Then ControlPaint.DrawFocusRectangle(g, r)
                    If o.BorderStyleCell <> UIElementBorderStyle.None AndAlso o.BorderStyleRow <> UIElementBorderStyle.None Then
                        Using p As New Pen(cellBorder)
                            g.DrawRectangle(p, r.X, r.Y, r.Width - 1, r.Height - 1)
                        End Using
                    End If
                    cx += c.Width
                Next
                y += rh
                ' Each row's child rows are always drawn open, with no expansion indicator or
                ' collapsed state, whereas rows of the real grid start collapsed and open by their
                ' expansion indicators.
                For i As Integer = 0 To row.ChildRows.Count - 1
                    If row.ChildRows(i).Count > 0 Then PaintRows(g, row.ChildRows(i), band.ChildBands(i), x + band.ChildBands(i).Indentation, y, right, headerFont, cellFont)
                Next
            Next
        End Sub

        ''' <summary>
        ''' Only a mouse press moves the active row and cell in this stub, and no cell enters edit
        ''' mode; the real grid also moves them by the arrow keys and can edit the clicked cell in
        ''' place.
        ''' </summary>
        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            Focus()
            Dim p As New Point(e.X - AutoScrollPosition.X, e.Y - AutoScrollPosition.Y)
            For Each kv As KeyValuePair(Of Rectangle, UltraGridRow) In _rowRects
                If kv.Key.Contains(p) Then
                    Dim cell As UltraGridCell = Nothing
                    For Each c As KeyValuePair(Of Rectangle, UltraGridColumn) In _cellRects(kv.Value)
                        If c.Key.Contains(p) Then cell = kv.Value.Cells(c.Value.Index)
                    Next
                    ActiveRow = kv.Value
                    If cell IsNot Nothing Then ActiveCell = cell
                    Exit For
                End If
            Next
            MyBase.OnMouseDown(e)
        End Sub

    End Class

End Namespace
