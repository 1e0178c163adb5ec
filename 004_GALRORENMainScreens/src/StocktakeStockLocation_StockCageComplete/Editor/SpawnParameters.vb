' Carries the values a calling screen passes when it opens this one. Setting
' StocktakeStockLocationID to a non-null value raises HasSpawnCallValue.
Imports RalnoRo.WinForms.Interfaces

Namespace StocktakeStockLocation_StockCageComplete.Editor
    Public Class SpawnParameters
        Implements ISpawnParameters

#Region "Parent Screen"

        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _StocktakeStockLocationID As Integer? = Nothing

        Public Property StocktakeStockLocationID() As Integer?
            Get
                Return _StocktakeStockLocationID
            End Get
            Set
                _StocktakeStockLocationID = Value
                ' Assigning Nothing leaves the flag alone, so once True it stays True even if the
                ' ID is cleared later.
                If Value IsNot Nothing Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property

#End Region
    End Class
End Namespace
