Namespace ClientPrice.Editor
''' <summary>
''' Captures all the events to be handled at the screen level and calls the corresponding processing in BusinessLogic.
''' </summary>
Public Class Controller
    ''' <summary>
    ''' Needs config.Fields and config.BusinessLogic to be set already. Initialise creates both
    ''' before this class and builds this class only once, so each handler is attached a single
    ''' time.
    ''' </summary>
    Sub New(config As Editor.Configuration)

        With config

            'Add business logic for the main buttons
            AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
            ' Save, delete and cancel clicks all go to BusinessLogic, and this class handles none
            ' of them itself.
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            'Add activity on combobox selection
            AddHandler .Fields.AssetTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetTypeIDComboBox_SelectedValueChanged
            AddHandler .Fields.ClientIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientIDComboBox_SelectedValueChanged
            AddHandler .Fields.HazardGroupIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.HazardGroupIDComboBox_SelectedValueChanged
            AddHandler .Fields.InvoiceLineTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.InvoiceLineTypeIDComboBox_SelectedValueChanged
            AddHandler .Fields.SmartMeterGroupIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SmartMeterGroupIDComboBox_SelectedValueChanged
            AddHandler .Fields.AssetModelIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetModelIDComboBox_SelectedValueChanged

        End With

    End Sub
End Class

End Namespace
