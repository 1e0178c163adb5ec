' Connects the screen's controls to their BusinessLogic handlers: given a Configuration whose
' Fields and BusinessLogic are already set, the constructor subscribes the save, close,
' return-reason selection and tracking-code text events.
Namespace AssetPreCheckIn.Editor
    Public Class Controller

        Public Sub New(config As Configuration)
            With config

                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click

                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                ' LAYER 1 STUFF--------------------------------------------------------------------------------------

                AddHandler .Fields.ReturnReasonIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ReturnReasonIDComboBox_SelectedValueChanged

                AddHandler .Fields.TrackingCodeTextBox.TextChanged, AddressOf .BusinessLogic.TrackingCodeTextBox_TextChanged

            End With
        End Sub
    End Class
End Namespace
