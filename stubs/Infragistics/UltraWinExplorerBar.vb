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

    Public Class UltraExplorerBarGroup
        Public Property Expanded As Boolean
    End Class

    Public Class UltraExplorerBarGroupsCollection
        Inherits ObjectModel.Collection(Of UltraExplorerBarGroup)

        Public Sub ExpandAll()
            For Each g As UltraExplorerBarGroup In Me
                g.Expanded = True
            Next
        End Sub
    End Class

    ''' <summary>A bar of groups that open to show their items. Only its settings and its groups'
    ''' Expanded are kept here; nothing is drawn.</summary>
    Public Class UltraExplorerBar
        Inherits UltraControlBase

        Public ReadOnly Property Groups As New UltraExplorerBarGroupsCollection
        Public ReadOnly Property GroupSettings As New GroupSettings
        Public ReadOnly Property ItemSettings As New ItemSettings
        Public Property ShowDefaultContextMenu As Boolean = True
    End Class

End Namespace
