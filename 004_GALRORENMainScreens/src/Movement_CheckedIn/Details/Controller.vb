Option Explicit On

Namespace Movement_CheckedIn.Details

  ''' <summary>
  ''' Connects field events to the BusinessLogic handlers. It is built once per Configuration, so
  ''' each handler is attached only once.
  ''' </summary>
  Public Class Controller

    ''' <summary>
    ''' Only the constructor does work here: it keeps no reference to config, and each AddHandler
    ''' stores a delegate in the field's event, so that event holds these subscriptions.
    ''' </summary>
    Public Sub New(config As Movement_CheckedIn.Details.Configuration)

      With config

        ' AddressOf reads .BusinessLogic now, so replacing BusinessLogic or a field on config
        ' afterwards leaves these handlers on the old objects.
        AddHandler .Fields.AddSalesOrderLine_WorkReqButton.Click, AddressOf .BusinessLogic.ADDSALESORDERLINE_WORKREQBUTTON_Click
        AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick

        AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
        AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
        AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
        ' Both check boxes subscribe to ToggleStateChanged rather than Click, so their handlers
        ' follow changes of toggle state.
        AddHandler .Fields.IsRecentFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsRecentFilterCheckBox_ToggleStateChanged
        AddHandler .Fields.IsCurrentUserFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsCurrentUserFilterCheckBox_ToggleStateChanged

      End With

    End Sub

  End Class

End Namespace
