Namespace TagInformation

    ''' <summary>
    ''' What a screen puts in a control's Tag: the style set that ChgStyle gives it last, and
    ''' whether the online help lists it.
    ''' </summary>
    Public Class clsControlTag
        Public Property StyleSetName As String
        Public Property UseOnlineHelp As Boolean = True
    End Class

    ''' <summary>
    ''' What a screen puts in a grid column's Tag: whether the online help lists the column, even
    ''' a hidden one.
    ''' </summary>
    Public Class clsGridColumnTag
        Public Property UseOnlineHelp As Boolean = True
    End Class

End Namespace
