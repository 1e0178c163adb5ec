' Handles grid clicks and tab filter changes on the client details screen. Clicking the error
' button in any of the four asset grids shows that row's stored error text in a message box.
' Double-clicking a contact row reuses the edit button's handler when its permissions allow it.
' Each filter handler raises the tab filter event tally, clears the affected grid's cached data,
' lowers the tally and then calls that tab's refresh method. The two asset type combo handlers
' also reload the dependent model group combo box first, and every filter handler sends failures
' to SetAbortAndClose and checks the abort flag in Finally.
Imports RalnoRo.WinForms.Structures

Imports GALROREN.Common
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Main.Screens.Client.Details.Fields
Imports GALROREN.Main.Screens.Client.Details.Grids
Imports GALROREN.Main.Screens.Client.Details.Tabs

Namespace Client.Details

  Partial Public Class BusinessLogic

#Region "Control Events"

    ''' <summary>
    ''' Acts only when the clicked column is the error button and the row's error flag is true;
    ''' clicks on any other column do nothing. An empty error text falls back to a generic message,
    ''' so the user always gets a dialog once the flag is set.
    ''' </summary>
    Friend Sub ModelGroup_ForeignAssetGrid_RowClick(sender As Object,
                                                column As RalnoRo.WinForms.Controls.Grids.GridColumn,
                                                row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        ' AndAlso short-circuits, so the error flag is converted with CBool only for clicks on the
        ' error button column.
        If column.Equals(ModelGroup_ForeignAssetGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(ModelGroup_ForeignAssetGrid_Columns.COLUMN_ERRORFLAG)) Then
          If row.Value(ModelGroup_ForeignAssetGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(CStr(row.Value(ModelGroup_ForeignAssetGrid_Columns.COLUMN_ERRORTEXT)))
          Else
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("The error message could not be retrieved")
          End If
        End If
      End With
    End Sub

    ''' <summary>
    ''' Same error-button behaviour as the model group foreign asset grid, keyed to this grid's own
    ''' column definitions.
    ''' </summary>
    Friend Sub ModelGroupItem_ForeignAssetGrid_RowClick(sender As Object,
                                                        column As RalnoRo.WinForms.Controls.Grids.GridColumn,
                                                        row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        ' The flag column is read only after the column match succeeds.
        If column.Equals(ModelGroupItem_ForeignAssetGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(ModelGroupItem_ForeignAssetGrid_Columns.COLUMN_ERRORFLAG)) Then
          If row.Value(ModelGroupItem_ForeignAssetGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(CStr(row.Value(ModelGroupItem_ForeignAssetGrid_Columns.COLUMN_ERRORTEXT)))
          Else
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("The error message could not be retrieved")
          End If
        End If
      End With
    End Sub

    ''' <summary>
    ''' Same error-button behaviour, using the repat asset grid's column set for model groups.
    ''' </summary>
    Friend Sub ModelGroup_RepatAssetGrid_RowClick(sender As Object,
                                                  column As RalnoRo.WinForms.Controls.Grids.GridColumn,
                                                  row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        If column.Equals(ModelGroup_RepatAssetGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(ModelGroup_RepatAssetGrid_Columns.COLUMN_ERRORFLAG)) Then
          If row.Value(ModelGroup_RepatAssetGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(CStr(row.Value(ModelGroup_RepatAssetGrid_Columns.COLUMN_ERRORTEXT)))
          Else
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("The error message could not be retrieved")
          End If
        End If
      End With

    End Sub

    ''' <summary>
    ''' Same error-button behaviour, using the repat asset grid's column set for model group items.
    ''' </summary>
    Friend Sub ModelGroupItem_RepatAssetGrid_RowClick(sender As Object,
                                                      column As RalnoRo.WinForms.Controls.Grids.GridColumn,
                                                      row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        If column.Equals(ModelGroupItem_RepatAssetGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(ModelGroupItem_RepatAssetGrid_Columns.COLUMN_ERRORFLAG)) Then
          If row.Value(ModelGroupItem_RepatAssetGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(CStr(row.Value(ModelGroupItem_RepatAssetGrid_Columns.COLUMN_ERRORTEXT)))
          Else
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("The error message could not be retrieved")
          End If
        End If
      End With
    End Sub

    ''' <summary>
    ''' Forwards a row double-click to the contact grid's button handler under the edit button's
    ''' key, so a double-click does exactly what clicking the edit button on that row would do.
    ''' </summary>
    Friend Sub ContactGrid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields

        ' The forward happens when the edit button is Editable, or when it is ViewOnly and is
        ' neither a data action nor modal. For example, a ViewOnly button with IsDataAction true
        ' makes the double-click do nothing.
        If .ContactGrid_Columns.EditContactButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable OrElse
          (.ContactGrid_Columns.EditContactButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ViewOnly AndAlso
          Not .ContactGrid_Columns.EditContactButton.IsDataAction AndAlso
          Not .ContactGrid_Columns.EditContactButton.ControlPermissions.IsModal) Then

          'Execute the same click event as the button itself
          ContactGrid_ButtonClick(sender, "CONTACTGRID_EDITCONTACTBUTTON", row)

        End If

      End With

    End Sub

#End Region

#Region " Tabs "

    ''' <summary>
    ''' Clears the invoice line type grid's cache and refreshes that tab when the selected-filter
    ''' checkbox toggles.
    ''' </summary>
    Public Sub ClientInvoiceLineType_IsSelectedFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          ' The tally is raised only around the cache reset and lowered before the refresh call,
          ' so the refresh runs with the tally at its value from before this handler.
          _cfg.TabFilterEventTally.Increment()
          ClientInvoiceLineTypeGrid_DATA.CacheItem = Nothing
          _cfg.TabFilterEventTally.Decrement()
          _cfg.BusinessLogic.RefreshGrids_ClientInvoiceLineTypeTab(sender, e)
        End With
      Catch scrEx As Structures.ScreenDataException
        ' A ScreenDataException passes its parameter text and user message along with the
        ' exception. Any other exception is passed on its own.
        _cfg.SetAbortAndClose(scrEx, scrEx.Message, scrEx.ParameterText, scrEx.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        ' The check reads the shared abort flag, so a flag set earlier also triggers the critical
        ' error path here, not only one set by this handler.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Same clear-then-refresh pattern for the invoice group tab's active filter.
    ''' </summary>
    Public Sub ClientInvoiceGroup_IsActiveFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          _cfg.TabFilterEventTally.Increment()
          ClientInvoiceGroupGrid_DATA.CacheItem = Nothing
          _cfg.TabFilterEventTally.Decrement()
          _cfg.BusinessLogic.RefreshGrids_ClientInvoiceGroupTab(sender, e)
        End With
      Catch scrEx As Structures.ScreenDataException
        _cfg.SetAbortAndClose(scrEx, scrEx.Message, scrEx.ParameterText, scrEx.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Same clear-then-refresh pattern for the model group foreign asset tab's active filter.
    ''' </summary>
    Public Sub ModelGroup_ForeignAsset_IsActiveFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          _cfg.TabFilterEventTally.Increment()
          ModelGroup_ForeignAssetGrid_DATA.CacheItem = Nothing
          _cfg.TabFilterEventTally.Decrement()
          _cfg.BusinessLogic.RefreshGrids_ModelGroup_ForeignAssetTab(sender, e)
        End With
      Catch scrEx As Structures.ScreenDataException
        _cfg.SetAbortAndClose(scrEx, scrEx.Message, scrEx.ParameterText, scrEx.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' A new asset type changes which model groups are valid. So the dependent model group filter
    ''' is cleared and repopulated before the grid refreshes. The tally stays raised through all of
    ''' these dependent updates.
    ''' </summary>
    Public Sub ModelGroupItem_ForeignAsset_AssetTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          ' The tally goes up before the model group combo is cleared, so the events that reset
          ' raises run while it is raised.
          _cfg.TabFilterEventTally.Increment()

          'set the appropriate filter values to null
          .ModelGroupItem_ForeignAsset_ModelGroupIDFilterComboBox.SelectedValue = Nothing

          'get the values for any dependent controls
          TAB_MODELGROUPITEM_FOREIGNASSET_FILTER_DATA.ModelGroupID_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.ModelGroup.Get(Nothing, Nothing, .ModelGroupItem_ForeignAsset_AssetTypeIDFilterComboBox.SelectedValue, .ClientID, True, False, False, False)

          ' A failed lookup is raised as a ScreenDataException built from the cache item. The
          ' catch below then aborts and closes the screen instead of binding bad data.
          If Not TAB_MODELGROUPITEM_FOREIGNASSET_FILTER_DATA.ModelGroupID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(TAB_MODELGROUPITEM_FOREIGNASSET_FILTER_DATA.ModelGroupID_CACHEITEM)

          'load items into the CONTROL
          'this should not recall the CACHEITEM filter method
          RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
          ' Binds the fetched model groups to the combo, using the model group ID and name fields.
          .ModelGroupItem_ForeignAsset_ModelGroupIDFilterComboBox.Initialize(TAB_MODELGROUPITEM_FOREIGNASSET_FILTER_DATA.ModelGroupID_CACHEITEM.Data, ModelGroup.Fields.MODELGROUPID, ModelGroup.Fields.MODELGROUPNAME)
          ' IsSuppressEvents is a shared setting and must be switched back here. Otherwise, events
          ' on other controls would stay suppressed after this handler.
          RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

          'set the PermissionState for the dependent control based on this controls value
          .ModelGroupItem_ForeignAsset_ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable

          'supresses initialiation of grid data
          ModelGroupItem_ForeignAssetGrid_DATA.CacheItem = Nothing

          ' Lowered only after the dependent combo has been reloaded and the grid cache cleared.
          _cfg.TabFilterEventTally.Decrement()

          ' The refresh runs once, after both the filter combo and the cache reflect the new asset
          ' type.
          _cfg.BusinessLogic.RefreshGrids_ModelGroupItem_ForeignAssetTab(sender, e)

        End With
      Catch scrEx As Structures.ScreenDataException
        _cfg.SetAbortAndClose(scrEx, scrEx.Message, scrEx.ParameterText, scrEx.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Same clear-then-refresh pattern for the foreign asset item tab when the model group filter
    ''' changes.
    ''' </summary>
    Public Sub ModelGroupItem_ForeignAsset_ModelGroupIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          _cfg.TabFilterEventTally.Increment()
          ModelGroupItem_ForeignAssetGrid_DATA.CacheItem = Nothing
          _cfg.TabFilterEventTally.Decrement()
          _cfg.BusinessLogic.RefreshGrids_ModelGroupItem_ForeignAssetTab(sender, e)
        End With
      Catch scrEx As Structures.ScreenDataException
        _cfg.SetAbortAndClose(scrEx, scrEx.Message, scrEx.ParameterText, scrEx.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Same clear-then-refresh pattern for the foreign asset item tab's not-default filter.
    ''' </summary>
    Public Sub ModelGroupItem_ForeignAsset_IsNotDefaultFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          _cfg.TabFilterEventTally.Increment()
          ModelGroupItem_ForeignAssetGrid_DATA.CacheItem = Nothing
          _cfg.TabFilterEventTally.Decrement()
          _cfg.BusinessLogic.RefreshGrids_ModelGroupItem_ForeignAssetTab(sender, e)
        End With
      Catch scrEx As Structures.ScreenDataException
        _cfg.SetAbortAndClose(scrEx, scrEx.Message, scrEx.ParameterText, scrEx.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Same clear-then-refresh pattern for the model group repat asset tab's active filter.
    ''' </summary>
    Public Sub ModelGroup_RepatAsset_IsActiveFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          _cfg.TabFilterEventTally.Increment()
          ModelGroup_RepatAssetGrid_DATA.CacheItem = Nothing
          _cfg.TabFilterEventTally.Decrement()
          _cfg.BusinessLogic.RefreshGrids_ModelGroup_RepatAssetTab(sender, e)
        End With
      Catch scrEx As Structures.ScreenDataException
        _cfg.SetAbortAndClose(scrEx, scrEx.Message, scrEx.ParameterText, scrEx.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Mirrors the foreign asset type handler for the repat item tab. It clears and reloads the
    ''' dependent model group combo, then refreshes the grid.
    ''' </summary>
    Public Sub ModelGroupItem_RepatAsset_AssetTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          ' The tally is raised before the model group selection is cleared, as in the foreign
          ' asset version.
          _cfg.TabFilterEventTally.Increment()

          'set the appropriate filter values to null
          .ModelGroupItem_RepatAsset_ModelGroupIDFilterComboBox.SelectedValue = Nothing

          'get the values for any dependent controls
          TAB_MODELGROUPITEM_REPATASSET_FILTER_DATA.ModelGroupID_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.ModelGroup.Get(Nothing, Nothing, .ModelGroupItem_RepatAsset_AssetTypeIDFilterComboBox.SelectedValue, .ClientID, False, False, True, False)

          ' The lookup here passes different boolean flags from the foreign asset version, so the
          ' two combos can list different model groups. A failed lookup aborts the screen through
          ' the catch below.
          If Not TAB_MODELGROUPITEM_REPATASSET_FILTER_DATA.ModelGroupID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(TAB_MODELGROUPITEM_REPATASSET_FILTER_DATA.ModelGroupID_CACHEITEM)

          'load items into the CONTROL
          'this should not recall the CACHEITEM filter method
          RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
          ' Loaded while events are suppressed, so the combo's own SelectedValueChanged handler
          ' does not fire and trigger a second refresh.
          .ModelGroupItem_RepatAsset_ModelGroupIDFilterComboBox.Initialize(TAB_MODELGROUPITEM_REPATASSET_FILTER_DATA.ModelGroupID_CACHEITEM.Data, ModelGroup.Fields.MODELGROUPID, ModelGroup.Fields.MODELGROUPNAME)
          ' The shared event suppression must be turned back off before anything else runs.
          RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

          'set the PermissionState for the dependent control based on this controls value
          .ModelGroupItem_RepatAsset_ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable

          'supresses initialiation of grid data
          ModelGroupItem_RepatAssetGrid_DATA.CacheItem = Nothing

          ' Lowered only after the dependent combo and the grid cache are both reset.
          _cfg.TabFilterEventTally.Decrement()

          ' A single refresh covers both the new asset type and the cleared model group filter.
          _cfg.BusinessLogic.RefreshGrids_ModelGroupItem_RepatAssetTab(sender, e)

        End With
      Catch scrEx As Structures.ScreenDataException
        _cfg.SetAbortAndClose(scrEx, scrEx.Message, scrEx.ParameterText, scrEx.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Same clear-then-refresh pattern for the repat item tab when the model group filter changes.
    ''' </summary>
    Public Sub ModelGroupItem_RepatAsset_ModelGroupIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          _cfg.TabFilterEventTally.Increment()
          ModelGroupItem_RepatAssetGrid_DATA.CacheItem = Nothing
          _cfg.TabFilterEventTally.Decrement()
          _cfg.BusinessLogic.RefreshGrids_ModelGroupItem_RepatAssetTab(sender, e)
        End With
      Catch scrEx As Structures.ScreenDataException
        _cfg.SetAbortAndClose(scrEx, scrEx.Message, scrEx.ParameterText, scrEx.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Same clear-then-refresh pattern for the repat item tab's not-default filter.
    ''' </summary>
    Public Sub ModelGroupItem_RepatAsset_IsNotDefaultFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          _cfg.TabFilterEventTally.Increment()
          ModelGroupItem_RepatAssetGrid_DATA.CacheItem = Nothing
          _cfg.TabFilterEventTally.Decrement()
          _cfg.BusinessLogic.RefreshGrids_ModelGroupItem_RepatAssetTab(sender, e)
        End With
      Catch scrEx As Structures.ScreenDataException
        _cfg.SetAbortAndClose(scrEx, scrEx.Message, scrEx.ParameterText, scrEx.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

#End Region

  End Class

End Namespace
