' Holds the references that one dispatch order details screen works with, as part of a partial
' class implementing IFields: its header labels, its tab strip and six tabs, its save, cancel and
' workflow buttons, a list box drag-drop helper and a list of update error messages. Every
' property here is auto-implemented, so each starts as Nothing until a caller assigns it.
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
        ''' Friend limits this helper and the error list to code in the same assembly, while the
        ''' properties below have no modifier and so are Public.
        ''' </summary>
        Friend Property DragDropHelper As ListBoxDragDropHelper
        ''' <summary>
        ''' Being an auto-property, the list stays Nothing until assigned, so it must be created
        ''' before any message is added.
        ''' </summary>
        Friend Property UpdateErrorList As List(Of String)
        Property HeaderPanelTitleLabel As Label
        Property HeaderPanelSubTitleLabel As Label
        Property HeaderPanelUserInfoLabel As Label
        ''' <summary>
        ''' Nullable, so it can hold Nothing when no screen ID is set, which is distinct from any
        ''' integer value such as 0.
        ''' </summary>
        Property AppScreenID As Integer?
        ''' <summary>
        ''' The tab properties below are separate references that are not read from this strip here,
        ''' so each must be assigned on its own.
        ''' </summary>
        Property Tabs As TabStrip
        Property MainTab As Tab
        Property SalesOrderLineTab As Tab
        Property DispatchOrderStockLocation_StockCageTab As Tab
        Property StockLocation_DispatchPalletTab As Tab
        Property DispatchLoadOrderTab As Tab
        Property DispatchOrderFileTab As Tab
        Property MainSaveButton As Button
        Property MainCancelButton As Button
        Property DispatchOrderFileSaveButton As Button
        Property DispatchOrderFileCancelButton As Button
        Property DispatchOrder_CompleteButton As Button
        Property DispatchOrder_CancelButton As Button
        Property AddFileRefButton As Button
        Property EditSalesOrderLine_DispatchApprovalButton As Button
        Property EditSalesOrderLine_UndoDispatchApprovalButton As Button
        Property EditDispatchOrder_ProcessingButton As Button
        Property ExportDispatchOrderReportButton As Button
        Property Main_EditDispatchOrder_AvailableToProcessButton As Button
        Property Main_ViewMovementButton As Button
        Property Main_EditAddressButton As Button
        Property Main_AddDispatchOrderAssetTypeButton As Button
        Property SalesOrderLine_ExportDispatchOrder_AssetButton As Button
        Property SalesOrderLine_EditExcelImport_DispatchOrderButton As Button
        Property SalesOrderLine_EditDispatchOrderImportButton As Button
        Property SalesOrderLine_EditExcelImport_UndoDispatchApprovalButton As Button

        ' ReSharper restore PossibleMultipleEnumeration

    End Class

End Namespace
