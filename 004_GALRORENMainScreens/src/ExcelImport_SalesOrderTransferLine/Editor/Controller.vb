Imports RalnoRo.WinForms.Enumerations
Imports RalnoRo.WinForms.Helpers

Namespace ExcelImport_SalesOrderTransferLine.Editor

  Public Class Controller

    Public Sub New(config As Configuration)
      With config
        'NOTE: Change the check box events to ValueChange from Click (if required).
        'see - http://www.intertech-inc.com/blog/checkbox-click-event-vs-checkchanged-event-vs-checkedchanged-event/
        ' Reason like above what current CSV events will cause cycling, new methods ValueChange events should be to be used.

        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        ' Handlers are attached only in this constructor. A second Controller on the same fields
        ' would attach them again, and each click would then run twice.
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

      End With
    End Sub

  End Class

End Namespace
