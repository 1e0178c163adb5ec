' Carries the optional originator client that a caller passes when opening the list, plus two
' flags that tell the screen a spawn value arrived and that it should appear in the visible
' filter.
Imports RalnoRo.WinForms.Interfaces

Namespace SalesOrderLine_ForeignAssetConfirmedBreakdown.List

    Public Class SpawnParameters
        Implements ISpawnParameters

        Public Sub New()
            HasSpawnCallValue = False
            HasVisibleFilterSpawnCallValue = False
            _OriginatorClientID = Nothing
        End Sub

        Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _OriginatorClientID As Integer?
        Public Property OriginatorClientID As Integer?
            Get
                Return _OriginatorClientID
            End Get
            Set(ByVal value As Integer?)
                ' Assigning a value raises both flags; assigning Nothing stores it but leaves the
                ' flags unchanged, so once raised they stay True.
                _OriginatorClientID = value
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
                If value.HasValue Then
                    HasVisibleFilterSpawnCallValue = True
                End If

            End Set

        End Property

    End Class

End Namespace
