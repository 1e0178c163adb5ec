' Carries the two optional keys supplied when the editor is opened, and records whether either was
' given.
Namespace AssetPreCheckInItem.Editor
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _AssetPreCheckInID As Integer? = Nothing
    Private _AssetPreCheckInItemID As Integer? = Nothing

    Public Property AssetPreCheckInID As Integer?
        Get
            Return Me._AssetPreCheckInID
        End Get
        Set(value As Integer?)
            Me._AssetPreCheckInID = value
            ' The flag only ever turns on: assigning Nothing later leaves HasSpawnCallValue True,
            ' so setting then clearing a key still reports a value.
            If value.HasValue Then Me.HasSpawnCallValue = True
        End Set
    End Property
    Public Property AssetPreCheckInItemID As Integer?
        Get
            Return Me._AssetPreCheckInItemID
        End Get
        Set(value As Integer?)
            Me._AssetPreCheckInItemID = value
            ' Either key alone sets the flag, so item ID 5 with AssetPreCheckInID Nothing still
            ' gives True; HasVisibleFilterSpawnCallValue is never changed here.
            If value.HasValue Then Me.HasSpawnCallValue = True
        End Set
    End Property

End Class
End Namespace
