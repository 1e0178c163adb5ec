' Carries the values passed in when a screen is spawned: an optional asset ID plus flags that tell
' the receiver whether such values were supplied.
Namespace Asset_Query.Editor
    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

        ''' <summary>
        ''' No setter in this class raises this flag, so it stays False unless a caller assigns it
        ''' directly.
        ''' </summary>
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _AssetID As Integer? = Nothing
        Public Property AssetID As Integer?
            Get
                Return _AssetID
            End Get
            Set(value As Integer?)
                _AssetID = value
                ' The flag is only ever raised here, so assigning Nothing after a value leaves
                ' HasSpawnCallValue True.
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property
    End Class
End Namespace
