' Connects the details screen's buttons and weight box to BusinessLogic handlers: save, cancel,
' sign, the two file views and the two exports, plus weight text changes. All wiring happens in
' the constructor, so Fields and BusinessLogic must already exist when it runs, as Initialise
' ensures; no reference is kept afterwards.
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Factories

Namespace DestructionCertificate.Details

Public Class Controller

    Public Sub New(config As Configuration)
        With config
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.DestructionCertificate_SignButton.Click, AddressOf .BusinessLogic.DestructionCertificate_SignButton_Click
            AddHandler .Fields.ViewCertificateFileRefButton.Click, AddressOf .BusinessLogic.ViewCertificateFileRefButton_Click
            AddHandler .Fields.ViewAssetFileRefButton.Click, AddressOf .BusinessLogic.ViewAssetFileRefButton_Click
            AddHandler .Fields.ExportDestructionCertificateButton.Click, AddressOf .BusinessLogic.ExportDestructionCertificateButton_Click
            AddHandler .Fields.ExportAssetsDestroyedButton.Click, AddressOf .BusinessLogic.ExportAssetsDestroyedButton_Click

            'Field Changed Events
            AddHandler .Fields.WeightTextBox.TextChanged, AddressOf .BusinessLogic.WeightTextBox_TextChanged

        End With

    End Sub

End Class

End Namespace
