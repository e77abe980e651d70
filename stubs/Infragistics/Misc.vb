' Stand-in for the Infragistics WinForms library (commercial, served by no registry):
' namespace Infragistics.Win.Misc — button, label, panel and group box, painted by themselves.
' Only the members that COM_Kit calls are here.

Namespace Infragistics.Win.Misc

    Public Enum GroupBoxViewStyle
        [Default]
        Office2007
    End Enum

    ''' <summary>A push button: raises Click on a mouse click, Space or Enter.</summary>
    Public Class UltraButton
        Inherits UltraControlBase
        Private _hot, _down As Boolean

        Public Property ButtonStyle As UIElementButtonStyle
        Public Property UseOsThemes As DefaultableBoolean
        Public Property UseHotTracking As DefaultableBoolean

        Public Sub PerformClick()
            If Enabled Then OnClick(EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim r As New Rectangle(0, 0, Width - 1, Height - 1)
            Dim state As ButtonState = If(_down, ButtonState.Pushed, ButtonState.Normal)
            If Not Enabled Then state = ButtonState.Inactive
            ' With the default style and themes left on, ControlPaint.DrawButton paints a classic
            ' 3D button in this stub, not the visual-style look that UseOsThemes asks of the real
            ' UltraButton.
            If ButtonStyle = UIElementButtonStyle.Default AndAlso UseOsThemes <> DefaultableBoolean.False Then
                ControlPaint.DrawButton(e.Graphics, ClientRectangle, state)
            Else
                ' Own drawing: a light face, blue while hot-tracked or pressed.
                Dim face As Color = Color.FromArgb(245, 245, 245)
                If _down Then
                    face = Color.FromArgb(196, 225, 250)
                ElseIf _hot AndAlso UseHotTracking = DefaultableBoolean.True Then
                    face = Color.FromArgb(229, 241, 251)
                End If
                Using b As New SolidBrush(face), p As New Pen(If(_hot Or _down, Color.FromArgb(60, 127, 177), Color.FromArgb(172, 172, 172)))
                    e.Graphics.FillRectangle(b, r)
                    e.Graphics.DrawRectangle(p, r)
                End Using
            End If
            Dim fore As Color = If(Enabled, ForeColor, SystemColors.GrayText)
            TextRenderer.DrawText(e.Graphics, Text, Font, ClientRectangle, fore, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine)
            If Focused AndAlso ShowFocusCues Then ControlPaint.DrawFocusRectangle(e.Graphics, Rectangle.Inflate(ClientRectangle, -3, -3))
        End Sub

        Protected Overrides Sub OnMouseEnter(ByVal e As EventArgs)
            _hot = True : Invalidate()
            MyBase.OnMouseEnter(e)
        End Sub
        Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
            _hot = False : _down = False : Invalidate()
            MyBase.OnMouseLeave(e)
        End Sub
        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            If e.Button = MouseButtons.Left Then _down = True : Focus() : Invalidate()
            MyBase.OnMouseDown(e)
        End Sub
        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            _down = False : Invalidate()
            MyBase.OnMouseUp(e)
        End Sub
        Protected Overrides Sub OnKeyUp(ByVal e As KeyEventArgs)
            If e.KeyCode = Keys.Space OrElse e.KeyCode = Keys.Enter Then PerformClick()
            MyBase.OnKeyUp(e)
        End Sub
        Protected Overrides Sub OnEnabledChanged(ByVal e As EventArgs)
            Invalidate()
            MyBase.OnEnabledChanged(e)
        End Sub
    End Class

    ''' <summary>A text label, aligned by its appearance.</summary>
    Public Class UltraLabel
        Inherits UltraControlBase
        Private _appearance As New Appearance

        Public Sub New()
            SetStyle(ControlStyles.Selectable, False)
            TabStop = False
        End Sub

        Public Property Appearance As Appearance
            Get
                Return _appearance
            End Get
            Set(ByVal value As Appearance)
                _appearance = If(value, New Appearance)
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim back As Color = Win.Appearance.Back(Color.Empty, _appearance)
            If Not back.IsEmpty Then
                Using b As New SolidBrush(back)
                    e.Graphics.FillRectangle(b, ClientRectangle)
                End Using
            End If
            Dim fore As Color = If(Enabled, Win.Appearance.Fore(ForeColor, _appearance), SystemColors.GrayText)
            Dim f As Font = Win.Appearance.MakeFont(Font, _appearance)
            TextRenderer.DrawText(e.Graphics, Text, f, ClientRectangle, fore, Win.Appearance.Flags(HAlign.Left, VAlign.Top, True, _appearance))
            If f IsNot Font Then f.Dispose()
        End Sub
    End Class

    ''' <summary>The area of an UltraPanel that holds its child controls.</summary>
    Public Class UltraPanelClientArea
        Inherits ScrollableControl
    End Class

    ''' <summary>A panel whose child controls go into its ClientArea.</summary>
    Public Class UltraPanel
        Inherits UltraControlBase

        Public Sub New()
            SetStyle(ControlStyles.Selectable, False)
            ClientArea.Dock = DockStyle.Fill
            Controls.Add(ClientArea)
        End Sub

        Public ReadOnly Property ClientArea As New UltraPanelClientArea
    End Class

    ''' <summary>A framed box with a caption, holding child controls.</summary>
    Public Class UltraGroupBox
        Inherits UltraControlBase

        Public Sub New()
            SetStyle(ControlStyles.Selectable, False)
        End Sub

        Public Property ViewStyle As GroupBoxViewStyle

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim textSize As Size = TextRenderer.MeasureText(Text, Font)
            Dim top As Integer = If(Text = "", 0, textSize.Height \ 2)
            Dim frame As New Rectangle(0, top, Width - 1, Height - 1 - top)
            If ViewStyle = GroupBoxViewStyle.Office2007 Then
                Using p As New Pen(Color.FromArgb(101, 147, 207))
                    e.Graphics.DrawRectangle(p, frame)
                End Using
            Else
                ControlPaint.DrawBorder3D(e.Graphics, frame, Border3DStyle.Etched)
            End If
            If Text <> "" Then
                Dim textRect As New Rectangle(8, 0, textSize.Width + 2, textSize.Height)
                Using b As New SolidBrush(BackColor)
                    e.Graphics.FillRectangle(b, textRect)
                End Using
                TextRenderer.DrawText(e.Graphics, Text, Font, textRect, If(ViewStyle = GroupBoxViewStyle.Office2007, Color.FromArgb(21, 66, 139), ForeColor))
            End If
        End Sub
    End Class

End Namespace
