' Holds a nullable StockLocationID and the two flags required by ISpawnParameters, both starting
' False. Only HasSpawnCallValue is tied to the ID.
Namespace StockLocation_Move.Editor
    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        Private _StockLocationID As Integer? = Nothing
        
        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
        Public Property StockLocationID As Integer?
            Set(value As Integer?)
                _StockLocationID = value
                ' Assigning a value sets the flag to True. Assigning Nothing leaves the flag as it
                ' was, so it does not reset to False.
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
            End Set
            Get
                Return _StockLocationID
            End Get
        End Property

    End Class
End Namespace
