' Connects the VAT Rates list controls to their BusinessLogic handlers, once, when Configuration
' constructs the Controller. The class keeps no state of its own, and its constructor needs
' config.Fields and config.BusinessLogic already built.
Namespace VatRate.List
Public Class Controller
    Sub New(ByVal config As Configuration)

        With config
			' The cancel button's handler shares the name used for cancel handling and is not tied
			' to the grid.
			AddHandler .Fields.GridSaveButton.Click, AddressOf .BusinessLogic.GridSaveButton_Click
            AddHandler .Fields.GridCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
            AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
            AddHandler .Fields.Grid.CellEditorInitialised, AddressOf .BusinessLogic.Grid_CellEditorInitialised
            AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick


            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
			AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
			AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
			AddHandler .Fields.VatTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.VatTypeIDFilterComboBox_SelectedValueChanged
            ' Pressing Enter in the VAT type filter combo runs the same handler as clicking the
            ' Filter button.
            AddHandler .Fields.VatTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
		End With

    End Sub

End Class
End Namespace
