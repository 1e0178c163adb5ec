Imports RalnoRo

Namespace StockLocation_Complete.Editor
''' <summary>
''' class for holding parameters provided by calling screens within the same application. It is passed
''' in as an object and contains spawn parameters to this screen.
''' </summary>
Public Class SpawnParameters
    Implements WinForms.Interfaces.ISpawnParameters

    ''' <summary>
    ''' Setting either name to a value other than Nothing sets HasSpawnCallValue. Assigning Nothing
    ''' never clears it again, and an empty string still counts as a value.
    ''' </summary>
    Property StockCageStockLocationName As String
        Get
            Return _StockCageStockLocationName
        End Get
        Set(value As String)
            _StockCageStockLocationName = value
            If Not value Is Nothing Then
                Me.HasSpawnCallValue = True
            End If
        End Set
    End Property

    Property StockLayerStockLocationName As String
        Get
            Return _StockLayerStockLocationName
        End Get
        Set(value As String)
            _StockLayerStockLocationName = value
            If Not value Is Nothing Then
                Me.HasSpawnCallValue = True
            End If
        End Set
    End Property

    Private _StockCageStockLocationName As String = Nothing
    Private _StockLayerStockLocationName As String = Nothing
    Public Property HasSpawnCallValue As Boolean = False Implements WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    ''' <summary>
    ''' Never set by this class, so it stays False unless a caller assigns it.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
End Class
End Namespace
