' Immutable value carrying one flag, set only through the constructor, telling whether the grid
' has no data.
Namespace StockLocation_StockLocation.List
Public Structure State

#Region " Properties "

    Public ReadOnly Property HasNoGridData As Boolean

#End Region

    Public Sub New(ByVal HasNoGridData As Boolean)

        Me.HasNoGridData = HasNoGridData

    End Sub

End Structure
End Namespace
