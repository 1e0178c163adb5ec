Namespace FailureCategory.Editor
''' <summary>
''' Connects each of the editor's buttons, text boxes and check boxes to its own handler on the
''' configuration's BusinessLogic, so the editor's behaviour lives in those handlers and this class
''' only does the wiring.
''' </summary>
Public Class Controller

    ''' <summary>
    ''' Requires Fields and BusinessLogic to exist already. The handlers are never removed, so
    ''' building a second Controller on the same Configuration would run every handler twice.
    ''' </summary>
    Public Sub New(config As Configuration)
        With config
            ' Each AddressOf binds to the BusinessLogic instance present at this moment, so
            ' assigning a new BusinessLogic to the configuration later leaves events going to the
            ' old one.
            AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            ' These three handlers run on every change to their box's text.
            AddHandler .Fields.FailureCategoryDescTextBox.TextChanged, AddressOf .BusinessLogic.FailureCategoryDescTextBox_TextChanged
            AddHandler .Fields.FailureCategoryNameTextBox.TextChanged, AddressOf .BusinessLogic.FailureCategoryNameTextBox_TextChanged
            AddHandler .Fields.FailureCodeTextBox.TextChanged, AddressOf .BusinessLogic.FailureCodeTextBox_TextChanged
            ' Each of the four check boxes gets its own toggle handler.
            AddHandler .Fields.IsActiveCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveCheckBox_ToggleStateChanged
            AddHandler .Fields.IsInvoiceAsMajorRepairCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsInvoiceAsMajorRepairCheckBox_ToggleStateChanged
            AddHandler .Fields.IsInvoiceAsPaintRepairBossCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsInvoiceAsPaintRepairBossCheckBox_ToggleStateChanged
            AddHandler .Fields.IsInvoiceAsPaintRepairCannisterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsInvoiceAsPaintRepairCannisterCheckBox_ToggleStateChanged
        End With
    End Sub

End Class
End Namespace
