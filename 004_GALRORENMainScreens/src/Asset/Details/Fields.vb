' Holds settable references to the parts of an asset details screen: page header labels, the tab
' strip and its tabs, action buttons, filter combo boxes paired with labels, and values
' identifying the asset shown. The class implements IFields, so other code can read and assign
' these members through that interface. Every member here is an auto-property or field with no
' logic, so behaviour comes from whatever code fills and uses them.
Imports System.ComponentModel
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Layout.Tabs

Namespace Asset.Details
Partial Public Class Fields
    Implements IFields


    ''' <summary>
    ''' Because this field is ReadOnly, it can be assigned only in a constructor or field
    ''' initializer of this class.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#Region " Page Details "

    Public Property HeaderPanelTitleLabel As Label
    Public Property HeaderPanelSubTitleLabel As Label
    Public Property HeaderPanelUserInfoLabel As Label
    ''' <summary>
    ''' Being Integer?, Nothing means no screen ID has been assigned, which stays distinct from
    ''' zero.
    ''' </summary>
    Public Property AppScreenID As Integer?

#End Region


#Region " Controls "

    Public Property Tabs As TabStrip
    Public Property MainTab As Tab
    Public Property SalesOrderLine_ByAssetIDTab As Tab
    Public Property SalesOrderLine_AuditTrailTab As Tab
    Public Property MovementTab As Tab
    Public Property AssetStorageTab As Tab

    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button
    Public Property AssetStorageSaveButton As Button
    Public Property AssetStorageCancelButton As Button
    Public Property EditSalesOrderLine_StockLayerStockLocationIDButton As Button
    Public Property UndoApproveDestructionButton As Button
    Public Property UndoDestroyButton As Button
    Public Property EditSalesOrderLine_AssetSerialNoButton As Button
    Public Property EditAsset_TypeUpdateButton As Button
    Public Property Main_EditStockLocation_StockCageButton As Button
    Public Property Main_EditServiceContractButton As Button
    Public Property Main_EditStockLocation_HandlingUnitButton As Button
    Public Property Main_EditStockLocation_DispatchPalletButton As Button
    Public Property SalesOrderLine_AuditTrail_EditSalesOrderButton As Button
    Public Property AssetStorage_AssetStorage_AddButton As Button
    Public Property AssetStorage_AssetStorage_EndButton As Button

    ''' <summary>
    ''' Each filter combo box here has a matching property ending in _Label. Add or remove the two
    ''' together so the pairing stays consistent.
    ''' </summary>
    Public Property SalesOrderLine_AuditTrail_SalesOrderLineIDFilterComboBox As ComboBox
    Public Property SalesOrderLine_AuditTrail_SalesOrderLineIDFilterComboBox_Label As Label

    Public Property Movement_SalesOrderLineIDFilterComboBox As ComboBox
    Public Property Movement_SalesOrderLineIDFilterComboBox_Label As Label

    Public Property AssetStorage_SalesOrderLineIDFilterComboBox As ComboBox
    Public Property AssetStorage_SalesOrderLineIDFilterComboBox_Label As Label

#End Region


#Region " Properties "

    ''' <summary>
    ''' This string stays Nothing until it is assigned.
    ''' </summary>
    Public Property AssetFullName As String
    ''' <summary>
    ''' These identifiers are Integer?, so Nothing marks a value that has not been set, unlike a
    ''' real ID of zero.
    ''' </summary>
    Public Property AssetID As Integer?
    Public Property AssetMatchTypeTrafficLightID As Integer?
    Public Property AssetTypeID As Integer?
    Public Property DispatchPalletStockLocationID As Integer?

#End Region


End Class
End Namespace
