' Carries the values a caller passes when opening the dispatch load details screen, exposed
' through the ISpawnParameters interface. Setting DispatchLoadID to a value also sets
' HasSpawnCallValue, so a caller need only supply the ID.
Namespace DispatchLoad.Details
    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        Public Sub New()
            HasSpawnCallValue = False
            HasVisibleFilterSpawnCallValue = False
            ' Written to the backing field, not the property, so the setter's flag logic does not
            ' run while both flags start False.
            _DispatchLoadID = Nothing
        End Sub


        Private _HasSpawnCallValue As Boolean
        Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
            Get
                Return _HasSpawnCallValue
            End Get
            Set(value As Boolean)
                _HasSpawnCallValue = value
            End Set
        End Property

        Private _HasVisibleFilterSpawnCallValue As Boolean
        Public Property HasVisibleFilterSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
            Get
                Return _HasVisibleFilterSpawnCallValue
            End Get
            Set(value As Boolean)
                _HasVisibleFilterSpawnCallValue = value
            End Set
        End Property

        Private _DispatchLoadID As Integer?
        Public Property DispatchLoadID As Integer?
            Get
                Return _DispatchLoadID
            End Get
            Set(value As Integer?)
                _DispatchLoadID = value
                ' The flag is only raised here, never cleared, so resetting the ID to Nothing
                ' leaves HasSpawnCallValue True.
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property

    End Class
End Namespace
