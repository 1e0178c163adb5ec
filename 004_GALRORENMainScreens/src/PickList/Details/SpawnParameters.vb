' Carries the optional IDs that are passed to this pick-list details screen when it is opened,
' plus two flags read through ISpawnParameters. A new instance starts with every ID empty and both
' flags False. Assigning any ID that has a value turns HasSpawnCallValue on, so a caller signals
' that spawn values are present just by setting the IDs it knows.
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Screens
Namespace PickList.Details
    Public Class SpawnParameters
        Implements ISpawnParameters

        Private _HasSpawnCallValue As Boolean
        Private _HasVisibleFilterSpawnCallValue As Boolean

        Private _FromLocationID As Integer?

        Private _FromStockLocationID As Integer?

        Private _PickListID As Integer?

        Private _ToLocationID As Integer?

        Private _ToStockLocationID As Integer?

        Public Sub New()
            HasSpawnCallValue = False
            HasVisibleFilterSpawnCallValue = False

            ' New Integer?() gives a nullable with HasValue False, meaning no ID has been chosen.
            _FromLocationID = New Integer?()

            _FromStockLocationID = New Integer?()

            _PickListID = New Integer?()

            _ToLocationID = New Integer?()

            _ToStockLocationID = New Integer?()
        End Sub


        ''' <summary>
        ''' Callers can also set this directly, but the ID setters only ever set it to True.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
            Get
                Return _HasSpawnCallValue
            End Get
            Set(value As Boolean)
                _HasSpawnCallValue = value
            End Set
        End Property


        ''' <summary>
        ''' No setter in this class touches this flag, so it stays False unless a caller sets it.
        ''' </summary>
        Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
            Get
                Return _HasVisibleFilterSpawnCallValue
            End Get
            Set(value As Boolean)
                _HasVisibleFilterSpawnCallValue = value
            End Set
        End Property


        Public Property FromLocationID As Integer?
            Get
                Return _FromLocationID
            End Get
            Set(value As Integer?)
                _FromLocationID = value
                ' Assigning Nothing leaves the flag as it was: after FromLocationID = 5 and then
                ' FromLocationID = Nothing, the ID is empty but HasSpawnCallValue is still True.
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property


        Public Property FromStockLocationID As Integer?
            Get
                Return _FromStockLocationID
            End Get
            Set(value As Integer?)
                _FromStockLocationID = value
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property


        Public Property PickListID As Integer?
            Get
                Return _PickListID
            End Get
            Set(value As Integer?)
                _PickListID = value
                ' The same rule applies as for the other IDs: only a non-empty value raises the
                ' flag, and nothing here lowers it.
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property


        Public Property ToLocationID As Integer?
            Get
                Return _ToLocationID
            End Get
            Set(value As Integer?)
                _ToLocationID = value
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property


        Public Property ToStockLocationID As Integer?
            Get
                Return _ToStockLocationID
            End Get
            Set(value As Integer?)
                _ToStockLocationID = value
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property
    End Class
End Namespace
