' Carries the values an editor is opened with, and marks that a spawn value was supplied.
Namespace StocktakeStockLocation_HandlingUnit.Editor
    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _HandlingUnitStockLocationID As Integer? = Nothing
        Public Property HandlingUnitStockLocationID As Integer?
            Get
                Return _HandlingUnitStockLocationID
            End Get
            Set(value As Integer?)
                _HandlingUnitStockLocationID = value
                ' Only a non-null ID sets the flag; assigning Nothing afterwards leaves it True.
                If value.HasValue Then
                    Me.HasSpawnCallValue = True
                End If
            End Set
        End Property

    End Class
End Namespace
