' Carries the asset service item ID passed to the notes editor when the editor is opened.
Imports RalnoRo

Namespace AssetServiceItem_Notes.Editor
    Public Class SpawnParameters
        Implements WinForms.Interfaces.ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _AssetServiceItemID As Integer? = Nothing
        Public Property AssetServiceItemID As Integer?
            Get
                Return _AssetServiceItemID
            End Get
            Set(ByVal value As Integer?)
                _AssetServiceItemID = value
                ' HasSpawnCallValue turns True on the first non-null ID. Assigning Nothing later
                ' does not set it back to False.
                If value IsNot Nothing Then HasSpawnCallValue = True
            End Set
        End Property

    End Class

End Namespace
