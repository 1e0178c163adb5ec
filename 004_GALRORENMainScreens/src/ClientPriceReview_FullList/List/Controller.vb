' Connects the list screen's grid, filter-panel buttons and filter controls to their handlers on
' BusinessLogic, so user actions reach the screen logic. Configuration.Initialise creates Fields
' and BusinessLogic before the Controller, so both are ready when this constructor reads them. The
' View is created after the Controller.
Namespace ClientPriceReview_FullList.List

    Public Class Controller

        ''' <summary>
        ''' All wiring happens once, here. Initialise creates a Controller only while its field is
        ''' Nothing, which keeps handlers from being attached twice on a repeat Initialise.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            With config
                'Grids
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                'FILTER PANEL Buttons
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                ' The collapse button is also enabled or denied by SetContentPanelVisibility,
                ' depending on whether the content panel is showing.
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

                'FILTER CONTROLS. Each filter must a value selected event, and an event for enter key press - EXCEPT date filters and checkbox filters, that have no enter key press event
                AddHandler .Fields.ClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientIDFilterComboBox_SelectedValueChanged
                ' Pressing Enter in any filter control below runs the same handler as the Filter
                ' button, so the current filter values are applied without a mouse click.
                AddHandler .Fields.ClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterClientPriceReviewStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterClientPriceReviewStatusIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.FilterClientPriceReviewStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                ' Each date picker gets three handlers: one when its value changes, one when focus
                ' leaves it, and one for the Enter key. The combo boxes get no Leave handler.
                AddHandler .Fields.LastPriceReviewFromDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.LastPriceReviewFromDateFilterDatePicker_ValueChanged
                AddHandler .Fields.LastPriceReviewFromDateFilterDatePicker.Leave, AddressOf .BusinessLogic.LastPriceReviewFromDateFilterDatePicker_Leave
                AddHandler .Fields.LastPriceReviewFromDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.LastPriceReviewToDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.LastPriceReviewToDateFilterDatePicker_ValueChanged
                AddHandler .Fields.LastPriceReviewToDateFilterDatePicker.Leave, AddressOf .BusinessLogic.LastPriceReviewToDateFilterDatePicker_Leave
                AddHandler .Fields.LastPriceReviewToDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.NextPriceReviewDueFromDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.NextPriceReviewDueFromDateFilterDatePicker_ValueChanged
                AddHandler .Fields.NextPriceReviewDueFromDateFilterDatePicker.Leave, AddressOf .BusinessLogic.NextPriceReviewDueFromDateFilterDatePicker_Leave
                AddHandler .Fields.NextPriceReviewDueFromDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.NextPriceReviewDueToDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.NextPriceReviewDueToDateFilterDatePicker_ValueChanged
                AddHandler .Fields.NextPriceReviewDueToDateFilterDatePicker.Leave, AddressOf .BusinessLogic.NextPriceReviewDueToDateFilterDatePicker_Leave
                AddHandler .Fields.NextPriceReviewDueToDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            End With
        End Sub

    End Class

End Namespace
