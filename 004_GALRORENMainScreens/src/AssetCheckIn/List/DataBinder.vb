' Loads the asset check-in list into the screen's grid and fills the filter panel that drives it.
' Refresh_Grid reads the current filter values, fetches rows, and adds client-side status columns.
' It then merges any pending error rows kept on the grid back into the fresh data before handing
' the table to the grid. RefreshMainFilters clears the filters on first load, loads each combo box
' source into the shared FILTER_PANEL_DATA caches, and only shows the filter button when
' Filters_IsValid passes. SalesOrderIDFilterSelector_SetDisplayValue turns the stored SalesOrderID
' into the text the selector shows.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace AssetCheckIn.List
Public Class DataBinder

  ''' <summary>
  ''' Screen configuration set once by the constructor; every method reaches the screen controls and
  ''' the abort state through it.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  Sub New(ByVal configuration As Configuration)
    _cfg = configuration
  End Sub

  Public Property IsDirty As Boolean = False


  Public Sub Refresh_Grid()
    With _cfg.Fields
      Try
        ' Arguments are positional, so their order must match the data layer call; SalesOrderID is
        ' a plain value held on Fields rather than a combo box selection.
        Grid_DATA.CacheItem = DataLayer.AssetCheckIn_List.Get(
          CType(.DateFromFilterDatePicker, DateTimePicker).Value, ' From Date
          CType(.DateToFilterDatePicker, DateTimePicker).Value, ' To Date
          .AssetModelIDFilterComboBox.SelectedValue, ' Asset Model
          .BadgeClientIDFilterComboBox.SelectedValue, ' Badge Client
          .LabelClientIDFilterComboBox.SelectedValue,
          CStr(.DBSearchTextFilterTextBox.Value),
          .AssetTypeIDFilterComboBox.SelectedValue,
          .SalesOrderID,
          .FilterConveyorStatusIDFilterComboBox.SelectedValue)

        ' Raising ScreenDataException here sends the failed cache item to the first Catch, which
        ' passes its parameter and user texts to SetAbortAndClose.
        If Grid_DATA.CacheItem.Success = False Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)

        .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

        Dim dttm = Grid_DATA.CacheItem.Data

        ' Every fetched row starts out valid, not deleted, unchanged and without error through
        ' these defaults. Error rows are later copied in by ItemArray, which is positional, so the
        ' column order built here has to line up with ErrorData.
        dttm.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {
          .DefaultValue = True})
        dttm.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {
          .DefaultValue = False})
        dttm.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {
            .DefaultValue = False})

        dttm.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {
          .DefaultValue = False})
        dttm.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {
          .DefaultValue = ""})

        'Inject error row records into data
        If Not .Grid.ErrorData Is Nothing Then

          Dim RowsRejected = New List(Of String)

          ' Error rows with an AssetCheckInID are matched against the freshly fetched rows. Rows
          ' with no ID have no saved counterpart and are inserted as new rows.
          For Each row As DataRow In .Grid.ErrorData.Rows
            ' Lookup row on UI...
            Dim AuditID As Integer? = row.Field(Of Integer?)(Fields.Grid_Columns.AssetCheckInID.ColumnName)
            If AuditID.HasValue Then

              ' check UI grid to see if it is still there
              Dim UIRows = (From uirow As DataRow In dttm.Rows Where uirow.Field(Of Integer?)(Fields.Grid_Columns.AssetCheckInID.ColumnName) = AuditID).Select(Function(uirow) uirow)

              ' is it still in the grid? (could have been changed/deleted by another user)
              If Not UIRows.Any Then
                ' A saved row whose ID is no longer in the fetched data cannot be shown, so it is
                ' collected for the message below instead.
                Dim errorText As String = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                ' Only the error text from the first asterisk onward is kept, asterisk included.
                ' For example, ID 42 with text "Save failed *Duplicate serial" gives the column
                ' name, ": 42", a line break, then "*Duplicate serial". Text without an asterisk
                ' adds nothing after the ID.
                RowsRejected.Add($"{Fields.Grid_Columns.AssetCheckInID.ColumnName}: {AuditID}{vbCrLf}{If(errorText IsNot Nothing AndAlso errorText.IndexOf("*"c) >= 0, errorText.Substring(errorText.IndexOf("*"c)) & vbCrLf, "")}")
              Else
                ' The matched row keeps its position and object, and only its values are
                ' overwritten with the error row's values.
                dttm.Rows(dttm.Rows.IndexOf(UIRows.ElementAtOrDefault(0))).ItemArray = row.ItemArray ' hmmm.... This is interesting. The Public Row definition messes with the column order if you attempt to replace row.. just change the values...
              End If
            Else
              ' insert a new row in
              Dim newRow As DataRow = dttm.NewRow
              newRow.ItemArray = row.ItemArray
              ' Each new row goes to index 0, so several ID-less error rows end up in reverse
              ' order. Error rows A then B show B above A.
              dttm.Rows.InsertAt(newRow, 0)
            End If
          Next

          ' Notify user any rows may not be visible on the merged Grid
          If RowsRejected.Count > 0 Then
            MessageBoxHelper.ShowOK(
              $"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, RowsRejected.ToArray)}",
              False)
          End If

          ' The error button stays visible but disabled when at least one error row reached the
          ' grid. If 3 error rows were all rejected, 3 > 3 fails and the button is hidden. Rows
          ' without an ID are never rejected, so any of them keeps the button visible.
          If .Grid.ErrorData.Rows.Count > RowsRejected.Count Then
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
          Else
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
          End If
          ' Merged error rows leave the grid reporting pending changes; without error data the
          ' grid is marked clean.
          .Grid.IsDirty = True
        Else
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
          .Grid.IsDirty = False
        End If

        ' Cleared before the grid is refreshed so the same error rows are not merged again on the
        ' next refresh.
        .Grid.ErrorData = Nothing ' reset error structure
        .Grid.RefreshGrid(dttm, Nothing)

        ' Permissions are applied after the grid gets its data, so the runtime Enabled setting
        ' above and the error button choice take effect together.
        .Grid.ControlPermissions.ApplyPermissionType()

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        ' Runs on both success and failure; any abort recorded by either Catch is escalated to the
        ' main form.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End With
  End Sub

  ''' <summary>
  ''' Sets up the filter panel. Events are suppressed while values are set in code, so those changes
  ''' do not trigger the screen's handlers. Load failures are thrown to the caller, since there is
  ''' no Catch here.
  ''' </summary>
  Public Sub RefreshMainFilters()
    With _cfg.Fields

      ' set defaults on FIRST LOAD initialisation 
      WFSV.IsSuppressEvents = True

      ' Only on first load are all filters cleared; later calls keep what the user picked.
      If Not _cfg.IsInitialised Then
        ' dates
        CType(.DateFromFilterDatePicker, DateTimePicker).Value = Nothing
        CType(.DateToFilterDatePicker, DateTimePicker).Value = Nothing
        ' sales order
        .SalesOrderID = Nothing
        ' conveyor status
        .FilterConveyorStatusIDFilterComboBox.SelectedValue = Nothing
        'search
        .DBSearchTextFilterTextBox.Value = Nothing
        ' asset type
        .AssetTypeIDFilterComboBox.SelectedValue = Nothing
        ' asset model
        .AssetModelIDFilterComboBox.SelectedValue = Nothing
        ' badge client + site
        .BadgeClientIDFilterComboBox.SelectedValue = Nothing
        ' scan client
        .LabelClientIDFilterComboBox.SelectedValue = Nothing
      End If

      ' Both dates default to the system date unless the screen was opened with a spawn call
      ' value, in which case they stay empty.
      If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
        ' default From date
        CType(.DateFromFilterDatePicker, DateTimePicker).Value = APSV.SysDate()
      End If

      If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
        ' default to date
        CType(.DateToFilterDatePicker, DateTimePicker).Value = APSV.SysDate()
      End If

      ' load filter for Conveyor Status Filter
      FILTER_PANEL_DATA.FilterConveyorStatusID_CACHEITEM = DataLayer.ConveyorStatus.Get()
      If FILTER_PANEL_DATA.FilterConveyorStatusID_CACHEITEM.Success = False Then Throw New ScreenDataException(FILTER_PANEL_DATA.FilterConveyorStatusID_CACHEITEM, False, False)
      .FilterConveyorStatusIDFilterComboBox.Initialize(
        FILTER_PANEL_DATA.FilterConveyorStatusID_CACHEITEM.Data,
        DAL.Silos.ConveyorStatus.Fields.CONVEYORSTATUSID,
        DAL.Silos.ConveyorStatus.Fields.CONVEYORSTATUSNAME)

      ' asset type filters (Asset Type Filter)
      FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = DataLayer.AssetType_SimpleList.Get(Nothing, Nothing)
      If FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Success = False Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM, False, False)
      .AssetTypeIDFilterComboBox.Initialize(
        FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Data,
        DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPEID,
        DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPENAME)

      ' Badge Client Filter
      FILTER_PANEL_DATA.BadgeClientID_CACHEITEM = DataLayer.Client_OwnerList.Get(False, True, Nothing, Nothing)
      If FILTER_PANEL_DATA.BadgeClientID_CACHEITEM.Success = False Then Throw New ScreenDataException(FILTER_PANEL_DATA.BadgeClientID_CACHEITEM, False, False)
      .BadgeClientIDFilterComboBox.Initialize(
        FILTER_PANEL_DATA.BadgeClientID_CACHEITEM.Data,
        DAL.Silos.Client_OwnerList.Fields.CLIENTID,
        DAL.Silos.Client_OwnerList.Fields.CLIENTNAME)

      ' Barcode/Scan/Label Client Filter
      FILTER_PANEL_DATA.LabelClientID_CACHEITEM = DataLayer.Client_OwnerList.Get(False, True, Nothing, Nothing)
      If FILTER_PANEL_DATA.LabelClientID_CACHEITEM.Success = False Then Throw New ScreenDataException(FILTER_PANEL_DATA.LabelClientID_CACHEITEM, False, False)
      .LabelClientIDFilterComboBox.Initialize(
        FILTER_PANEL_DATA.LabelClientID_CACHEITEM.Data,
        DAL.Silos.Client_OwnerList.Fields.CLIENTID,
        DAL.Silos.Client_OwnerList.Fields.CLIENTNAME)

      ' asset model filters (depend on tpye)
      If .AssetTypeIDFilterComboBox.SelectedValue.HasValue Then
        ' The model list is narrowed to the selected asset type. With no type chosen, the model
        ' selection is cleared and the combo box disabled.
        FILTER_PANEL_DATA.AssetModelID_CACHEITEM = DataLayer.AssetModel_SimpleList.Get(Nothing, .AssetTypeIDFilterComboBox.SelectedValue, False)
        If FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success = False Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM, False, False)
        .AssetModelIDFilterComboBox.Initialize(
        FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data,
        DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELID,
        DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELNAME)
        .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
      Else
        .AssetModelIDFilterComboBox.SelectedValue = Nothing
        .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
      End If

      ' run these again because we setting the display values in code...
      SalesOrderIDFilterSelector_SetDisplayValue()

      ' Events are turned back on only after every value and display text has been set in code.
      WFSV.IsSuppressEvents = False

      ' set filter button (if filters are valid)
      If _cfg.DataBinder.Filters_IsValid Then
        ' Invalid filters hide the button rather than disabling it.
        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
      Else
        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
      End If

    End With
  End Sub

  ''' <summary>
  ''' Both dates are required, and each is checked only against its own picker's MinValue and
  ''' MaxValue. Any empty or out-of-range date returns False.
  ''' </summary>
  Public Function Filters_IsValid() As Boolean

    With _cfg.Fields

      If CType(.DateFromFilterDatePicker, DateTimePicker).Value Is Nothing Then Return False

      If CType(.DateToFilterDatePicker, DateTimePicker).Value Is Nothing Then Return False

      If CType(.DateFromFilterDatePicker, DateTimePicker).Value < CType(.DateFromFilterDatePicker, DateTimePicker).MinValue Then Return False
      If CType(.DateFromFilterDatePicker, DateTimePicker).Value > CType(.DateFromFilterDatePicker, DateTimePicker).MaxValue Then Return False

      If CType(.DateToFilterDatePicker, DateTimePicker).Value < CType(.DateToFilterDatePicker, DateTimePicker).MinValue Then Return False
      If CType(.DateToFilterDatePicker, DateTimePicker).Value > CType(.DateToFilterDatePicker, DateTimePicker).MaxValue Then Return False

      Return True

    End With

  End Function

  ''' <summary>
  ''' Without a SalesOrderID the selector is blanked and no lookup is made.
  ''' </summary>
  Public Sub SalesOrderIDFilterSelector_SetDisplayValue()

    With _cfg.Fields

      If .SalesOrderID Is Nothing Then
        .SalesOrderIDFilterSelector.Value = Nothing
        Exit Sub
      End If

      ' Looks up the order by ID; a failed lookup throws to the caller, and the full name is read
      ' from the first row returned.
      Dim c = APSV.DataLayer.SalesOrder_Search.Get(Nothing, Nothing, .SalesOrderID, False, False, False, False)
      If c.Success = False Then Throw New ScreenDataException(c, False, False)
      ' An empty result blanks the selector instead of showing a stale name.
      If c.IsEmpty = False Then
        .SalesOrderIDFilterSelector.Value = c.Data.Rows(0).Field(Of String)(DAL.Silos.SalesOrder_Search.Fields.SALESORDERFULLNAME)
      Else
        .SalesOrderIDFilterSelector.Value = Nothing
      End If

    End With

  End Sub

End Class
End Namespace
