' Holds a fixed set of Boolean flags that describe the editor's mode and the current record's
' conditions. All flags are set together through the constructor and cannot change afterwards.
Imports GALROREN.Common
Imports GALROREN.Common.Enums.CacheItemEnums
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports GALROREN.Main.Screens.SalesOrderLine_StockLayerStockLocationID.Editor.CacheItemMetadata
Imports GALROREN.Common.Structures

Namespace SalesOrderLine_StockLayerStockLocationID.Editor

#Region "State"
Public Structure State
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean

    Public ReadOnly Property HasNoSalesOrderLineID As Boolean
    Public ReadOnly Property HasSuggestedStockCageStockLocationID As Boolean
    Public ReadOnly Property IsConveyor As Boolean
    Public ReadOnly Property IsGasRegulator As Boolean
    ''' <summary>
    ''' The constructor does not derive this value from IsGasRegulator, so the caller must work it
    ''' out.
    ''' </summary>
    Public ReadOnly Property IsGasRegulatorAndNotStockCageStockLocationName_IsInternal As Boolean

    ''' <summary>
    ''' All seven arguments are positional Booleans, so the compiler cannot catch two that are
    ''' swapped. They must be passed in the declared order.
    ''' </summary>
    Public Sub New(Add As Boolean, Edit As Boolean, HasNoSalesOrderLineID As Boolean, HasSuggestedStockCageStockLocationID As Boolean, IsConveyor As Boolean, IsGasRegulator As Boolean, IsGasRegulatorAndNotStockCageStockLocationName_IsInternal As Boolean)
        Me.Add = Add
        Me.Edit = Edit
        Me.HasNoSalesOrderLineID = HasNoSalesOrderLineID
        Me.HasSuggestedStockCageStockLocationID = HasSuggestedStockCageStockLocationID
        Me.IsConveyor = IsConveyor
        Me.IsGasRegulator = IsGasRegulator
        Me.IsGasRegulatorAndNotStockCageStockLocationName_IsInternal = IsGasRegulatorAndNotStockCageStockLocationName_IsInternal
    End Sub
End Structure
#End Region

End Namespace
