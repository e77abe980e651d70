Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid

Namespace iMESUltraGrid

    ''' <summary>
    ''' The suite's grid control: a user control filled by one UltraGrid, whose InitializeLayout it
    ''' passes on as iMESUltraGrid_InitializeLayOut.
    ''' </summary>
    Public Class iMESUltraGridControl
        Inherits UserControl

        ''' <summary>Where Enter moves the active cell: to the right or down.</summary>
        Public Enum EnterDirectionEnum
            Right
            Down
        End Enum

        Private WithEvents mobjGrid As New UltraGrid With {.Name = "iMESUltraGrid", .Dock = DockStyle.Fill}

        ''' <summary>The grid's InitializeLayout, raised when a data source is bound.</summary>
        Public Event iMESUltraGrid_InitializeLayOut As EventHandler(Of InitializeLayoutEventArgs)

        Public Sub New()
            Controls.Add(mobjGrid)
        End Sub

        ''' <summary>The grid inside, named "iMESUltraGrid".</summary>
        Public ReadOnly Property iMESUltraGrid As UltraGrid
            Get
                Return mobjGrid
            End Get
        End Property

        ''' <summary>Where Enter moves the active cell; kept as set.</summary>
        Public Property EnterDirection As EnterDirectionEnum = EnterDirectionEnum.Down

        ''' <summary>The prompt of the grid's group-by box.</summary>
        Public Property GroupBoxPromptText As String
            Get
                Return mobjGrid.DisplayLayout.GroupByBox.Prompt
            End Get
            Set(ByVal value As String)
                mobjGrid.DisplayLayout.GroupByBox.Prompt = value
            End Set
        End Property

        ''' <summary>The colour of the group-by box's prompt.</summary>
        Public Property GroupBoxTextForeColor As Color
            Get
                Return mobjGrid.DisplayLayout.GroupByBox.PromptAppearance.ForeColor
            End Get
            Set(ByVal value As Color)
                mobjGrid.DisplayLayout.GroupByBox.PromptAppearance.ForeColor = value
            End Set
        End Property

        ''' <summary>Settings of the suite's status bar, layout files and printing, none of which
        ''' COM_Kit uses: they are kept as set.</summary>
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

        Private Sub mobjGrid_InitializeLayout(ByVal sender As Object, ByVal e As InitializeLayoutEventArgs) Handles mobjGrid.InitializeLayout
            RaiseEvent iMESUltraGrid_InitializeLayOut(sender, e)
        End Sub
    End Class

End Namespace
