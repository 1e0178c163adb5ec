' Holds the values passed when the stock location handling unit details screen is spawned, through
' the ISpawnParameters interface. Assigning a StockLocationID that has a value also sets
' HasSpawnCallValue to True. Assigning Nothing leaves the flag as it was.
Namespace StockLocation_HandlingUnit.Details
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters


    Private _HasSpawnCallValue As Boolean = False
    Private _HasVisibleFilterSpawnCallValue As Boolean = False
    ''' <summary>
    ''' Nothing means no stock location has been supplied.
    ''' </summary>
    Private _StockLocationID As Integer? = Nothing


    Public Property HasSpawnCallValue() As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Get
            Return _HasSpawnCallValue
        End Get
        Set(ByVal value As Boolean)
            _HasSpawnCallValue = value
        End Set
    End Property
    Public Property HasVisibleFilterSpawnCallValue() As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
        Get
            Return _HasVisibleFilterSpawnCallValue
        End Get
        Set(ByVal value As Boolean)
            _HasVisibleFilterSpawnCallValue = value
        End Set
    End Property
    Public Property StockLocationID() As Integer?
        Get
            Return _StockLocationID
        End Get
        Set(ByVal value As Integer?)
            _StockLocationID = value
            ' The flag is only ever raised here, never cleared, so setting the ID back to Nothing
            ' keeps HasSpawnCallValue True.
            If value.HasValue Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property
End Class
End Namespace
