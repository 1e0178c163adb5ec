Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace SalesOrderLine_RepatAssetDecisionInProgress.Details

  ''' <summary>
  ''' This holds the event handlers and the permission rules for the in-progress repat asset
  ''' decision screen. Control permissions are derived from a State snapshot taken by GetState.
  ''' </summary>
  Public Class BusinessLogic

#Region " Members "

    ' Variables for holding the screen state
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' This is set only by RefreshState, and it holds the snapshot from that call.
    ''' </summary>
    Private _currentState As State

    ' The current state
    Friend ReadOnly Property CurrentState() As State
      Get
        Return _currentState
      End Get
    End Property

#End Region

#Region " Constructor "

    ''' <summary>
    ''' The configuration gives access to the fields, data binder, custom methods and this logic
    ''' itself.
    ''' </summary>
    Public Sub New(config As Configuration)

      ' Instanciate the configuration 
      _cfg = config

    End Sub

#End Region

#Region " Subs "


#End Region

#Region " Event Handlers "


#Region " Screen Control Event Handlers "


#Region " Button Event Handlers "


    Public Sub VIEWSALESORDERLINE_REPATASSETDECISIONREVIEWBUTTON_Click(sender As System.Object, e As System.EventArgs)

      With _cfg.Fields

        ' This opens the review list pre-filtered to the current asset type, model and owner
        ' client, the current user and the system date, showing the last decision only.
        App.MainForm.OpenScreen(GetType(SalesOrderLine_RepatAssetDecisionReview.List.Configuration),
                                New SalesOrderLine_RepatAssetDecisionReview.List.SpawnParameters() With {.AssetModelID = _cfg.Fields.AssetModelIDFilterComboBox.SelectedValue,
                                                                                                         .AssetTypeID = _cfg.Fields.AssetTypeIDFilterComboBox.SelectedValue,
                                                                                                         .CompositeRepatAssetDecisionByUID = WFSV.CurrentUser.UserID,
                                                                                                         .CompositeRepatAssetDecisionDate = APSV.SysDate,
                                                                                                         .IsCompositeLastRepatAssetDecision = True,
                                                                                                         .OwnerClientID = _cfg.Fields.OwnerClientID
                                                                                                         },
                                False)


      End With

    End Sub

    Public Sub Main_ApplyAllButton_Click(sender As System.Object, e As System.EventArgs)

      With _cfg.Fields

        ' The Boolean result of ApplyAll is not used here. ApplyAll shows its own messages.
        _cfg.BusinessLogic.ApplyAll()

      End With

    End Sub

#End Region


#End Region

#Region " Key Event Handlers "


#Region " KeyDown "

    Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)

      Try

        ' Handle known function hotkeys
        With _cfg

          ' F7 Active control to next control
          If e.KeyCode = Keys.F7 Then

            ' F7 and F8 step focus forward and backward from the active control.
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

          ElseIf e.KeyCode = Keys.F8 Then

            ' F8 Active control to previous control
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

          ElseIf e.KeyCode = Keys.F12 Then ' Handle F12

            ' Set Tab Focus - Note Main, Attributes, Assets is purposely NOT translated as it is ALWAYS the base control
            If .Fields.Tabs.SelectedTab = "Main" Then

              ' Set focus to the save button
              _cfg.Fields.MainSaveButton.Select()

            End If

          ElseIf e.Alt And e.KeyCode = Keys.S Then ' Handle ALT+S

            ' Save
            If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

              ' Alt+S and Alt+C act only on the Main tab and only when the button is enabled, the
              ' same as clicking it.
              If .Fields.Tabs.SelectedTab = "Main" Then

                ' Set focus to the save button
                .Fields.MainSaveButton.Select()

                ' Save the screen
                .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)

              End If

            End If

          ElseIf e.KeyCode = Keys.F11 Then ' Handle F11

            ' Set Tab Focus - Note Main, Attributes, Assets is purposely NOT translated as it is ALWAYS the base control
            If .Fields.Tabs.SelectedTab = "Main" Then

              ' Set focus to the cancel button
              _cfg.Fields.MainCancelButton.Select()

            End If

          ElseIf e.Alt And e.KeyCode = Keys.C Then ' Handle ALT+C

            ' Cancel
            If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

              If .Fields.Tabs.SelectedTab = "Main" Then

                ' Set focus to the cancel button
                .Fields.MainCancelButton.Select()

                ' Cancel the screen
                .BusinessLogic.CancelButton_Click(Nothing, Nothing)

              End If

            End If

          ElseIf e.KeyCode = Keys.F4 Then ' Handle F4

            ' Expand / Collapse Filter Panel
            If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then

              ' A filter column width of 0 means the panel is collapsed, so F4 highlights expand.
              ' Otherwise it highlights collapse.
              _cfg.Fields.FilterPanelExpandButton.Highlight()

            Else

              _cfg.Fields.FilterPanelCollapseButton.Highlight()

            End If

          ElseIf e.Alt And e.KeyCode = Keys.F Then   ' Handle ALT+F

            ' Filter
            If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

              ' Set focus to the filter button
              .Fields.FilterPanelFilterButton.Select()

              ' Search for data
              .BusinessLogic.FilterButton_Click(Nothing, Nothing)

            End If

          ElseIf e.Alt And e.KeyCode = Keys.L Then   ' Handle ALT+L

            ' Clear
            If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

              ' Set focus to the clear button
              .Fields.FilterPanelClearButton.Select()

              ' Clear the filter controls back to default
              .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)

            End If

          End If

        End With


      Catch ex As ScreenDataException

        ' If we get a screen data exception, fail screen initialisation and let the user know what's happened 
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatAssetDecisionInProgress\SalesOrderLine_RepatAssetDecisionInProgress.Details\BusinessLogic.vb", "KeyDown")

      Catch ex As Exception

        ' If we get a general exception, fail screen initialisation and let the user know what's happened 
        _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatAssetDecisionInProgress\SalesOrderLine_RepatAssetDecisionInProgress.Details\BusinessLogic.vb", "KeyDown")

      Finally

        ' This is checked in Finally, so an abort flag set by any call inside the Try also takes
        ' the screen down.
        If _cfg.IsAbortAndClose Then

          ' Handle screen error 
          MainForm.ScreenCriticalError(_cfg)

        End If

      End Try

    End Sub

#End Region

#End Region

#Region " Grid Event Handlers "

#Region " Main Tab "

    Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)

      ' The grid is initialised lazily, on the first refresh only.
      If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
      _cfg.BusinessLogic.RefreshState_Grid()


      ' Data is reloaded on the first load, when the grid is dirty, or when the cached result set
      ' is invalid. Otherwise the cached rows are kept.
      If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
        _cfg.DataBinder.Refresh_Grid()
        _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
      End If


    End Sub

    Public Sub RefreshState_Grid()

      Try
        With _cfg.Fields

          ' The grid builds its own state snapshot here and does not update CurrentState.
          Dim gridState As State = GetState()

          ' Reset the control permission state for state independant properties
          .Grid.ControlPermissions.ResetState()
          Fields.Grid_Columns.ServiceContractID.ControlPermissions.ResetState()
          Fields.Grid_Columns.IsSelected.ControlPermissions.ResetState()

          ' Set the control permission state, using the current state as required
          If gridState.HasNoRepatAssetDecisionID Then .Grid.ControlPermissions.StatePermissionType = PermissionType.Readonly
          ' The whole grid stays read-only until a decision is chosen, because the row edits are
          ' made against that decision.
          If gridState.HasNoRepatAssetDecisionID Then Fields.Grid_Columns.ServiceContractID.ControlPermissions.StatePermissionType = PermissionType.Readonly
          If gridState.HasNoRepatAssetDecisionID Then Fields.Grid_Columns.IsSelected.ControlPermissions.StatePermissionType = PermissionType.Readonly
          ' The service contract column is disabled whenever the decision is not a transfer. This
          ' is set after the read-only rule, so Disabled wins when both apply.
          If gridState.RepatAssetHandlingDecisionID_IsNotTransfer Then Fields.Grid_Columns.ServiceContractID.ControlPermissions.StatePermissionType = PermissionType.Disabled

          ' Finally set the control permissionType based on the previously set state and dependency
          Fields.Grid_Columns.ServiceContractID.ControlPermissions.ApplyPermissionType()
          Fields.Grid_Columns.IsSelected.ControlPermissions.ApplyPermissionType()

        End With

      Catch ex As ScreenDataException

        ' If we get a screen data exception, fail screen initialisation and let the user know what's happened 
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatAssetDecisionInProgress\SalesOrderLine_RepatAssetDecisionInProgress.Details\BusinessLogic.vb", "RefreshState_Grid")

      Catch ex As Exception

        ' If we get a general exception, fail screen initialisation and let the user know what's happened 
        _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatAssetDecisionInProgress\SalesOrderLine_RepatAssetDecisionInProgress.Details\BusinessLogic.vb", "RefreshState_Grid")

      Finally

        If _cfg.IsAbortAndClose Then

          ' Handle screen error 
          MainForm.ScreenCriticalError(_cfg)

        End If

      End Try


    End Sub

    ''' <summary>
    ''' COLUMN_ISVALID is stored on the row itself so that Grid_IsValid can scan the data rows later
    ''' without revalidating each one.
    ''' </summary>
    Public Sub Grid_GridChanged(ByVal sender As System.Object, row As GridRow)

      ' Set IsValid Flag on the grid row
      If Not row Is Nothing Then row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)

      ' Set Control permissions
      Main_RefreshControlPermissions(UserInteractionType.None, _cfg.Fields.Grid.Name)

    End Sub

    Public Sub Grid_CellValueChanged(ByVal sender As System.Object, column As GridColumn, row As GridRow)

      With _cfg.Fields


        Grid_GridChanged(sender, row)

        ' Unticking IsSelected also clears COLUMN_HASCHANGED, so that row is no longer treated as
        ' changed.
        If column Is Fields.Grid_Columns.IsSelected Then

          If row.Value(Fields.Grid_Columns.IsSelected) = False Then row.Value(Fields.Grid_Columns.COLUMN_HASCHANGED) = False

        Else

          ' Editing any other column ticks IsSelected, so every edited row counts as selected.
          row.Value(Fields.Grid_Columns.IsSelected) = True

        End If

        ' When no row is left selected, the grid's dirty flag is dropped and the permissions are
        ' recomputed. The screen can then leave its modal state without a save or cancel.
        If GALROREN.Common.Helpers.GeneralHelpers.IsEmpty(GALROREN.Common.Helpers.GeneralHelpers.Filter(.Grid.Data, Fields.Grid_Columns.IsSelected.ColumnName, True)) Then
          .Grid.IsDirty = False
          _cfg.BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.None, .Grid.Name)
        End If

        Try

          ' Custom cell logic runs after the built-in selection handling. Its exceptions are
          ' logged here and never abort the screen.
          _cfg.CustomMethodResult = (_cfg.CustomMethods.Grid_CellValueChanged(sender, column, row))

          If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)

          If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)

        Catch ex As Exception

          ' Show error
          MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatAssetDecisionInProgress\SalesOrderLine_RepatAssetDecisionInProgress.Details\BusinessLogic.vb", "Grid_CellValueChanged")

        End Try

      End With
    End Sub

    Public Sub Grid_CellEditorInitialised(ByVal sender As System.Object, column As GridColumn, row As GridRow)

      With _cfg.Fields

        ' The service contract choices depend on the row, so the list is rebuilt each time that
        ' cell's editor opens.
        If column.ColumnName = Fields.Grid_Columns.ServiceContractID.ColumnName Then

          If row.Value(Fields.Grid_Columns.AssetTypeID) IsNot Nothing Then

            ' The contracts are filtered by the screen's ClientID and the row's asset type.
            Dim result = APSV.DataLayer.ServiceContract_SimpleList.Get(.ClientID, DirectCast(row.Value(Fields.Grid_Columns.AssetTypeID), Integer?), Nothing, Nothing, True, False, True, True)

            If Not result.Success Then
              Throw New ScreenDataException(result)
            End If

            .Grid.RebindCombo(result.Data)

          Else

            ' A row with no asset type gets an empty contract list, not the previous row's list.
            .Grid.RebindCombo(Nothing)

          End If
        End If

      End With
    End Sub

    Public Sub Grid_ButtonClick(ByVal sender As Object, buttonName As String, row As GridRow)

      With _cfg.Fields


        Select Case buttonName

          Case "GRID_VIEWACTIONTEXTBUTTON"

            Try

              _cfg.CustomMethodResult = (_cfg.CustomMethods.Grid_ViewActionTextButton_Click(sender, row))

              If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)

            Catch ex As Exception

              ' Show error
              MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatAssetDecisionInProgress\SalesOrderLine_RepatAssetDecisionInProgress.Details\BusinessLogic.vb", "Grid_ButtonClick")
              ' Failures in the custom view logic are logged and end the click. They do not close
              ' the screen.
              Return

            End Try

        End Select

      End With

    End Sub

    ''' <summary>
    ''' Only a click on the error button of a row with its error flag set shows a message.
    ''' </summary>
    Friend Sub Grid_RowClick(ByVal sender As System.Object, column As RalnoRo.WinForms.Controls.Grids.GridColumn, row As RalnoRo.WinForms.Controls.Grids.GridRow)

      With _cfg.Fields

        If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG)) Then

          ' A record error button row click has occured, show a message box with the error description text
          If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
            MessageBoxHelper.ShowOK(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT))
          Else
            ' An empty error text still gets a message, so the click never appears to do nothing.
            MessageBoxHelper.ShowOK("The error message could not be retrieved")
          End If

        End If


      End With

    End Sub

    ''' <summary>
    ''' A double-click acts as the view button when that button is enabled, or when it is read-only
    ''' and neither a data action nor modal.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(sender As System.Object, row As GridRow)

      With _cfg.Fields

        'Call a subroutine here to view or Edit 
        If (Fields.Grid_Columns.ViewActionTextButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled) OrElse
           (Fields.Grid_Columns.ViewActionTextButton.ControlPermissions.CurrentPermissionType = PermissionType.Readonly AndAlso
            Not Fields.Grid_Columns.ViewActionTextButton.IsDataAction AndAlso
            Not Fields.Grid_Columns.ViewActionTextButton.ControlPermissions.IsModal) Then

          Grid_ButtonClick(sender, "GRID_VIEWACTIONTEXTBUTTON", row)


        End If

      End With

    End Sub


#End Region

#End Region

#Region " Filter Event Handlers "


    Public Sub FilterButton_Click(sender As System.Object, e As System.EventArgs)

      With _cfg.Fields


        ' Clear result set ready for re-population
        Grid_DATA.CacheItem() = Nothing

        ' Denote the filters have been applied
        _cfg.IsFilterButtonClicked = True

        ' Refresh screen
        _cfg.Refresh()


      End With

    End Sub

    Public Sub ClearFilterButton_Click(sender As System.Object, e As System.EventArgs)

      With _cfg.Fields

        ' Clear result set ready for re-population
        Grid_DATA.CacheItem() = Nothing

        ' Reset navigation context to prevent spawn parameters being passed down to the grid
        _cfg.SpawnParameters = New SpawnParameters

        ' Reset the form controls
        .ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
        .AssetTypeIDFilterComboBox.SelectedValue = Nothing
        .AssetModelIDFilterComboBox.SelectedValue = Nothing
        .RepatAssetActionTextIDFilterComboBox.SelectedValue = Nothing


        ' Denote the filters have not been applied
        _cfg.IsFilterButtonClicked = False

        ' Refresh screen
        _cfg.Refresh()

      End With

    End Sub

    ''' <summary>
    ''' Collapsing moves focus to the first control of the content panel. The panel must contain at
    ''' least one control.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(sender As System.Object, e As System.EventArgs)

      ' Collapse filter panel
      App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

      ' Set focus to top left control (in this case the first filter on screen)
      _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)

    End Sub

    Public Sub ExpandFilterButton_Click(sender As System.Object, e As System.EventArgs)

      ' Expand filter panel
      App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

      ' Set focus to top left control (in this case the first filter on screen)
      _cfg.SelectFirstFilter()

    End Sub


    Public Sub ConsignmentClientIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

      Try

        ' The Filter button's enabled state is recomputed on every filter change from
        ' Filters_IsValid.
        With _cfg.Fields
          ' Set FilterPanelFilter Button Enabled state within SelectedValueChanged event handler
          If _cfg.DataBinder.Filters_IsValid Then

            ' All required filters entered, set button enabled
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

          Else

            ' Not all required filters entered, set button disabled
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled

          End If

          ' Clear result set ready for re-population
          Grid_DATA.CacheItem() = Nothing

          ' Deactivate filters if data has been loaded into the grid
          If _cfg.IsInitialised Then

            ' Denote the filters have not been applied
            _cfg.IsFilterButtonClicked = False

            ' Hide grid panel if data has shown
            _cfg.SetContentPanelVisibility(False)

          End If

          ' Custom logic for the ConsignmentClientIDFilterComboBox.SelectedValueChanged event handler
          _cfg.CustomMethodResult = (_cfg.CustomMethods.ConsignmentClientIDFilterComboBox_SelectedValueChanged(sender, e))

          If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)

          If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)


          RefreshState()
        End With

      Catch ex As ScreenDataException

        ' If we get a screen data exception, fail screen initialisation and let the user know what's happened 
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatAssetDecisionInProgress\SalesOrderLine_RepatAssetDecisionInProgress.Details\BusinessLogic.vb", "ConsignmentClientIDFilterComboBox_SelectedValueChanged")

      Catch ex As Exception

        ' If we get a general exception, fail screen initialisation and let the user know what's happened 
        _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatAssetDecisionInProgress\SalesOrderLine_RepatAssetDecisionInProgress.Details\BusinessLogic.vb", "ConsignmentClientIDFilterComboBox_SelectedValueChanged")

      Finally

        If _cfg.IsAbortAndClose Then

          ' Handle screen error 
          MainForm.ScreenCriticalError(_cfg)

        End If

      End Try

    End Sub

    Public Sub AssetTypeIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

      Try

        With _cfg.Fields
          ' Set FilterPanelFilter Button Enabled state within SelectedValueChanged event handler
          If _cfg.DataBinder.Filters_IsValid Then

            ' All required filters entered, set button enabled
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

          Else

            ' Not all required filters entered, set button disabled
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled

          End If

          ' Rebind parent-child combos (if necessary)...
          .AssetModelIDFilterComboBox.SelectedValue = Nothing

          ' With no asset type, the model combo is emptied and made read-only. A model cannot be
          ' chosen without its type.
          If .AssetTypeIDFilterComboBox.SelectedValue.HasValue Then

            FILTER_PANEL_DATA.AssetModelID_CACHEITEM = APSV.DATALAYER.AssetModel_RepatAssetDecisionInProgress.Get(.AssetTypeIDFilterComboBox.SelectedValue, .ClientID)

            If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then
              Throw New ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM)
            End If

            WFSV.IsSuppressEvents = True
            ' Events are suppressed only around Initialize. The dependency permission is set after
            ' the flag is cleared.
            .AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.AssetModel_RepatAssetDecisionInProgress.Fields.ASSETMODELID, GALROREN.Common.DAL.Silos.AssetModel_RepatAssetDecisionInProgress.Fields.ASSETMODELFULLNAME)
            WFSV.IsSuppressEvents = False
            .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

          Else

            .AssetModelIDFilterComboBox.Clear()
            .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Readonly

          End If


          .RepatAssetActionTextIDFilterComboBox.SelectedValue = Nothing

          ' The action text list is reloaded from the model as it stands after the clear above,
          ' together with the type. A type change therefore always narrows action texts by type
          ' alone.
          FILTER_PANEL_DATA.RepatAssetActionTextID_CACHEITEM = APSV.DATALAYER.SalesOrderLine_RepatAssetActionText.Get(.ClientID, .AssetModelIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue)

          If Not FILTER_PANEL_DATA.RepatAssetActionTextID_CACHEITEM.Success Then
            Throw New ScreenDataException(FILTER_PANEL_DATA.RepatAssetActionTextID_CACHEITEM)
          End If

          WFSV.IsSuppressEvents = True
          .RepatAssetActionTextIDFilterComboBox.Initialize(FILTER_PANEL_DATA.RepatAssetActionTextID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.SalesOrderLine_RepatAssetActionText.Fields.REPATASSETACTIONTEXTID, GALROREN.Common.DAL.Silos.SalesOrderLine_RepatAssetActionText.Fields.REPATASSETACTIONFULLTEXT)
          WFSV.IsSuppressEvents = False
          .RepatAssetActionTextIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled


          ' Clear result set ready for re-population
          Grid_DATA.CacheItem() = Nothing

          ' Deactivate filters if data has been loaded into the grid
          If _cfg.IsInitialised Then

            ' Denote the filters have not been applied
            _cfg.IsFilterButtonClicked = False

            ' Hide grid panel if data has shown
            _cfg.SetContentPanelVisibility(False)

          End If

          ' Custom logic for the AssetTypeIDFilterComboBox.SelectedValueChanged event handler
          _cfg.CustomMethodResult = (_cfg.CustomMethods.AssetTypeIDFilterComboBox_SelectedValueChanged(sender, e))

          If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)

          If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)


          RefreshState()
        End With

      Catch ex As ScreenDataException

        ' If we get a screen data exception, fail screen initialisation and let the user know what's happened 
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatAssetDecisionInProgress\SalesOrderLine_RepatAssetDecisionInProgress.Details\BusinessLogic.vb", "AssetTypeIDFilterComboBox_SelectedValueChanged")

      Catch ex As Exception

        ' If we get a general exception, fail screen initialisation and let the user know what's happened 
        _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatAssetDecisionInProgress\SalesOrderLine_RepatAssetDecisionInProgress.Details\BusinessLogic.vb", "AssetTypeIDFilterComboBox_SelectedValueChanged")

      Finally

        If _cfg.IsAbortAndClose Then

          ' Handle screen error 
          MainForm.ScreenCriticalError(_cfg)

        End If

      End Try

    End Sub

    Public Sub AssetModelIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

      Try
        With _cfg.Fields

          ' Set FilterPanelFilter Button Enabled state within SelectedValueChanged event handler
          If _cfg.DataBinder.Filters_IsValid Then

            ' All required filters entered, set button enabled
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

          Else

            ' Not all required filters entered, set button disabled
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled

          End If

          ' Rebind parent-child combos (if necessary)...
          .RepatAssetActionTextIDFilterComboBox.SelectedValue = Nothing

          ' A model change rebuilds only the action text list. The model does not affect the asset
          ' type.
          FILTER_PANEL_DATA.RepatAssetActionTextID_CACHEITEM = APSV.DATALAYER.SalesOrderLine_RepatAssetActionText.Get(.ClientID, .AssetModelIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue)

          If Not FILTER_PANEL_DATA.RepatAssetActionTextID_CACHEITEM.Success Then
            Throw New ScreenDataException(FILTER_PANEL_DATA.RepatAssetActionTextID_CACHEITEM)
          End If

          WFSV.IsSuppressEvents = True
          .RepatAssetActionTextIDFilterComboBox.Initialize(FILTER_PANEL_DATA.RepatAssetActionTextID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.SalesOrderLine_RepatAssetActionText.Fields.REPATASSETACTIONTEXTID, GALROREN.Common.DAL.Silos.SalesOrderLine_RepatAssetActionText.Fields.REPATASSETACTIONFULLTEXT)
          WFSV.IsSuppressEvents = False
          .RepatAssetActionTextIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled


          ' Clear result set ready for re-population
          Grid_DATA.CacheItem() = Nothing

          ' Deactivate filters if data has been loaded into the grid
          If _cfg.IsInitialised Then

            ' Denote the filters have not been applied
            _cfg.IsFilterButtonClicked = False

            ' Hide grid panel if data has shown
            _cfg.SetContentPanelVisibility(False)

          End If

          ' Custom logic for the AssetModelIDFilterComboBox.SelectedValueChanged event handler
          _cfg.CustomMethodResult = (_cfg.CustomMethods.AssetModelIDFilterComboBox_SelectedValueChanged(sender, e))

          If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)

          If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)

        End With

      Catch ex As ScreenDataException

        ' If we get a screen data exception, fail screen initialisation and let the user know what's happened 
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatAssetDecisionInProgress\SalesOrderLine_RepatAssetDecisionInProgress.Details\BusinessLogic.vb", "AssetModelIDFilterComboBox_SelectedValueChanged")

      Catch ex As Exception

        ' If we get a general exception, fail screen initialisation and let the user know what's happened 
        _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatAssetDecisionInProgress\SalesOrderLine_RepatAssetDecisionInProgress.Details\BusinessLogic.vb", "AssetModelIDFilterComboBox_SelectedValueChanged")

      Finally

        If _cfg.IsAbortAndClose Then

          ' Handle screen error 
          MainForm.ScreenCriticalError(_cfg)

        End If

      End Try

    End Sub

    Public Sub RepatAssetActionTextIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

      Try
        With _cfg.Fields

          ' Set FilterPanelFilter Button Enabled state within SelectedValueChanged event handler
          If _cfg.DataBinder.Filters_IsValid Then

            ' All required filters entered, set button enabled
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

          Else

            ' Not all required filters entered, set button disabled
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled

          End If


          ' Clear result set ready for re-population
          Grid_DATA.CacheItem() = Nothing

          ' Deactivate filters if data has been loaded into the grid
          If _cfg.IsInitialised Then

            ' Denote the filters have not been applied
            _cfg.IsFilterButtonClicked = False

            ' Hide grid panel if data has shown
            _cfg.SetContentPanelVisibility(False)

          End If

          ' Custom logic for the RepatAssetActionTextIDFilterComboBox.SelectedValueChanged event handler
          _cfg.CustomMethodResult = (_cfg.CustomMethods.RepatAssetActionTextIDFilterComboBox_SelectedValueChanged(sender, e))

          If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)

          If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)

          RefreshState()
        End With

      Catch ex As ScreenDataException

        ' If we get a screen data exception, fail screen initialisation and let the user know what's happened 
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatAssetDecisionInProgress\SalesOrderLine_RepatAssetDecisionInProgress.Details\BusinessLogic.vb", "RepatAssetActionTextIDFilterComboBox_SelectedValueChanged")

      Catch ex As Exception

        ' If we get a general exception, fail screen initialisation and let the user know what's happened 
        _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatAssetDecisionInProgress\SalesOrderLine_RepatAssetDecisionInProgress.Details\BusinessLogic.vb", "RepatAssetActionTextIDFilterComboBox_SelectedValueChanged")

      Finally

        If _cfg.IsAbortAndClose Then

          ' Handle screen error 
          MainForm.ScreenCriticalError(_cfg)

        End If

      End Try

    End Sub

#End Region

#Region " Field Event Handlers "

    Public Sub ClientID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

      Try

        ' Initialise parent-child combos based on data binding, and handle control and sub control state changes
        With _cfg.Fields


          ' The decision list is per client, so any decision picked under the old client is
          ' cleared before the reload.
          .RepatAssetDecisionIDComboBox.SelectedValue = Nothing

          ' With no client, the decision combo stays empty and read-only.
          If .ClientID.HasValue Then

            .RepatAssetDecisionIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

            SCREENDATA.RepatAssetDecisionIDComboBox_CACHEITEM = APSV.DATALAYER.RepatAssetDecision.Get(.ClientID)

            If Not SCREENDATA.RepatAssetDecisionIDComboBox_CACHEITEM.Success Then
              Throw New ScreenDataException(SCREENDATA.RepatAssetDecisionIDComboBox_CACHEITEM)
            End If

            WFSV.IsSuppressEvents = True
            .RepatAssetDecisionIDComboBox.Initialize(SCREENDATA.RepatAssetDecisionIDComboBox_CACHEITEM.Data, GALROREN.Common.DAL.Silos.RepatAssetDecision.Fields.REPATASSETDECISIONID, GALROREN.Common.DAL.Silos.RepatAssetDecision.Fields.REPATASSETDECISIONNAME)
            WFSV.IsSuppressEvents = False
          Else

            .RepatAssetDecisionIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Readonly

          End If


        End With
      Catch ex As ScreenDataException

        ' If we get a screen data exception, fail screen initialisation and let the user know what's happened 
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatAssetDecisionInProgress\SalesOrderLine_RepatAssetDecisionInProgress.Details\BusinessLogic.vb", "ClientID_TextChanged")

      Catch ex As Exception

        ' If we get a general exception, fail screen initialisation and let the user know what's happened 
        _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatAssetDecisionInProgress\SalesOrderLine_RepatAssetDecisionInProgress.Details\BusinessLogic.vb", "ClientID_TextChanged")

      Finally

        If _cfg.IsAbortAndClose Then

          ' Handle screen error 
          MainForm.ScreenCriticalError(_cfg)

        End If

      End Try

    End Sub

    Public Sub OwnerClientID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)


      Try

        ' Initialise parent-child combos based on data binding, and handle control and sub control state changes
        With _cfg.Fields


          ' The invoice group list depends on the owner client, so the old selection is cleared
          ' first.
          .ClientInvoiceGroupIDComboBox.SelectedValue = Nothing

          If .OwnerClientID.HasValue Then

            .ClientInvoiceGroupIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

            ' The second argument is True when the screen has no ClientID.
            SCREENDATA.ClientInvoiceGroupIDComboBox_CACHEITEM = APSV.DATALAYER.ClientInvoiceGroup.Get(.OwnerClientID, Not .ClientID.HasValue)

            If Not SCREENDATA.ClientInvoiceGroupIDComboBox_CACHEITEM.Success Then
              Throw New ScreenDataException(SCREENDATA.ClientInvoiceGroupIDComboBox_CACHEITEM)
            End If

            WFSV.IsSuppressEvents = True
            .ClientInvoiceGroupIDComboBox.Initialize(SCREENDATA.ClientInvoiceGroupIDComboBox_CACHEITEM.Data, GALROREN.Common.DAL.Silos.ClientInvoiceGroup.Fields.CLIENTINVOICEGROUPID, GALROREN.Common.DAL.Silos.ClientInvoiceGroup.Fields.CLIENTINVOICEGROUPNAME)
            WFSV.IsSuppressEvents = False
          Else

            .ClientInvoiceGroupIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Readonly

          End If


        End With
      Catch ex As ScreenDataException

        ' If we get a screen data exception, fail screen initialisation and let the user know what's happened 
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatAssetDecisionInProgress\SalesOrderLine_RepatAssetDecisionInProgress.Details\BusinessLogic.vb", "OwnerClientID_TextChanged")

      Catch ex As Exception

        ' If we get a general exception, fail screen initialisation and let the user know what's happened 
        _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatAssetDecisionInProgress\SalesOrderLine_RepatAssetDecisionInProgress.Details\BusinessLogic.vb", "OwnerClientID_TextChanged")

      Finally

        If _cfg.IsAbortAndClose Then

          ' Handle screen error 
          MainForm.ScreenCriticalError(_cfg)

        End If

      End Try

    End Sub

    Public Sub AssetModelID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

      Try

        ' Initialise parent-child combos based on data binding, and handle control and sub control state changes
        With _cfg.Fields

          ' Both branches clear the decision, so any change to the model, filled or emptied,
          ' clears it.
          If Not .AssetModelID.HasValue Then

            .RepatAssetDecisionIDComboBox.SelectedValue = Nothing

          End If


          If .AssetModelID.HasValue Then

            .RepatAssetDecisionIDComboBox.SelectedValue = Nothing

          End If


        End With
      Catch ex As ScreenDataException

        ' If we get a screen data exception, fail screen initialisation and let the user know what's happened 
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatAssetDecisionInProgress\SalesOrderLine_RepatAssetDecisionInProgress.Details\BusinessLogic.vb", "AssetModelID_TextChanged")

      Catch ex As Exception

        ' If we get a general exception, fail screen initialisation and let the user know what's happened 
        _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatAssetDecisionInProgress\SalesOrderLine_RepatAssetDecisionInProgress.Details\BusinessLogic.vb", "AssetModelID_TextChanged")

      Finally

        If _cfg.IsAbortAndClose Then

          ' Handle screen error 
          MainForm.ScreenCriticalError(_cfg)

        End If

      End Try

    End Sub

    Public Sub AssetTypeID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

      Try

        ' Initialise parent-child combos based on data binding, and handle control and sub control state changes
        With _cfg.Fields

          ' As with the model, any change to the asset type clears the decision.
          If Not .AssetTypeID.HasValue Then

            .RepatAssetDecisionIDComboBox.SelectedValue = Nothing

          End If


          If .AssetTypeID.HasValue Then

            .RepatAssetDecisionIDComboBox.SelectedValue = Nothing

          End If


        End With
      Catch ex As ScreenDataException

        ' If we get a screen data exception, fail screen initialisation and let the user know what's happened 
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatAssetDecisionInProgress\SalesOrderLine_RepatAssetDecisionInProgress.Details\BusinessLogic.vb", "AssetTypeID_TextChanged")

      Catch ex As Exception

        ' If we get a general exception, fail screen initialisation and let the user know what's happened 
        _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatAssetDecisionInProgress\SalesOrderLine_RepatAssetDecisionInProgress.Details\BusinessLogic.vb", "AssetTypeID_TextChanged")

      Finally

        If _cfg.IsAbortAndClose Then

          ' Handle screen error 
          MainForm.ScreenCriticalError(_cfg)

        End If

      End Try

    End Sub

    Public Sub RepatAssetActionTextID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

      Try

        ' Initialise parent-child combos based on data binding, and handle control and sub control state changes
        With _cfg.Fields

          ' Any change to the action text also clears the decision.
          If Not .RepatAssetActionTextID.HasValue Then

            .RepatAssetDecisionIDComboBox.SelectedValue = Nothing

          End If


          If .RepatAssetActionTextID.HasValue Then

            .RepatAssetDecisionIDComboBox.SelectedValue = Nothing

          End If


        End With
      Catch ex As ScreenDataException

        ' If we get a screen data exception, fail screen initialisation and let the user know what's happened 
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatAssetDecisionInProgress\SalesOrderLine_RepatAssetDecisionInProgress.Details\BusinessLogic.vb", "RepatAssetActionTextID_TextChanged")

      Catch ex As Exception

        ' If we get a general exception, fail screen initialisation and let the user know what's happened 
        _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatAssetDecisionInProgress\SalesOrderLine_RepatAssetDecisionInProgress.Details\BusinessLogic.vb", "RepatAssetActionTextID_TextChanged")

      Finally

        If _cfg.IsAbortAndClose Then

          ' Handle screen error 
          MainForm.ScreenCriticalError(_cfg)

        End If

      End Try

    End Sub

    Public Sub ClientInvoiceGroupTypeIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

      Try

        With _cfg.Fields

          ' Set Is Invoice Group from Invoice Group Type flags
          If .ClientInvoiceGroupTypeIDComboBox.SelectedValue IsNot Nothing Then
            ' IsInvoiceGroup is copied from the chosen type's ISINVOICEGROUP flag. With no type it
            ' is False, and the invoice group becomes optional.
            .IsInvoiceGroup = APSV.DataLayer.ClientInvoiceGroupType.Get(.ClientInvoiceGroupTypeIDComboBox.SelectedValue, False).GetSingleValue(Of Boolean)(Silos.ClientInvoiceGroupType.Fields.ISINVOICEGROUP)
          Else
            .IsInvoiceGroup = False
          End If

          ' This is called directly so the label and state follow the new IsInvoiceGroup value
          ' straight away.
          IsInvoiceGroup_TextChanged(sender, e)

          Main_RefreshControlPermissions(Nothing)

          RefreshState()
        End With

      Catch ex As ScreenDataException

        ' If we get a screen data exception, fail screen initialisation and let the user know what's happened 
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatAssetDecisionInProgress\SalesOrderLine_RepatAssetDecisionInProgress.Details\BusinessLogic.vb", "ClientInvoiceGroupTypeIDComboBox_SelectedValueChanged")

      Catch ex As Exception

        ' If we get a general exception, fail screen initialisation and let the user know what's happened 
        _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatAssetDecisionInProgress\SalesOrderLine_RepatAssetDecisionInProgress.Details\BusinessLogic.vb", "ClientInvoiceGroupTypeIDComboBox_SelectedValueChanged")

      Finally

        If _cfg.IsAbortAndClose Then

          ' Handle screen error 
          MainForm.ScreenCriticalError(_cfg)

        End If

      End Try

    End Sub


    Public Sub IsInvoiceGroup_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

      Try

        With _cfg.Fields

          If .IsInvoiceGroup Then

            ' The asterisk marks the invoice group as required. Main_IsValid enforces this only
            ' while IsInvoiceGroup is True.
            .ClientInvoiceGroupIDComboBox_Label.Caption = "Invoice Group: *"
          Else

            .ClientInvoiceGroupIDComboBox_Label.Caption = "Invoice Group: "
          End If

          RefreshState()

        End With
      Catch ex As ScreenDataException

        ' If we get a screen data exception, fail screen initialisation and let the user know what's happened 
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatAssetDecisionInProgress\SalesOrderLine_RepatAssetDecisionInProgress.Details\BusinessLogic.vb", "IsInvoiceGroup_TextChanged")

      Catch ex As Exception

        ' If we get a general exception, fail screen initialisation and let the user know what's happened 
        _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatAssetDecisionInProgress\SalesOrderLine_RepatAssetDecisionInProgress.Details\BusinessLogic.vb", "IsInvoiceGroup_TextChanged")

      Finally

        If _cfg.IsAbortAndClose Then

          ' Handle screen error 
          MainForm.ScreenCriticalError(_cfg)

        End If

      End Try

    End Sub

    Public Sub ClientInvoiceGroupIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

      Try

        With _cfg.Fields

          ' The invoice group selection can decide whether the main record is valid, so the Save
          ' button is recomputed.
          Main_RefreshControlPermissions(Nothing)

        End With

      Catch ex As ScreenDataException

        ' If we get a screen data exception, fail screen initialisation and let the user know what's happened 
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatAssetDecisionInProgress\SalesOrderLine_RepatAssetDecisionInProgress.Details\BusinessLogic.vb", "ClientInvoiceGroupIDComboBox_SelectedValueChanged")

      Catch ex As Exception

        ' If we get a general exception, fail screen initialisation and let the user know what's happened 
        _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatAssetDecisionInProgress\SalesOrderLine_RepatAssetDecisionInProgress.Details\BusinessLogic.vb", "ClientInvoiceGroupIDComboBox_SelectedValueChanged")

      Finally

        If _cfg.IsAbortAndClose Then

          ' Handle screen error 
          MainForm.ScreenCriticalError(_cfg)

        End If

      End Try

    End Sub


    Public Sub RepatAssetDecisionIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

      Try

        With _cfg.Fields

          ' Invoice group and type only apply to transfer decisions, so both are cleared whenever
          ' the decision changes.
          .ClientInvoiceGroupIDComboBox.SelectedValue = Nothing
          .ClientInvoiceGroupTypeIDComboBox.SelectedValue = Nothing
          Main_RefreshControlPermissions(Nothing)


          RefreshState()

          ' Controls custom logic for the RepatAssetDecisionIDComboBox.SelectedValueChanged event handler
          _cfg.CustomMethodResult = (_cfg.CustomMethods.RepatAssetDecisionIDComboBox_SelectedValueChanged(sender, e))

          If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)

          If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)

        End With

      Catch ex As ScreenDataException

        ' If we get a screen data exception, fail screen initialisation and let the user know what's happened 
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatAssetDecisionInProgress\SalesOrderLine_RepatAssetDecisionInProgress.Details\BusinessLogic.vb", "RepatAssetDecisionIDComboBox_SelectedValueChanged")

      Catch ex As Exception

        ' If we get a general exception, fail screen initialisation and let the user know what's happened 
        _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatAssetDecisionInProgress\SalesOrderLine_RepatAssetDecisionInProgress.Details\BusinessLogic.vb", "RepatAssetDecisionIDComboBox_SelectedValueChanged")

      Finally

        If _cfg.IsAbortAndClose Then

          ' Handle screen error 
          MainForm.ScreenCriticalError(_cfg)

        End If

      End Try

    End Sub


#End Region

#Region " Main Tab "

    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

      With _cfg.Fields

        ' The screen counts as modal, meaning there is unsaved work, when either the data binder
        ' or the grid is dirty.
        Dim screenIsModal = _cfg.DataBinder.IsDirty
        If _cfg.Fields.Grid.IsDirty Then screenIsModal = True
        Dim screenIsValid = True
        ' Static in an instance method keeps one value per screen instance across calls. It starts
        ' False, so the first call on a non-modal screen skips the lock-down block.
        Static wasModal As Boolean

        If Not Main_IsValid() Then

          ' PARENT is invalid
          screenIsValid = False

        End If

        If Not (Grid_IsValid()) Then

          ' Any CHILD tab in invalid 
          screenIsValid = False

        End If

        ' The app-wide lock-down runs only when the modal state flips. Repeated calls with the
        ' same state leave the menus, other windows and filter controls alone.
        If screenIsModal <> wasModal Then

          Dim windowPermissionType As PermissionType
          Dim optionPermissionType As PermissionType

          ' Track the modal state to process only once
          wasModal = screenIsModal

          ' Set the modal application wide
          App.MainForm.IsModal = screenIsModal

          ' If MODAL then prevent access to control windows i.e. menu, toolbars, option buttons, other windows on screen...
          ' IF NOT then enable the windows 
          If screenIsModal Then
            ' While modal, the menus, other windows and filter combos go read-only, and the option
            ' buttons are disabled. The user then cannot leave or refilter with edits pending.
            windowPermissionType = PermissionType.Readonly
            optionPermissionType = PermissionType.Disabled
          Else
            windowPermissionType = PermissionType.Enabled
            optionPermissionType = PermissionType.Enabled
          End If

          ' The other windows and both menus follow the same permission as the filter combos.
          App.MainForm.SetNonActiveWindows(windowPermissionType)
          App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = windowPermissionType
          App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = windowPermissionType

          ' Prevent the filter panel controls being interacted with when record is being edited
          .ConsignmentClientIDFilterComboBox.ControlPermissions.ModalPermissionType = windowPermissionType
          .AssetTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = windowPermissionType
          .AssetModelIDFilterComboBox.ControlPermissions.ModalPermissionType = windowPermissionType
          .RepatAssetActionTextIDFilterComboBox.ControlPermissions.ModalPermissionType = windowPermissionType

          ' Prevent the filter panel buttons being interacted with when record is being edited
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = optionPermissionType
          .FilterPanelClearButton.ControlPermissions.ModalPermissionType = optionPermissionType


          ' SCREEN SPECIFIC
          .ViewSalesOrderLine_RepatAssetDecisionReviewButton.ControlPermissions.ModalPermissionType = optionPermissionType
          ' Apply All and the review button are disabled while modal, so neither can run with
          ' unsaved grid edits.
          .Main_ApplyAllButton.ControlPermissions.ModalPermissionType = optionPermissionType


          ' Set the modal property on the grid (disables the filter / sort buttons)
          Fields.Grid_Columns.ViewActionTextButton.ControlPermissions.ModalPermissionType = windowPermissionType

        End If


        ' Enable the save option button IF THE SCREEN IS VALID AND IF THE SCREEN IS MODAL...
        ' i.e. if screen is modal populate has occured and the screen is valid...
        If screenIsModal AndAlso screenIsValid Then

          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

        Else

          ' DISABLE in all other circumstances
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled

        End If

        ' Enable the cancel button if screen is modal or no record is loaded...
        If screenIsModal OrElse Not .ClientID.HasValue Then

          .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

        Else

          ' DISABLE in all other circumstances
          .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled

        End If

        ' Changed to grid row based validation
        .Grid.ApplyPermissionType()

      End With

    End Sub

    Public Function Main_IsValid() As Boolean

      With _cfg.Fields

        ' The decision is always required. An invoice group is required only when the chosen type
        ' is an invoice group.
        If (.IsInvoiceGroup _
        AndAlso .ClientInvoiceGroupIDComboBox.SelectedValue Is Nothing) _
        OrElse (.RepatAssetDecisionIDComboBox.SelectedValue Is Nothing) Then

          Return False

        Else

          Return True

        End If

      End With

    End Function

    Public Function Grid_IsValid() As Boolean

      Dim isNotValid As Boolean
      With _cfg.Fields

        ' Validation is skipped entirely, and the grid passes, when the grid is disabled or has no
        ' data.
        If Not .Grid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled AndAlso
            Not .Grid.Data Is Nothing Then
          ' Any data row whose COLUMN_ISVALID is not True makes the whole grid invalid.
          isNotValid = .Grid.Data.AsEnumerable().Any(Function(row) Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName))

          ' No errors in record (loaded from dB) so check any added/edited record

          If Not isNotValid AndAlso .Grid.IsDirty() Then
            ' If every stored row is valid but the grid is dirty, the result depends only on the
            ' current row, including a new uncommitted one.
            Dim row = .Grid.CurrentRow(True)
            Return Grid_RowIsValid(row)
          End If

        End If

        Return Not isNotValid

      End With

    End Function

    Public Function Grid_RowIsValid(row As GridRow) As Boolean

      With _cfg.Fields

        ' The only row-level rule is presence. Any row that exists is valid; Nothing means there
        ' is no record.
        If row Is Nothing Then
          ' No records
          Return False

        Else

          Return True

        End If

      End With

    End Function

#End Region

#End Region

#Region " Protected Methods "

    ''' <summary>
    ''' The final flag is True when no decision is selected or the selected decision's ISTRANSFER is
    ''' not exactly True. OrElse means SelectedDataRow is only read once a decision has been picked.
    ''' </summary>
    Protected Function GetState() As State

      With _cfg.Fields

        ' Return state
        Return New State(Not .ClientID.HasValue,
                         .ClientID.HasValue,
                         Not .ConsignmentClientIDFilterComboBox.SelectedValue.HasValue,
                         Not .OwnerClientID.HasValue,
                         Not .RepatAssetDecisionIDComboBox.SelectedValue.HasValue,
                         _cfg.Fields.Grid.IsDirty,
                         ExactMatch(.IsInvoiceGroup, False),
                         Not .RepatAssetDecisionIDComboBox.SelectedValue.HasValue OrElse
                         Not ExactMatch(.RepatAssetDecisionIDComboBox.SelectedDataRow.Field(Of Boolean)(Silos.RepatAssetDecision.Fields.ISTRANSFER), True)
                         )

      End With

    End Function

    Public Sub RefreshState()

      Try

        With _cfg.Fields

          ' Record the current state
          _currentState = GetState()


          ' Reset the control permission state for state independant properties
          .MainTab.ControlPermissions.ResetState()
          .ClientInvoiceGroupTypeIDComboBox.ControlPermissions.ResetState()
          .ClientInvoiceGroupIDComboBox.ControlPermissions.ResetState()
          .RepatAssetDecisionIDComboBox.ControlPermissions.ResetState()
          .ConsignmentClientIDFilterComboBox.ControlPermissions.ResetState()
          .AssetTypeIDFilterComboBox.ControlPermissions.ResetState()
          .AssetModelIDFilterComboBox.ControlPermissions.ResetState()
          .RepatAssetActionTextIDFilterComboBox.ControlPermissions.ResetState()
          .ViewSalesOrderLine_RepatAssetDecisionReviewButton.ControlPermissions.ResetState()
          .Main_ApplyAllButton.ControlPermissions.ResetState()

          ' Set the control permission state, using the current state as required
          If _currentState.HasNoConsignmentClientIDFilter Then .ClientInvoiceGroupIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Readonly
          If _currentState.HasNoOwnerClientID Then .ClientInvoiceGroupIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Readonly

          If _currentState.IsNotInvoiceGroup Then .ClientInvoiceGroupIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Readonly

          If _currentState.RepatAssetHandlingDecisionID_IsNotTransfer Then .ClientInvoiceGroupIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Readonly

          ' The invoice group type follows the same rules, except that it stays editable for a
          ' non-invoice-group type. It has to, because choosing the type is what sets
          ' IsInvoiceGroup.
          If _currentState.HasNoConsignmentClientIDFilter Then .ClientInvoiceGroupTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Readonly

          If _currentState.HasNoOwnerClientID Then .ClientInvoiceGroupTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Readonly

          If _currentState.RepatAssetHandlingDecisionID_IsNotTransfer Then .ClientInvoiceGroupTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Readonly

          If _currentState.HasNoOwnerClientID Then .RepatAssetDecisionIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Readonly


          ' While grid rows are being edited, the decision and all filters are locked. Pending row
          ' edits then cannot end up under a different filter or decision.
          If _currentState.IsGridDirty Then .RepatAssetDecisionIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Readonly

          If _currentState.IsGridDirty Then .ConsignmentClientIDFilterComboBox.ControlPermissions.StatePermissionType = PermissionType.Readonly

          If _currentState.IsGridDirty Then .AssetTypeIDFilterComboBox.ControlPermissions.StatePermissionType = PermissionType.Readonly

          If _currentState.IsGridDirty Then .AssetModelIDFilterComboBox.ControlPermissions.StatePermissionType = PermissionType.Readonly

          If _currentState.IsGridDirty Then .RepatAssetActionTextIDFilterComboBox.ControlPermissions.StatePermissionType = PermissionType.Readonly


          ' The review button is disabled when the first state flag is set.
          If _currentState.Add Then .ViewSalesOrderLine_RepatAssetDecisionReviewButton.ControlPermissions.StatePermissionType = PermissionType.Disabled

          ' Apply All needs both an owner client and a decision, because the bulk call writes the
          ' decision for that client's lines.
          If _currentState.HasNoOwnerClientID Then .Main_ApplyAllButton.ControlPermissions.StatePermissionType = PermissionType.Disabled

          If _currentState.HasNoRepatAssetDecisionID Then .Main_ApplyAllButton.ControlPermissions.StatePermissionType = PermissionType.Disabled


          ' Finally set the control permissionType based on the previously set state and dependency
          ' Recursively reapply sub tab permissions
          .ClientInvoiceGroupTypeIDComboBox.ControlPermissions.ApplyPermissionType()
          .ClientInvoiceGroupIDComboBox.ControlPermissions.ApplyPermissionType()
          .RepatAssetDecisionIDComboBox.ControlPermissions.ApplyPermissionType()
          .ConsignmentClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
          .AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
          .AssetModelIDFilterComboBox.ControlPermissions.ApplyPermissionType()
          .RepatAssetActionTextIDFilterComboBox.ControlPermissions.ApplyPermissionType()
          .ViewSalesOrderLine_RepatAssetDecisionReviewButton.ControlPermissions.ApplyPermissionType()
          .Main_ApplyAllButton.ControlPermissions.ApplyPermissionType()
          ' The tab is applied last, after its child controls.
          .MainTab.ControlPermissions.ApplyPermissionType()

        End With

      Catch ex As ScreenDataException

        ' If we get a screen data exception, fail screen initialisation and let the user know what's happened 
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatAssetDecisionInProgress\SalesOrderLine_RepatAssetDecisionInProgress.Details\BusinessLogic.vb", "RefreshState")

      Catch ex As Exception

        ' If we get a general exception, fail screen initialisation and let the user know what's happened 
        _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatAssetDecisionInProgress\SalesOrderLine_RepatAssetDecisionInProgress.Details\BusinessLogic.vb", "RefreshState")

      Finally

        If _cfg.IsAbortAndClose Then

          ' Handle screen error 
          MainForm.ScreenCriticalError(_cfg)

        End If

      End Try

    End Sub

#End Region

#Region " Screen Buttons "

    'Save Button
    Public Sub MainSaveButton_Click(sender As System.Object, e As System.EventArgs)

      Dim recordSaved As Boolean = True
      Dim gridSaved As Boolean = True

      With _cfg.Fields

        ' Save button enabled
        If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

          Try

            ' Execute any pre-save custom code for the MainSaveButton.Click event handler
            _cfg.CustomMethodResult = (_cfg.CustomMethods.Main_PreSave(sender, e))

            ' If pre-save tasks unsuccesful, abort
            If Not _cfg.CustomMethodResult.Success Then
              ' If pre-save method fails with or without a message, skip the save and exit without further action
              If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
              Return
            End If

          Catch ex As Exception

            ' Show error
            MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatAssetDecisionInProgress\SalesOrderLine_RepatAssetDecisionInProgress.Details\BusinessLogic.vb", "MainSaveButton_Click")
            Return

          End Try


          ' recordSaved is never set to False in this method, so the grid save always runs once
          ' the pre-save step succeeds.
          If recordSaved Then

            ' Save the Grid 

            If gridSaved Then
              gridSaved = _cfg.DataBinder.Grid_Save()
            End If

            If .Grid.HasError Then
              ' For example, an ErrorCount of 3 gives "3 record(s) could not be saved. ...". The
              ' message is cleared when no row has an error, so an old error text does not
              ' survive.
              .Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
            Else
              .Grid.SaveErrorMessage = Nothing
            End If

          End If


          ' Post-save custom code runs even when the grid save failed, and it is told recordSaved.
          ' If it throws, the method returns before any refresh.
          Try

            ' Execute any post-save custom code for the MainSaveButton.Click event handler
            _cfg.CustomMethodResult = (_cfg.CustomMethods.Main_PostSave(sender, e, recordSaved))


            ' Check post-save task response
            If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)

          Catch ex As Exception

            ' Show error
            MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatAssetDecisionInProgress\SalesOrderLine_RepatAssetDecisionInProgress.Details\BusinessLogic.vb", "MainSaveButton_Click")
            Return

          End Try

          ' A full refresh happens only when the grid saved. Otherwise only the grid is reloaded,
          ' so the rows that failed can show their error icons and the summary message is shown.
          If recordSaved And gridSaved Then
            ' Refresh all screen tabs with new data (even if error encountered in a tab)                
            _cfg.Refresh()
          ElseIf recordSaved Then
            _cfg.DataBinder.Refresh_Grid()
            If .Grid.HasError Then
              MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage)
            End If
          End If

        End If


      End With

    End Sub


    Public Sub CancelButton_Click(sender As System.Object, e As System.EventArgs)

      With _cfg.Fields

        ' On first save/new record, close entire screen as user could create multiple common records (e.g. Job or Condition) to get to this point 
        If Not .ClientID.HasValue Then

          _cfg.DataBinder.IsDirty = False
          .Grid.IsDirty = False
          Main_RefreshControlPermissions(UserInteractionType.Cancel)
          MainForm.CloseScreen(_cfg)

        Else

          ' Otherwise the grid counters are reset and every tab is reloaded from stored data,
          ' which discards the edits.
          .Grid.ResetCounts()

          ' Refresh all screen tabs with existing data
          _cfg.Refresh()

        End If


      End With

    End Sub

#End Region

#Region " Miscellaneous "

    Friend Sub Grid_Leave(sender As System.Object, e As System.EventArgs)

      With _cfg.Fields

        ' When the grid is invalid on leaving, a new row that was never committed is removed. An
        ' invalid existing row is left in place.
        If Not Grid_IsValid() Then

          ' If the current record being edited is not valid then remove the record...
          If .Grid.CurrentRow(False) IsNot Nothing AndAlso .Grid.CurrentRow(False).IsNewRow Then
            ' Remove the row as it has not yet been committed to the row collection
            .Grid.DeleteCurrentRow()
          End If

        End If

      End With

    End Sub

    ''' <summary>
    ''' ApplyAll writes the selected decision to every line that matches the current filters in a
    ''' single data-layer call. It does not go through the grid, and unsaved grid edits are not part
    ''' of it.
    ''' </summary>
    Friend Function ApplyAll() As Boolean

      With _cfg.Fields
        Dim scrOK = True

        Dim result As ProcResult
        Dim customResult As ICustomMethodResult

        ' Execute any pre-save custom code for the MainSaveButton.Click event handler
        customResult = _cfg.CustomMethods.Main_PreSave(Nothing, Nothing)

        ' If pre-save tasks unsuccesful, abort
        If Not customResult.Success Then
          scrOK = False
          ' If pre-save method fails with or without a message, skip the save and exit without further action
          If customResult.HasMessage Then MessageBoxHelper.ShowOK(customResult.UserMessage)
          Return False
        End If

        ' The filter combo values select which lines are updated. Decision, invoice group and
        ' invoice group type are the values written. A filter left empty is passed as Nothing.
        result = APSV.DataLayer.SalesOrderLine_RepatAssetDecision.Execute(.AssetModelIDFilterComboBox.SelectedValue,
                                                                          .AssetTypeIDFilterComboBox.SelectedValue,
                                                                          .ClientID,
                                                                          .RepatAssetActionTextIDFilterComboBox.SelectedValue,
                                                                          .RepatAssetDecisionIDComboBox.SelectedValue,
                                                                          Nothing,
                                                                          Nothing,
                                                                          .ClientInvoiceGroupIDComboBox.SelectedValue,
                                                                          .ClientInvoiceGroupTypeIDComboBox.SelectedValue,
                                                                          .ConsignmentClientIDFilterComboBox.SelectedValue
                                                                          )

        If Not result.Success Then
          scrOK = False
          ' Validation failures are only shown to the user. Any other failure is also logged
          ' before the message.
          If result.IsNotValidation Then
            MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_RepatAssetDecisionInProgress\SalesOrderLine_RepatAssetDecisionInProgress.Details\BusinessLogic.vb", "ApplyAll")
          End If

          MessageBoxHelper.ShowOK(result.UserErrorMessage())

          Return False

        End If


        ' These three follow-up steps each run even if an earlier one failed, because the apply
        ' has already succeeded by this point. A failure in any of them only turns the return
        ' value to False.
        customResult = _cfg.CustomMethods.ConfirmTransferSalesOrders(Nothing, Nothing)

        If Not customResult.Success Then
          scrOK = False
          If customResult.HasMessage Then MessageBoxHelper.ShowOK(customResult.UserMessage)
        End If

        customResult = _cfg.CustomMethods.HideScreenWindow(Nothing, Nothing)

        If Not customResult.Success Then
          scrOK = False
          If customResult.HasMessage Then MessageBoxHelper.ShowOK(customResult.UserMessage)
        End If

        customResult = _cfg.CustomMethods.ViewSalesOrderLine_RepatAssetDecision(Nothing, Nothing)

        If Not customResult.Success Then
          scrOK = False
          If customResult.HasMessage Then MessageBoxHelper.ShowOK(customResult.UserMessage)
        End If

        ' False means the apply failed or at least one follow-up step failed. The bulk update
        ' itself is not undone.
        Return scrOK

      End With

    End Function

#End Region

  End Class

End Namespace
