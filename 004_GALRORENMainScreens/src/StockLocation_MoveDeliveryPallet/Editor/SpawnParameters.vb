Namespace StockLocation_MoveDeliveryPallet.Editor
''' <summary>
''' Holds a stock location name together with the two flags that ISpawnParameters requires.
''' </summary>
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    ''' <summary>
    ''' Starts False, and only the StockLocationName setter raises it here. No member of this class
    ''' resets it.
    ''' </summary>
    Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    ''' <summary>
    ''' Nothing in this class sets this flag, so it stays False unless a caller assigns it.
    ''' </summary>
    Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _StockLocationName As String = Nothing

    ''' <summary>
    ''' A non-Nothing name sets HasSpawnCallValue. Setting Nothing afterwards leaves the flag True.
    ''' </summary>
    Public Property StockLocationName As String
        Set
            _StockLocationName = Value
            ' An empty string still counts as a value, because only Nothing is excluded.
            If Value IsNot Nothing Then HasSpawnCallValue = True
        End Set
        Get
            Return _StockLocationName
        End Get
    End Property

End Class
End Namespace
