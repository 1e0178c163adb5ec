' Carries the stocktake ID passed when the screen is spawned and flags that a spawn value was
' supplied.
Imports RalnoRo

Namespace ExcelImport_StocktakeAssetAudit.Editor
    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters
        Public Property HasSpawnCallValue As Boolean = False Implements WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _StocktakeID As Integer? = Nothing
        Public Property StocktakeID As Integer?
            Set(ByVal value As Integer?)
                _StocktakeID = value
                ' Only a non-null value sets the flag, and setting the ID back to Nothing leaves
                ' it True.
                If value.HasValue Then
                    Me.HasSpawnCallValue = True
                End If
            End Set
            Get
                Return _StocktakeID
            End Get
        End Property

    End Class
End Namespace
