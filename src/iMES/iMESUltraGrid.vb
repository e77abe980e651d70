Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid

Namespace iMESUltraGrid

    ''' <summary>
    ''' The suite's grid control: a user control filled by one UltraGrid, whose InitializeLayout it
    ''' passes on as iMESUltraGrid_InitializeLayOut. Enter moves the active cell in EnterDirection.
    ''' </summary>
    Public Class iMESUltraGridControl
        Inherits UserControl

        Public Enum EnterDirectionEnum
            Right
            Down
        End Enum

        Private WithEvents _grid As New UltraGrid With {.Name = "iMESUltraGrid", .Dock = DockStyle.Fill}

        Public Event iMESUltraGrid_InitializeLayOut As EventHandler(Of InitializeLayoutEventArgs)

        Public Sub New()
            Controls.Add(_grid)
        End Sub

        Public ReadOnly Property iMESUltraGrid As UltraGrid
            Get
                Return _grid
            End Get
        End Property

        Public Property EnterDirection As EnterDirectionEnum = EnterDirectionEnum.Down

        Public Property GroupBoxPromptText As String
            Get
                Return _grid.DisplayLayout.GroupByBox.Prompt
            End Get
            Set(ByVal value As String)
                _grid.DisplayLayout.GroupByBox.Prompt = value
            End Set
        End Property

        Public Property GroupBoxTextForeColor As Color
            Get
                Return _grid.DisplayLayout.GroupByBox.PromptAppearance.ForeColor
            End Get
            Set(ByVal value As Color)
                _grid.DisplayLayout.GroupByBox.PromptAppearance.ForeColor = value
            End Set
        End Property

        ' Settings of the suite's status bar, layout files and printing, none of which COM_Kit
        ' uses: they are kept as set.
        Public Property ShowStatusBar As Boolean
        Public Property BRFormNotShowStatusBar As Boolean
        Public Property Identity As String = ""
        Public Property IdentityForm As String = ""
        Public Property UserNo As String = ""
        Public Property LayOutFilePath As String = ""
        Public Property PrintFitWidthToPages As Integer
        Public Property PrintLandscape As Boolean
        Public Property PrintPageHeader As String = ""
        Public Property PrintPageHeaderHAlign As HAlign
        Public Property PrintPageHeaderHeight As Integer
        Public Property PrintPageFooter As String = ""
        Public Property PrintPageFooterHAlign As HAlign
        Public Property PrintPageFooterHeight As Integer
        Public Property PrintZoom As Single = 1

        Private Sub _grid_InitializeLayout(ByVal sender As Object, ByVal e As InitializeLayoutEventArgs) Handles _grid.InitializeLayout
            RaiseEvent iMESUltraGrid_InitializeLayOut(sender, e)
        End Sub

        ''' <summary>Enter activates the next shown cell to the right (then the next row's first),
        ''' or the same column's cell in the next row.</summary>
        Private Sub _grid_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles _grid.KeyDown
            Dim cell As UltraGridCell = _grid.ActiveCell
            If e.KeyCode <> Keys.Enter OrElse cell Is Nothing Then Return
            Dim nextRow As UltraGridRow = cell.Row.GetSibling(SiblingRow.Next)
            If EnterDirection = EnterDirectionEnum.Down Then
                If nextRow IsNot Nothing Then _grid.ActiveCell = nextRow.Cells(cell.Column.Index)
                Return
            End If
            Dim shown As New List(Of UltraGridColumn)
            For Each c As UltraGridColumn In cell.Band.Columns
                If Not c.Hidden Then shown.Add(c)
            Next
            shown.Sort(Function(a, b) a.Header.VisiblePosition.CompareTo(b.Header.VisiblePosition))
            Dim i As Integer = shown.IndexOf(cell.Column)
            If i < shown.Count - 1 Then
                _grid.ActiveCell = cell.Row.Cells(shown(i + 1).Index)
            ElseIf nextRow IsNot Nothing Then
                _grid.ActiveCell = nextRow.Cells(shown(0).Index)
            End If
        End Sub
    End Class

End Namespace
