' Connects the selector's controls to BusinessLogic handlers when it is constructed and keeps no
' state of its own. The search box's Validated and Enter events both go to the same search
' handler. Grid button clicks and double-clicks go to selection, and the Clear and Cancel buttons
' close the dialog.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.TextBoxes

Namespace SalesOrderLoad.Selector

    Public Class Controller

        Public Sub New(config As Configuration)
            With config

                AddHandler .Fields.SearchTextBox.Validated, AddressOf .BusinessLogic.SearchTextBox_Validated
                AddHandler .Fields.SearchTextBox.EnterKeyPressed, AddressOf .BusinessLogic.SearchTextBox_Validated

                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

                ' Main Tab
                AddHandler .Fields.MainClearButton.Click, AddressOf .BusinessLogic.ClearButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            End With

        End Sub

    End Class

End Namespace
