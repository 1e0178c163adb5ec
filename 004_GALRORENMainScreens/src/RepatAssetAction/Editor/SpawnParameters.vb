' Carries optional client IDs supplied in a spawn call for the RepatAssetAction editor, and uses
' HasSpawnCallValue to record whether any ID was given.
Namespace RepatAssetAction.Editor

    Public Class SpawnParameters : Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _ClientID As Integer? = Nothing
        Public Property ClientID As Integer?
            Get
                Return _ClientID
            End Get
            Set(value As Integer?)
                ' Assigning a value sets HasSpawnCallValue, but a later assignment of Nothing
                ' never clears it, so the flag means an ID was given at least once.
                _ClientID = value
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property

        Private _OwnerClientID As Integer? = Nothing
        Public Property OwnerClientID As Integer?
            Get
                Return _OwnerClientID
            End Get
            Set(value As Integer?)
                ' The same rule applies as for ClientID, so an OwnerClientID with a value also
                ' sets HasSpawnCallValue.
                _OwnerClientID = value
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property

    End Class

End Namespace
