' Stand-in for the Infragistics WinForms library (commercial, served by no registry):
' namespace Infragistics.Win.UltraWinEditors — text, combo, numeric, check and radio editors.
' Only the members that COM_Kit calls are here.

Namespace Infragistics.Win.UltraWinEditors

    ''' <summary>A text editor: its text is edited in an inner text box, whose key presses and
    ''' text changes the editor raises as its own.</summary>
    Public Class UltraTextEditor
        Inherits UltraControlBase
        Private WithEvents _box As New EmbeddableTextBoxWithUIPermissions With {.Dock = DockStyle.Fill}

        Public Sub New()
            SetStyle(ControlStyles.Selectable, False)
            Controls.Add(_box)
        End Sub

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e)
            _box.Focus()
        End Sub

        Public Overrides Property Text As String
            Get
                If _box Is Nothing Then Return MyBase.Text
                Return _box.Text
            End Get
            Set(ByVal value As String)
                _box.Text = value
            End Set
        End Property

        Public Property [ReadOnly] As Boolean
            Get
                Return _box.ReadOnly
            End Get
            Set(ByVal value As Boolean)
                _box.ReadOnly = value
            End Set
        End Property

        ''' <summary>
        ''' Only KeyPress and TextChanged of the inner box are raised as the editor's own; KeyDown
        ''' and KeyUp typed into the box reach no handler on the editor in this stub, whereas the
        ''' real UltraTextEditor raises them too.
        ''' </summary>
        Private Sub _box_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles _box.KeyPress
            OnKeyPress(e)
        End Sub
        Private Sub _box_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _box.TextChanged
            OnTextChanged(e)
        End Sub
    End Class

    ''' <summary>A drop-down editor over a value list: shows the items' texts, and gives the
    ''' selected item's data value as its Value. ValueChanged follows every change of selection.</summary>
    Public Class UltraComboEditor
        Inherits UltraControlBase
        Private WithEvents _combo As New ComboBox With {.Dock = DockStyle.Fill, .DropDownStyle = ComboBoxStyle.DropDown}
        Private WithEvents _list As ValueListItemsCollection
        Private _valueList As ValueList
        Private _index As Integer = -1
        Private _filling As Boolean

        Public Event ValueChanged As EventHandler

        Public Sub New()
            SetStyle(ControlStyles.Selectable, False)
            Controls.Add(_combo)
            ValueList = New ValueList
        End Sub

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e)
            _combo.Focus()
        End Sub

        Public Property ValueList As ValueList
            Get
                Return _valueList
            End Get
            Set(ByVal value As ValueList)
                _valueList = If(value, New ValueList)
                _list = _valueList.ValueListItems
                Refill(Nothing)
            End Set
        End Property

        Public ReadOnly Property Items As ValueListItemsCollection
            Get
                Return _valueList.ValueListItems
            End Get
        End Property

        Public Property DropDownStyle As DropDownStyle
            Get
                Return If(_combo.DropDownStyle = ComboBoxStyle.DropDownList, DropDownStyle.DropDownList, DropDownStyle.DropDown)
            End Get
            Set(ByVal value As DropDownStyle)
                _combo.DropDownStyle = If(value = DropDownStyle.DropDownList, ComboBoxStyle.DropDownList, ComboBoxStyle.DropDown)
            End Set
        End Property

        Public Property SelectedIndex As Integer
            Get
                Return _index
            End Get
            Set(ByVal value As Integer)
                If value < -1 OrElse value >= Items.Count Then Throw New ArgumentOutOfRangeException("value")
                SelectIndex(value)
            End Set
        End Property

        Public ReadOnly Property SelectedItem As ValueListItem
            Get
                Return If(_index >= 0, Items(_index), Nothing)
            End Get
        End Property

        ''' <summary>The selected item's data value; with none selected, the typed text (or
        ''' Nothing for a drop-down list).</summary>
        Public ReadOnly Property Value As Object
            Get
                If _index >= 0 Then Return Items(_index).DataValue
                If DropDownStyle = DropDownStyle.DropDownList Then Return Nothing
                Return _combo.Text
            End Get
        End Property

        Public Overrides Property Text As String
            Get
                If _combo Is Nothing Then Return MyBase.Text
                Return _combo.Text
            End Get
            Set(ByVal value As String)
                _combo.Text = value
            End Set
        End Property

        Protected Overridable Sub OnValueChanged(ByVal e As EventArgs)
            RaiseEvent ValueChanged(Me, e)
        End Sub

        Private Sub SelectIndex(ByVal index As Integer)
            If index = _index Then Return
            _filling = True
            _combo.SelectedIndex = index
            _filling = False
            _index = index
            OnValueChanged(EventArgs.Empty)
        End Sub

        ''' <summary>Shows the list's items again, keeping the selected item when it is still there.</summary>
        Private Sub Refill(ByVal keep As ValueListItem)
            Dim index As Integer = If(keep Is Nothing, -1, _list.IndexOf(keep))
            _filling = True
            _combo.Items.Clear()
            For Each item As ValueListItem In _list
                _combo.Items.Add(item)
            Next
            _combo.SelectedIndex = index
            _filling = False
            If index <> _index Then
                _index = index
                OnValueChanged(EventArgs.Empty)
            End If
        End Sub

        Private Sub _list_Changed(ByVal sender As Object, ByVal e As EventArgs) Handles _list.Changed
            Refill(ListedSelectedItem())
        End Sub

        Private Function ListedSelectedItem() As ValueListItem
            If _index >= 0 AndAlso _index < _combo.Items.Count Then Return CType(_combo.Items(_index), ValueListItem)
            Return Nothing
        End Function

        Private Sub _combo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _combo.SelectedIndexChanged
            If Not _filling Then SelectIndex(_combo.SelectedIndex)
        End Sub
        Private Sub _combo_TextUpdate(ByVal sender As Object, ByVal e As EventArgs) Handles _combo.TextUpdate
            If Not _filling AndAlso _index = -1 Then OnValueChanged(EventArgs.Empty)
        End Sub
        ''' <summary>
        ''' As with the text editor, only TextChanged of the inner combo is passed on here; its
        ''' KeyDown and KeyUp reach no handler on the editor, whereas the real UltraComboEditor
        ''' raises them.
        ''' </summary>
        Private Sub _combo_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _combo.TextChanged
            OnTextChanged(e)
        End Sub
    End Class

    ''' <summary>A numeric editor: COM_Kit only tells it apart by its type.</summary>
    Public Class UltraNumericEditor
        Inherits UltraControlBase
    End Class

    ''' <summary>A check box: COM_Kit only tells it apart by its type.</summary>
    Public Class UltraCheckEditor
        Inherits UltraControlBase
    End Class

    ''' <summary>A radio button: a glyph with a text beside it. A click checks it, and checking it
    ''' unchecks the other radio buttons of the same container.</summary>
    Public Class UltraRadioButton
        Inherits UltraControlBase
        Private _checked As Boolean

        Public Event CheckedChanged As EventHandler

        Public Property Checked As Boolean
            Get
                Return _checked
            End Get
            Set(ByVal value As Boolean)
                If value = _checked Then Return
                _checked = value
                Invalidate()
                OnCheckedChanged(EventArgs.Empty)
            End Set
        End Property

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim state As ButtonState = If(Checked, ButtonState.Checked, ButtonState.Normal)
            If Not Enabled Then state = state Or ButtonState.Inactive
            ControlPaint.DrawRadioButton(e.Graphics, New Rectangle(0, (Height - 13) \ 2, 13, 13), state Or ButtonState.Flat)
            Dim textRect As New Rectangle(17, 0, Math.Max(0, Width - 17), Height)
            TextRenderer.DrawText(e.Graphics, Text, Font, textRect, If(Enabled, ForeColor, SystemColors.GrayText), TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine Or TextFormatFlags.NoPrefix)
            If Focused AndAlso ShowFocusCues Then ControlPaint.DrawFocusRectangle(e.Graphics, textRect)
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            If e.Button = MouseButtons.Left Then Focus()
            MyBase.OnMouseDown(e)
        End Sub
        Protected Overrides Sub OnKeyUp(ByVal e As KeyEventArgs)
            If e.KeyCode = Keys.Space Then OnClick(EventArgs.Empty)
            MyBase.OnKeyUp(e)
        End Sub
        Protected Overrides Sub OnClick(ByVal e As EventArgs)
            Checked = True
            MyBase.OnClick(e)
        End Sub
        Protected Overridable Sub OnCheckedChanged(ByVal e As EventArgs)
            If Checked AndAlso Parent IsNot Nothing Then
                For Each c As Control In Parent.Controls
                    If c IsNot Me AndAlso TypeOf c Is UltraRadioButton Then CType(c, UltraRadioButton).Checked = False
                Next
            End If
            RaiseEvent CheckedChanged(Me, e)
        End Sub
    End Class

End Namespace
