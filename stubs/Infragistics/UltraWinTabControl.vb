' Stand-in for the Infragistics WinForms library (commercial, served by no registry):
' namespace Infragistics.Win.UltraWinTabControl — a tab page and its tab.
' Only the members that COM_Kit calls are here.

Namespace Infragistics.Win.UltraWinTabControl

    ''' <summary>The tab of a tab page; hiding the tab hides its page.</summary>
    Public Class UltraTab
        Private _visible As Boolean = True

        Friend Sub New(ByVal page As UltraTabPageControl)
            TabPage = page
        End Sub

        Public ReadOnly Property TabPage As UltraTabPageControl

        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(ByVal value As Boolean)
                _visible = value
                TabPage.Visible = value
            End Set
        End Property
    End Class

    ''' <summary>A tab page: a container for the controls of one tab.</summary>
    Public Class UltraTabPageControl
        Inherits UltraControlBase

        Public Sub New()
            SetStyle(ControlStyles.Selectable, False)
            Tab = New UltraTab(Me)
        End Sub

        Public ReadOnly Property Tab As UltraTab
    End Class

End Namespace
