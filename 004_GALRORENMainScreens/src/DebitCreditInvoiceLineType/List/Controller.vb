' Connects the screen's controls to the BusinessLogic event handlers, all inside its constructor
' and without keeping any state of its own. It reads config.Fields and config.BusinessLogic, so
' both must already exist when it is constructed, as Initialise arranges. Each new Controller adds
' another set of handlers to the same controls, which Initialise avoids by creating it only once.
Imports System.Windows.Forms
Imports RalnoRo.WinForms

Namespace DebitCreditInvoiceLineType.List
Public Class Controller

    Public Sub New(ByVal config As Configuration)

#Region " Button Clicks "

        ' Save, Cancel
        AddHandler config.Fields.GridSaveButton.Click, AddressOf config.BusinessLogic.GridSaveButton_Click
        ' The grid's cancel button uses the shared CancelButton_Click handler, not a grid-specific
        ' one.
        AddHandler config.Fields.GridCancelButton.Click, AddressOf config.BusinessLogic.CancelButton_Click

        ' Screen Buttons
        AddHandler config.Fields.AddDebitCreditInvoiceLineTypeButton.Click, AddressOf config.BusinessLogic.ADDDEBITCREDITINVOICELINETYPEBUTTON_Click

        ' Grids
        AddHandler config.Fields.Grid.ButtonClick, AddressOf config.BusinessLogic.Grid_ButtonClick
        ' Grid edits, focus leaving the grid, and single or double row clicks are each handled
        ' separately in BusinessLogic.
        AddHandler config.Fields.Grid.GridChanged, AddressOf config.BusinessLogic.Grid_GridChanged
        AddHandler config.Fields.Grid.Leave, AddressOf config.BusinessLogic.Grid_Leave
        AddHandler config.Fields.Grid.RowClick, AddressOf config.BusinessLogic.Grid_RowClick
        AddHandler config.Fields.Grid.RowDoubleClick, AddressOf config.BusinessLogic.Grid_RowDoubleClick

        ' Filter Panel Buttons
        AddHandler config.Fields.FilterPanelFilterButton.Click, AddressOf config.BusinessLogic.FilterButton_Click
        AddHandler config.Fields.FilterPanelClearButton.Click, AddressOf config.BusinessLogic.ClearFilterButton_Click
        AddHandler config.Fields.FilterPanelCollapseButton.Click, AddressOf config.BusinessLogic.CollapseFilterButton_Click
        AddHandler config.Fields.FilterPanelExpandButton.Click, AddressOf config.BusinessLogic.ExpandFilterButton_Click

#End Region

#Region " Filter Panel Filters "

        ' Filter Panel Filter Combo Boxes
        AddHandler config.Fields.InvoiceTypeIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.InvoiceTypeIDFilterComboBox_SelectedValueChanged
        ' Pressing Enter in the invoice type combo runs the same handler as clicking the Filter
        ' button.
        AddHandler config.Fields.InvoiceTypeIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click

#End Region

    End Sub

End Class
End Namespace
