Namespace Contact.Editor
  ''' <summary>
  ''' Wires each control event to its BusinessLogic handler. Text boxes use TextChanged, check boxes
  ''' ToggleStateChanged and the combo box SelectedValueChanged.
  ''' </summary>
  Public Class Controller
    ''' <summary>
    ''' Subscribes BusinessLogic methods to the events of the controls in Fields, so each click,
    ''' edit or selection on the editor goes straight from its control to one BusinessLogic handler.
    ''' The Controller keeps no reference to the Configuration and holds no state; its only effect
    ''' is these subscriptions. It wires four button Click events, nine text boxes, nine check boxes
    ''' and one combo box. The controls' events hold delegates to BusinessLogic, so that object
    ''' stays reachable as long as the controls do.
    ''' </summary>
    Public Sub New(config As Configuration)
      ' Fields and BusinessLogic must already exist. Handlers are added here and never removed, so
      ' this runs once per Configuration.
      With config
        ' A new field needs a line here and a matching handler in BusinessLogic, or its changes
        ' are not handled.
        AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
        ' Handler names do not always match field names: the delete and cancel handlers drop the
        ' Main prefix while Save keeps it, so trace an event by its handler name.
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        ' Visual Basic resolves names without regard to case, so this upper-case name binds to the
        ' handler however BusinessLogic spells it.
        AddHandler .Fields.Main_EditAddressButton.Click, AddressOf .BusinessLogic.MAIN_EDITADDRESSBUTTON_Click

        ' The data-entry fields below are ordered alphabetically by field name, which is why text
        ' box and check box lines are interleaved.
        AddHandler .Fields.DepartmentTextBox.TextChanged, AddressOf .BusinessLogic.DepartmentTextBox_TextChanged
        AddHandler .Fields.EmailAddressTextBox.TextChanged, AddressOf .BusinessLogic.EmailAddressTextBox_TextChanged
        AddHandler .Fields.FaxNoTextBox.TextChanged, AddressOf .BusinessLogic.FaxNoTextBox_TextChanged
        AddHandler .Fields.FirstNameTextBox.TextChanged, AddressOf .BusinessLogic.FirstNameTextBox_TextChanged
        AddHandler .Fields.IsActiveCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveCheckBox_ToggleStateChanged
        AddHandler .Fields.IsConsignmentSummaryRecipientCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsConsignmentSummaryRecipientCheckBox_ToggleStateChanged
        AddHandler .Fields.IsForeignAssetRecipientCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsForeignAssetRecipientCheckBox_ToggleStateChanged
        AddHandler .Fields.IsInvoiceRecipientCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsInvoiceRecipientCheckBox_ToggleStateChanged
        AddHandler .Fields.IsKeyContactCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsKeyContactCheckBox_ToggleStateChanged
        AddHandler .Fields.IsRepatAssetAllOwnerRecipientCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsRepatAssetAllOwnerRecipientCheckBox_ToggleStateChanged
        AddHandler .Fields.IsRepatAssetSuggestedOwnerRecipientCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsRepatAssetSuggestedOwnerRecipientCheckBox_ToggleStateChanged
        AddHandler .Fields.IsStatementApprovalRecipientCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsStatementApprovalRecipientCheckBox_ToggleStateChanged
        AddHandler .Fields.IsWEEECheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsWEEECheckBox_ToggleStateChanged
        AddHandler .Fields.LastNameTextBox.TextChanged, AddressOf .BusinessLogic.LastNameTextBox_TextChanged
        AddHandler .Fields.MobilePhoneTextBox.TextChanged, AddressOf .BusinessLogic.MobilePhoneTextBox_TextChanged
        AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
        AddHandler .Fields.OfficePhoneTextBox.TextChanged, AddressOf .BusinessLogic.OfficePhoneTextBox_TextChanged
        AddHandler .Fields.PositionTextBox.TextChanged, AddressOf .BusinessLogic.PositionTextBox_TextChanged
        ' The title combo box is the only field wired through SelectedValueChanged, and this is
        ' the constructor's last subscription.
        AddHandler .Fields.TitleIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TitleIDComboBox_SelectedValueChanged

      End With
    End Sub
  End Class
End Namespace
