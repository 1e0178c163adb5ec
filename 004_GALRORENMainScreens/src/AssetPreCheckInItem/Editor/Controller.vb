Imports GALROREN.Common
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Main.Screens.AssetPreCheckInItem
Imports GALROREN.Main.Screens.AssetPreCheckInItem.Editor

Namespace AssetPreCheckInItem.Editor

    ''' <summary>
    ''' Connects the save and cancel buttons and the two input controls to BusinessLogic handlers.
    ''' It needs Fields and BusinessLogic to exist already, which Configuration.Initialise ensures
    ''' by creating them before this object.
    ''' </summary>
    Public Class Controller

        Public Sub New(config As Configuration)
            With config
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.AssetSerialNoTextBox.TextChanged, AddressOf .BusinessLogic.AssetSerialNoTextBox_TextChanged
                AddHandler .Fields.WorkReqAtCheckInYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.WorkReqAtCheckInYNAnswerIDComboBox_SelectedValueChanged
            End With
        End Sub

    End Class

End Namespace
