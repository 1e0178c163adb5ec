' Immutable value carrying a single Boolean flag, set once by the constructor and exposed
' read-only as HasInvalidGrid.
Namespace AssetPreCheckInItem_Full.List
    Public Structure State

        Public Sub New(ByVal HasInvalidGrid As Boolean)
            _HasInvalidGrid = HasInvalidGrid
        End Sub

        Private _HasInvalidGrid As Boolean
        Public ReadOnly Property HasInvalidGrid() As Boolean
            Get
                Return _HasInvalidGrid
            End Get
        End Property

    End Structure
End Namespace
