#Region "Imports"

Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.DateTimePickers

#End Region

Namespace ClientPriceReview.List
''' <summary>
''' Wires the screen's control events to BusinessLogic handlers. Fields and BusinessLogic must
''' already exist on the config, and each construction adds the handlers again.
''' </summary>
Public Class Controller

    ''' <summary>
    ''' Nothing from config is kept, so wiring is the constructor's only effect; each handler is
    ''' bound to the BusinessLogic instance present now, so replacing config.BusinessLogic
    ''' afterwards leaves the controls calling the old one.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)

        With config

#Region "Grids"

            ' Each grid event goes to its own handler, so the handler signatures have to fit the
            ' custom grid's event delegates.
            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

#End Region

#Region "Buttons"

            ' This handler is also the target of every filter control's EnterKeyPressed event, so
            ' its parameters must suit both Click and EnterKeyPressed.
            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            ' Collapse and expand are separate buttons with separate handlers rather than one
            ' toggle.
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

#End Region

#Region "ComboBoxes"

            ' Choosing a client has its own handler, separate from the Filter handler that Enter
            ' runs.
            AddHandler .Fields.ClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientIDFilterComboBox_SelectedValueChanged
            ' Pressing Enter in any filter control runs the same handler as the Filter button.
            AddHandler .Fields.ClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
#End Region

#Region "Date Pickers"

            ' Each date filter handles both ValueChanged and Leave, as well as Enter through the
            ' Filter handler.
            AddHandler .Fields.PriceReviewFromDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.PriceReviewFromDateFilterDatePicker_ValueChanged
            ' Leave is wired as well as ValueChanged, so the picker's handlers also run when focus
            ' moves away.
            AddHandler .Fields.PriceReviewFromDateFilterDatePicker.Leave, AddressOf .BusinessLogic.PriceReviewFromDateFilterDatePicker_Leave
            AddHandler .Fields.PriceReviewFromDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            ' The To picker for price review dates gets the same three events as its From partner.
            AddHandler .Fields.PriceReviewToDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.PriceReviewToDateFilterDatePicker_ValueChanged
            AddHandler .Fields.PriceReviewToDateFilterDatePicker.Leave, AddressOf .BusinessLogic.PriceReviewToDateFilterDatePicker_Leave
            AddHandler .Fields.PriceReviewToDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            ' A new date filter needs these same three AddHandler lines, pointing at matching
            ' BusinessLogic handlers.
            AddHandler .Fields.NextPriceReviewDueFromDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.NextPriceReviewDueFromDateFilterDatePicker_ValueChanged
            AddHandler .Fields.NextPriceReviewDueFromDateFilterDatePicker.Leave, AddressOf .BusinessLogic.NextPriceReviewDueFromDateFilterDatePicker_Leave
            AddHandler .Fields.NextPriceReviewDueFromDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            ' The last date filter follows the same three-event pattern as the others.
            AddHandler .Fields.NextPriceReviewDueToDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.NextPriceReviewDueToDateFilterDatePicker_ValueChanged
            AddHandler .Fields.NextPriceReviewDueToDateFilterDatePicker.Leave, AddressOf .BusinessLogic.NextPriceReviewDueToDateFilterDatePicker_Leave
            AddHandler .Fields.NextPriceReviewDueToDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
#End Region

        End With

    End Sub

End Class
End Namespace
