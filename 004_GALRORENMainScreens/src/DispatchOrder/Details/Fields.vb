Imports System.ComponentModel
Imports RalnoRo.ReportingLib
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Classes
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.ListBoxes
Imports RalnoRo.WinForms.Controls.ProgressControls
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports GALROREN.Common.Classes.MainInterface
Imports GALROREN.Common.Enums.LookupTable
Imports GALROREN.Common.Extensions.ObjectModel
Imports GALROREN.Common.Extensions.String
Imports GALROREN.Common.Helpers.Data
Imports GALROREN.Common.Settings
Imports Telerik.WinControls.UI

Namespace DispatchOrder.Details

    Partial Public Class Fields
        Implements IFields

        ' ReSharper disable PossibleMultipleEnumeration
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Friend members are visible across the assembly but are not part of IFields. Neither has
        ''' an initializer, so each is Nothing until assigned, and UpdateErrorList must be created
        ''' before anything is added to it.
        ''' </summary>
        Friend Property DragDropHelper As ListBoxDragDropHelper
        Friend Property UpdateErrorList As List(Of String)
        ''' <summary>
        ''' Each Implements clause binds to the IFields member by that member's name, not the
        ''' property's own name. A property can be renamed freely, but the clause must keep naming
        ''' an existing IFields member or the class stops compiling.
        ''' </summary>
        Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' Nothing here is distinct from zero, so a screen without an ID can be told apart from ID
        ''' 0.
        ''' </summary>
        Property AppScreenID As Integer? Implements IFields.AppScreenID
        Property Tabs As TabStrip Implements IFields.Tabs
        Property MainTab As Tab Implements IFields.MainTab
        Property SalesOrderLineTab As Tab Implements IFields.SalesOrderLineTab
        Property DispatchOrderStockLocation_StockCageTab As Tab Implements IFields.DispatchOrderStockLocation_StockCageTab
        Property StockLocation_DispatchPalletTab As Tab Implements IFields.StockLocation_DispatchPalletTab
        Property DispatchLoadOrderTab As Tab Implements IFields.DispatchLoadOrderTab
        Property DispatchOrderFileTab As Tab Implements IFields.DispatchOrderFileTab
        Property MainSaveButton As Button Implements IFields.MainSaveButton
        Property MainCancelButton As Button Implements IFields.MainCancelButton
        Property DispatchOrderFileSaveButton As Button Implements IFields.DispatchOrderFileSaveButton
        Property DispatchOrderFileCancelButton As Button Implements IFields.DispatchOrderFileCancelButton
        Property DispatchOrder_CompleteButton As Button Implements IFields.DispatchOrder_CompleteButton
        Property DispatchOrder_CancelButton As Button Implements IFields.DispatchOrder_CancelButton
        Property AddFileRefButton As Button Implements IFields.AddFileRefButton
        Property EditSalesOrderLine_DispatchApprovalButton As Button Implements IFields.EditSalesOrderLine_DispatchApprovalButton
        Property EditSalesOrderLine_UndoDispatchApprovalButton As Button Implements IFields.EditSalesOrderLine_UndoDispatchApprovalButton
        Property EditDispatchOrder_ProcessingButton As Button Implements IFields.EditDispatchOrder_ProcessingButton
        Property ExportDispatchOrderReportButton As Button Implements IFields.ExportDispatchOrderReportButton
        Property Main_EditDispatchOrder_AvailableToProcessButton As Button Implements IFields.Main_EditDispatchOrder_AvailableToProcessButton
        Property Main_ViewMovementButton As Button Implements IFields.Main_ViewMovementButton
        Property Main_EditAddressButton As Button Implements IFields.Main_EditAddressButton
        Property Main_AddDispatchOrderAssetTypeButton As Button Implements IFields.Main_AddDispatchOrderAssetTypeButton
        Property SalesOrderLine_ExportDispatchOrder_AssetButton As Button Implements IFields.SalesOrderLine_ExportDispatchOrder_AssetButton
        Property SalesOrderLine_EditExcelImport_DispatchOrderButton As Button Implements IFields.SalesOrderLine_EditExcelImport_DispatchOrderButton
        Property SalesOrderLine_EditDispatchOrderImportButton As Button Implements IFields.SalesOrderLine_EditDispatchOrderImportButton
        Property SalesOrderLine_EditExcelImport_UndoDispatchApprovalButton As Button Implements IFields.SalesOrderLine_EditExcelImport_UndoDispatchApprovalButton

        ' ReSharper restore PossibleMultipleEnumeration

    End Class

End Namespace
