' Ties the Haulier list's save and cancel buttons and its grid events to the configuration's
' business logic handlers when the controller is constructed.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Grids

Namespace Haulier.List

    Public Class Controller

        Sub New(config As Configuration)

            ' Each new Controller adds another set of handlers, so a second one on the same
            ' configuration would run each handler twice.
            With config

                AddHandler .Fields.GridSaveButton.Click, AddressOf .BusinessLogic.GridSaveButton_Click
                AddHandler .Fields.GridCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
                AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
                AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick

            End With

        End Sub

    End Class

End Namespace
