' Carries optional start-up values for the destruction-approval import screen through
' ISpawnParameters; both flags stay False until a value arrives.
Imports RalnoRo.WinForms.Interfaces

Namespace DestructionApprovalImport.Details

    Public Class SpawnParameters
        Implements ISpawnParameters

        Private _ClientID As Integer?

        Public Sub New()
            HasSpawnCallValue = False
            HasVisibleFilterSpawnCallValue = False
            _ClientID = Nothing
        End Sub

        Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        Public Property ClientID As Integer?
            Get
                Return _ClientID
            End Get
            Set(value As Integer?)
                ' Setting a client ID marks the parameters as having a spawn value. Setting it
                ' back to Nothing later leaves HasSpawnCallValue True.
                _ClientID = value
                If value.HasValue Then HasSpawnCallValue = True
            End Set
        End Property

    End Class
End Namespace
