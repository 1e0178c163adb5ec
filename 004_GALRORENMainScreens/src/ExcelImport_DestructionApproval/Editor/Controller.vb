Namespace ExcelImport_DestructionApproval.Editor
Public Class Controller

    Public Sub New(ByVal config As Configuration)
        With config

            'Control Events could be Moved here

#Region "Button Events"

            'Add Save - Edit Screen Level Code in Business Logic Layer (One of the Main Reasons for having a Controller).
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            ' Both handlers live in BusinessLogic, so this class only wires events and holds no
            ' logic.
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

#End Region

        End With
    End Sub

End Class
End Namespace
