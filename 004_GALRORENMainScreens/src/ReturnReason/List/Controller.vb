Namespace ReturnReason.List

    ''' <summary>
    ''' Wires screen controls to BusinessLogic handlers. Configuration creates it once, after Fields
    ''' and BusinessLogic. Written after AssetModel.List's controller.
    ''' </summary>
    Public Class Controller

        ''' <summary>
        ''' Handlers added here are never removed, so building a second Controller on the same
        ''' Configuration would run each BusinessLogic handler twice per event.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)

            ' Fields and BusinessLogic come from properties that stay Nothing until Initialise
            ' creates them, so building this any earlier fails at the first AddHandler.
            With config
                AddHandler .Fields.GridSaveButton.Click, AddressOf .BusinessLogic.GridSaveButton_Click
                AddHandler .Fields.GridCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
                AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
                AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick

                ' The filter panel buttons use Click, but the checkbox below uses
                ' ToggleStateChanged, so its handler runs on each change of toggle state.
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
                AddHandler .Fields.IsActiveFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveFilterCheckBox_ToggleStateChanged
            End With

        End Sub

    End Class

End Namespace
