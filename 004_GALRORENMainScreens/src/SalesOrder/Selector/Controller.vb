' Connects the selector's control events to BusinessLogic handlers once, when the Configuration
' creates it after Fields and BusinessLogic exist.
Imports GALROREN.Common.Structures

Namespace SalesOrder.Selector
Public Class Controller

    Public Sub New(config As Configuration)

        With config
            'Form Events
            AddHandler .Fields.SearchTextBox.Validated, AddressOf .BusinessLogic.SearchTextBox_Validated

            ' Enter runs the same handler as Validated, so searching needs no focus change; the
            ' changed-text check in that handler stops the later Validated event from querying a
            ' second time.
            AddHandler .Fields.SearchTextBox.EnterKeyPressed, AddressOf .BusinessLogic.SearchTextBox_Validated


            ' Grid Events
            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
            'Form Toolbar  Clicks 

            AddHandler config.Fields.MainClearButton.Click, AddressOf config.BusinessLogic.ClearButton_Click

            AddHandler config.Fields.MainCancelButton.Click, AddressOf config.BusinessLogic.CancelButton_Click

        End With
    End Sub


End Class
End Namespace
