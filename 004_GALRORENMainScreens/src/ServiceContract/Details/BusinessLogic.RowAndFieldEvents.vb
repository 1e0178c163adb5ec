' Handles user events on the service contract details screen: clicks and double-clicks on grid
' rows, changes to the tab filters, and edits to the main form fields. A single click on a grid's
' error button column shows that row's error text. A double-click runs the same action as the
' row's edit or open button, but only when that button's permissions allow it. Each filter change
' clears the cached data of the affected grid, with the reset inside a raise and lower of
' _cfg.TabFilterEventTally, then refreshes that tab's grids. Each form field change marks the data
' binder dirty and refreshes control permissions. Any failure goes through _cfg.SetAbortAndClose,
' and a set abort flag ends in MainForm.ScreenCriticalError.
Option Explicit On
Option Infer Off

Imports RalnoRo
Imports GALROREN.Common
Imports GALROREN.Common.Extensions
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.ConversionHelper
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Screens.Details

Namespace ServiceContract.Details
    Partial Public Class BusinessLogic

#Region "Event Handlers"

#Region "Event Handlers - Model Group Grid"

        ''' <summary>
        ''' Handles when a user clicks on a row in the Model Group Grid of the Service Contracts Details sreen.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="column"></param>
        ''' <param name="row"></param>
        ''' <remarks></remarks>
        Friend Sub ModelGroupGrid_RowClick(ByVal sender As Object, ByVal column As GridColumn, ByVal row As GridRow)
            ' Shows the error text of a Model Group row, but only when the click landed on the
            ' error button column and that row's error flag is set.
            With _cfg.Fields

                ' AndAlso stops at the column test, so the error flag is read only for clicks on
                ' the error button column. Its value is used directly as the Boolean condition.
                If column.Equals(Fields.ModelGroupGrid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Fields.ModelGroupGrid_Columns.COLUMN_ERRORFLAG) Then
                    Dim errorMessage As String = CStr(row.Value(Fields.ModelGroupGrid_Columns.COLUMN_ERRORTEXT))
                    ' VB string comparison treats Nothing as an empty string, so a row whose error
                    ' text is missing or blank gets the fallback message instead of an empty
                    ' message box.
                    If errorMessage <> "" Then
                        ' The text is read from the row again here, which gives the same value
                        ' already held in errorMessage.
                        MessageBoxHelper.ShowOK(CStr(row.Value(Fields.ModelGroupGrid_Columns.COLUMN_ERRORTEXT)), False)
                    Else
                        MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                    End If
                End If
            End With
        End Sub

#End Region

#Region "Event Handlers - Model Group Item Grid"

        ''' <summary>
        ''' Handles when a user clicks on a row in the Model Group Item Grid of the Service Contracts Details sreen.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="column"></param>
        ''' <param name="row"></param>
        ''' <remarks></remarks>
        Friend Sub ModelGroupItemGrid_RowClick(ByVal sender As Object, ByVal column As GridColumn, ByVal row As GridRow)
            ' Same rule as the Model Group grid, applied to the Model Group Item grid's error
            ' button, error flag and error text columns.
            With _cfg.Fields

                ' The error flag is only evaluated when the clicked column is the error button, so
                ' clicks on any other column do nothing.
                If column.Equals(Fields.ModelGroupItemGrid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Fields.ModelGroupItemGrid_Columns.COLUMN_ERRORFLAG) Then
                    Dim errorMessage As String = CStr(row.Value(Fields.ModelGroupItemGrid_Columns.COLUMN_ERRORTEXT))
                    ' Blank or missing error text falls through to the generic message below.
                    If errorMessage <> "" Then
                        MessageBoxHelper.ShowOK(CStr(row.Value(Fields.ModelGroupItemGrid_Columns.COLUMN_ERRORTEXT)), False)
                    Else
                        MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                    End If
                End If
            End With
        End Sub

#End Region

#Region "Event Handlers - Service Item Grid"

        ''' <summary>
        ''' Handles when a user clicks on a row in the Service Item Grid of the Service Contracts Details sreen.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="column"></param>
        ''' <param name="row"></param>
        ''' <remarks></remarks>
        Friend Sub ServiceItemGrid_RowClick(ByVal sender As Object, ByVal column As GridColumn, ByVal row As GridRow)
            ' Same error-button rule as the other grids, using the Service Item grid's columns.
            With _cfg.Fields

                ' Both conditions must hold: the click is on the error button column, and the row
                ' is flagged as having an error.
                If column.Equals(Fields.ServiceItemGrid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Fields.ServiceItemGrid_Columns.COLUMN_ERRORFLAG) Then
                    Dim errorMessage As String = CStr(row.Value(Fields.ServiceItemGrid_Columns.COLUMN_ERRORTEXT))
                    ' An empty or Nothing error text shows the fallback message, so the user
                    ' always gets a dialog once the row is flagged.
                    If errorMessage <> "" Then
                        MessageBoxHelper.ShowOK(CStr(row.Value(Fields.ServiceItemGrid_Columns.COLUMN_ERRORTEXT)), False)
                    Else
                        MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                    End If
                End If
            End With
        End Sub

#End Region

#Region "Event Handlers - Service Contract File Grid"

        ''' <summary>
        ''' Handles when a user clicks on a row in the Service Contract File Grid of the Service Contracts Details sreen.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="column"></param>
        ''' <param name="row"></param>
        ''' <remarks></remarks>
        Friend Sub ServiceContractFileGrid_RowClick(ByVal sender As Object, ByVal column As GridColumn, ByVal row As GridRow)
            ' Same error-button rule, using the Service Contract File grid's columns.
            With _cfg.Fields

                ' Clicks on any other column of a file row are ignored here.
                If column.Equals(Fields.ServiceContractFileGrid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Fields.ServiceContractFileGrid_Columns.COLUMN_ERRORFLAG) Then
                    Dim errorMessage As String = CStr(row.Value(Fields.ServiceContractFileGrid_Columns.COLUMN_ERRORTEXT))
                    ' An empty error text falls back to the generic message below.
                    If errorMessage <> "" Then
                        MessageBoxHelper.ShowOK(CStr(row.Value(Fields.ServiceContractFileGrid_Columns.COLUMN_ERRORTEXT)), False)
                    Else
                        MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                    End If
                End If
            End With
        End Sub

#End Region

#Region "Event Handlers - Row Double Click - Service Item Grid"

        ''' <summary>
        ''' Handles when a user double clicks on a row in the Service Item grid.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="row"></param>
        ''' <remarks></remarks>
        Friend Sub ServiceItemGrid_RowDoubleClick(sender As Object, row As GridRow)
            ' Makes a double-click on a Service Item row act like pressing that row's edit button,
            ' subject to the button's current permissions.
            With _cfg.Fields

                ' The double-click is allowed when the edit button is plainly Enabled, or when it
                ' is EnabledWithDataAction and the button is neither a data action nor modal. For
                ' example, EnabledWithDataAction with IsDataAction set to True runs nothing, and
                ' any other permission type also runs nothing.
                If Fields.ServiceItemGrid_Columns.EditServiceItemButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse
                    (Fields.ServiceItemGrid_Columns.EditServiceItemButton.ControlPermissions.CurrentPermissionType = PermissionType.EnabledWithDataAction AndAlso
                        Not Fields.ServiceItemGrid_Columns.EditServiceItemButton.IsDataAction AndAlso Not Fields.ServiceItemGrid_Columns.EditServiceItemButton.ControlPermissions.IsModal) Then

                    ' Routes through the grid's button-click handler with the edit button's key,
                    ' so the double-click shares the button's own code path. The key string must
                    ' match the one that handler expects.
                    ServiceItemGrid_ButtonClick(sender, "SERVICEITEMGRID_EDITSERVICEITEMBUTTON", row)

                End If

            End With
        End Sub

#End Region

#Region "Event Handlers - Row Double Click - Service Contract File Grid"

        ''' <summary>
        ''' Handles when a user double clicks on a row in the Service Contract File grid.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="row"></param>
        ''' <remarks></remarks>
        Friend Sub ServiceContractFileGrid_RowDoubleClick(sender As Object, row As GridRow)
            ' Makes a double-click on a file row act like pressing its open-file button, under the
            ' same permission test as the Service Item grid.
            With _cfg.Fields

                ' The open is allowed when the button is Enabled, or EnabledWithDataAction while
                ' the button is neither a data action nor modal. Otherwise the double-click does
                ' nothing.
                If Fields.ServiceContractFileGrid_Columns.ExtOpenFileButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse
                    (Fields.ServiceContractFileGrid_Columns.ExtOpenFileButton.ControlPermissions.CurrentPermissionType = PermissionType.EnabledWithDataAction AndAlso
                        Not Fields.ServiceContractFileGrid_Columns.ExtOpenFileButton.IsDataAction AndAlso Not Fields.ServiceContractFileGrid_Columns.ExtOpenFileButton.ControlPermissions.IsModal) Then

                    ' Passes the open-file button's key to the file grid's button handler, so
                    ' opening by double-click and by button share one path.
                    ServiceContractFileGrid_ButtonClick(sender, "SERVICECONTRACTFILEGRID_EXTOPENFILEBUTTON", row)

                End If

            End With
        End Sub

#End Region

#Region "Event Handlers - Child Row Double Click - Service Item Grid"

        ''' <summary>
        ''' Handles when a user double clicks on a Child row in the Service Item grid.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="row"></param>
        ''' <remarks></remarks>
        Friend Sub ServiceItemGrid_ChildRowDoubleClick(sender As Object, row As GridRow)
            ' A double-click on a child row of the Service Item grid goes to the child failure
            ' category edit button, not the parent's edit button.
            With _cfg.Fields

                ' The permission test reads the child button's own permissions, so the parent and
                ' child rows can be allowed or blocked independently.
                If Fields.ServiceItemGrid_Columns.Child.EditServiceItemFailureCategoryButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse
                    (Fields.ServiceItemGrid_Columns.Child.EditServiceItemFailureCategoryButton.ControlPermissions.CurrentPermissionType = PermissionType.EnabledWithDataAction AndAlso
                        Not Fields.ServiceItemGrid_Columns.Child.EditServiceItemFailureCategoryButton.IsDataAction AndAlso Not Fields.ServiceItemGrid_Columns.Child.EditServiceItemFailureCategoryButton.ControlPermissions.IsModal) Then

                    ' Child rows use the same ServiceItemGrid_ButtonClick handler as parent rows,
                    ' told apart only by the button key string.
                    ServiceItemGrid_ButtonClick(sender, "SERVICEITEMGRID_EDITSERVICEITEMFAILURECATEGORYBUTTON", row)

                End If

            End With
        End Sub

#End Region

#Region "Event Handlers - Model Group Tab"

        ''' <summary>
        ''' Handles when the Model Group Grid's IsActive filter is changed.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Public Sub ModelGroup_IsActiveFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Any exception from the cache reset or the refresh is turned into an abort of the
            ' screen rather than being left to escape the event.
            Try
                With _cfg.Fields

                    ' The cache reset sits between a raise and a lower of the tab filter tally,
                    ' and the tally is back at its prior count before the refresh below runs.
                    _cfg.TabFilterEventTally.Increment()
                    ' Clearing the cached grid data makes the refresh that follows use the new
                    ' IsActive filter value.
                    ModelGroupGrid_DATA.CacheItem = Nothing
                    _cfg.TabFilterEventTally.Decrement()

                    ' Refreshes the Model Group tab's grids now that the filter has changed and
                    ' the cache is empty.
                    _cfg.BusinessLogic.RefreshGrids_ModelGroupTab(sender, e)

                End With
            Catch ex As ScreenDataException
                ' A ScreenDataException hands its message, parameter text and user message to the
                ' abort, while any other exception below passes only itself.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                ' This runs after either outcome. It also fires if the abort flag was set without
                ' an exception reaching this handler, for example during the refresh.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Handles when the Model Group Item Grid's Model Group filter is changed.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Public Sub ModelGroupItem_ModelGroupIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Same sequence as the Model Group filter: tally-guarded cache reset, then refresh,
            ' for the Model Group Item tab when its Model Group filter changes.
            Try
                With _cfg.Fields

                    _cfg.TabFilterEventTally.Increment()
                    ' Drops the cached Model Group Item data so the newly chosen Model Group
                    ' applies on refresh.
                    ModelGroupItemGrid_DATA.CacheItem = Nothing
                    _cfg.TabFilterEventTally.Decrement()

                    _cfg.BusinessLogic.RefreshGrids_ModelGroupItemTab(sender, e)

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                ' Shows the critical error whenever the abort flag is set, whichever path set it.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

#Region "Event Handlers - Service Item Tab"

        ''' <summary>
        ''' Handles when the Service Item Grid's Service Item Type filter is changed.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Public Sub ServiceItem_ServiceItemTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Unlike the other filter handlers, this one also records the selected Service Item
            ' Type before clearing the cache and refreshing the tab.
            Try
                With _cfg.Fields
                    _cfg.TabFilterEventTally.Increment()

                    ' Stores the chosen type ID on FilterAutoPopulateHelper while the tally is
                    ' raised, and before the refresh. Of the filter handlers here, only this one
                    ' writes its value there.
                    FilterAutoPopulateHelper.ServiceItemTypeID = .ServiceItem_ServiceItemTypeIDFilterComboBox.SelectedValue
                    ' Cleared after the type ID is stored, so the refresh that follows starts from
                    ' no cached data and the stored type.
                    ServiceItemGrid_DATA.CacheItem = Nothing
                    _cfg.TabFilterEventTally.Decrement()

                    ' The same refresh is used by the IsActive filter of this tab.
                    _cfg.BusinessLogic.RefreshGrids_ServiceItemTab(sender, e)

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Handles when the Service Item Grid's IsActive filter is changed.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Public Sub ServiceItem_IsActiveFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' The IsActive filter on the Service Item tab shares the refresh path of the type
            ' filter, but does not touch FilterAutoPopulateHelper.
            Try
                With _cfg.Fields

                    _cfg.TabFilterEventTally.Increment()
                    ' The cache reset is the only step inside the tally bracket.
                    ServiceItemGrid_DATA.CacheItem = Nothing
                    _cfg.TabFilterEventTally.Decrement()

                    _cfg.BusinessLogic.RefreshGrids_ServiceItemTab(sender, e)

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                ' The screen is closed through the critical error path whenever the abort flag is
                ' set.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

#Region "Event Handlers - Service Contract Item Tab"

        ''' <summary>
        ''' Handles when the Service Contract Item Grid's IsActive filter is changed.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Public Sub ServiceContractItem_IsActiveFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Keeps the IsActive and IsNotActive filters of the Service Contract Item tab opposite
            ' to each other, then reloads the tab.
            Try
                With _cfg.Fields

                    ' The tally stays raised while the partner checkbox is changed and the cache
                    ' is cleared, and is lowered before the refresh.
                    _cfg.TabFilterEventTally.Increment()
                    ' Unchecking IsActive checks IsNotActive, so the two boxes are never both
                    ' cleared.
                    If Not .ServiceContractItem_IsActiveFilterCheckBox.IsChecked Then
                        .ServiceContractItem_IsNotActiveFilterCheckBox.IsChecked = True
                    End If
                    ' Checking IsActive clears IsNotActive. Together with the test above, exactly
                    ' one of the pair ends up checked. If setting the partner raises its own
                    ' handler, that handler's rule agrees with this state, so the pair does not
                    ' flip back.
                    If .ServiceContractItem_IsActiveFilterCheckBox.IsChecked = True Then
                        .ServiceContractItem_IsNotActiveFilterCheckBox.IsChecked = False
                    End If
                    ' Clears the cached item data so the refresh reflects the new active/inactive
                    ' choice.
                    ServiceContractItemGrid_DATA.CacheItem = Nothing
                    _cfg.TabFilterEventTally.Decrement()

                    _cfg.BusinessLogic.RefreshGrids_ServiceContractItemTab(sender, e)

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                ' Reports a critical error only if an abort was recorded.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Handles when the Service Contract Item Grid's IsNotActive filter is changed.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Public Sub ServiceContractItem_IsNotActiveFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Mirror of the IsActive handler, with the roles of the two checkboxes swapped.
            Try
                With _cfg.Fields

                    _cfg.TabFilterEventTally.Increment()
                    ' Unchecking IsNotActive checks IsActive. For example, with IsNotActive
                    ' checked and IsActive cleared, unchecking IsNotActive leaves IsActive
                    ' checked.
                    If Not .ServiceContractItem_IsNotActiveFilterCheckBox.IsChecked Then
                        .ServiceContractItem_IsActiveFilterCheckBox.IsChecked = True
                    End If
                    ' Checking IsNotActive clears IsActive, keeping exactly one of the pair
                    ' checked.
                    If .ServiceContractItem_IsNotActiveFilterCheckBox.IsChecked = True Then
                        .ServiceContractItem_IsActiveFilterCheckBox.IsChecked = False
                    End If
                    ' Drops the cached items before the tally is lowered and the tab refreshes.
                    ServiceContractItemGrid_DATA.CacheItem = Nothing
                    _cfg.TabFilterEventTally.Decrement()

                    _cfg.BusinessLogic.RefreshGrids_ServiceContractItemTab(sender, e)

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

#Region "Event Handlers - Form Fields"

        ''' <summary>
        ''' Handles the IsActive Checkbox being changed.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Public Sub IsActiveCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            ' Marks the record as changed, recomputes control permissions, and refreshes the
            ' screen state. Of the form field handlers here, only this one calls RefreshState.
            Try
                With _cfg.Fields

                    ' The dirty flag is set before the permission refresh, so any permission rule
                    ' that depends on unsaved changes sees this edit.
                    _cfg.DataBinder.IsDirty = True

                    ' Passes an Unspecified interaction type and no extra argument, the same call
                    ' the other form field handlers make.
                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Unspecified, Nothing)

                    ' Runs after the permissions are recomputed.
                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                ' An abort recorded by any step above ends in the critical error path.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Handles the IsAllAssetModel Checkbox being changed.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Public Sub IsAllAssetModelCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            ' Flags the record as changed and recomputes permissions. Unlike the IsActive handler,
            ' it does not call RefreshState.
            Try
                With _cfg.Fields

                    ' Set first, so the permission refresh below sees the record as changed.
                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Unspecified, Nothing)

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                ' Shows the critical error only when the abort flag is set.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Handles the IsDefault Checkbox being changed.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Public Sub IsDefaultCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            ' Same dirty-then-permissions sequence as the IsAllAssetModel checkbox, for the
            ' IsDefault checkbox.
            Try
                With _cfg.Fields

                    ' Set before the permission refresh, for the same reason as in the other field
                    ' handlers.
                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Unspecified, Nothing)

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


        ''' <summary>
        ''' Handles the Notes Textbox being changed.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Public Sub NotesTextBox_TextChanged(sender As Object, e As EventArgs)
            ' Runs on each text change, so every edit to the notes marks the record dirty and
            ' recomputes control permissions.
            Try
                With _cfg.Fields

                    ' Set before the permission refresh, so permissions reflect the unsaved notes.
                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Unspecified, Nothing)

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                ' Any failure during the edit handling closes the screen through the critical
                ' error path.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

#End Region

    End Class
End Namespace
