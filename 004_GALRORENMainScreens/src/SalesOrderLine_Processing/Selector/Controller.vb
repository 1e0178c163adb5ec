' Attaches the business-logic handlers to the field events when constructed, so Fields and
' BusinessLogic must already exist. The search box's Validated and Enter-key events both run the
' same search handler.
Option Explicit On
Option Infer Off
Option Strict On

Namespace SalesOrderLine_Processing.Selector

    Public Class Controller

        Sub New(config As Configuration)

            With config

                AddHandler .Fields.SearchTextBox.Validated, AddressOf .BusinessLogic.SearchTextBox_Validated
                AddHandler .Fields.SearchTextBox.EnterKeyPressed, AddressOf .BusinessLogic.SearchTextBox_Validated

                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

                AddHandler .Fields.MainClearButton.Click, AddressOf .BusinessLogic.ClearButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            End With

        End Sub

    End Class

End Namespace
