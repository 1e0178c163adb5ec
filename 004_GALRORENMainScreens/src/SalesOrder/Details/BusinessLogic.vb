' Handles the button and tab events of a sales order details screen, sending each click to a
' dialog, another screen, a report export or a business operation. Every handler reads screen
' values through the configuration passed to the constructor, and reaches operations and custom
' methods through it too. Dialog handlers reload the screen after the dialog closes, but only when
' the data binder holds no pending edits. Several handlers wrap a pre- or post-navigation custom
' method whose result decides whether to go on and what message to show. The confirm and check-in
' buttons each choose between two opposite operations from a pair of flags.
Imports System.ComponentModel
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Screens
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Reports

Namespace SalesOrder.Details

  Partial Public Class BusinessLogic

#Region " Class Variables "
    ''' <summary>
    ''' Configuration supplied at construction. Handlers use it for the screen's Fields, DataBinder,
    ''' CustomMethods, CustomMethodResult, BusinessLogic operations and Refresh.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Private _currentState As State
#End Region

#Region " Custom Methods "

#Region " Properties "
    ''' <summary>
    ''' Read-only view of the state field, visible only inside the assembly (Friend).
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
      Get
        Return _currentState
      End Get
    End Property
#End Region

#Region " Constructors "
    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="config"></param>
    Public Sub New(config As Configuration)
      MyBase.New()
      ' Stores the configuration for the object's lifetime; every handler below reads screen field
      ' values through it.
      _cfg = config
    End Sub
#End Region

#Region " Tabs "

    ''' <summary>
    ''' Reloads the screen through the configuration on every tab switch, whichever tab was chosen
    ''' and whether or not anything changed.
    ''' </summary>
    Friend Sub TabChanged(sender As Object, e As EventArgs)
      _cfg.Refresh()
    End Sub

#End Region

#Region " Buttons "

#Region " Button: Edit Sales Order Delivery Button "

    ''' <summary>
    ''' Opens the delivery editor as a dialog for the current order, then decides from the dialog
    ''' result whether to reload this screen.
    ''' </summary>
    Public Sub EDITSALESORDER_DELIVERYBUTTON_Click(sender As Object, e As EventArgs)
      Dim screenFields As Fields = _cfg.Fields
      Dim openResult As ScreenResult = App.MainForm.OpenDialog(GetType(SalesOrder_Delivery.Editor.Configuration), _
                                                               New SalesOrder_Delivery.Editor.SpawnParameters With {.SalesOrderID = _cfg.Fields.SalesOrderID})
      ' A reload needs two things: the binder has no pending edits, and the dialog either was not
      ' cancelled or reports a row-version validation. For example, a cancelled dialog with no
      ' row-version flag leaves the screen as it is. A saved dialog on a screen with unsaved edits
      ' also skips the reload.
      If Not _cfg.DataBinder.IsDirty Then
        If (Not openResult.Result = DialogResult.Cancel) OrElse openResult.HasRowVersionValidation Then
          _cfg.Refresh()
        End If
      End If
    End Sub

#End Region

#Region " Button: Add File Ref Button "
    
    ''' <summary>
    ''' Adds a file reference to the order in four steps: a pre-navigation custom method that can
    ''' veto, a file reference editor dialog, then a post-navigation custom method that runs only if
    ''' the dialog was not cancelled.
    ''' </summary>
    Public Sub MAIN_ADDFILEREFBUTTON_Click(sender As Object, e As EventArgs)
      Dim screenFields As Fields = _cfg.Fields
      Dim openResult As ScreenResult

      ' The custom method result is stored on the configuration, so later code can read the
      ' outcome of the last custom method call.
      Try
        ' ----------------------------------------------------------------------------
        ' Call the MAIN_ADDFILEREFBUTTON_PRENAV custom method (which returns an instance of the CustomMethodResult class ).
        ' ----------------------------------------------------------------------------
        _cfg.CustomMethodResult = _cfg.CustomMethods.MAIN_ADDFILEREFBUTTON_PRENAV(sender, e)

        ' ----------------------------------------------------------------------------
        ' If the custom method was not successful,
        '   If the custom method has a message, show the custom method result message to the user, and then exit the method.
        '   otherwise exit the method.
        ' ----------------------------------------------------------------------------
        If Not _cfg.CustomMethodResult.Success Then
          If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
          Exit Sub
        End If

      Catch ex As Exception
        ' If the pre-navigation method throws, the exception is logged under this handler's name
        ' and the click ends. No dialog opens and no message is shown to the user.
        MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Details\BusinessLogic.vb", "MAIN_ADDFILEREFBUTTON_Click")
        Exit Sub
      End Try

      ' The suggested file name joins the order number with the system date and time, formatted as
      ' yyyy-MM-dd-HH-mm-ss. Order 42 therefore gets "Consignment Order 42 - " followed by that
      ' dash-separated timestamp. The subtype is fixed to the sales order file subtype, and the
      ' client and source path come from the screen.
      openResult = App.MainForm.OpenDialog(GetType(FileRef.Editor.Configuration), _
                                           New FileRef.Editor.SpawnParameters With {.ClientID = _cfg.Fields.ConsignmentClientID, _
                                                                            .FileName = String.Format("Consignment Order {0} - {1:yyyy-MM-dd-HH-mm-ss}", _cfg.Fields.SalesOrderNoTextBox.Value, APSV.SysDateTime), _
                                                                            .FileSubTypeID = CInt(Common.DAL.Constants.Enums.FileSubType.SalesOrderFile), _
                                                                            .SourceFilePath = _cfg.Fields.SourceFilePath})

      ' The post-navigation step is skipped on cancel. It receives the dialog's result fields, so
      ' it can act on what the user entered.
      If Not (openResult.Result = DialogResult.Cancel) Then
        Try
          ' ----------------------------------------------------------------------------
          ' Call the MAIN_ADDFILEREFBUTTON_POSTNAV custom method (which returns an instance of the CustomMethodResult class ).
          ' ----------------------------------------------------------------------------
          _cfg.CustomMethodResult = _cfg.CustomMethods.MAIN_ADDFILEREFBUTTON_POSTNAV(sender, e, openResult.Fields)

          ' ----------------------------------------------------------------------------
          ' If the custom method has a message, show the custom method result message to the user.
          ' ----------------------------------------------------------------------------
          If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)

        Catch ex As Exception
          ' A post-navigation failure is logged the same way and shows no message. Whatever the
          ' dialog already saved is not rolled back here.
          MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Details\BusinessLogic.vb", "MAIN_ADDFILEREFBUTTON_Click")
          Exit Sub
        End Try
      End If
      
    End Sub
    
#End Region

#Region " Button: Edit Address Button "

    ''' <summary>
    ''' Opens the address editor for the address selected in the collection address combo box, then
    ''' applies the same reload rule as the delivery button.
    ''' </summary>
    Public Sub MAIN_EDITADDRESSBUTTON_Click(sender As Object, e As EventArgs)
      Dim screenFields As Fields = _cfg.Fields
      Dim openResult As ScreenResult = App.MainForm.OpenDialog(GetType(Address.Editor.Configuration), _
                                                               New Address.Editor.SpawnParameters With {.AddressID = _cfg.Fields.CollectionAddressIDComboBox.SelectedValue})
      If Not _cfg.DataBinder.IsDirty Then
        If (Not openResult.Result = DialogResult.Cancel) OrElse openResult.HasRowVersionValidation Then
          _cfg.Refresh()
        End If
      End If
    End Sub

#End Region

#Region " Button: Edit Sales Order Load Button "

    ''' <summary>
    ''' Opens the sales order load details screen for the order's load ID. Unlike the dialog
    ''' buttons, it never reloads this screen afterwards.
    ''' </summary>
    Public Sub MAIN_EDITSALESORDERLOADBUTTON_Click(sender As Object, e As EventArgs)
      Dim screenFields As Fields = _cfg.Fields
      App.MainForm.OpenScreen(GetType(SalesOrderLoad.Details.Configuration), New SalesOrderLoad.Details.SpawnParameters With {.SalesOrderLoadID = _cfg.Fields.SalesOrderLoadID}, False)
    End Sub

#End Region

#Region " Button: View Sales Order Line Service Contract Button "

    ''' <summary>
    ''' Opens the original service contract screen, filtered by the consignment client and this
    ''' order. The click changes nothing on this screen.
    ''' </summary>
    Public Sub SALESORDERLINE_VIEWSALESORDERLINE_ORIGINALSERVICECONTRACTBUTTON_Click(sender As Object, e As EventArgs)
      Dim screenFields As Fields = _cfg.Fields
      App.MainForm.OpenScreen(GetType(SalesOrderLine_OriginalServiceContract.Details.Configuration), _
                              New SalesOrderLine_OriginalServiceContract.Details.SpawnParameters With {.ConsignmentClientID = _cfg.Fields.ConsignmentClientID, _
                                                          .SalesOrderID = _cfg.Fields.SalesOrderID}, False)
    End Sub

#End Region

#Region " Button: Add Sales Order Line Button "

    ''' <summary>
    ''' Opens the line editor for a new line on this order. It reloads under the same rule as the
    ''' other dialogs, so a saved line appears in the grid only when there are no pending edits.
    ''' </summary>
    Public Sub SALESORDERLINE_ADDSALESORDERLINEBUTTON_Click(sender As Object, e As EventArgs)
      Dim screenFields As Fields = _cfg.Fields
      Dim openResult As ScreenResult = App.MainForm.OpenDialog(GetType(SalesOrderLine.Editor.Configuration), New SalesOrderLine.Editor.SpawnParameters With {.SalesOrderID = _cfg.Fields.SalesOrderID})
      If Not _cfg.DataBinder.IsDirty Then
        If (Not openResult.Result = DialogResult.Cancel) OrElse openResult.HasRowVersionValidation Then
          _cfg.Refresh()
        End If
      End If
    End Sub

#End Region

#Region " Button: Edit Excel Import Sales Order Line Button "

    ''' <summary>
    ''' Runs the line import dialog, then goes on to the import details screen only if the dialog
    ''' was not cancelled and returned an order ID.
    ''' </summary>
    Public Sub SALESORDERLINE_EDITEXCELIMPORT_SALESORDERLINEBUTTON_Click(sender As Object, e As EventArgs)
      Dim screenFields As Fields = _cfg.Fields
      Dim openResult As ScreenResult = App.MainForm.OpenDialog(GetType(ExcelImport_SalesOrderLine.Editor.Configuration), New ExcelImport_SalesOrderLine.Editor.SpawnParameters With {.SalesOrderID = _cfg.Fields.SalesOrderID})
      ' Result fields are taken before the cancel check; they are read only inside the non-cancel
      ' branch.
      Dim resultFields As ExcelImport_SalesOrderLine.Editor.Fields = openResult.Fields

      If Not (openResult.Result = DialogResult.Cancel) Then
        ' The follow-up screen uses the order ID returned by the dialog, not this screen's own ID.
        ' A null return opens nothing.
        If resultFields.SalesOrderID.HasValue Then
          MainForm.OpenScreen(GetType(SalesOrderLineImport.Details.Configuration), New SalesOrderLineImport.Details.SpawnParameters With {.SalesOrderID = resultFields.SalesOrderID}, False)
        End If
      End If
    End Sub

#End Region

#Region " Button: Edit Sales Order Line Import "

    ''' <summary>
    ''' Opens the line import details screen directly for this order, without the import dialog
    ''' first.
    ''' </summary>
    Public Sub SALESORDERLINE_EDITSALESORDERLINEIMPORTBUTTON_Click(sender As Object, e As EventArgs)
      Dim screenFields As Fields = _cfg.Fields
      App.MainForm.OpenScreen(GetType(SalesOrderLineImport.Details.Configuration), New SalesOrderLineImport.Details.SpawnParameters With {.SalesOrderID = _cfg.Fields.SalesOrderID}, False)
    End Sub

#End Region

#Region " Button: Edit Sales Order Transfer Line Service Contract Transfer Button "

    ''' <summary>
    ''' Chooses one of two transfer screens from two nullable flags; GetValueOrDefault treats a null
    ''' flag as False.
    ''' </summary>
    Public Sub SALESORDERTRANSFERLINE_EDITSALESORDERLINE_SERVICECONTRACTTRANSFERBUTTON_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        ' The service contract check comes first, so if both flags are true only the service
        ' contract transfer screen opens. It filters assets by the all-processing-complete
        ' composite status.
        If .IsServiceContractTransfer.GetValueOrDefault Then
          App.MainForm.OpenScreen(GetType(SalesOrderLine_ServiceContractTransfer.Details.Configuration), _
                                  New SalesOrderLine_ServiceContractTransfer.Details.SpawnParameters With {.ConsignmentClientID = _cfg.Fields.ConsignmentClientID, _
                                                .FilterAssetStatusID = CInt(Common.DAL.Constants.Enums.AssetStatus.CompositeIsAllProcessingComplete), _
                                                .LocationID = _cfg.Fields.LocationID, _
                                                .SalesOrderID = _cfg.Fields.SalesOrderID}, False)
        ' For repatriation, the client passed as consignment client is the client repatriated
        ' from, and this order's consignment client becomes the owner. Assets are filtered to the
        ' all-in-stock composite status. If neither flag is true, the click does nothing.
        ElseIf .IsRepatriationTransfer.GetValueOrDefault Then
          App.MainForm.OpenScreen(GetType(SalesOrderLine_RepatriationTransfer.Details.Configuration), _
                                  New SalesOrderLine_RepatriationTransfer.Details.SpawnParameters With {.ConsignmentClientID = _cfg.Fields.RepatriatedFromClientID, _
                                                .FilterAssetStatusID = CInt(Common.DAL.Constants.Enums.AssetStatus.CompositeIsAllInStock), _
                                                .LocationID = _cfg.Fields.LocationID, _
                                                .OwnerClientID = _cfg.Fields.ConsignmentClientID, _
                                                .SalesOrderID = _cfg.Fields.SalesOrderID}, False)
        End If
      End With
    End Sub

#End Region

#Region " Button: Edit Excel Import Sales Order Transfer Line Button "

    ''' <summary>
    ''' Mirrors the line import flow for transfer lines: dialog first, then the transfer line import
    ''' screen when the dialog was not cancelled and returned an order ID.
    ''' </summary>
    Public Sub SALESORDERTRANSFERLINE_EDITEXCELIMPORT_SALESORDERTRANSFERLINEBUTTON_Click(sender As Object, e As EventArgs)
      Dim screenFields As Fields = _cfg.Fields
      Dim openResult As ScreenResult = App.MainForm.OpenDialog(GetType(ExcelImport_SalesOrderTransferLine.Editor.Configuration), New ExcelImport_SalesOrderTransferLine.Editor.SpawnParameters With {.SalesOrderID = _cfg.Fields.SalesOrderID})
      Dim resultFields As ExcelImport_SalesOrderTransferLine.Editor.Fields = openResult.Fields

      If Not (openResult.Result = DialogResult.Cancel) Then
        If resultFields.SalesOrderID.HasValue Then
          MainForm.OpenScreen(GetType(SalesOrderTransferLineImport.Details.Configuration), New SalesOrderTransferLineImport.Details.SpawnParameters With {.SalesOrderID = resultFields.SalesOrderID}, False)
        End If
      End If
    End Sub

#End Region

#Region " Button: Edit Sales Order Transfer Line Import Button "

    ''' <summary>
    ''' Opens the transfer line import details screen for this order directly.
    ''' </summary>
    Public Sub SALESORDERTRANSFERLINE_EDITSALESORDERTRANSFERLINEIMPORTBUTTON_Click(sender As Object, e As EventArgs)
      Dim screenFields As Fields = _cfg.Fields
      App.MainForm.OpenScreen(GetType(SalesOrderTransferLineImport.Details.Configuration), New SalesOrderTransferLineImport.Details.SpawnParameters With {.SalesOrderID = _cfg.Fields.SalesOrderID}, False)
    End Sub

#End Region

#Region " Button: Sales Order: Confirm Button "

    ''' <summary>
    ''' Toggles the order between confirmed and unconfirmed. The two flags must disagree for the
    ''' button to know which way to go.
    ''' </summary>
    Public Sub SalesOrder_ConfirmButton_Click(sender As Object, e As EventArgs)
      Dim screenFields As Fields = _cfg.Fields

      Dim not_confirmed As Boolean = screenFields.IsNotConfirmed.Value
      Dim is_confirmed As Boolean = screenFields.IsConfirmed.Value

      ' BoolCount returns how many of the arguments are True, so with two flags the count is 0, 1
      ' or 2.
      Dim count As Integer = GeneralHelpers.BoolCount(
        not_confirmed,
        is_confirmed)

      ' Both flags false gives 0 and the "no valid action" message; both true gives 2 and the
      ' "more than one" message. Either case is logged as a runtime error, shown to the user, and
      ' nothing is changed.
      If count <> 1 Then

        Dim error_message As String = String.Empty
        If count = 0 Then
          error_message = "There is no valid action for this button"
        End If

        If count > 1 Then
          error_message = "There is more than one valid action for this button"
        End If

        MainForm.LogScreenRuntimeError(error_message, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Details\BusinessLogic.vb", "SalesOrder_ConfirmButton_Click")
        MessageBoxHelper.ShowOK(error_message)
        Exit Sub

      End If

      ' After the check exactly one flag is true, so exactly one of the two operations below runs.
      If not_confirmed Then
        _cfg.BusinessLogic.SalesOrder_Confirm()
      End If

      If is_confirmed Then
        _cfg.BusinessLogic.SalesOrder_Unconfirm()
      End If

    End Sub

#End Region

#Region " Button: Sales Order: CheckIn Button "

    ''' <summary>
    ''' Toggles check-in the same way as the confirm button, but first runs a pre-navigation custom
    ''' method that can stop the click.
    ''' </summary>
    Public Sub CheckInSalesOrderButton_Click(sender As Object, e As EventArgs)
      Dim screenFields As Fields = _cfg.Fields

      ' The pre-navigation step comes before the flag check. A veto or an exception therefore ends
      ' the click before any state is checked or changed.
      Try
        ' ----------------------------------------------------------------------------
        ' Call the CheckInSalesOrderButton_PreNav custom method (which returns an instance of the CustomMethodResult class ).
        ' ----------------------------------------------------------------------------
        _cfg.CustomMethodResult = _cfg.CustomMethods.CHECKINSALESORDERBUTTON_PreNav(sender, e)

        ' ----------------------------------------------------------------------------
        ' If the custom method was not successful,
        '   If the custom method has a message, show the custom method result message to the user, and then exit the method.
        '   otherwise exit the method.
        ' ----------------------------------------------------------------------------
        If Not _cfg.CustomMethodResult.Success Then
          If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
          Exit Sub
        End If

      Catch ex As Exception
        ' A throwing custom method is logged under this handler's name and the click ends without
        ' a message.
        MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Details\BusinessLogic.vb", "CheckInSalesOrderButton_Click")
        Exit Sub
      End Try

      Dim not_checkedIn As Boolean = screenFields.IsNotCheckedIn.Value
      Dim is_checkedIn As Boolean = screenFields.IsCheckedIn.Value

      Dim count As Integer = GeneralHelpers.BoolCount(
        not_checkedIn,
        is_checkedIn)

      ' Same rule as confirm: a count of 0 or 2 is logged and shown as an error, and a count of 1
      ' picks check-in or undo check-in.
      If count <> 1 Then

        Dim error_message As String = String.Empty
        If count = 0 Then
          error_message = "There is no valid action for this button"
        End If

        If count > 1 Then
          error_message = "There is more than one valid action for this button"
        End If

        MainForm.LogScreenRuntimeError(error_message, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Details\BusinessLogic.vb", "CheckInSalesOrderButton_Click")
        MessageBoxHelper.ShowOK(error_message)
        Exit Sub

      End If

      If not_checkedIn Then
        _cfg.BusinessLogic.SalesOrder_CheckIn()
      End If

      If is_checkedIn Then
        _cfg.BusinessLogic.SalesOrder_CheckIn_Undo()
      End If

    End Sub

#End Region

#Region " Button: Sales Order: Cancel Button "

    ''' <summary>
    ''' Cancels the order through the business operation, with no flag check or custom method step
    ''' first.
    ''' </summary>
    Public Sub CancelSalesOrderButton_Click(sender As Object, e As EventArgs)
      Dim screenFields As Fields = _cfg.Fields

      _cfg.BusinessLogic.SalesOrder_Cancel()

    End Sub

#End Region

#Region " Button: Sales Order: SalesOrderLine Export SalesOrder Confirmation Button "

    ''' <summary>
    ''' Builds the confirmation report as a spreadsheet. It is filtered by the current asset match
    ''' type, asset status and original service contract selections in the line grid filters, so the
    ''' export follows what the user filtered on screen.
    ''' </summary>
    Public Sub SalesOrderLine_ExportSalesOrder_ConfirmationButton_Click(sender As Object, e As EventArgs)
      Dim screenFields As Fields = _cfg.Fields

      Try
        Dim exportHelper As ReportHelper = New ReportHelper(New Reports.SalesOrder_Confirmation.Excel.Report(String.Format("Consignment Order {0} Confirmation Report", screenFields.SalesOrderNoTextBox.Value), _
                                                                                                         screenFields.SalesOrderLine_FilterAssetMatchTypeIDFilterComboBox.SelectedValue, _
                                                                                                         screenFields.SalesOrderLine_AssetStatusIDFilterComboBox.SelectedValue, _
                                                                                                         screenFields.SalesOrderLine_OriginalServiceContractIDFilterComboBox.SelectedValue, _
                                                                                                        screenFields.SalesOrderID))

        ' OpenAsExcel returns False on failure instead of throwing, and the helper's error message
        ' is shown.
        If Not exportHelper.OpenAsExcel() Then
          MessageBoxHelper.ShowOK(exportHelper.ErrorMessage)
        End If

      Catch cie As CacheItemException
        ' CacheItemException is caught before the general handler so its user-facing message is
        ' shown instead of the raw exception text. Both paths log under this handler's name.
        MainForm.LogCustomMethodException(cie, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Details\BusinessLogic.vb", "SalesOrderLine_ExportSalesOrder_ConfirmationButton_Click")
        MessageBoxHelper.ShowOK(cie.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Details\BusinessLogic.vb", "SalesOrderLine_ExportSalesOrder_ConfirmationButton_Click")
        MessageBoxHelper.ShowOK(ex.Message)
        Exit Sub
      End Try

    End Sub

#End Region

#Region " Button: Sales Order Transfer Line: Populate Service Contract ID Button "

    ''' <summary>
    ''' Runs the operation that fills in service contract IDs on the transfer lines.
    ''' </summary>
    Public Sub SalesOrderTransferLine_SalesOrderTransferLine_PopulateServiceContractIDButton_Click(sender As Object, e As EventArgs)
      Dim screenFields As Fields = _cfg.Fields

      _cfg.BusinessLogic.SalesOrderTransferLine_ServiceContractID()
    End Sub

#End Region

#Region " Button: Sales Order Transfer Line: Sales Order Transfer Line Delete Button "

    ''' <summary>
    ''' Deletes the selected transfer line through the business operation; any confirmation or
    ''' selection check happens there.
    ''' </summary>
    Public Sub SalesOrderTransferLine_SalesOrderTransferLine_DeleteButton_Click(sender As Object, e As EventArgs)
      Dim screenFields As Fields = _cfg.Fields

      _cfg.BusinessLogic.SalesOrderTansferLine_Delete()

    End Sub

#End Region

#Region " Button: Sales Order: SalesOrderLine Export SalesOrderTransferLine Button "

    ''' <summary>
    ''' Exports the transfer assets report as a spreadsheet, filtered by the asset type currently
    ''' chosen in the transfer line grid filter.
    ''' </summary>
    Public Sub SalesOrderTransferLine_ExportSalesOrderTransferLineButton_Click(sender As Object, e As EventArgs)
      Dim screenFields As Fields = _cfg.Fields

      Try
        Dim exportHelper As ReportHelper = New ReportHelper(New Reports.SalesOrder_SalesOrderTransferLine.Excel.Report(String.Format("Consignment Order {0} Transfer Assets Report", screenFields.SalesOrderNoTextBox.Value), _
                                                                                                         screenFields.SalesOrderTransferLine_AssetTypeIDFilterComboBox.SelectedValue, _
                                                                                                        screenFields.SalesOrderID))

        ' A False return means the export failed; its message is shown and no exception reaches
        ' the caller.
        If Not exportHelper.OpenAsExcel() Then
          MessageBoxHelper.ShowOK(exportHelper.ErrorMessage)
        End If

      Catch cie As CacheItemException
        MainForm.LogCustomMethodException(cie, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Details\BusinessLogic.vb", "SalesOrderTransferLine_ExportSalesOrderTransferLineButton_Click")
        MessageBoxHelper.ShowOK(cie.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Details\BusinessLogic.vb", "SalesOrderTransferLine_ExportSalesOrderTransferLineButton_Click")
        MessageBoxHelper.ShowOK(ex.Message)
        Exit Sub
      End Try

    End Sub

#End Region

#Region " Button: Stock Location: Print All Labels Button "
    
    ''' <summary>
    ''' Label printing is done entirely by the custom method. Any message it returns is shown
    ''' whether or not it succeeded, since Success is not checked here.
    ''' </summary>
    Public Sub StockLocation_DeliveryPallet_PrintAllLabelsButton_Click(sender As Object, e As EventArgs)
      Dim screenFields As Fields = _cfg.Fields
      Try
        ' ----------------------------------------------------------------------------
        ' Call the StockLocation_DeliveryPallet_PrintAllLabelsButton_Click custom method (which returns an instance of the CustomMethodResult class ).
        ' ----------------------------------------------------------------------------
        _cfg.CustomMethodResult = _cfg.CustomMethods.StockLocation_DeliveryPallet_PrintAllLabelsButton_Click(sender, e)

        ' ----------------------------------------------------------------------------
        ' If the custom method has a message, show the custom method result message to the user.
        ' ----------------------------------------------------------------------------
        If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)

      Catch ex As Exception
        ' An exception is logged under this handler's name and not shown to the user.
        MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Details\BusinessLogic.vb", "StockLocation_DeliveryPallet_PrintAllLabelsButton_Click")
        Exit Sub
      End Try
    End Sub
    

#End Region

#Region " Button: SalesOrderAssetType SalesOrderAssetTypeGrid SelectAllButton "

    ''' <summary>
    ''' Marks every row of the asset type grid as selected. Rows it changes are flagged in the
    ''' has-changed column so the grid knows which rows to save.
    ''' </summary>
    Public Sub SalesOrderAssetType_SelectAllButton_Click(sender As Object, e As EventArgs)
      Dim screenFields As Fields = _cfg.Fields
      Dim row As DataRow
      Dim hasChanged As Boolean

      MousePointerHelper.ShowUIHourGlass()


      ' An empty or missing grid table skips the loop and the dirty flag, but the hourglass is
      ' still shown and hidden.
      If IsNotEmpty(screenFields.SalesOrderAssetTypeGrid.Data) Then
        For Each row In screenFields.SalesOrderAssetTypeGrid.Data.Rows
          ' Only rows not yet selected are changed and flagged, so rows already selected keep
          ' their existing has-changed value.
          If Not row.Field(Of Boolean)(Fields.SalesOrderAssetTypeGrid_Columns.IsSelected.ColumnName) Then
            row.SetField(Fields.SalesOrderAssetTypeGrid_Columns.IsSelected.ColumnName, True)
            row.SetField(Fields.SalesOrderAssetTypeGrid_Columns.COLUMN_HASCHANGED.ColumnName, True)
          End If
        Next
        ' The dirty check counts every flagged row, including rows flagged by earlier edits. For
        ' example, with three rows all already selected and none flagged, the count is 0: the grid
        ' stays clean and permissions are not refreshed.
        hasChanged = (Filter(screenFields.SalesOrderAssetTypeGrid.Data, Fields.SalesOrderAssetTypeGrid_Columns.COLUMN_HASCHANGED.ColumnName, True)).Rows.Count > 0
        ' Marking the grid dirty and refreshing control permissions in edit mode lets the screen
        ' enable the controls that go with unsaved grid changes.
        If hasChanged Then
          screenFields.SalesOrderAssetTypeGrid.IsDirty = True
          _cfg.BusinessLogic.SalesOrderAssetType_RefreshControlPermissions(UserInteractionType.Edit, screenFields.SalesOrderAssetTypeGrid.Name)
        End If
      End If
      
      ' The hourglass shown at the start is hidden only here.
      MousePointerHelper.HideUIHourGlass()

    End Sub

#End Region

#Region " Button: SalesOrderAssetType SalesOrderAssetTypeGrid DeSelectAllButton "

    ''' <summary>
    ''' Clears the selection on every row of the asset type grid, using the same flagging and dirty
    ''' rules as select all.
    ''' </summary>
    Public Sub SalesOrderAssetType_DeselectAllButton_Click(sender As Object, e As EventArgs)
      Dim screenFields As Fields = _cfg.Fields
      Dim row As DataRow
      Dim hasChanged As Boolean

      MousePointerHelper.ShowUIHourGlass()

      If IsNotEmpty(screenFields.SalesOrderAssetTypeGrid.Data) Then
        For Each row In screenFields.SalesOrderAssetTypeGrid.Data.Rows
          ' Only rows currently selected are changed and flagged; rows already cleared are left as
          ' they are.
          If row.Field(Of Boolean)(Fields.SalesOrderAssetTypeGrid_Columns.IsSelected.ColumnName) Then
            row.SetField(Fields.SalesOrderAssetTypeGrid_Columns.IsSelected.ColumnName, False)
            row.SetField(Fields.SalesOrderAssetTypeGrid_Columns.COLUMN_HASCHANGED.ColumnName, True)
          End If
        Next
        ' Rows flagged earlier also count, so the grid can be marked dirty even when this click
        ' changed no row.
        hasChanged = (Filter(screenFields.SalesOrderAssetTypeGrid.Data, Fields.SalesOrderAssetTypeGrid_Columns.COLUMN_HASCHANGED.ColumnName, True)).Rows.Count > 0
        If hasChanged Then
          screenFields.SalesOrderAssetTypeGrid.IsDirty = True
          _cfg.BusinessLogic.SalesOrderAssetType_RefreshControlPermissions(UserInteractionType.Edit, screenFields.SalesOrderAssetTypeGrid.Name)
        End If
      End If

      MousePointerHelper.HideUIHourGlass()

    End Sub

#End Region

#Region " Button: Audit Trail: Undo Delivery Button "

    ''' <summary>
    ''' Undoes the order's delivery through the business operation, with no check here on the
    ''' order's state.
    ''' </summary>
    Public Sub AuditTrail_UndoDeliveryButton_Click(sender As Object, e As EventArgs)
      Dim screenFields As Fields = _cfg.Fields
      _cfg.BusinessLogic.SalesOrder_UndoDelivery()

    End Sub

#End Region

#Region " Button: Audit Trail: SalesOrder Export SalesOrder Repatriation Button "

    ''' <summary>
    ''' Opens the order summary as PDF with the last of the four flags set. The triage originator
    ''' button sets the third flag instead.
    ''' </summary>
    Public Sub AuditTrail_ExportSalesOrder_RepatriationButton_Click(sender As Object, e As EventArgs)
      Dim screenFields As Fields = _cfg.Fields
      Try
        ' SalesOrderID.Value is read inside the Try, so a failure from it is caught and shown like
        ' any export error.
        Dim exportHelper As ReportHelper = New ReportHelper(New Reports.SalesOrder_Summary.Custom.Report(screenFields.SalesOrderID.Value, False, False, False, True))

        If Not exportHelper.OpenAsPDF() Then
          MessageBoxHelper.ShowOK(exportHelper.ErrorMessage)
        End If

      Catch cie As CacheItemException
        MainForm.LogCustomMethodException(cie, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Details\BusinessLogic.vb", "AuditTrail_ExportSalesOrder_RepatriationButton_Click")
        MessageBoxHelper.ShowOK(cie.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Details\BusinessLogic.vb", "AuditTrail_ExportSalesOrder_RepatriationButton_Click")
        MessageBoxHelper.ShowOK(ex.Message)
        Exit Sub
      End Try

    End Sub

#End Region

#Region " Button: Audit Trail: SalesOrder Export SalesOrder TriageOriginator Button "

    ''' <summary>
    ''' Same PDF summary export as the repatriation button, but with the third flag set and the
    ''' fourth cleared.
    ''' </summary>
    Public Sub AuditTrail_ExportSalesOrder_TriageOriginatorButton_Click(sender As Object, e As EventArgs)
      Dim screenFields As Fields = _cfg.Fields
      Try
        Dim exportHelper As ReportHelper = New ReportHelper(New Reports.SalesOrder_Summary.Custom.Report(screenFields.SalesOrderID.Value, False, False, True, False))

        ' OpenAsPDF returns False on failure, and the helper's error message is shown to the user.
        If Not exportHelper.OpenAsPDF() Then
          MessageBoxHelper.ShowOK(exportHelper.ErrorMessage)
        End If

      Catch cie As CacheItemException
        MainForm.LogCustomMethodException(cie, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Details\BusinessLogic.vb", "AuditTrail_ExportSalesOrder_TriageOriginatorButton_Click")
        MessageBoxHelper.ShowOK(cie.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Details\BusinessLogic.vb", "AuditTrail_ExportSalesOrder_TriageOriginatorButton_Click")
        MessageBoxHelper.ShowOK(ex.Message)
        Exit Sub
      End Try

    End Sub

#End Region

#End Region

#End Region

  End Class

End Namespace
