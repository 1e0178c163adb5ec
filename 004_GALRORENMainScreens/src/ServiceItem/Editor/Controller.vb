Namespace ServiceItem.Editor
''' <summary>
''' Wires the dialog's control events to the BusinessLogic handlers. It needs config.Fields and
''' config.BusinessLogic already built. It holds no state and removes no handlers, so each new
''' instance adds another full set of subscriptions.
''' </summary>
Public Class Controller
    ''' <summary>
    ''' Each AddHandler binds its delegate to the BusinessLogic object that config holds at this
    ''' moment, so assigning a different object to config.BusinessLogic later leaves these controls
    ''' calling the old one.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)

        ' With reads config once; if config or its Fields is Nothing, the first AddHandler throws
        ' before any handler is attached.
        With config

            AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click

            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click

            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            ' The four check boxes subscribe to ToggleStateChanged rather than a click, so their
            ' handlers run on a change of toggle state.
            AddHandler .Fields.HasSoftwareCodeCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.HasSoftwareCodeCheckBox_ToggleStateChanged

            AddHandler .Fields.IsActiveCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveCheckBox_ToggleStateChanged

            AddHandler .Fields.IsAutoDestructionApprovedOnCriticalFailCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsAutoDestructionApprovedOnCriticalFailCheckBox_ToggleStateChanged

            AddHandler .Fields.IsTestResultDiffCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsTestResultDiffCheckBox_ToggleStateChanged

            ' TextChanged runs the handler on every change of the text, so the three text box
            ' handlers run once per keystroke while typing.
            AddHandler .Fields.MaxTestResultDiffTextBox.TextChanged, AddressOf .BusinessLogic.MaxTestResultDiffTextBox_TextChanged

            AddHandler .Fields.MinTestResultDiffTextBox.TextChanged, AddressOf .BusinessLogic.MinTestResultDiffTextBox_TextChanged

            AddHandler .Fields.ServiceItemNameTextBox.TextChanged, AddressOf .BusinessLogic.ServiceItemNameTextBox_TextChanged

            ' Both combo boxes react to SelectedValueChanged, which tracks the selected value
            ' rather than the displayed text.
            AddHandler .Fields.ServiceItemTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ServiceItemTypeIDComboBox_SelectedValueChanged

            AddHandler .Fields.InvoiceLineTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.InvoiceLineTypeIDComboBox_SelectedValueChanged

        End With

    End Sub

End Class
End Namespace
