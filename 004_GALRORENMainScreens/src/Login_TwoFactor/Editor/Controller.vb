Namespace Login_TwoFactor.Editor

    Public Class Controller
        Public Sub New(ByVal config As Configuration)

            With config
                Dim temp = .Fields
                ' Fields and BusinessLogic must already be built. Each new Controller adds another
                ' pair of handlers to the same buttons.
                AddHandler temp.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler temp.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            End With

        End Sub

    End Class

End Namespace
