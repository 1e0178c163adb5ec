Namespace ConveyorAsset.Editor

    Public Class Controller

        ''' <summary>
        ''' Wires the cancel button click to the business logic handler. Both Fields and
        ''' BusinessLogic must already be set on config.
        ''' </summary>
        Public Sub New(config As Configuration)
            ' * Links the Event with the logic

            With config
                ' Handles Form Closing 
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            End With

        End Sub

    End Class
End Namespace
