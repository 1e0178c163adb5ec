' Handles edits on the invoice-settings combo boxes and file drops, then recomputes which controls
' on each sales-order tab may be used. Each handler marks the shared data binder dirty before it
' calls a refresh method, because each refresh reads that flag. A refresh method then locks the
' rest of the application and the order-level action buttons while its tab holds unsaved edits.
' When the edits are gone, the method releases them. Five per-tab flags remember the last dirty
' state each tab applied, so the wide locking work runs only when that state flips. The Save and
' Cancel buttons are re-evaluated on every call.
Imports System.ComponentModel
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.CacheManager
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Validator
Imports Telerik.WinControls.UI

Namespace SalesOrder.Details

  Partial Public Class BusinessLogic

    ''' <summary>
    ''' Each flag holds the dirty value its tab's refresh method last applied. The modal block runs
    ''' only when the current dirty state differs from the flag. Example: the first dirty call sees
    ''' False versus True and locks the menus; later dirty calls skip the block; the first clean
    ''' call unlocks again. The flags are independent, but each method writes the same main-form
    ''' modal state and order buttons.
    ''' </summary>
    Private _main_RefreshControlPermissionsInProgress As Boolean
    Private _salesOrderLine_RefreshControlPermissionsInProgress As Boolean
    Private _salesOrderTransferLine_RefreshControlPermissionsInProgress As Boolean
    Private _salesOrderAssetType_RefreshControlPermissionsInProgress As Boolean
    Private _invoiceSettings_RefreshControlPermissionsInProgress As Boolean

    ''' <summary>
    ''' Derives the invoice-group flag from the chosen group type, then updates the label and
    ''' refreshes permissions. Any exception is turned into an abort-and-close request instead of
    ''' escaping the event.
    ''' </summary>
    Public Sub ClientInvoiceGroupTypeIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
      Try
        With _cfg.Fields
          If .ClientInvoiceGroupTypeIDComboBox.SelectedValue IsNot Nothing Then
            ' Looks up the selected type record and reads its IsInvoiceGroup column as a Boolean.
            .IsInvoiceGroup = APSV.DataLayer.ClientInvoiceGroupType.Get(_cfg.Fields.ClientInvoiceGroupTypeIDComboBox.SelectedValue).GetSingleValue(Of Boolean)(ClientInvoiceGroupType.Fields.IsInvoiceGroup)
          Else
            ' With no selection the flag is cleared rather than left at its previous value.
            .IsInvoiceGroup = False
          End If
          ' Called directly so the label caption and screen state follow the new flag straight
          ' away.
          IsInvoiceGroup_TextChanged(sender, e)
          ' Set before the refresh because the refresh reads IsDirty to decide whether to enter
          ' modal mode.
          _cfg.DataBinder.IsDirty = True
          InvoiceSettings_RefreshControlPermissions(UserInteractionType.None)
        End With
      Catch ex As GALROREN.Common.Structures.ScreenDataException
        ' Screen data errors carry their parameter text and user-facing message through to the
        ' abort request. Other exceptions fall to the generic overload below.
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        ' Runs whether or not this handler threw, so any abort flagged on the configuration is
        ' reported to the main form here.
        If _cfg.IsAbortAndClose Then
          My.Forms.MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Switches the invoice-group label between a caption with a trailing asterisk and one without,
    ''' based on the current flag. It then refreshes screen state.
    ''' </summary>
    Public Sub IsInvoiceGroup_TextChanged(sender As Object, e As System.EventArgs)
      Try
        With _cfg.Fields
          ' Compares against True explicitly, so any value other than True takes the plain
          ' caption.
          If .IsInvoiceGroup = True Then
            .ClientInvoiceGroupIDComboBox_Label.Caption = "Invoice Group: *"
          Else
            .ClientInvoiceGroupIDComboBox_Label.Caption = "Invoice Group: "
          End If
          ' Re-evaluated after every caption change so dependent state matches the flag.
          RefreshState()
        End With
      Catch ex As GALROREN.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then
          My.Forms.MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Choosing a specific invoice group only dirties the screen and re-runs the invoice-settings
    ''' refresh. Unlike the group-type handler, it recomputes no flag.
    ''' </summary>
    Public Sub ClientInvoiceGroupIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
      Try
        With _cfg.Fields
          ' The dirty flag must be set first; otherwise the refresh would see a clean screen and
          ' keep Save disabled.
          _cfg.DataBinder.IsDirty = True
          InvoiceSettings_RefreshControlPermissions(UserInteractionType.None)
        End With
      Catch ex As GALROREN.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then
          My.Forms.MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Treats a drop onto the file list as an edit, dirtying the screen and refreshing the file
    ''' tab's permissions.
    ''' </summary>
    Public Sub FileListBox_DragDrop(ByVal sender As Object, ByVal e As System.EventArgs)
      Try
        With _cfg.Fields
          ' Marks the binder dirty before the refresh so the refresh sees the dropped files as
          ' unsaved changes.
          _cfg.DataBinder.IsDirty = True
          SalesOrderFile_RefreshControlPermissions(UserInteractionType.None)
        End With
      Catch ex As GALROREN.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then
          My.Forms.MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Recomputes Main tab permissions from the binder's dirty state and the tab's validation
    ''' result. It uses no grid dirty flag. The interaction type and grid name parameters are not
    ''' read here.
    ''' </summary>
    Public Overloads Sub Main_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
      With _cfg.Fields

        ' Read once so every decision below uses the same snapshot of the dirty state.
        Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
        ' Despite its name, this stays True when Main validates and becomes False when validation
        ' fails. Save is enabled only while it is True.
        Dim validateErrorExists As Boolean = True

        If Not Main_IsValid() Then
          validateErrorExists = False
        End If

        ' Skips the menu, window and tab locking when the dirty state has not changed since the
        ' last call, avoiding repeated work on every keystroke.
        If isDirty <> _main_RefreshControlPermissionsInProgress Then

          _main_RefreshControlPermissionsInProgress = isDirty

          'This is a modal screen
          App.MainForm.IsModal = isDirty

          'Set Top and Left Menu permissions accordingly (modal = read only)
          Dim modalPermissionType As PermissionType
          Dim innerModalPermissionType As PermissionType
          ' Dirty means everything outside this tab becomes read-only and the order-level actions
          ' are disabled. Clean resets both to NotSet, leaving the controls' own permissions in
          ' charge.
          If isDirty Then
            modalPermissionType = PermissionType.ReadOnly
            innerModalPermissionType = PermissionType.Disabled
          Else
            modalPermissionType = PermissionType.NotSet
            innerModalPermissionType = PermissionType.NotSet
          End If
          ' Other open windows and both menus get the outer permission, so the user cannot
          ' navigate away while edits are pending.
          App.MainForm.SetNonActiveWindows(modalPermissionType)
          App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
          App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType
          SetScreenTabModalPermissionType("Main", modalPermissionType)

          ' Order-level actions get the stronger Disabled value while dirty, because running them
          ' would act on unsaved data.
          .SalesOrder_ConfirmButton.ControlPermissions.ModalPermissionType = innerModalPermissionType
          .EditSalesOrder_DeliveryButton.ControlPermissions.ModalPermissionType = innerModalPermissionType
          .CheckInSalesOrderButton.ControlPermissions.ModalPermissionType = innerModalPermissionType
          .CancelSalesOrderButton.ControlPermissions.ModalPermissionType = innerModalPermissionType
          .Main_AddFileRefButton.ControlPermissions.ModalPermissionType = innerModalPermissionType
          .Main_EditSalesOrderLoadButton.ControlPermissions.ModalPermissionType = innerModalPermissionType
        End If

        ' Save outcomes: dirty and valid gives NotSet (usable), dirty and invalid gives Disabled,
        ' and clean gives Disabled.
        If isDirty Then
          If validateErrorExists Then
            .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.NotSet
          Else
            .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
          End If
        Else
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        ' Cancel stays usable while dirty, or when there is no SalesOrderID yet, which lets a
        ' never-saved order be abandoned. A clean, saved order disables it.
        If isDirty OrElse .SalesOrderID Is Nothing Then
          .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.NotSet
        Else
          .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

      End With

    End Sub

    ''' <summary>
    ''' Same scheme as Main, but also treats pending grid edits as dirty. It locks the tab's
    ''' filters, action buttons and grid column buttons, then reapplies grid permissions.
    ''' </summary>
    Public Overloads Sub SalesOrderLine_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
      With _cfg.Fields

        Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
        ' Grid edits count even when the binder is clean. Example: binder False and grid True
        ' gives isDirty True, so the tab enters modal mode.
        If _cfg.Fields.SalesOrderLineGrid.IsDirty Then
          isDirty = True
        End If

        Dim validateErrorExists As Boolean = True

        ' Uses the grid's own validation, so Save follows the line rows rather than the header
        ' fields.
        If Not SalesOrderLineGrid_IsValid() Then
          validateErrorExists = False
        End If

        ' Compared with this tab's own flag, so a transition here re-locks menus even if another
        ' tab already did.
        If isDirty <> _salesOrderLine_RefreshControlPermissionsInProgress Then

          _salesOrderLine_RefreshControlPermissionsInProgress = isDirty

          'This is a modal screen
          App.MainForm.IsModal = isDirty

          'Set Top and Left Menu permissions accordingly (modal = read only)
          Dim modalPermissionType As PermissionType
          Dim innerModalPermissionType As PermissionType
          If isDirty Then
            modalPermissionType = PermissionType.ReadOnly
            innerModalPermissionType = PermissionType.Disabled
          Else
            modalPermissionType = PermissionType.NotSet
            innerModalPermissionType = PermissionType.NotSet
          End If
          App.MainForm.SetNonActiveWindows(modalPermissionType)
          App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
          App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType
          SetScreenTabModalPermissionType("SalesOrderLine", modalPermissionType)

          ' Filters get the outer ReadOnly value rather than Disabled, so they stay visible but
          ' cannot change the row set while rows are unsaved.
          .SalesOrderLine_FilterAssetMatchTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermissionType
          .SalesOrderLine_AssetStatusIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermissionType
          .SalesOrderLine_OriginalServiceContractIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermissionType
          .SalesOrder_ConfirmButton.ControlPermissions.ModalPermissionType = innerModalPermissionType
          .EditSalesOrder_DeliveryButton.ControlPermissions.ModalPermissionType = innerModalPermissionType
          .CheckInSalesOrderButton.ControlPermissions.ModalPermissionType = innerModalPermissionType
          .CancelSalesOrderButton.ControlPermissions.ModalPermissionType = innerModalPermissionType
          .SalesOrderLine_ExportSalesOrder_ConfirmationButton.ControlPermissions.ModalPermissionType = innerModalPermissionType
          .SalesOrderLine_ViewSalesOrderLine_OriginalServiceContractButton.ControlPermissions.ModalPermissionType = innerModalPermissionType
          .SalesOrderLine_AddSalesOrderLineButton.ControlPermissions.ModalPermissionType = innerModalPermissionType
          .SalesOrderLine_EditExcelImport_SalesOrderLineButton.ControlPermissions.ModalPermissionType = innerModalPermissionType
          .SalesOrderLine_EditSalesOrderLineImportButton.ControlPermissions.ModalPermissionType = innerModalPermissionType
          ' Per-row column buttons are locked with the outer value so rows cannot be opened for
          ' editing while other row edits are pending.
          Fields.SalesOrderLineGrid_Columns.EditSalesOrderLineButton.ControlPermissions.ModalPermissionType = modalPermissionType
          Fields.SalesOrderLineGrid_Columns.GridDropdownButton.ControlPermissions.ModalPermissionType = modalPermissionType
        End If

        ' The Save button follows the same table as Main, but driven by grid validity and the
        ' combined binder/grid dirty state.
        If isDirty Then
          If validateErrorExists Then
            .SalesOrderLineSaveButton.ControlPermissions.ModalPermissionType = PermissionType.NotSet
          Else
            .SalesOrderLineSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
          End If
        Else
          .SalesOrderLineSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        ' An unsaved new order keeps Cancel available even when nothing on this tab has changed.
        If isDirty OrElse .SalesOrderID Is Nothing Then
          .SalesOrderLineCancelButton.ControlPermissions.ModalPermissionType = PermissionType.NotSet
        Else
          .SalesOrderLineCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        ' Called on every refresh, outside the transition check, so the grid picks up the
        ' column-button and modal values set above.
        .SalesOrderLineGrid.ApplyPermissionType()

      End With
    End Sub

    ''' <summary>
    ''' Transfer-line variant of the grid refresh: grid edits count as dirty, and its filter and
    ''' transfer action buttons are locked while dirty.
    ''' </summary>
    Public Overloads Sub SalesOrderTransferLine_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
      With _cfg.Fields

        Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
        ' Pending transfer-grid edits force the dirty path even when the data binder reports
        ' clean.
        If _cfg.Fields.SalesOrderTransferLineGrid.IsDirty Then
          isDirty = True
        End If

        Dim validateErrorExists As Boolean = True

        If Not SalesOrderTransferLineGrid_IsValid() Then
          validateErrorExists = False
        End If

        If isDirty <> _salesOrderTransferLine_RefreshControlPermissionsInProgress Then

          _salesOrderTransferLine_RefreshControlPermissionsInProgress = isDirty

          'This is a modal screen
          App.MainForm.IsModal = isDirty

          'Set Top and Left Menu permissions accordingly (modal = read only)
          Dim modalPermissionType As PermissionType
          Dim innerModalPermissionType As PermissionType
          If isDirty Then
            modalPermissionType = PermissionType.ReadOnly
            innerModalPermissionType = PermissionType.Disabled
          Else
            modalPermissionType = PermissionType.NotSet
            innerModalPermissionType = PermissionType.NotSet
          End If
          App.MainForm.SetNonActiveWindows(modalPermissionType)
          App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
          App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType
          SetScreenTabModalPermissionType("SalesOrderTransferLine", modalPermissionType)

          ' The asset-type filter is made read-only so the visible transfer rows cannot be
          ' re-filtered with unsaved edits.
          .SalesOrderTransferLine_AssetTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermissionType
          .SalesOrder_ConfirmButton.ControlPermissions.ModalPermissionType = innerModalPermissionType
          .EditSalesOrder_DeliveryButton.ControlPermissions.ModalPermissionType = innerModalPermissionType
          .CheckInSalesOrderButton.ControlPermissions.ModalPermissionType = innerModalPermissionType
          .CancelSalesOrderButton.ControlPermissions.ModalPermissionType = innerModalPermissionType
          .SalesOrderTransferLine_EditSalesOrderLine_ServiceContractTransferButton.ControlPermissions.ModalPermissionType = innerModalPermissionType
          .SalesOrderTransferLine_EditExcelImport_SalesOrderTransferLineButton.ControlPermissions.ModalPermissionType = innerModalPermissionType
          .SalesOrderTransferLine_EditSalesOrderTransferLineImportButton.ControlPermissions.ModalPermissionType = innerModalPermissionType
          .SalesOrderTransferLine_SalesOrderTransferLine_PopulateServiceContractIDButton.ControlPermissions.ModalPermissionType = innerModalPermissionType
          .SalesOrderTransferLine_SalesOrderTransferLine_DeleteButton.ControlPermissions.ModalPermissionType = innerModalPermissionType
          .SalesOrderTransferLine_ExportSalesOrderTransferLineButton.ControlPermissions.ModalPermissionType = innerModalPermissionType
          ' Only the dropdown column button is locked here; no per-row edit button is set for this
          ' grid.
          Fields.SalesOrderTransferLineGrid_Columns.GridDropdownButton.ControlPermissions.ModalPermissionType = modalPermissionType
        End If

        If isDirty Then
          If validateErrorExists Then
            .SalesOrderTransferLineSaveButton.ControlPermissions.ModalPermissionType = PermissionType.NotSet
          Else
            .SalesOrderTransferLineSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
          End If
        Else
          .SalesOrderTransferLineSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        If isDirty OrElse .SalesOrderID Is Nothing Then
          .SalesOrderTransferLineCancelButton.ControlPermissions.ModalPermissionType = PermissionType.NotSet
        Else
          .SalesOrderTransferLineCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        ' Reapplied on every call so the grid reflects both the column button state and any change
        ' to the Save button.
        .SalesOrderTransferLineGrid.ApplyPermissionType()

      End With
    End Sub

    ''' <summary>
    ''' Asset-type variant: grid edits count as dirty, but only the four order-level buttons and
    ''' this tab's Save and Cancel are changed.
    ''' </summary>
    Public Overloads Sub SalesOrderAssetType_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
      With _cfg.Fields

        Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
        ' The grid's dirty flag widens the binder's. A binder-only edit elsewhere also drives this
        ' tab modal.
        If _cfg.Fields.SalesOrderAssetTypeGrid.IsDirty Then
          isDirty = True
        End If

        Dim validateErrorExists As Boolean = True

        If Not SalesOrderAssetTypeGrid_IsValid() Then
          validateErrorExists = False
        End If

        If isDirty <> _salesOrderAssetType_RefreshControlPermissionsInProgress Then

          _salesOrderAssetType_RefreshControlPermissionsInProgress = isDirty

          'This is a modal screen
          App.MainForm.IsModal = isDirty

          'Set Top and Left Menu permissions accordingly (modal = read only)
          Dim modalPermissionType As PermissionType
          Dim innerModalPermissionType As PermissionType
          If isDirty Then
            modalPermissionType = PermissionType.ReadOnly
            innerModalPermissionType = PermissionType.Disabled
          Else
            modalPermissionType = PermissionType.NotSet
            innerModalPermissionType = PermissionType.NotSet
          End If
          App.MainForm.SetNonActiveWindows(modalPermissionType)
          App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
          App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType
          SetScreenTabModalPermissionType("SalesOrderAssetType", modalPermissionType)

          ' Only the order-level actions are locked while dirty; this tab sets no filters or grid
          ' column buttons.
          .SalesOrder_ConfirmButton.ControlPermissions.ModalPermissionType = innerModalPermissionType
          .EditSalesOrder_DeliveryButton.ControlPermissions.ModalPermissionType = innerModalPermissionType
          .CheckInSalesOrderButton.ControlPermissions.ModalPermissionType = innerModalPermissionType
          .CancelSalesOrderButton.ControlPermissions.ModalPermissionType = innerModalPermissionType
        End If

        If isDirty Then
          If validateErrorExists Then
            .SalesOrderAssetTypeSaveButton.ControlPermissions.ModalPermissionType = PermissionType.NotSet
          Else
            .SalesOrderAssetTypeSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
          End If
        Else
          .SalesOrderAssetTypeSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        If isDirty OrElse .SalesOrderID Is Nothing Then
          .SalesOrderAssetTypeCancelButton.ControlPermissions.ModalPermissionType = PermissionType.NotSet
        Else
          .SalesOrderAssetTypeCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        ' Applies the grid's permission type on every call, including calls where the dirty state
        ' did not change.
        .SalesOrderAssetTypeGrid.ApplyPermissionType()

      End With
    End Sub

    ''' <summary>
    ''' Invoice-settings variant: it relies only on the binder dirty flag and invoice validation.
    ''' The combo box handlers above call it after marking the screen dirty.
    ''' </summary>
    Public Overloads Sub InvoiceSettings_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
      With _cfg.Fields

        ' No grid participates here, so edits count only once a handler has set the binder's
        ' IsDirty.
        Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
        Dim validateErrorExists As Boolean = True

        If Not InvoiceSettings_IsValid() Then
          validateErrorExists = False
        End If

        ' An invoice-group change while already dirty skips this block and only re-evaluates Save
        ' and Cancel.
        If isDirty <> _invoiceSettings_RefreshControlPermissionsInProgress Then

          _invoiceSettings_RefreshControlPermissionsInProgress = isDirty

          'This is a modal screen
          App.MainForm.IsModal = isDirty

          'Set Top and Left Menu permissions accordingly (modal = read only)
          Dim modalPermissionType As PermissionType
          Dim innerModalPermissionType As PermissionType
          If isDirty Then
            modalPermissionType = PermissionType.ReadOnly
            innerModalPermissionType = PermissionType.Disabled
          Else
            modalPermissionType = PermissionType.NotSet
            innerModalPermissionType = PermissionType.NotSet
          End If
          App.MainForm.SetNonActiveWindows(modalPermissionType)
          App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
          App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType
          SetScreenTabModalPermissionType("InvoiceSettings", modalPermissionType)

          ' The same four order-level buttons as the other tabs are disabled while invoice
          ' settings have unsaved changes.
          .SalesOrder_ConfirmButton.ControlPermissions.ModalPermissionType = innerModalPermissionType
          .EditSalesOrder_DeliveryButton.ControlPermissions.ModalPermissionType = innerModalPermissionType
          .CheckInSalesOrderButton.ControlPermissions.ModalPermissionType = innerModalPermissionType
          .CancelSalesOrderButton.ControlPermissions.ModalPermissionType = innerModalPermissionType
        End If

        If isDirty Then
          If validateErrorExists Then
            .InvoiceSettingsSaveButton.ControlPermissions.ModalPermissionType = PermissionType.NotSet
          Else
            .InvoiceSettingsSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
          End If
        Else
          .InvoiceSettingsSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        ' Cancel mirrors the other tabs: usable while dirty or for an order without an ID,
        ' disabled for a clean saved order.
        If isDirty OrElse .SalesOrderID Is Nothing Then
          .InvoiceSettingsCancelButton.ControlPermissions.ModalPermissionType = PermissionType.NotSet
        Else
          .InvoiceSettingsCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

      End With
    End Sub

  End Class

End Namespace
