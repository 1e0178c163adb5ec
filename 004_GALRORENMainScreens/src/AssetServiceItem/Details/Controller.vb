Option Strict On
Option Explicit On
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports GALROREN.Common
Imports GALROREN.Common.Structures

#Region "Base Controller"

Namespace AssetServiceItem.Details

''' <summary>
''' Connects the controls in config.Fields to handler methods on config.BusinessLogic, so that
''' clicks, text and selection changes, grid events and Enter key presses are handled there. The
''' class keeps no state of its own, and its only work is done in the constructor.
''' </summary>
Public Class Controller
#Region "Methods"
    ''' <summary>
    ''' Needs config.Fields and config.BusinessLogic already built. Handlers are attached once for
    ''' each Controller instance and are never removed here.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
        ' The handlers are bound to the Fields and BusinessLogic objects present at construction,
        ' so replacing either one on config later leaves these handlers attached to the earlier
        ' objects.
        With config
            AddHandler .Fields.EditSalesOrderLine_StockLayerStockLocationIDButton.Click, AddressOf .BusinessLogic.EDITSALESORDERLINE_STOCKLAYERSTOCKLOCATIONIDBUTTON_Click
            AddHandler .Fields.EditAssetServiceItemButton.Click, AddressOf .BusinessLogic.EDITASSETSERVICEITEMBUTTON_Click
            AddHandler .Fields.AddAsset_QueryButton.Click, AddressOf .BusinessLogic.ADDASSET_QUERYBUTTON_Click
            AddHandler .Fields.SalesOrderLineIDFilterSelector.TextChanged, AddressOf .BusinessLogic.SalesOrderLineIDFilterSelector_TextChanged
            ' FilterButton_Click is attached three times: to this button and to the Enter key
            ' events of both filter controls. The sender it receives may therefore be any of those
            ' three controls.
            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick

            AddHandler .Fields.ServiceItemTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ServiceItemTypeIDFilterComboBox_SelectedValueChanged

            AddHandler .Fields.SalesOrderLineIDFilterSelector_Button.Click, AddressOf .BusinessLogic.SalesOrderLineIDFilterSelector_Button_Click

            ' Pressing Enter in either filter runs the same handler as the filter button.
            AddHandler .Fields.SalesOrderLineIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.ServiceItemTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click


        End With
    End Sub

#End Region

End Class
End Namespace


#End Region
