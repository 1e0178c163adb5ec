Namespace AssetPreCheckInItem.Editor

    ''' <summary>
    ''' Immutable pair of flags, set only by the constructor, marking add or edit mode.
    ''' </summary>
    Public Structure State
        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean

        Public Sub New(add As Boolean, edit As Boolean)
            Me.Add = add
            Me.Edit = edit
        End Sub
    End Structure

End Namespace
