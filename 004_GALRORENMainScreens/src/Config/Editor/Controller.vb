Namespace Config.Editor

    ''' <summary>
    ''' Wires control events to BusinessLogic handlers. Configuration creates it once, after Fields
    ''' and BusinessLogic.
    ''' </summary>
    Public Class Controller

        ''' <summary>
        ''' Handlers are only added, never removed. Configuration builds one Controller, so each
        ''' event reaches its handler once.
        ''' </summary>
        Sub New(config As Configuration)

            With config

                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.SaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                ' All three value controls share Control_Changed, which sets the binder dirty and
                ' locks the main form. RefreshControls resets IsDirty after filling them, so
                ' loading does not leave the screen dirty.
                AddHandler .Fields.CurrentDateTimeDateTimePicker.ValueChanged, AddressOf .BusinessLogic.Control_Changed
                AddHandler .Fields.TestEmailAddressTextBox.TextChanged, AddressOf .BusinessLogic.Control_Changed
                AddHandler .Fields.IsWebsiteOfflineCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.Control_Changed

            End With

        End Sub

    End Class

End Namespace
