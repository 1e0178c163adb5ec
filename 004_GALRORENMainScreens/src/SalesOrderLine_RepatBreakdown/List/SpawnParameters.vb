' Carries an optional owner-client value to apply when the list screen is spawned, plus flags
' reporting whether any spawn value, and any visible-filter value, was supplied.
Imports RalnoRo.WinForms.Interfaces

Namespace SalesOrderLine_RepatBreakdown.List
    Public Class SpawnParameters
        Implements ISpawnParameters

        Public Property HasSpawnCallValue As Boolean _
            Implements ISpawnParameters.HasSpawnCallValue

        Public Property HasVisibleFilterSpawnCallValue As Boolean _
          Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _CompositeOwnerClientID As Integer? = Nothing
        Public Property CompositeOwnerClientID As Integer?
            Get
                Return _CompositeOwnerClientID
            End Get
            Set
                ' Assigning a value sets both flags. Assigning Nothing stores Nothing but leaves
                ' the flags as they were, so a flag that is True stays True.
                _CompositeOwnerClientID = Value
                If Value.HasValue Then
                    Me.HasSpawnCallValue = True
                End If
                If Value.HasValue Then
                    Me.HasVisibleFilterSpawnCallValue = True
                End If
            End Set
        End Property

    End Class

End Namespace
