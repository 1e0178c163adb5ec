' Keeps the stocktake details screen's modal edit state in step with its unsaved changes, and
' reloads tab grids when their filters change. The two permission refresh methods work out a modal
' state from dirty flags. On a change of that state they lock or unlock the main form, its menus
' and the screen tab, and on every call they decide whether Save and Cancel show. Combo box
' handlers mark the binder dirty and then call the main refresh. Filter handlers clear a grid's
' cache between raising and lowering TabFilterEventTally, then refresh that tab. Every handler
' sends an exception through SetAbortAndClose and reports a critical error in its Finally block.
Option Strict On

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Extensions
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports Telerik.WinControls.UI

Namespace Stocktake.Details

    Partial Public Class BusinessLogic

        ''' <summary>
        ''' Last modal state applied by Main_RefreshControlPermissions; the form-wide permission
        ''' changes run only when a newly computed state differs from this value.
        ''' </summary>
        Private _IsModal_MainForm As Boolean
        ''' <summary>
        ''' Last modal state applied by StocktakeStockLocation_RefreshControlPermissions, kept apart
        ''' from the main tab's flag; both methods write App.MainForm.IsModal, so whichever applied
        ''' a change last sets the form's state.
        ''' </summary>
        Private _IsModal As Boolean

#Region " Top buttons customization region. "
        ''' <summary>
        ''' Works out the main tab's permissions from the binder's dirty flag and Main_IsValid. The
        ''' form-wide block runs only when the modal state flips, while the Save and Cancel rules
        ''' run on every call. Neither userInteractionType nor gridName is read here.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
            Dim f = _cfg.Fields
            ' Unsaved edits on the binder are what make the main tab modal; validity plays no part
            ' in that decision.
            Dim newIsModal As Boolean = _cfg.DataBinder.IsDirty

            ' Modal permissions
            Dim isValid As Boolean = True

            ' Validity only decides whether Save is offered further down.
            If Not Me.Main_IsValid Then
                isValid = False
            End If

            'Apply IsModal if it is changed from the previous value
            If newIsModal <> _IsModal_MainForm Then

                ' The new state is stored first, so a later call with the same dirty flag skips
                ' this whole block.
                _IsModal_MainForm = newIsModal

                App.MainForm.IsModal = newIsModal

                Dim mainFormPermissionType As PermissionType
                Dim subControlPermissionType As PermissionType

                ' Modal: other windows, both menus and the Main tab become ReadOnly, and the
                ' complete and cancel stocktake buttons are hidden. Non-modal sets all of them
                ' back to Enabled.
                If newIsModal Then
                    mainFormPermissionType = PermissionType.ReadOnly
                    subControlPermissionType = PermissionType.Invisible

                Else
                    mainFormPermissionType = PermissionType.Enabled
                    subControlPermissionType = PermissionType.Enabled
                End If

                App.MainForm.SetNonActiveWindows(mainFormPermissionType)
                App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = mainFormPermissionType
                App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = mainFormPermissionType
                SetScreenTabModalPermissionType("Main", mainFormPermissionType)

                ' While modal, these two buttons are made Invisible rather than ReadOnly, which
                ' keeps completing or cancelling the stocktake out of view until pending edits are
                ' saved or dropped.
                f.CompleteStocktakeButton.ControlPermissions.ModalPermissionType = subControlPermissionType
                f.Stocktake_CancelButton.ControlPermissions.ModalPermissionType = subControlPermissionType
            End If

            ' Save shows only when there are edits and they pass validation. For example, dirty
            ' and invalid gives Invisible, so the user has to correct the data or cancel.
            If newIsModal AndAlso isValid Then
                f.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                f.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
            End If

            'Main Cancel button modal permission type
            If newIsModal OrElse f.StocktakeID Is Nothing Then
                ' Cancel shows while edits are pending, or when StocktakeID is Nothing. For
                ' example, a clean screen with StocktakeID 12 hides it, and a clean screen with no
                ' StocktakeID keeps it.
                f.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                f.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
            End If
        End Sub
#End Region

#Region " Custom Functionality. Add any screen specific customisations here. "
#Region "StocktakeAsset"

        ''' <summary>
        ''' A double-click on an asset row runs the edit button's click path only when the grid
        ''' dropdown's first menu item is Enabled, or is ReadOnly while being neither a data action
        ''' nor modal. In every other case the double-click does nothing.
        ''' </summary>
        Friend Sub StocktakeAssetGrid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)

            Dim f = _cfg.Fields

            ' Custom popup screen to show
            If Fields.StocktakeAssetGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = PermissionType.Enabled _
                OrElse (Fields.StocktakeAssetGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly _
                        AndAlso Not Fields.StocktakeAssetGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).IsDataAction _
                        AndAlso Not Fields.StocktakeAssetGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.IsModal) Then

                'Edit StocktakeAsset
                StocktakeAssetGrid_ButtonClick(sender, "STOCKTAKEASSETGRID_EDITASSETBUTTON", row)
            End If

        End Sub

        ''' <summary>
        ''' Item tab location filter. It stores the chosen location, drops the item grid's cached
        ''' rows, lowers the tally, refreshes the item tab and then calls RefreshState, in that
        ''' order.
        ''' </summary>
        Public Sub StocktakeItem_StocktakeStockLocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                Dim f = _cfg.Fields
                ' The tally is raised while the filter value is stored and the cache is cleared,
                ' then lowered before the tab refresh runs.
                _cfg.TabFilterEventTally.Increment()

                ' FilterAutoPopulateHelper.StocktakeStockLocationID is one shared value. The
                ' asset, movement and stock location movement filter handlers also write it, so it
                ' holds whichever location filter changed last.
                FilterAutoPopulateHelper.StocktakeStockLocationID = f.StocktakeItem_StocktakeStockLocationIDFilterComboBox.SelectedValue
                ' Cached rows are dropped before the refresh, so the grid reloads under the new
                ' filter rather than showing rows kept from the old one.
                StocktakeItemGrid_DATA.ClearAllCacheItems()
                _cfg.TabFilterEventTally.Decrement()
                _cfg.BusinessLogic.RefreshGrids_StocktakeItemTab(sender, e)
                ' RefreshState runs only after the grid refresh, here and in the asset location
                ' handler; the status and movement handlers do not call it.
                RefreshState()

            Catch ex As ScreenDataException
                ' A ScreenDataException passes its own message, parameter text and user message
                ' into the abort. Any other exception passes only the exception itself. Both pass
                ' the source path and method name.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing,
                                      "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Stocktake\Stocktake.Details\BusinessLogic.vb", "StocktakeItem_StocktakeStockLocationIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
                                      "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Stocktake\Stocktake.Details\BusinessLogic.vb", "StocktakeItem_StocktakeStockLocationIDFilterComboBox_SelectedValueChanged")
            Finally
                ' The critical error is reported whenever the abort flag is set, whether this
                ' handler set it or it was already set before the handler ran.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Item tab status filter. It only clears the cached rows and refreshes; unlike the
        ''' location filter, it stores nothing in FilterAutoPopulateHelper and does not call
        ''' RefreshState.
        ''' </summary>
        Public Sub StocktakeItem_StocktakeItemStatusIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                Dim f = _cfg.Fields
                _cfg.TabFilterEventTally.Increment()


                StocktakeItemGrid_DATA.ClearAllCacheItems()
                _cfg.TabFilterEventTally.Decrement()
                _cfg.BusinessLogic.RefreshGrids_StocktakeItemTab(sender, e)

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing,
                                      "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Stocktake\Stocktake.Details\BusinessLogic.vb", "StocktakeItem_StocktakeItemStatusIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
                                      "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Stocktake\Stocktake.Details\BusinessLogic.vb", "StocktakeItem_StocktakeItemStatusIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Asset tab counterpart of the item location filter, with the same order: store the shared
        ''' location, clear the asset cache, lower the tally, refresh the asset tab, then
        ''' RefreshState.
        ''' </summary>
        Public Sub StocktakeAsset_StocktakeStockLocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                Dim f = _cfg.Fields
                _cfg.TabFilterEventTally.Increment()

                FilterAutoPopulateHelper.StocktakeStockLocationID = f.StocktakeAsset_StocktakeStockLocationIDFilterComboBox.SelectedValue
                StocktakeAssetGrid_DATA.ClearAllCacheItems()
                _cfg.TabFilterEventTally.Decrement()
                _cfg.BusinessLogic.RefreshGrids_StocktakeAssetTab(sender, e)
                RefreshState()

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing,
                                      "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Stocktake\Stocktake.Details\BusinessLogic.vb", "StocktakeAsset_StocktakeStockLocationIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
                                      "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Stocktake\Stocktake.Details\BusinessLogic.vb", "StocktakeAsset_StocktakeStockLocationIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Asset tab status filter. It clears and refreshes the asset grid without touching the
        ''' shared location value.
        ''' </summary>
        Public Sub StocktakeAsset_StocktakeItemStatusIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                Dim f = _cfg.Fields
                _cfg.TabFilterEventTally.Increment()


                StocktakeAssetGrid_DATA.ClearAllCacheItems()
                _cfg.TabFilterEventTally.Decrement()
                _cfg.BusinessLogic.RefreshGrids_StocktakeAssetTab(sender, e)

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing,
                                      "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Stocktake\Stocktake.Details\BusinessLogic.vb", "StocktakeAsset_StocktakeItemStatusIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
                                      "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Stocktake\Stocktake.Details\BusinessLogic.vb", "StocktakeAsset_StocktakeItemStatusIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

#End Region

        ''' <summary>
        ''' Movement tab location filter. It stores the shared location and reloads the movement
        ''' grid, with no RefreshState call afterwards.
        ''' </summary>
        Public Sub Movement_StocktakeStockLocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                Dim f = _cfg.Fields
                _cfg.TabFilterEventTally.Increment()

                FilterAutoPopulateHelper.StocktakeStockLocationID = f.Movement_StocktakeStockLocationIDFilterComboBox.SelectedValue
                MovementGrid_DATA.ClearAllCacheItems()
                _cfg.TabFilterEventTally.Decrement()
                _cfg.BusinessLogic.RefreshGrids_MovementTab(sender, e)

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing,
                                      "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Stocktake\Stocktake.Details\BusinessLogic.vb", "Movement_StocktakeStockLocationIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
                                      "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Stocktake\Stocktake.Details\BusinessLogic.vb", "Movement_StocktakeStockLocationIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub


        ''' <summary>
        ''' Stock location movement tab filter, following the same steps as the movement filter but
        ''' acting on its own grid and cache.
        ''' </summary>
        Public Sub StockLocationMovement_StocktakeStockLocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                Dim f = _cfg.Fields
                _cfg.TabFilterEventTally.Increment()


                FilterAutoPopulateHelper.StocktakeStockLocationID = f.StockLocationMovement_StocktakeStockLocationIDFilterComboBox.SelectedValue
                StockLocationMovementGrid_DATA.ClearAllCacheItems()
                _cfg.TabFilterEventTally.Decrement()
                _cfg.BusinessLogic.RefreshGrids_StockLocationMovementTab(sender, e)

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing,
                                      "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Stocktake\Stocktake.Details\BusinessLogic.vb", "StockLocationMovement_StocktakeStockLocationIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
                                      "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Stocktake\Stocktake.Details\BusinessLogic.vb", "StockLocationMovement_StocktakeStockLocationIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Picking a consignment client marks the binder dirty before the refresh. The refresh then
        ''' sees an edit, makes the screen modal, shows Cancel, and shows Save if Main_IsValid
        ''' passes.
        ''' </summary>
        Public Sub ConsignmentClientIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                Dim f = _cfg.Fields
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.Optional_Clicking_Selecting_Or_Leaving)

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing,
                                      "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Stocktake\Stocktake.Details\BusinessLogic.vb", "ConsignmentClientIDComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
                                      "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Stocktake\Stocktake.Details\BusinessLogic.vb", "ConsignmentClientIDComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' The location combo box follows the same dirty-then-refresh order as the consignment
        ''' client combo box.
        ''' </summary>
        Public Sub LocationIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                Dim f = _cfg.Fields
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.Optional_Clicking_Selecting_Or_Leaving)

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing,
                                      "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Stocktake\Stocktake.Details\BusinessLogic.vb", "LocationIDComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
                                      "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Stocktake\Stocktake.Details\BusinessLogic.vb", "LocationIDComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Changing the stocktake type clears the consignment client and location choices and
        ''' reloads both audit flags from the chosen type. It then updates the Location caption,
        ''' marks the binder dirty, and refreshes permissions and state.
        ''' </summary>
        Public Sub StockTakeTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                Dim f = _cfg.Fields

                ' Between them, the Is Nothing and IsNot Nothing checks clear the consignment
                ' client whatever the new type value is; the location checks below do the same.
                If f.StockTakeTypeIDComboBox.SelectedValue Is Nothing Then
                    f.ConsignmentClientIDComboBox.SelectedValue = Nothing
                End If

                If f.StockTakeTypeIDComboBox.SelectedValue IsNot Nothing Then
                    f.ConsignmentClientIDComboBox.SelectedValue = Nothing
                End If

                If f.StockTakeTypeIDComboBox.SelectedValue Is Nothing Then
                    f.LocationIDComboBox.SelectedValue = Nothing
                End If

                If f.StockTakeTypeIDComboBox.SelectedValue IsNot Nothing Then
                    f.LocationIDComboBox.SelectedValue = Nothing
                End If

                If f.StockTakeTypeIDComboBox.SelectedValue IsNot Nothing Then
                    ' The type record is fetched by the selected ID and its IsAssetAudit column is
                    ' read as a Boolean. With no type selected, the flag is False.
                    f.IsAssetAudit = APSV.DataLayer.StocktakeType.Get(f.StockTakeTypeIDComboBox.SelectedValue).GetSingleValue(Of Boolean)(StocktakeType.Fields.IsAssetAudit, True)
                Else
                    f.IsAssetAudit = False
                End If

                If f.StockTakeTypeIDComboBox.SelectedValue IsNot Nothing Then
                    ' IsNotAssetAudit comes from a second fetch of the same record and its own
                    ' column; neither flag is derived from the other.
                    f.IsNotAssetAudit = APSV.DataLayer.StocktakeType.Get(f.StockTakeTypeIDComboBox.SelectedValue).GetSingleValue(Of Boolean)(StocktakeType.Fields.IsNotAssetAudit, True)
                Else
                    f.IsNotAssetAudit = False
                End If

                ' Called directly, so the Location caption follows the new IsNotAssetAudit value
                ' in this same pass.
                IsNotAssetAudit_TextChanged(sender, e)

                ' Dirty is set after the dependent choices are cleared and before the permission
                ' refresh that reads it.
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.Optional_Clicking_Selecting_Or_Leaving)

                RefreshState()

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing,
                                      "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Stocktake\Stocktake.Details\BusinessLogic.vb", "StockTakeTypeIDComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
                                      "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Stocktake\Stocktake.Details\BusinessLogic.vb", "StockTakeTypeIDComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Marks Location as required in its caption ("Location: *") when IsNotAssetAudit is True,
        ''' and shows the plain caption otherwise.
        ''' </summary>
        Public Sub IsNotAssetAudit_TextChanged(sender As Object, e As EventArgs)
            Try
                Dim f = _cfg.Fields

                If f.IsNotAssetAudit Then
                    f.LocationIDComboBox_Label.Caption = "Location: *"
                Else
                    f.LocationIDComboBox_Label.Caption = "Location: "
                End If

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing,
                                      "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Stocktake\Stocktake.Details\BusinessLogic.vb", "IsNotAssetAudit_TextChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
                                      "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Stocktake\Stocktake.Details\BusinessLogic.vb", "IsNotAssetAudit_TextChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

#End Region

#Region "StocktakeStockLocation"
        ''' <summary>
        ''' StocktakeStockLocation tab counterpart of Main_RefreshControlPermissions, with its own
        ''' _IsModal flag. Pending grid edits count toward the modal state along with the binder's
        ''' dirty flag.
        ''' </summary>
        Public Sub StocktakeStockLocation_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
            Dim f = _cfg.Fields

            Dim newIsModal As Boolean = _cfg.DataBinder.IsDirty

            ' Either source is enough. For example, a clean binder with an edited grid still gives
            ' modal.
            If _cfg.Fields.StocktakeStockLocationGrid.IsDirty Then newIsModal = True

            ' Modal permissions
            Dim isValid As Boolean = True

            If Not Me.StocktakeStockLocationGrid_IsValid Then
                isValid = False
            End If

            'Apply IsModal if it is changed from the previous value
            If newIsModal <> _IsModal Then

                _IsModal = newIsModal

                App.MainForm.IsModal = newIsModal

                Dim mainFormPermissionType As PermissionType
                Dim subControlPermissionType As PermissionType

                If newIsModal Then
                    mainFormPermissionType = PermissionType.ReadOnly
                    subControlPermissionType = PermissionType.Invisible

                Else
                    mainFormPermissionType = PermissionType.Enabled
                    subControlPermissionType = PermissionType.Enabled
                End If

                App.MainForm.SetNonActiveWindows(mainFormPermissionType)
                App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = mainFormPermissionType
                App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = mainFormPermissionType
                SetScreenTabModalPermissionType("StocktakeStockLocation", mainFormPermissionType)

                f.CompleteStocktakeButton.ControlPermissions.ModalPermissionType = subControlPermissionType
                f.Stocktake_CancelButton.ControlPermissions.ModalPermissionType = subControlPermissionType

                ' ViewStocktakeItemsButton gets the main-form type rather than the sub-control
                ' type, so while modal it stays visible but ReadOnly instead of being hidden.
                Fields.StocktakeStockLocationGrid_Columns.ViewStocktakeItemsButton.ControlPermissions.ModalPermissionType = mainFormPermissionType

            End If

            'StocktakeStockLocationSaveButton modal permission type
            If newIsModal AndAlso isValid Then
                ' Save follows the same rule as on the main tab, checked against
                ' StocktakeStockLocationGrid_IsValid.
                f.StocktakeStockLocationSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                f.StocktakeStockLocationSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
            End If

            'StocktakeStockLocationCancelButton modal permission type
            If newIsModal OrElse f.StocktakeID Is Nothing Then
                ' Cancel shows while edits are pending, or when StocktakeID is Nothing.
                f.StocktakeStockLocationCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                f.StocktakeStockLocationCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
            End If

            ' Runs on every call, not only on a modal change, so the grid's permissions are
            ' re-applied after each recompute.
            f.StocktakeStockLocationGrid.ApplyPermissionType()
        End Sub


#End Region

    End Class
End Namespace
