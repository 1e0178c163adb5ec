' Carries an optional ClientID used to open the ClientAsset summary list. Assigning a non-null
' ClientID raises both spawn flags, so the spawning framework knows a value was supplied and the
' filter should show it.
Namespace ClientAsset_Summary.List
    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters
        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
        Private _ClientID As Integer? = Nothing
        Public Property ClientID As Integer?
            Get
                Return _ClientID
            End Get
            Set(value As Integer?)
                _ClientID = value
                ' Assigning Nothing leaves both flags as they were, so they cannot be cleared
                ' through this setter.
                If value.HasValue Then HasSpawnCallValue = True
                If value.HasValue Then HasVisibleFilterSpawnCallValue = True
            End Set
        End Property
    End Class
End Namespace
