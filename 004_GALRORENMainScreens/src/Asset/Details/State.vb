' Holds a fixed snapshot of thirteen Boolean flags describing the screen's mode and the asset's
' condition, set together by the constructor and read back through read-only properties.
Namespace Asset.Details
Public Structure State
    ''' <summary>
    ''' Most flags are phrased negatively (HasNo…, IsNot…), so a caller testing for presence must
    ''' invert them. A State made with the parameterless default constructor has every flag False.
    ''' </summary>
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property AssetStorage_SalesOrderLineIDFilter_IsNotInStock As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property HasNoDispatchPalletStockLocationID As Boolean
    Public ReadOnly Property HasNoModuleSerialNo As Boolean
    Public ReadOnly Property HasNoServiceContractID As Boolean
    Public ReadOnly Property HasNoStockCageStockLocationID As Boolean
    Public ReadOnly Property IsDestructionLocked As Boolean
    Public ReadOnly Property IsNotAllInStock As Boolean
    Public ReadOnly Property IsNotDestroyed As Boolean
    Public ReadOnly Property IsNotDestructionApproved As Boolean
    Public ReadOnly Property IsNotInHandlingUnit As Boolean
    Public ReadOnly Property SalesOrderLine_AuditTrail_HasNoSalesOrderLineIDFilter As Boolean

    ''' <summary>
    ''' The parameters follow the properties in alphabetical order and are all Boolean, so a
    ''' positional call that swaps two of them still compiles. Named arguments keep the mapping
    ''' visible.
    ''' </summary>
    Public Sub New(Add As Boolean, AssetStorage_SalesOrderLineIDFilter_IsNotInStock As Boolean, Edit As Boolean,
                   HasNoDispatchPalletStockLocationID As Boolean, HasNoModuleSerialNo As Boolean, HasNoServiceContractID As Boolean, HasNoStockCageStockLocationID As Boolean,
                   IsDestructionLocked As Boolean, IsNotAllInStock As Boolean, IsNotDestroyed As Boolean, IsNotDestructionApproved As Boolean, IsNotInHandlingUnit As Boolean,
                   SalesOrderLine_AuditTrail_HasNoSalesOrderLineIDFilter As Boolean)
        ' Me. is required because each parameter has the same name as its property and would
        ' otherwise hide it. Read-only properties can be assigned only here in the constructor.
        Me.Add = Add
        Me.AssetStorage_SalesOrderLineIDFilter_IsNotInStock = AssetStorage_SalesOrderLineIDFilter_IsNotInStock
        Me.Edit = Edit
        Me.HasNoDispatchPalletStockLocationID = HasNoDispatchPalletStockLocationID
        Me.HasNoModuleSerialNo = HasNoModuleSerialNo
        Me.HasNoServiceContractID = HasNoServiceContractID
        Me.HasNoStockCageStockLocationID = HasNoStockCageStockLocationID
        Me.IsDestructionLocked = IsDestructionLocked
        Me.IsNotAllInStock = IsNotAllInStock
        Me.IsNotDestroyed = IsNotDestroyed
        Me.IsNotDestructionApproved = IsNotDestructionApproved
        Me.IsNotInHandlingUnit = IsNotInHandlingUnit
        Me.SalesOrderLine_AuditTrail_HasNoSalesOrderLineIDFilter = SalesOrderLine_AuditTrail_HasNoSalesOrderLineIDFilter
    End Sub
End Structure
End Namespace
