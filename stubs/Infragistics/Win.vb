' Stand-in for the Infragistics WinForms library (commercial, served by no registry):
' namespace Infragistics.Win — appearances, value lists, the control base and the shared enums.
' Only the members that COM_Kit calls are here.

Namespace Infragistics.Win

    Public Enum DefaultableBoolean
        [Default]
        [True]
        [False]
    End Enum

    Public Enum UIElementButtonStyle
        [Default]
        WindowsVista
    End Enum

    Public Enum UIElementBorderStyle
        [Default]
        None
        Solid
    End Enum

    Public Enum BackHatchStyle
        [Default]
        None
    End Enum

    Public Enum GradientStyle
        [Default]
        None
    End Enum

    Public Enum HAlign
        [Default]
        Left
        Center
        Right
    End Enum

    Public Enum VAlign
        [Default]
        Top
        Middle
        Bottom
    End Enum

    Public Enum Alpha
        [Default]
        UseAlphaLevel
        Opaque
        Transparent
    End Enum

    Public Enum DropDownStyle
        [Default]
        DropDown
        DropDownList
    End Enum

    ''' <summary>Font changes an appearance makes to the font of the control that draws it.</summary>
    Public Class FontData
        Public Property Bold As DefaultableBoolean
        ''' <summary>0 keeps the control's own size.</summary>
        Public Property SizeInPoints As Single

        ''' <summary>The base font with these changes; the base itself when nothing changes.</summary>
        Friend Function Apply(ByVal baseFont As Font) As Font
            Dim style As FontStyle = baseFont.Style
            If Bold = DefaultableBoolean.True Then style = style Or FontStyle.Bold
            If Bold = DefaultableBoolean.False Then style = style And Not FontStyle.Bold
            Dim size As Single = If(SizeInPoints > 0, SizeInPoints, baseFont.SizeInPoints)
            If style = baseFont.Style AndAlso size = baseFont.SizeInPoints Then Return baseFont
            Return New Font(baseFont.FontFamily, size, style, GraphicsUnit.Point)
        End Function
    End Class

    ''' <summary>Colours, font and alignment that a control or grid part is drawn with. Unset
    ''' (empty, Default) values fall back to the next appearance in line.</summary>
    Public Class Appearance
        Public Property BackColor As Color
        Public Property ForeColor As Color
        Public Property BorderColor As Color
        Public Property BorderColor3DBase As Color
        Public Property BackGradientStyle As GradientStyle
        Public Property BackHatchStyle As BackHatchStyle
        Public Property TextHAlign As HAlign
        Public Property TextVAlign As VAlign
        Public Property AlphaLevel As Integer = 255
        Public Property BackColorAlpha As Alpha
        Public ReadOnly Property FontData As New FontData

        Public Property TextHAlignAsString As String
            Get
                Return TextHAlign.ToString
            End Get
            Set(ByVal value As String)
                TextHAlign = CType([Enum].Parse(GetType(HAlign), value, True), HAlign)
            End Set
        End Property

        Public Property TextVAlignAsString As String
            Get
                Return TextVAlign.ToString
            End Get
            Set(ByVal value As String)
                TextVAlign = CType([Enum].Parse(GetType(VAlign), value, True), VAlign)
            End Set
        End Property

        ''' <summary>The first set back colour of the chain, with this appearance's alpha level.</summary>
        Friend Shared Function Back(ByVal fallback As Color, ByVal ParamArray chain() As Appearance) As Color
            For Each a As Appearance In chain
                If a IsNot Nothing AndAlso Not a.BackColor.IsEmpty Then
                    If a.BackColorAlpha = Alpha.UseAlphaLevel Then Return Color.FromArgb(Math.Max(0, Math.Min(255, a.AlphaLevel)), a.BackColor)
                    If a.BackColorAlpha = Alpha.Transparent Then Return Color.Transparent
                    Return a.BackColor
                End If
            Next
            Return fallback
        End Function

        Friend Shared Function Fore(ByVal fallback As Color, ByVal ParamArray chain() As Appearance) As Color
            Return FirstSet(fallback, chain, Function(a) a.ForeColor)
        End Function

        Friend Shared Function Border(ByVal fallback As Color, ByVal ParamArray chain() As Appearance) As Color
            Return FirstSet(fallback, chain, Function(a) a.BorderColor)
        End Function

        ''' <summary>The first colour of the chain that pick finds set.</summary>
        Private Shared Function FirstSet(ByVal fallback As Color, ByVal chain() As Appearance, ByVal pick As Func(Of Appearance, Color)) As Color
            For Each a As Appearance In chain
                If a IsNot Nothing AndAlso Not pick(a).IsEmpty Then Return pick(a)
            Next
            Return fallback
        End Function

        ''' <summary>The base font with the font changes of the chain, the later ones applied last.</summary>
        Friend Shared Function MakeFont(ByVal baseFont As Font, ByVal ParamArray chain() As Appearance) As Font
            Dim f As Font = baseFont
            For Each a As Appearance In chain
                If a IsNot Nothing Then
                    Dim g As Font = a.FontData.Apply(f)
                    If g IsNot f AndAlso f IsNot baseFont Then f.Dispose()
                    f = g
                End If
            Next
            Return f
        End Function

        ''' <summary>TextRenderer flags for the first set alignments of the chain.</summary>
        Friend Shared Function Flags(ByVal defaultH As HAlign, ByVal defaultV As VAlign, ByVal multiLine As Boolean, ByVal ParamArray chain() As Appearance) As TextFormatFlags
            Dim h As HAlign = defaultH, v As VAlign = defaultV
            For i As Integer = chain.Length - 1 To 0 Step -1
                If chain(i) Is Nothing Then Continue For
                If chain(i).TextHAlign <> HAlign.Default Then h = chain(i).TextHAlign
                If chain(i).TextVAlign <> VAlign.Default Then v = chain(i).TextVAlign
            Next
            Dim f As TextFormatFlags = TextFormatFlags.NoPrefix
            f = f Or If(multiLine, TextFormatFlags.WordBreak, TextFormatFlags.SingleLine Or TextFormatFlags.EndEllipsis)
            If h = HAlign.Center Then f = f Or TextFormatFlags.HorizontalCenter
            If h = HAlign.Right Then f = f Or TextFormatFlags.Right
            If v = VAlign.Middle Then f = f Or TextFormatFlags.VerticalCenter
            If v = VAlign.Bottom Then f = f Or TextFormatFlags.Bottom
            Return f
        End Function
    End Class

    Public Class ValueListItem
        Public Sub New(ByVal dataValue As Object, ByVal displayText As String)
            Me.DataValue = dataValue
            Me.DisplayText = displayText
        End Sub
        Public Property DataValue As Object
        Public Property DisplayText As String
        Public Overrides Function ToString() As String
            Return DisplayText
        End Function
    End Class

    ''' <summary>The items of a value list; every change is reported to the editors showing it.</summary>
    Public Class ValueListItemsCollection
        Inherits ObjectModel.Collection(Of ValueListItem)
        Friend Event Changed As EventHandler

        ''' <summary>Adds an item whose text is displayText, or the value's own text.</summary>
        Public Overloads Function Add(ByVal dataValue As Object, Optional ByVal displayText As String = Nothing) As ValueListItem
            Dim item As New ValueListItem(dataValue, If(displayText, Convert.ToString(dataValue)))
            Add(item)
            Return item
        End Function

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As ValueListItem)
            MyBase.InsertItem(index, item)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
        Protected Overrides Sub SetItem(ByVal index As Integer, ByVal item As ValueListItem)
            MyBase.SetItem(index, item)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            MyBase.RemoveItem(index)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>A list of data values with the texts shown for them.</summary>
    Public Class ValueList
        Public ReadOnly Property ValueListItems As New ValueListItemsCollection
    End Class

    ''' <summary>The base of every control here: a painted control that keeps a style set name.</summary>
    Public MustInherit Class UltraControlBase
        Inherits ScrollableControl
        Implements ComponentModel.ISupportInitialize

        Protected Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
        End Sub

        ''' <summary>The style set of the application style library; no library is loaded here,
        ''' so the name is kept for the caller only.</summary>
        Public Property StyleSetName As String = ""
        Public Property UseAppStyling As Boolean = True

        Public Sub BeginInit() Implements ComponentModel.ISupportInitialize.BeginInit
            SuspendLayout()
        End Sub
        ''' <summary>Lays the inner parts out to the designed size now, before a designer's
        ''' caller fills them (Mono's combo text box keeps its text scrolled out of a 0-wide box).</summary>
        Public Sub EndInit() Implements ComponentModel.ISupportInitialize.EndInit
            ResumeLayout(True)
        End Sub

        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            MyBase.OnTextChanged(e)
            Invalidate()
        End Sub
        ''' <summary>A control shows whether it has the focus.</summary>
        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            Invalidate()
            MyBase.OnGotFocus(e)
        End Sub
        Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
            Invalidate()
            MyBase.OnLostFocus(e)
        End Sub
    End Class

    ''' <summary>The text box that an editor edits its text in.</summary>
    Public Class EmbeddableTextBoxWithUIPermissions
        Inherits TextBox
    End Class

End Namespace
