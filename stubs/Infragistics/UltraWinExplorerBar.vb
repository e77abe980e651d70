' Stand-in for the Infragistics WinForms library (commercial, served by no registry):
' namespace Infragistics.Win.UltraWinExplorerBar — a bar of groups that open to show their items.
' Only the members that COM_Kit calls are here.

Namespace Infragistics.Win.UltraWinExplorerBar

    Public Enum ItemDragStyle
        [Default]
        Disabled
    End Enum

    ' Groups and items are never dragged or edited here; these settings are kept for the caller.
    Public Class GroupSettings
        Public Property AllowDrag As DefaultableBoolean
        Public Property AllowEdit As DefaultableBoolean
        Public Property AllowItemDrop As DefaultableBoolean
    End Class

    Public Class ItemSettings
        Public Property AllowDragCopy As ItemDragStyle
        Public Property AllowDragMove As ItemDragStyle
        Public Property AllowEdit As DefaultableBoolean
        ' No item has an image here, default or not.
        Public Property UseDefaultImage As DefaultableBoolean
        ''' <summary>How many lines an item's text may wrap to.</summary>
        Public Property MaxLines As Integer = 1
    End Class

    Public Class UltraExplorerBarItem
        Public Sub New(ByVal key As String, ByVal text As String)
            Me.Key = key
            Me.Text = text
        End Sub
        Public ReadOnly Property Key As String
        Public Property Text As String
    End Class

    Public Class UltraExplorerBarItemsCollection
        Inherits ObjectModel.Collection(Of UltraExplorerBarItem)
        Friend Group As UltraExplorerBarGroup

        Public Overloads Function Add(ByVal key As String, ByVal text As String) As UltraExplorerBarItem
            Dim item As New UltraExplorerBarItem(key, text)
            Add(item)
            Return item
        End Function

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As UltraExplorerBarItem)
            MyBase.InsertItem(index, item)
            If Group.Bar IsNot Nothing Then Group.Bar.Invalidate()
        End Sub
    End Class

    Public Class UltraExplorerBarGroup
        Private _expanded As Boolean
        Friend Bar As UltraExplorerBar

        Public Sub New(ByVal key As String, ByVal text As String)
            Me.Key = key
            Me.Text = text
            Items.Group = Me
        End Sub
        Public ReadOnly Property Key As String
        Public Property Text As String
        Public ReadOnly Property Items As New UltraExplorerBarItemsCollection

        Public Property Expanded As Boolean
            Get
                Return _expanded
            End Get
            Set(ByVal value As Boolean)
                _expanded = value
                If Bar IsNot Nothing Then Bar.Invalidate()
            End Set
        End Property
    End Class

    Public Class UltraExplorerBarGroupsCollection
        Inherits ObjectModel.Collection(Of UltraExplorerBarGroup)
        Friend Bar As UltraExplorerBar

        Public Overloads Function Add(ByVal key As String, ByVal text As String) As UltraExplorerBarGroup
            Dim group As New UltraExplorerBarGroup(key, text)
            Add(group)
            Return group
        End Function

        Public Sub ExpandAll()
            For Each g As UltraExplorerBarGroup In Me
                g.Expanded = True
            Next
        End Sub

        Public Sub CollapseAll()
            For Each g As UltraExplorerBarGroup In Me
                g.Expanded = False
            Next
        End Sub

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As UltraExplorerBarGroup)
            MyBase.InsertItem(index, item)
            item.Bar = Bar
            Bar.Invalidate()
        End Sub
    End Class

    ''' <summary>Groups drawn one under another; a click on a group's header opens or closes it.
    ''' The default context menu opens or closes all groups.</summary>
    Public Class UltraExplorerBar
        Inherits UltraControlBase
        Private ReadOnly _hits As New List(Of KeyValuePair(Of Rectangle, Object))

        Public Sub New()
            Groups.Bar = Me
            BackColor = SystemColors.Window
            AutoScroll = True
        End Sub

        Public ReadOnly Property Groups As New UltraExplorerBarGroupsCollection
        Public ReadOnly Property GroupSettings As New GroupSettings
        Public ReadOnly Property ItemSettings As New ItemSettings
        Public Property ShowDefaultContextMenu As Boolean = True

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim g As Graphics = e.Graphics
            g.Clear(BackColor)
            g.TranslateTransform(AutoScrollPosition.X, AutoScrollPosition.Y)
            _hits.Clear()
            Dim y As Integer = 0, w As Integer = ClientSize.Width
            Using bold As New Font(Font, FontStyle.Bold)
                For Each grp As UltraExplorerBarGroup In Groups
                    Dim r As New Rectangle(0, y, w, bold.Height + 10)
                    g.FillRectangle(SystemBrushes.ActiveCaption, r)
                    TextRenderer.DrawText(g, If(grp.Expanded, "− ", "+ ") & grp.Text, bold, Rectangle.Inflate(r, -6, 0), SystemColors.ActiveCaptionText, TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine Or TextFormatFlags.NoPrefix)
                    _hits.Add(New KeyValuePair(Of Rectangle, Object)(r, grp))
                    y = r.Bottom
                    If grp.Expanded Then
                        For Each item As UltraExplorerBarItem In grp.Items
                            Dim flags As TextFormatFlags = TextFormatFlags.WordBreak Or TextFormatFlags.NoPrefix
                            Dim textHeight As Integer = TextRenderer.MeasureText(item.Text, Font, New Size(Math.Max(1, w - 24), Integer.MaxValue), flags).Height
                            Dim ir As New Rectangle(0, y, w, Math.Min(textHeight, Math.Max(1, ItemSettings.MaxLines) * TextRenderer.MeasureText("X", Font).Height) + 6)
                            TextRenderer.DrawText(g, item.Text, Font, New Rectangle(16, y + 3, w - 24, ir.Height - 6), ForeColor, flags)
                            _hits.Add(New KeyValuePair(Of Rectangle, Object)(ir, item))
                            y = ir.Bottom
                        Next
                    End If
                    y += 4
                Next
            End Using
            If AutoScrollMinSize.Height <> y Then AutoScrollMinSize = New Size(0, y)
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            Dim p As New Point(e.X - AutoScrollPosition.X, e.Y - AutoScrollPosition.Y)
            If e.Button = MouseButtons.Right AndAlso ShowDefaultContextMenu Then
                Dim menu As New ContextMenuStrip
                menu.Items.Add("Expand All", Nothing, Sub() Groups.ExpandAll())
                menu.Items.Add("Collapse All", Nothing, Sub() Groups.CollapseAll())
                menu.Show(Me, e.Location)
            ElseIf e.Button = MouseButtons.Left Then
                For Each kv As KeyValuePair(Of Rectangle, Object) In _hits
                    If Not kv.Key.Contains(p) Then Continue For
                    Dim grp As UltraExplorerBarGroup = TryCast(kv.Value, UltraExplorerBarGroup)
                    If grp IsNot Nothing Then grp.Expanded = Not grp.Expanded
                    Exit For
                Next
            End If
            MyBase.OnMouseUp(e)
        End Sub
    End Class

End Namespace
