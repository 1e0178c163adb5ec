' Drives the filter panel, grid and export button of a list screen for asset service items with
' codes and failures. It validates filters, cascades dependent combo box lists, discards loaded
' grid data and recomputes button permissions in response to control events. Every filter change
' follows the same path: re-enable or disable the Filter button from the data binder's inline
' validation, apply any dependency, set the grid cache to Nothing, hide the content panel once the
' screen is initialised, then call RefreshState. A serial-number super filter snapshots, clears
' and locks eight other filters while text is present and restores them when the text is cleared,
' keeping the snapshot in this class's lock fields. In most handlers, errors mark the
' configuration for abort and the Finally block passes the screen to the main form's
' critical-error path.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports System.ComponentModel
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL.CacheItems
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.DAL.Silos.AssetServiceItem_CodeAndFailure_List

Namespace AssetServiceItem_CodeAndFailure.List
	
	''' <summary>
	''' Business logic for Screen 'AssetServiceItem_CodeAndFailure.List'
	''' </summary>
	Public Class BusinessLogic

           ''' <summary>
           ''' Screen configuration through which everything else is reached: fields, data binder,
           ''' custom methods, refresh, focus helpers and the abort flag.
           ''' </summary>
           Private ReadOnly _cfg As Configuration
           ''' <summary>
           ''' Last state computed by RefreshState. It is replaced only there and read through
           ''' CurrentState.
           ''' </summary>
           Private _currentState As State
           ''' <summary>
           ''' True while the serial-number super filter is in force, which means the lock fields
           ''' below hold the snapshot taken when serial text first appeared. It stops later
           ''' keystrokes from overwriting that snapshot with the already cleared values.
           ''' </summary>
           Private _isAssetSerialNoSuperFilterActive As Boolean
           ''' <summary>
           ''' Snapshot of one of the filters the serial-number super filter clears. It is restored
           ''' when the serial text is cleared and emptied by ResetSuperFilterValues, and the
           ''' nullable integers keep 'no selection' as Nothing.
           ''' </summary>
           Dim _AssetModelIDLockValue As Integer?
           Dim _ServiceContractIDLockValue As Integer?
           Dim _ServiceItemTypeIDLockValue As Integer?
           Dim _FailureCategoryIDLockValue As Integer?
           Dim _RepairSuccessYNAnswerIDLockValue As Integer?
           Dim _FilterAssetServiceItemStatusIDLockValue As Integer?
           ''' <summary>
           ''' Checkbox snapshots are plain Boolean, so a reset stores False rather than Nothing.
           ''' </summary>
           Dim _IsInStockLockValue As Boolean
           Dim _IsLastLockValue As Boolean

           ''' <summary>
           ''' Exposes the state from the most recent RefreshState call to the rest of the screen.
           ''' </summary>
           Friend ReadOnly Property CurrentState As State
               Get
                   Return _currentState
               End Get
           End Property

           ''' <summary>
           ''' Only keeps the configuration; no state exists until RefreshState first runs.
           ''' </summary>
           Public Sub New(ByVal config As Configuration)
                       _cfg = config
           End Sub

           ''' <summary>
           ''' Export is delegated entirely to the screen's custom methods. The result is stored on
           ''' the configuration so other code can read it, and any user message it carries is shown
           ''' in an OK box.
           ''' </summary>
           Public Sub ExportAssetServiceItem_CodeAndFailureButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
               Dim f As Fields = _cfg.Fields
                      Try

                        _cfg.CustomMethodResult = _cfg.CustomMethods.ExportAssetServiceItem_CodeAndFailureButton_Click(sender, e)

                        ' A result without a message shows nothing, so a silent success leaves the
                        ' screen as it is.
                        If _cfg.CustomMethodResult.HasMessage Then
                                 MessageboxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                        End If
                        
                      Catch ex As Exception
                          ' Unlike the other handlers, a failure here is logged and shown, and
                          ' the screen stays open.
                          MainForm.LogCustomMethodException(ex)
                          MessageBoxHelper.ShowOK(ex.Message)
                      End Try

           End Sub

           ''' <summary>
           ''' Screen-level keyboard shortcuts. Each recognised key returns as soon as it is
           ''' handled, so at most one branch runs per key press, and unrecognised keys fall through
           ''' without effect.
           ''' </summary>
           Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
               Try
                   With _cfg

                       ' F11 is ignored here and nothing else is checked for it.
                       If e.KeyCode = Windows.Forms.Keys.F11 Then
                           Return
                       End If

                       'disable fixed column functionality
                       If e.Alt AndAlso e.KeyCode = Windows.Forms.Keys.C Then
                           Return
                       End If

                       ' F4 highlights whichever filter panel button applies. A zero-width
                       ' expanded-filter column means the panel is collapsed, so the Expand button
                       ' is highlighted; otherwise the Collapse button is. The panel itself is not
                       ' toggled here.
                       If e.KeyCode = Keys.F4 Then
                           If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                               .Fields.FilterPanelExpandButton.Highlight()
                           Else
                               .Fields.FilterPanelCollapseButton.Highlight()
                           End If
                           Return
                       End If

                       ' Alt+F runs the Filter click only when that button is currently enabled,
                       ' so the shortcut cannot bypass the inline validation that disables it.
                       ' Focus moves to the button before the click runs, and Nothing is passed
                       ' for sender and e, which FilterButton_Click does not read.
                       If e.Alt AndAlso e.KeyCode = Windows.Forms.Keys.F Then
                           If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                               .Fields.FilterPanelFilterButton.Select()
                               .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                           End If
                           Return
                       End If

                       ' Alt+L does the same for Clear, again only when its button is enabled.
                       If e.Alt AndAlso e.KeyCode = Windows.Forms.Keys.L Then
                           If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                               .Fields.FilterPanelClearButton.Select()
                               .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                           End If
                           Return
                       End If

                   End With


               Catch ex As ScreenDataException
                   ' A ScreenDataException carries parameter text and a user-facing message, which
                   ' are passed on; any other exception is recorded on its own.
                   _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
               Catch ex As Exception
                   _cfg.SetAbortAndClose(ex)
               Finally

                   ' This runs whether or not an exception occurred, so an abort flag already set
                   ' on the configuration by earlier code also escalates here.
                   If _cfg.IsAbortAndClose = True Then
                       MainForm.ScreenCriticalError(_cfg)
                   End If

               End Try
           End Sub

           ''' <summary>
           ''' Lazily initialises the grid on first use, then reloads it only when needed.
           ''' </summary>
           Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As System.EventArgs)

               If _cfg.Fields.Grid.IsInitialised = False Then
                   _cfg.Fields.Grid.Initialise()
               End If

               'only refresh if not initialising and the tab is dirty and the data is invalid
               If _cfg.IsInitialised = False OrElse _cfg.Fields.Grid.IsDirty = True OrElse Grid_DATA.IsValid = False Then
                   ' Reached when any one of three conditions holds, not all of them: the screen
                   ' is not yet initialised, the grid is marked dirty, or Grid_DATA is not valid.
                   ' After the reload the grid's dependency permission is enabled.
                   _cfg.DataBinder.Refresh_Grid()
                   _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
               End If

           End Sub

           ''' <summary>
           ''' Validates the filter values, then discards cached grid data and asks the
           ''' configuration to refresh with IsFilterButtonClicked set.
           ''' </summary>
           Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

               With _cfg.Fields
                   Dim validationMessages As New List(Of String)


                              ' The date range must not be inverted. For example, a From date two
                              ' days after the To date adds this message and no refresh happens.
                              If .ProcessedFromDateFilterDatePicker.Value > .ProcessedToDateFilterDatePicker.Value Then
                                     validationMessages.Add("'Processed From' cannot be after 'Processed To'")
                              End If


                   ' All messages are collected first and shown together, one per line, so several
                   ' problems are reported in one box. On exit the grid cache and the clicked flag
                   ' are left untouched.
                   If validationMessages.Count > 0 Then
                       MessageboxHelper.ShowOK(String.Join(vbCrLf, validationMessages))
                       Exit Sub
                   End If


               End With


               ' The cache is cleared before Refresh so the result loaded for the old filter
               ' values is not kept for the new ones.
               Grid_DATA.CacheItem = Nothing
               _cfg.IsFilterButtonClicked = True
               _cfg.Refresh()


           End Sub


           ''' <summary>
           ''' Returns every filter to its default, resets the super filter, then refreshes with
           ''' IsFilterButtonClicked cleared rather than set.
           ''' </summary>
           Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

               With _cfg.Fields

                   Grid_DATA.CacheItem = Nothing
                   _cfg.SpawnParameters = New SpawnParameters 'clear all filters and populates

                   'reset super filter values
                   ResetSuperFilterValues()

                       .ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
                       ' From defaults to seven days before the system date and To defaults to the
                       ' system date itself, so a system date on day 20 of a month gives From on
                       ' day 13. If SysDate is Nothing, the null-conditional leaves From as
                       ' Nothing too.
                       .ProcessedFromDateFilterDatePicker.Value = APSV.SysDate?.AddDays(-7)
                       .ProcessedToDateFilterDatePicker.Value = APSV.SysDate
                       .AssetTypeIDFilterComboBox.SelectedValue = Nothing
                       .AssetModelIDFilterComboBox.SelectedValue = Nothing
                       .ServiceContractIDFilterComboBox.SelectedValue = Nothing
                       .ServiceItemTypeIDFilterComboBox.SelectedValue = Nothing
                       .FailureCategoryIDFilterComboBox.SelectedValue = Nothing
                       ' The super filter has already been reset above. If clearing the serial
                       ' text raises its change handler, that handler restores the lock values,
                       ' which are now empty, and the defaults assigned on the following lines are
                       ' the ones that remain.
                       .AssetSerialNoFilterTextBox.Value = Nothing
                       ' These two combos get fixed default values rather than Nothing.
                       .RepairSuccessYNAnswerIDFilterComboBox.SelectedValue = 0
                       .FilterAssetServiceItemStatusIDFilterComboBox.SelectedValue = -2
                       ' Both checkboxes start checked. Because IsLast ends up checked, its change
                       ' handler leaves IsInStock alone.
                       .IsInStockFilterCheckBox.IsChecked = True
                       .IsLastFilterCheckBox.IsChecked = True

                   ' Unlike FilterButton_Click, this refresh runs with IsFilterButtonClicked
                   ' False.
                   _cfg.IsFilterButtonClicked = False
                   _cfg.Refresh()
               End With


           End Sub

           ''' <summary>
           ''' Collapses the filter panel, then moves focus to the first control of the content
           ''' panel through SelectNextControl.
           ''' </summary>
           Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
               App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
               _cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL).Controls(0), True)
           End Sub
           ''' <summary>
           ''' Expands the filter panel and puts focus on the first filter.
           ''' </summary>
           Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
               App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
               _cfg.SelectFirstFilter()
           End Sub                                          

           ''' <summary>
           ''' Consignment client drives the service contract list. The contract selection is always
           ''' cleared first; the list is then reloaded for the chosen client, or emptied and made
           ''' read-only when no client is chosen. The rest follows the shared filter-change
           ''' pattern.
           ''' </summary>
           Public Sub ConsignmentClientIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
               Try
                   With _cfg.Fields

               'Filter Button State
               'enable filter button if no inline validation errors
               If _cfg.DataBinder.Filters_IsValid Then
                   ' Filters_IsValid covers inline validation across the filters, so one invalid
                   ' field keeps the Filter button disabled. This sets the modal permission, one
                   ' of several separate permission properties on a control (modal, dependency,
                   ' state, super-filter lock), each of which this class sets independently.
                   .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
               Else
                   .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
               End If


               'Handle Filter ComboBox cache dependancies
                        .ServiceContractIDFilterComboBox.SelectedValue = Nothing
                        If .ConsignmentClientIDFilterComboBox.SelectedValue.HasValue Then
                            ' The contract lookup is filtered by the selected client only. A
                            ' failed data-layer result is turned into a ScreenDataException, which
                            ' aborts the screen through the catch below.
                            FILTER_PANEL_DATA.ServiceContractID_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get(Nothing, Nothing, Nothing, .ConsignmentClientIDFilterComboBox.SelectedValue, False, False, False, False)
                            If FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Success = False Then Throw New ScreenDataException(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM)
                            ' Events are suppressed while the contract combo is rebuilt, so
                            ' populating it does not run its own change handler partway through.
                            ' The flag is global and is turned back off straight after Initialize.
                            Settings.WFSV.IsSuppressEvents = True
                            .ServiceContractIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Data, ServiceContract_SimpleList.Fields.SERVICECONTRACTID, ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)
                            Settings.WFSV.IsSuppressEvents = False
                            .ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
                        Else
                            ' With no client there is nothing to choose from, so the combo is
                            ' emptied and made read-only through its dependency permission.
                            .ServiceContractIDFilterComboBox.Clear()
                           .ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.ReadOnly
                        End If


               'clear data
               Grid_DATA.CacheItem = Nothing

               'refresh if initialized
               If _cfg.IsInitialised Then
                   ' Once the screen is initialised, a changed filter hides the content panel and
                   ' clears the filter-run flag, so results for the old filters are not left on
                   ' view. During initialisation only the cache is cleared.
                   _cfg.IsFilterButtonClicked = False
                   _cfg.SetContentPanelVisibility(False)
               End If

               'refresh the state
               RefreshState()


                   End With

               Catch ex As ScreenDataException
                   _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
               Catch ex As Exception
                   _cfg.SetAbortAndClose(ex)
               Finally

                   If _cfg.IsAbortAndClose = True Then
                       MainForm.ScreenCriticalError(_cfg)
                   End If

               End Try
           End Sub
           ''' <summary>
           ''' This date change follows the shared pattern with no dependency handling. Range checks
           ''' happen on Leave and the order check happens in FilterButton_Click.
           ''' </summary>
           Public Sub ProcessedFromDateFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
               Try
                   With _cfg.Fields

               'Filter Button State
               'enable filter button if no inline validation errors
               If _cfg.DataBinder.Filters_IsValid Then
                   .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
               Else
                   .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
               End If


               'clear data
               Grid_DATA.CacheItem = Nothing

               'refresh if initialized
               If _cfg.IsInitialised Then
                   _cfg.IsFilterButtonClicked = False
                   _cfg.SetContentPanelVisibility(False)
               End If

               'refresh the state
               RefreshState()


                   End With

               Catch ex As ScreenDataException
                   _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
               Catch ex As Exception
                   _cfg.SetAbortAndClose(ex)
               Finally

                   If _cfg.IsAbortAndClose = True Then
                       MainForm.ScreenCriticalError(_cfg)
                   End If

               End Try
           End Sub
           ''' <summary>
           ''' This handler behaves the same as the From date handler.
           ''' </summary>
           Public Sub ProcessedToDateFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
               Try
                   With _cfg.Fields

               'Filter Button State
               'enable filter button if no inline validation errors
               If _cfg.DataBinder.Filters_IsValid Then
                   .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
               Else
                   .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
               End If


               'clear data
               Grid_DATA.CacheItem = Nothing

               'refresh if initialized
               If _cfg.IsInitialised Then
                   _cfg.IsFilterButtonClicked = False
                   _cfg.SetContentPanelVisibility(False)
               End If

               'refresh the state
               RefreshState()


                   End With

               Catch ex As ScreenDataException
                   _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
               Catch ex As Exception
                   _cfg.SetAbortAndClose(ex)
               Finally

                   If _cfg.IsAbortAndClose = True Then
                       MainForm.ScreenCriticalError(_cfg)
                   End If

               End Try
           End Sub
           ''' <summary>
           ''' Asset type has no dependent list here. It only revalidates, discards grid data and
           ''' refreshes state, and the serial super filter does not lock it.
           ''' </summary>
           Public Sub AssetTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
               Try
                   With _cfg.Fields

               'Filter Button State
               'enable filter button if no inline validation errors
               If _cfg.DataBinder.Filters_IsValid Then
                   .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
               Else
                   .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
               End If


               'clear data
               Grid_DATA.CacheItem = Nothing

               'refresh if initialized
               If _cfg.IsInitialised Then
                   _cfg.IsFilterButtonClicked = False
                   _cfg.SetContentPanelVisibility(False)
               End If

               'refresh the state
               RefreshState()


                   End With

               Catch ex As ScreenDataException
                   _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
               Catch ex As Exception
                   _cfg.SetAbortAndClose(ex)
               Finally

                   If _cfg.IsAbortAndClose = True Then
                       MainForm.ScreenCriticalError(_cfg)
                   End If

               End Try
           End Sub
           ''' <summary>
           ''' Asset model follows the shared pattern and is one of the filters the serial-number
           ''' super filter clears and locks.
           ''' </summary>
           Public Sub AssetModelIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
               Try
                   With _cfg.Fields

               'Filter Button State
               'enable filter button if no inline validation errors
               If _cfg.DataBinder.Filters_IsValid Then
                   .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
               Else
                   .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
               End If


               'clear data
               Grid_DATA.CacheItem = Nothing

               'refresh if initialized
               If _cfg.IsInitialised Then
                   _cfg.IsFilterButtonClicked = False
                   _cfg.SetContentPanelVisibility(False)
               End If

               'refresh the state
               RefreshState()


                   End With

               Catch ex As ScreenDataException
                   _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
               Catch ex As Exception
                   _cfg.SetAbortAndClose(ex)
               Finally

                   If _cfg.IsAbortAndClose = True Then
                       MainForm.ScreenCriticalError(_cfg)
                   End If

               End Try
           End Sub
           ''' <summary>
           ''' Service contract follows the shared pattern. Its list is built by the consignment
           ''' client handler, which also clears its selection.
           ''' </summary>
           Public Sub ServiceContractIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
               Try
                   With _cfg.Fields

               'Filter Button State
               'enable filter button if no inline validation errors
               If _cfg.DataBinder.Filters_IsValid Then
                   .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
               Else
                   .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
               End If


               'clear data
               Grid_DATA.CacheItem = Nothing

               'refresh if initialized
               If _cfg.IsInitialised Then
                   _cfg.IsFilterButtonClicked = False
                   _cfg.SetContentPanelVisibility(False)
               End If

               'refresh the state
               RefreshState()


                   End With

               Catch ex As ScreenDataException
                   _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
               Catch ex As Exception
                   _cfg.SetAbortAndClose(ex)
               Finally

                   If _cfg.IsAbortAndClose = True Then
                       MainForm.ScreenCriticalError(_cfg)
                   End If

               End Try
           End Sub
           ''' <summary>
           ''' Service item type drives the failure category list in the same way the client drives
           ''' contracts. It also copies its value into the shared FilterAutoPopulateHelper before
           ''' the grid cache is cleared.
           ''' </summary>
           Public Sub ServiceItemTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
               Try
                   With _cfg.Fields

               'Filter Button State
               'enable filter button if no inline validation errors
               If _cfg.DataBinder.Filters_IsValid Then
                   .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
               Else
                   .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
               End If


               'Handle Filter ComboBox cache dependancies
                        .FailureCategoryIDFilterComboBox.SelectedValue = Nothing
                        If .ServiceItemTypeIDFilterComboBox.SelectedValue.HasValue Then
                            ' Categories are looked up by the selected service item type only, and
                            ' a failed result aborts the screen.
                            FILTER_PANEL_DATA.FailureCategoryID_CACHEITEM = APSV.DataLayer.FailureCategory_List.Get(Nothing, Nothing, .ServiceItemTypeIDFilterComboBox.SelectedValue, Nothing)
                            If FILTER_PANEL_DATA.FailureCategoryID_CACHEITEM.Success = False Then Throw New ScreenDataException(FILTER_PANEL_DATA.FailureCategoryID_CACHEITEM)
                            ' Event suppression around Initialize keeps the category combo's own
                            ' change handler from running while it is filled.
                            Settings.WFSV.IsSuppressEvents = True
                            .FailureCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FailureCategoryID_CACHEITEM.Data, FailureCategory_List.Fields.FAILURECATEGORYID, FailureCategory_List.Fields.FAILURECATEGORYNAME)
                            Settings.WFSV.IsSuppressEvents = False
                            ' The category combo is enabled only once it holds a list for the
                            ' chosen type; with no type it is cleared and made read-only.
                            .FailureCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
                        Else
                            .FailureCategoryIDFilterComboBox.Clear()
                           .FailureCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.ReadOnly
                        End If


               'set the Helper for auto population
               GALROREN.Common.Helpers.FilterAutoPopulateHelper.ServiceItemTypeID = .ServiceItemTypeIDFilterComboBox.SelectedValue

               'clear data
               Grid_DATA.CacheItem = Nothing

               'refresh if initialized
               If _cfg.IsInitialised Then
                   _cfg.IsFilterButtonClicked = False
                   _cfg.SetContentPanelVisibility(False)
               End If

               'refresh the state
               RefreshState()


                   End With

               Catch ex As ScreenDataException
                   _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
               Catch ex As Exception
                   _cfg.SetAbortAndClose(ex)
               Finally

                   If _cfg.IsAbortAndClose = True Then
                       MainForm.ScreenCriticalError(_cfg)
                   End If

               End Try
           End Sub
           ''' <summary>
           ''' Failure category follows the shared pattern. Its list is rebuilt and its selection
           ''' cleared by the service item type handler.
           ''' </summary>
           Public Sub FailureCategoryIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
               Try
                   With _cfg.Fields

               'Filter Button State
               'enable filter button if no inline validation errors
               If _cfg.DataBinder.Filters_IsValid Then
                   .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
               Else
                   .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
               End If


               'clear data
               Grid_DATA.CacheItem = Nothing

               'refresh if initialized
               If _cfg.IsInitialised Then
                   _cfg.IsFilterButtonClicked = False
                   _cfg.SetContentPanelVisibility(False)
               End If

               'refresh the state
               RefreshState()


                   End With

               Catch ex As ScreenDataException
                   _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
               Catch ex As Exception
                   _cfg.SetAbortAndClose(ex)
               Finally

                   If _cfg.IsAbortAndClose = True Then
                       MainForm.ScreenCriticalError(_cfg)
                   End If

               End Try
           End Sub
           ''' <summary>
           ''' Repair success answer follows the shared pattern; the serial super filter clears and
           ''' locks it.
           ''' </summary>
           Public Sub RepairSuccessYNAnswerIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
               Try
                   With _cfg.Fields

               'Filter Button State
               'enable filter button if no inline validation errors
               If _cfg.DataBinder.Filters_IsValid Then
                   .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
               Else
                   .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
               End If


               'clear data
               Grid_DATA.CacheItem = Nothing

               'refresh if initialized
               If _cfg.IsInitialised Then
                   _cfg.IsFilterButtonClicked = False
                   _cfg.SetContentPanelVisibility(False)
               End If

               'refresh the state
               RefreshState()


                   End With

               Catch ex As ScreenDataException
                   _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
               Catch ex As Exception
                   _cfg.SetAbortAndClose(ex)
               Finally

                   If _cfg.IsAbortAndClose = True Then
                       MainForm.ScreenCriticalError(_cfg)
                   End If

               End Try
           End Sub
           ''' <summary>
           ''' Status follows the shared pattern; the serial super filter clears and locks it.
           ''' </summary>
           Public Sub FilterAssetServiceItemStatusIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
               Try
                   With _cfg.Fields

               'Filter Button State
               'enable filter button if no inline validation errors
               If _cfg.DataBinder.Filters_IsValid Then
                   .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
               Else
                   .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
               End If


               'clear data
               Grid_DATA.CacheItem = Nothing

               'refresh if initialized
               If _cfg.IsInitialised Then
                   _cfg.IsFilterButtonClicked = False
                   _cfg.SetContentPanelVisibility(False)
               End If

               'refresh the state
               RefreshState()


                   End With

               Catch ex As ScreenDataException
                   _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
               Catch ex As Exception
                   _cfg.SetAbortAndClose(ex)
               Finally

                   If _cfg.IsAbortAndClose = True Then
                       MainForm.ScreenCriticalError(_cfg)
                   End If

               End Try
           End Sub
           ''' <summary>
           ''' Serial number acts as a super filter over eight other filters: model, contract,
           ''' service item type, failure category, repair answer, status and both checkboxes.
           ''' Consignment client, asset type and the dates stay usable while it is active.
           ''' </summary>
           Public Sub AssetSerialNoFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
               Try
                   With _cfg.Fields

               'Filter Button State
               'enable filter button if no inline validation errors
               If _cfg.DataBinder.Filters_IsValid Then
                   .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
               Else
                   .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
               End If


               'Handle Filter ComboBox cache dependancies
               If .AssetSerialNoFilterTextBox.Value Is Nothing Then
                   ' Clearing the text restores the snapshot and unlocks all eight controls.
                   ' Restore order matters if the assignments raise the combos' change handlers:
                   ' service item type is restored before failure category, so the category
                   ' selection that handler clears is put back afterwards.
                   _isAssetSerialNoSuperFilterActive = False
                   .AssetModelIDFilterComboBox.SelectedValue = _AssetModelIDLockValue
                   .ServiceContractIDFilterComboBox.SelectedValue = _ServiceContractIDLockValue
                   .ServiceItemTypeIDFilterComboBox.SelectedValue = _ServiceItemTypeIDLockValue
                   .FailureCategoryIDFilterComboBox.SelectedValue = _FailureCategoryIDLockValue
                   .RepairSuccessYNAnswerIDFilterComboBox.SelectedValue = _RepairSuccessYNAnswerIDLockValue
                   .FilterAssetServiceItemStatusIDFilterComboBox.SelectedValue = _FilterAssetServiceItemStatusIDLockValue
                   .IsInStockFilterCheckBox.IsChecked = _IsInStockLockValue
                   .IsLastFilterCheckBox.IsChecked = _IsLastLockValue
                   .AssetModelIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
                   .ServiceContractIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
                   .ServiceItemTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
                   .FailureCategoryIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
                   .RepairSuccessYNAnswerIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
                   .FilterAssetServiceItemStatusIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
                   .IsInStockFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
                   .IsLastFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled

               Else
                   ' Only the first change from empty takes the snapshot. For example, with model
                   ' 5 and both boxes checked, typing 'A' saves 5, True and True and clears the
                   ' controls; typing 'AB' saves nothing; deleting the text puts 5, True and True
                   ' back.
                   If _isAssetSerialNoSuperFilterActive = False Then
                       _isAssetSerialNoSuperFilterActive = True
                       _AssetModelIDLockValue = .AssetModelIDFilterComboBox.SelectedValue
                       _ServiceContractIDLockValue = .ServiceContractIDFilterComboBox.SelectedValue
                       _ServiceItemTypeIDLockValue = .ServiceItemTypeIDFilterComboBox.SelectedValue
                       _FailureCategoryIDLockValue = .FailureCategoryIDFilterComboBox.SelectedValue
                       _RepairSuccessYNAnswerIDLockValue = .RepairSuccessYNAnswerIDFilterComboBox.SelectedValue
                       _FilterAssetServiceItemStatusIDLockValue = .FilterAssetServiceItemStatusIDFilterComboBox.SelectedValue
                       _IsInStockLockValue = .IsInStockFilterCheckBox.IsChecked
                       _IsLastLockValue = .IsLastFilterCheckBox.IsChecked

                       ' The cleared controls are also locked read-only through the super-filter
                       ' permission, so they cannot be changed while the serial filter is in
                       ' force.
                       .AssetModelIDFilterComboBox.SelectedValue = Nothing
                       .ServiceContractIDFilterComboBox.SelectedValue = Nothing
                       .ServiceItemTypeIDFilterComboBox.SelectedValue = Nothing
                       .FailureCategoryIDFilterComboBox.SelectedValue = Nothing
                       .RepairSuccessYNAnswerIDFilterComboBox.SelectedValue = Nothing
                       .FilterAssetServiceItemStatusIDFilterComboBox.SelectedValue = Nothing
                       ' IsInStock is cleared before IsLast, which matches the IsLast handler's
                       ' rule that an unchecked IsLast also unchecks IsInStock.
                       .IsInStockFilterCheckBox.IsChecked = False
                       .IsLastFilterCheckBox.IsChecked = False
                       .AssetModelIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
                       .ServiceContractIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
                       .ServiceItemTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
                       .FailureCategoryIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
                       .RepairSuccessYNAnswerIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
                       .FilterAssetServiceItemStatusIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
                       .IsInStockFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
                       .IsLastFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly

                   End If
               End If


               'clear data
               Grid_DATA.CacheItem = Nothing

               'refresh if initialized
               If _cfg.IsInitialised Then
                   ' The rest is the shared pattern, so any serial edit discards grid data and
                   ' hides the content panel.
                   _cfg.IsFilterButtonClicked = False
                   _cfg.SetContentPanelVisibility(False)
               End If

               'refresh the state
               RefreshState()


                   End With

               Catch ex As ScreenDataException
                   _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
               Catch ex As Exception
                   _cfg.SetAbortAndClose(ex)
               Finally

                   If _cfg.IsAbortAndClose = True Then
                       MainForm.ScreenCriticalError(_cfg)
                   End If

               End Try
           End Sub
           ''' <summary>
           ''' The in-stock checkbox follows the shared pattern. Checking it is not blocked here
           ''' even when IsLast is unchecked.
           ''' </summary>
           Public Sub IsInStockFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)
               Try
                   With _cfg.Fields

               'Filter Button State
               'enable filter button if no inline validation errors
               If _cfg.DataBinder.Filters_IsValid Then
                   .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
               Else
                   .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
               End If


               'clear data
               Grid_DATA.CacheItem = Nothing

               'refresh if initialized
               If _cfg.IsInitialised Then
                   _cfg.IsFilterButtonClicked = False
                   _cfg.SetContentPanelVisibility(False)
               End If

               'refresh the state
               RefreshState()


                   End With

               Catch ex As ScreenDataException
                   _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
               Catch ex As Exception
                   _cfg.SetAbortAndClose(ex)
               Finally

                   If _cfg.IsAbortAndClose = True Then
                       MainForm.ScreenCriticalError(_cfg)
                   End If

               End Try
           End Sub
           ''' <summary>
           ''' The last checkbox follows the shared pattern and adds one dependency on IsInStock.
           ''' </summary>
           Public Sub IsLastFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)
               Try
                   With _cfg.Fields

               'Filter Button State
               'enable filter button if no inline validation errors
               If _cfg.DataBinder.Filters_IsValid Then
                   .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
               Else
                   .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
               End If


               'Handle Filter ComboBox cache dependancies
               If Not .IsLastFilterCheckBox.IsChecked Then
                   ' Unchecking IsLast always unchecks IsInStock; checking IsLast leaves IsInStock
                   ' as it is.
                   .IsInStockFilterCheckBox.IsChecked = False
               End If

               'clear data
               Grid_DATA.CacheItem = Nothing

               'refresh if initialized
               If _cfg.IsInitialised Then
                   _cfg.IsFilterButtonClicked = False
                   _cfg.SetContentPanelVisibility(False)
               End If

               'refresh the state
               RefreshState()


                   End With

               Catch ex As ScreenDataException
                   _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
               Catch ex As Exception
                   _cfg.SetAbortAndClose(ex)
               Finally

                   If _cfg.IsAbortAndClose = True Then
                       MainForm.ScreenCriticalError(_cfg)
                   End If

               End Try
           End Sub

           ''' <summary>
           ''' On leaving the From picker, a date outside the picker's MinValue to MaxValue range is
           ''' reported and cleared. Both bounds are checked in turn, and once the first check
           ''' clears the value, the IsNot Nothing guard skips the second. An empty value passes
           ''' both.
           ''' </summary>
           Public Sub ProcessedFromDateFilterDatePicker_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
               With _cfg.Fields
                   If .ProcessedFromDateFilterDatePicker.Value IsNot Nothing AndAlso .ProcessedFromDateFilterDatePicker.Value < .ProcessedFromDateFilterDatePicker.MinValue Then
                       ' The bound is shown in the message as day/month/year.
                       MessageboxHelper.ShowOK(String.Format("'Processed From' cannot be before {0:dd/MM/yyyy}", .ProcessedFromDateFilterDatePicker.MinValue))
                       .ProcessedFromDateFilterDatePicker.Value = Nothing
                   End If


           If .ProcessedFromDateFilterDatePicker.Value IsNot Nothing AndAlso .ProcessedFromDateFilterDatePicker.Value > .ProcessedFromDateFilterDatePicker.MaxValue Then
               MessageboxHelper.ShowOK(String.Format("'Processed From' cannot be after {0:dd/MM/yyyy}", .ProcessedFromDateFilterDatePicker.MaxValue))
               .ProcessedFromDateFilterDatePicker.Value = Nothing
           End If


               End With
           End Sub
           ''' <summary>
           ''' Same range check and clearing for the To picker, with its own MinValue and MaxValue.
           ''' </summary>
           Public Sub ProcessedToDateFilterDatePicker_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
               With _cfg.Fields
                   If .ProcessedToDateFilterDatePicker.Value IsNot Nothing AndAlso .ProcessedToDateFilterDatePicker.Value < .ProcessedToDateFilterDatePicker.MinValue Then
                       MessageboxHelper.ShowOK(String.Format("'Processed To' cannot be before {0:dd/MM/yyyy}", .ProcessedToDateFilterDatePicker.MinValue))
                       .ProcessedToDateFilterDatePicker.Value = Nothing
                   End If


           If .ProcessedToDateFilterDatePicker.Value IsNot Nothing AndAlso .ProcessedToDateFilterDatePicker.Value > .ProcessedToDateFilterDatePicker.MaxValue Then
               MessageboxHelper.ShowOK(String.Format("'Processed To' cannot be after {0:dd/MM/yyyy}", .ProcessedToDateFilterDatePicker.MaxValue))
               .ProcessedToDateFilterDatePicker.Value = Nothing
           End If


               End With
           End Sub


           ''' <summary>
           ''' Forgets the serial-number snapshot and unlocks the eight controls it governs without
           ''' changing their values. ClearFilterButton_Click calls it before it resets those
           ''' values, so the next serial text starts a fresh snapshot.
           ''' </summary>
           Friend Sub ResetSuperFilterValues()

               With _cfg.Fields

                   _isAssetSerialNoSuperFilterActive = False
                   _AssetModelIDLockValue = Nothing
                   _ServiceContractIDLockValue = Nothing
                   _ServiceItemTypeIDLockValue = Nothing
                   _FailureCategoryIDLockValue = Nothing
                   _RepairSuccessYNAnswerIDLockValue = Nothing
                   _FilterAssetServiceItemStatusIDLockValue = Nothing
                   ' Checkbox snapshots reset to False, the Boolean default.
                   _IsInStockLockValue = False
                   _IsLastLockValue = False
                   .AssetModelIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
                   .ServiceContractIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
                   .ServiceItemTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
                   .FailureCategoryIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
                   .RepairSuccessYNAnswerIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
                   .FilterAssetServiceItemStatusIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
                   .IsInStockFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
                   .IsLastFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
               End With

           End Sub


           ''' <summary>
           ''' Derives the screen state from the grid cache alone. HasNoGridData is True when the
           ''' cache is Nothing, which every filter change and both filter buttons cause, or when
           ''' its data is empty according to GeneralHelpers.IsEmpty.
           ''' </summary>
           Protected Function GetState() As State

               Dim f As Fields = _cfg.Fields


               'State is 'HasNoGridData' if no data loaded yet or the table contains no records
        Return New State(Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))

    End Function

           ''' <summary>
           ''' Recomputes the state and re-derives the state-driven permissions of the grid tab and
           ''' the export button.
           ''' </summary>
           Public Sub RefreshState()

               Try
                   With _cfg.Fields

                       ' State is recalculated on every call and kept in _currentState for
                       ' CurrentState.
                       _currentState = GetState()

           ' Resetting before the rules run means only the current state decides, so a Disabled
           ' set by an earlier call does not carry over once data has loaded.
           .GridTab.ControlPermissions.ResetState()
           .ExportAssetServiceItem_CodeAndFailureButton.ControlPermissions.ResetState()

           '(HasNoGridData)
           If _currentState.HasNoGridData Then
                      ' Export needs grid rows, so with no data it is disabled.
                      .ExportAssetServiceItem_CodeAndFailureButton.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
           End If

           'apply the rules	
           .ExportAssetServiceItem_CodeAndFailureButton.ControlPermissions.ApplyPermissionType()
           ' Apply runs after all rules are set, so each control is updated once per call. The
           ' grid tab has no state rule but is reset and applied alongside.
           .GridTab.ControlPermissions.ApplyPermissionType()
                   End With

               Catch ex As ScreenDataException
                   ' Errors while recomputing state abort the screen in the same way as in the
                   ' event handlers.
                   _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
               Catch ex As Exception
                   _cfg.SetAbortAndClose(ex)
               Finally

                   If _cfg.IsAbortAndClose = True Then
                       MainForm.ScreenCriticalError(_cfg)
                   End If

               End Try

           End Sub

   End Class

End Namespace
