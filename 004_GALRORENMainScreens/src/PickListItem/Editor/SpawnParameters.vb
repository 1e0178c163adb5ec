Namespace PickListItem.Editor

    ''' <summary>
    ''' Holds the values passed to a spawned pick list item editor: an optional pick list ID, plus
    ''' flags that tell the editor whether a spawn-call value was supplied.
    ''' </summary>
    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
        ''' <summary>
        ''' Nullable, so "no ID given" stays distinct from every real ID, including zero.
        ''' </summary>
        Private _pickListID As Integer? = Nothing
        ''' <summary>
        ''' Any non-null value sets HasSpawnCallValue; setting Nothing later leaves the flag as it
        ''' was.
        ''' </summary>
        Public Property PickListID As Integer?
            Get
                Return _pickListID
            End Get
            Set(value As Integer?)
                _pickListID = value
                If value IsNot Nothing Then HasSpawnCallValue = True
            End Set
        End Property
    End Class

End Namespace
