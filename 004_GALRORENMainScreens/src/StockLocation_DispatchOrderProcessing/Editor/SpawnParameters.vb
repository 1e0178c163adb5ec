' Carries the values that launch the dispatch-order editor: a dispatch order key, a stock cage
' location key, and two flags that report what was supplied. Setting either key to a value raises
' HasSpawnCallValue itself, so callers need not set that flag.
Option Explicit On
Option Strict On

Namespace StockLocation_DispatchOrderProcessing.Editor

Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

#Region " Private variables "

    Private _HasSpawnCallValue As Boolean = False

    ''' <summary>
    ''' No member of this class raises this flag. It changes only through its own setter.
    ''' </summary>
    Private _HasVisibleFilterSpawnCallValue As Boolean = False

    Private _DispatchOrderID As Integer? 

    Private _StockCageStockLocationID As Integer? 


#End Region

#Region " Properties "

    Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Get
            Return _HasSpawnCallValue
        End Get
        Set(ByVal value As Boolean)
            _HasSpawnCallValue = value
        End Set
    End Property

    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
        Get
            Return _HasVisibleFilterSpawnCallValue
        End Get
        Set(ByVal value As Boolean)
            _HasVisibleFilterSpawnCallValue = value
        End Set
    End Property


    Public Property DispatchOrderID As Integer?
        Get
            Return _DispatchOrderID
        End Get
        Set(ByVal value As Integer?)
            _DispatchOrderID = value
            ' The flag only ever turns on here. Setting DispatchOrderID to 7 and then to Nothing
            ' leaves HasSpawnCallValue True, so clear the flag explicitly when resetting.
            If value.HasValue Then
                _HasSpawnCallValue = True
            End If
        End Set
    End Property

    Public Property StockCageStockLocationID As Integer?
        Get
            Return _StockCageStockLocationID
        End Get
        Set(ByVal value As Integer?)
            _StockCageStockLocationID = value
            If value.HasValue Then
                _HasSpawnCallValue = True
            End If
        End Set
    End Property


#End Region

End Class

End Namespace
