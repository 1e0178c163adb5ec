' Connects the editor's controls to BusinessLogic handlers. Its constructor subscribes the delete,
' save and cancel button clicks, the checkbox toggle, and value changes on the five combo boxes.
' It reads Fields and BusinessLogic from the configuration, so both must exist when it is built;
' Initialise creates them first.
Imports GALROREN.Common
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Exceptions

Namespace ServiceContractAssignment.Editor
  Public Class Controller

    Public Sub New(config As Configuration)

      With config

        ' No handler is removed here; Initialise creates the Controller once per configuration, so
        ' each event is subscribed once.
        AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click

        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

        AddHandler .Fields.IsInclUnknownManufactureYearCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsInclUnknownManufactureYearCheckBox_ToggleStateChanged
        AddHandler .Fields.ManufactureYearFromComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ManufactureYearFromComboBox_SelectedValueChanged
        AddHandler .Fields.ManufactureYearToComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ManufactureYearToComboBox_SelectedValueChanged
        AddHandler .Fields.AssetModelIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetModelIDComboBox_SelectedValueChanged
        AddHandler .Fields.ModelGroupIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ModelGroupIDComboBox_SelectedValueChanged
        AddHandler .Fields.ManufacturerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ManufacturerIDComboBox_SelectedValueChanged

      End With

    End Sub
  End Class
End Namespace
