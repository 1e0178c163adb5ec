' Loads the data and lookup lists for the model-group grids and tab filters of the client details
' screen, part of the DataBinder class. The public refresh method fills the repat-asset model
' group item grid's combo columns, fetches rows using the current tab filters, and merges back any
' rows held from a failed save. The private RefreshGridCombos methods each fetch lookup lists and
' bind them to one grid's combo columns. The RefreshTabFilters methods set default filter values
' only until a tab is marked initialised, so later refreshes keep the user's choices. Every public
' method routes failures to _cfg.SetAbortAndClose and then raises a critical screen error.
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Structures
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Classes
Imports GALROREN.Common.Controls
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Extensions
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DTO
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Silos
Imports System.Data.OleDb
Imports GALROREN.Common
Imports Telerik.WinControls.UI
Namespace Client.Details
Partial Public Class DataBinder

  ''' <summary>
  ''' Rebuilds the repat-asset model group item grid from the data layer and overlays any rows left
  ''' in ErrorData. Without a ClientID the grid is set to NoAccess and no rows are fetched;
  ''' otherwise the grid is filled and made Editable.
  ''' </summary>
  Public Sub Refresh_ModelGroupItem_RepatAssetGrid()
    Dim screenFields = _cfg.Fields
    Try
      RefreshGridCombos_ModelGroupItem_RepatAssetGrid()
      If screenFields.ClientID Is Nothing Then
        screenFields.ModelGroupItem_RepatAssetGrid.ControlPermissions.DesignPermissionType = PermissionType.NoAccess
      Else
        RefreshGridCombos_ModelGroupItem_RepatAssetGrid()
        ' The query takes the asset type and model group filter combo values, the client, the
        ' repat flag and the not-default checkbox, so the rows reflect the current state of the
        ' filter controls.
        ModelGroupItem_RepatAssetGrid_DATA.CacheItem =
          APSV.DataLayer.ModelGroupItem.Get(screenFields.ModelGroupItem_RepatAsset_AssetTypeIDFilterComboBox.SelectedValue, screenFields.ClientID, screenFields.ModelGroupItem_RepatAsset_ModelGroupIDFilterComboBox.SelectedValue, Nothing, False, False, screenFields.ModelGroupItem_RepatAsset_IsRepatAssetModelGroupFilter, screenFields.ModelGroupItem_RepatAsset_IsNotDefaultFilterCheckBox.IsChecked)
        ' A failed result is turned into a ScreenDataException, which the Catch below passes to
        ' SetAbortAndClose with its parameter text and user message.
        If Not ModelGroupItem_RepatAssetGrid_DATA.CacheItem.Success Then
          Throw New ScreenDataException(ModelGroupItem_RepatAssetGrid_DATA.CacheItem)
        End If
        screenFields.ModelGroupItem_RepatAssetGrid.ControlPermissions.RuntimePermissionType = PermissionType.Editable

        Dim dt = ModelGroupItem_RepatAssetGrid_DATA.CacheItem.Data

        ' These five status columns are added on every fetch, with defaults so fetched rows start
        ' valid, not deleted, unchanged and error-free. They also make dt's column layout match
        ' ErrorData rows, whose ItemArray is copied in by position below.
        dt.Columns.Add(New DataColumn(Fields.ModelGroupItem_RepatAssetGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
        dt.Columns.Add(New DataColumn(Fields.ModelGroupItem_RepatAssetGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        dt.Columns.Add(New DataColumn(Fields.ModelGroupItem_RepatAssetGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        dt.Columns.Add(New DataColumn(Fields.ModelGroupItem_RepatAssetGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        dt.Columns.Add(New DataColumn(Fields.ModelGroupItem_RepatAssetGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
        'Add error row
        If screenFields.ModelGroupItem_RepatAssetGrid.ErrorData IsNot Nothing Then
          Dim badRows As New List(Of String)
          For Each row As DataRow In screenFields.ModelGroupItem_RepatAssetGrid.ErrorData.Rows
            ' A null ID marks a row that was never saved. It cannot be matched against dt and is
            ' handled by the Else branch.
            Dim rowid As Integer? = row.Field(Of Int32?)(Fields.ModelGroupItem_RepatAssetGrid_Columns.ModelGroupItemID.ColumnName)
            If rowid IsNot Nothing Then
              ' Nullable.Equals compares the two Int32? values, so a fetched row with a null ID
              ' never matches a non-null rowid.
              Dim query = From r In dt.Rows.Cast(Of DataRow)()
                          Where Nullable.Equals(r.Field(Of Int32?)(Fields.ModelGroupItem_RepatAssetGrid_Columns.ModelGroupItemID.ColumnName), rowid)
                          Select r
              ' No matching fetched row means the row was removed or changed since the failed
              ' save, so its error cannot be shown in the grid.
              If Not query.Any Then
                ' Only the text from the first '*' onward goes into the message. For example,
                ' errors "abc*xyz" adds "*xyz" plus a newline, and text with no '*' adds nothing
                ' after the ID line.
                Dim errors As String = row.Field(Of String)(Fields.ModelGroupItem_RepatAssetGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                'Record the fact that this row could not be displayed, and then move on to the next row.
                badRows.Add($"{Fields.ModelGroupItem_RepatAssetGrid_Columns.ModelGroupItemID.ColumnName}: {rowid}{vbNewLine}{If(errors IsNot Nothing AndAlso errors.IndexOf("*"c) >= 0, errors.Substring(errors.IndexOf("*"c)) & vbNewLine, "")}")
              Else
                ' Assigning ItemArray overwrites every column by position, including the status
                ' columns, so the row shows the rejected values and error flags instead of the
                ' stored ones.
                Dim foundRow = dt.Rows(dt.Rows.IndexOf(query(0)))
                foundRow.ItemArray = row.ItemArray
              End If
            Else
              ' InsertAt(…, 0) puts unsaved rows first. With two ID-less error rows, the second
              ' one processed ends up above the first.
              Dim NewRow = dt.NewRow
              NewRow.ItemArray = row.ItemArray
              dt.Rows.InsertAt(NewRow, 0)
            End If
          Next
          'Add a message if there were bad rows.
          If badRows.Count > 0 Then
            ' One message lists every unmatched row, so the user is told once per refresh and not
            ' once per row.
            MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, badRows.ToArray)}", False)
          End If
          ' The error button column is shown when at least one error row made it into the grid.
          ' For example, 3 error rows with 1 unmatched gives 3 > 1, so the column is View. If all
          ' 3 are unmatched, 3 > 3 is false and the column is hidden.
          If screenFields.ModelGroupItem_RepatAssetGrid.ErrorData.Rows.Count > badRows.Count Then
            Fields.ModelGroupItem_RepatAssetGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.View
          Else
            Fields.ModelGroupItem_RepatAssetGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.NoAccess
          End If
          ' While error rows are on screen, inserting is blocked and the grid is flagged dirty, so
          ' the rejected edits are treated as still pending.
          screenFields.ModelGroupItem_RepatAssetGrid.IsInsertable = False
          screenFields.ModelGroupItem_RepatAssetGrid.IsDirty = True
        Else
          Fields.ModelGroupItem_RepatAssetGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.NoAccess
          screenFields.ModelGroupItem_RepatAssetGrid.IsInsertable = True
          screenFields.ModelGroupItem_RepatAssetGrid.IsDirty = False
        End If
        ' ErrorData is cleared after being merged, so the next refresh shows plain fetched data
        ' unless a new failed save fills it again.
        screenFields.ModelGroupItem_RepatAssetGrid.ErrorData = Nothing
        screenFields.ModelGroupItem_RepatAssetGrid.RefreshGrid(dt)
        screenFields.ModelGroupItem_RepatAssetGrid.ControlPermissions.DesignPermissionType = PermissionType.Editable
      End If
      ' The permission types set in either branch take effect only when ApplyPermissionType runs,
      ' so it comes after both branches.
      screenFields.ModelGroupItem_RepatAssetGrid.ControlPermissions.ApplyPermissionType()
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      ' IsAbortAndClose is checked in Finally, so a critical error is raised whether the abort
      ' came from either Catch or had already been set on _cfg.
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub
  ''' <summary>
  ''' Each lookup list is checked for Success before binding, so a grid combo column is never bound
  ''' to a failed result. The first failure stops the method and leaves later columns unbound.
  ''' </summary>
  Private Sub RefreshGridCombos_ClientAssetModelGrid()
    With _cfg.Fields
      ClientAssetModelGrid_DATA.AssetTypeID_CACHEITEM = APSV.DataLayer.AssetType_SimpleList.Get
      If Not ClientAssetModelGrid_DATA.AssetTypeID_CACHEITEM.Success Then Throw New ScreenDataException(ClientAssetModelGrid_DATA.AssetTypeID_CACHEITEM)
      .ClientAssetModelGrid.SetComboData(Fields.ClientAssetModelGrid_Columns.AssetTypeID, ClientAssetModelGrid_DATA.AssetTypeID_CACHEITEM?.Data)

      ClientAssetModelGrid_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get
      If Not ClientAssetModelGrid_DATA.AssetModelID_CACHEITEM.Success Then Throw New ScreenDataException(ClientAssetModelGrid_DATA.AssetModelID_CACHEITEM)
      .ClientAssetModelGrid.SetComboData(Fields.ClientAssetModelGrid_Columns.AssetModelID, ClientAssetModelGrid_DATA.AssetModelID_CACHEITEM?.Data)
    End With
  End Sub
  ''' <summary>
  ''' The two boolean arguments to Client_OwnerList.Get choose which clients appear in the badge
  ''' label client column.
  ''' </summary>
  Private Sub RefreshGridCombos_ClientBadgeLabelGrid()
    With _cfg.Fields
      ClientBadgeLabelGrid_DATA.BadgeLabelClientID_CACHEITEM = APSV.DataLayer.Client_OwnerList.Get(False, True)
      If Not ClientBadgeLabelGrid_DATA.BadgeLabelClientID_CACHEITEM.Success Then Throw New ScreenDataException(ClientBadgeLabelGrid_DATA.BadgeLabelClientID_CACHEITEM)
      .ClientBadgeLabelGrid.SetComboData(Fields.ClientBadgeLabelGrid_Columns.BadgeLabelClientID, ClientBadgeLabelGrid_DATA.BadgeLabelClientID_CACHEITEM?.Data)
    End With
  End Sub
  ''' <summary>
  ''' Only the asset type column of this grid gets combo data here.
  ''' </summary>
  Private Sub RefreshGridCombos_ModelGroup_ForeignAssetGrid()
    With _cfg.Fields
      ModelGroup_ForeignAssetGrid_DATA.AssetTypeID_CACHEITEM = APSV.DataLayer.AssetType_SimpleList.Get
      If Not ModelGroup_ForeignAssetGrid_DATA.AssetTypeID_CACHEITEM.Success Then Throw New ScreenDataException(ModelGroup_ForeignAssetGrid_DATA.AssetTypeID_CACHEITEM)
      .ModelGroup_ForeignAssetGrid.SetComboData(Fields.ModelGroup_ForeignAssetGrid_Columns.AssetTypeID, ModelGroup_ForeignAssetGrid_DATA.AssetTypeID_CACHEITEM?.Data)
    End With
  End Sub
  Private Sub RefreshGridCombos_ModelGroupItem_ForeignAssetGrid()
    With _cfg.Fields
      ModelGroupItem_ForeignAssetGrid_DATA.AssetTypeID_CACHEITEM = APSV.DataLayer.AssetType_SimpleList.Get
      If Not ModelGroupItem_ForeignAssetGrid_DATA.AssetTypeID_CACHEITEM.Success Then Throw New ScreenDataException(ModelGroupItem_ForeignAssetGrid_DATA.AssetTypeID_CACHEITEM)
      .ModelGroupItem_ForeignAssetGrid.SetComboData(Fields.ModelGroupItem_ForeignAssetGrid_Columns.AssetTypeID, ModelGroupItem_ForeignAssetGrid_DATA.AssetTypeID_CACHEITEM?.Data)

      ' The fifth boolean argument is True here, while the repat version of this method passes
      ' True in the seventh position instead. This gives the two grids different model group
      ' lists.
      ModelGroupItem_ForeignAssetGrid_DATA.ModelGroupID_CACHEITEM = APSV.DataLayer.ModelGroup.Get(Nothing, Nothing, Nothing, Nothing, True, False, False, False)
      If Not ModelGroupItem_ForeignAssetGrid_DATA.ModelGroupID_CACHEITEM.Success Then Throw New ScreenDataException(ModelGroupItem_ForeignAssetGrid_DATA.ModelGroupID_CACHEITEM)
      .ModelGroupItem_ForeignAssetGrid.SetComboData(Fields.ModelGroupItem_ForeignAssetGrid_Columns.ModelGroupID, ModelGroupItem_ForeignAssetGrid_DATA.ModelGroupID_CACHEITEM?.Data)

      ModelGroupItem_ForeignAssetGrid_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get()
      If Not ModelGroupItem_ForeignAssetGrid_DATA.AssetModelID_CACHEITEM.Success Then Throw New ScreenDataException(ModelGroupItem_ForeignAssetGrid_DATA.AssetModelID_CACHEITEM)
      .ModelGroupItem_ForeignAssetGrid.SetComboData(Fields.ModelGroupItem_ForeignAssetGrid_Columns.AssetModelID, ModelGroupItem_ForeignAssetGrid_DATA.AssetModelID_CACHEITEM?.Data)
    End With
  End Sub
  ''' <summary>
  ''' Same pattern as the foreign-asset model group grid, bound to the repat-asset grid's asset type
  ''' column.
  ''' </summary>
  Private Sub RefreshGridCombos_ModelGroup_RepatAssetGrid()
    With _cfg.Fields
      ModelGroup_RepatAssetGrid_DATA.AssetTypeID_CACHEITEM = APSV.DataLayer.AssetType_SimpleList.Get
      If Not ModelGroup_RepatAssetGrid_DATA.AssetTypeID_CACHEITEM.Success Then Throw New ScreenDataException(ModelGroup_RepatAssetGrid_DATA.AssetTypeID_CACHEITEM)
      .ModelGroup_RepatAssetGrid.SetComboData(Fields.ModelGroup_RepatAssetGrid_Columns.AssetTypeID, ModelGroup_RepatAssetGrid_DATA.AssetTypeID_CACHEITEM?.Data)
    End With
  End Sub
  ''' <summary>
  ''' Called by Refresh_ModelGroupItem_RepatAssetGrid before its rows are fetched, so the combo
  ''' columns have their lists before RefreshGrid binds the data.
  ''' </summary>
  Private Sub RefreshGridCombos_ModelGroupItem_RepatAssetGrid()
    With _cfg.Fields
      ModelGroupItem_RepatAssetGrid_DATA.AssetTypeID_CACHEITEM = APSV.DataLayer.AssetType_SimpleList.Get
      If Not ModelGroupItem_RepatAssetGrid_DATA.AssetTypeID_CACHEITEM.Success Then Throw New ScreenDataException(ModelGroupItem_RepatAssetGrid_DATA.AssetTypeID_CACHEITEM)
      .ModelGroupItem_RepatAssetGrid.SetComboData(Fields.ModelGroupItem_RepatAssetGrid_Columns.AssetTypeID, ModelGroupItem_RepatAssetGrid_DATA.AssetTypeID_CACHEITEM?.Data)

      ' Unlike the tab filter, this call passes Nothing for asset type and client, so the grid
      ' column can show any model group matching the flags, not just those for the current filter.
      ModelGroupItem_RepatAssetGrid_DATA.ModelGroupID_CACHEITEM = APSV.DataLayer.ModelGroup.Get(Nothing, Nothing, Nothing, Nothing, False, False, True, False)
      If Not ModelGroupItem_RepatAssetGrid_DATA.ModelGroupID_CACHEITEM.Success Then Throw New ScreenDataException(ModelGroupItem_RepatAssetGrid_DATA.ModelGroupID_CACHEITEM)
      .ModelGroupItem_RepatAssetGrid.SetComboData(Fields.ModelGroupItem_RepatAssetGrid_Columns.ModelGroupID, ModelGroupItem_RepatAssetGrid_DATA.ModelGroupID_CACHEITEM?.Data)

      ModelGroupItem_RepatAssetGrid_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get()
      If Not ModelGroupItem_RepatAssetGrid_DATA.AssetModelID_CACHEITEM.Success Then Throw New ScreenDataException(ModelGroupItem_RepatAssetGrid_DATA.AssetModelID_CACHEITEM)
      .ModelGroupItem_RepatAssetGrid.SetComboData(Fields.ModelGroupItem_RepatAssetGrid_Columns.AssetModelID, ModelGroupItem_RepatAssetGrid_DATA.AssetModelID_CACHEITEM?.Data)
    End With
  End Sub
  ''' <summary>
  ''' The IsSelected filter starts unchecked only on the first refresh. After the tab is marked
  ''' initialised, the user's checkbox state is left alone.
  ''' </summary>
  Public Sub RefreshTabFilters_ClientInvoiceLineTypeTab()
    Try
      With _cfg.Fields
        If Not _cfg.ClientInvoiceLineTypeTab_IsInitialised Then .ClientInvoiceLineType_IsSelectedFilterCheckBox.IsChecked = False
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub
  ''' <summary>
  ''' The IsActive filter defaults to checked until the tab is initialised.
  ''' </summary>
  Public Sub RefreshTabFilters_ClientInvoiceGroupTab()
    Try
      With _cfg.Fields
        If Not _cfg.ClientInvoiceGroupTab_IsInitialised Then .ClientInvoiceGroup_IsActiveFilterCheckBox.IsChecked = True
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub
  ''' <summary>
  ''' Both defaults are gated on the same initialised flag, so they are applied together once and
  ''' then left to the user.
  ''' </summary>
  Public Sub RefreshTabFilters_ModelGroup_ForeignAssetTab()
    Try
      With _cfg.Fields
        If Not _cfg.ModelGroup_ForeignAssetTab_IsInitialised Then .ModelGroup_ForeignAsset_IsForeignAssetModelGroupFilter = True
        If Not _cfg.ModelGroup_ForeignAssetTab_IsInitialised Then .ModelGroup_ForeignAsset_IsActiveFilterCheckBox.IsChecked = True
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub
  ''' <summary>
  ''' The asset type combo is reloaded on every call, but the flag and checkbox defaults are set
  ''' only before the tab is initialised. The model group combo is loaded after the asset type combo
  ''' because its query reads that combo's SelectedValue.
  ''' </summary>
  Public Sub RefreshTabFilters_ModelGroupItem_ForeignAssetTab()
    Try
      With _cfg.Fields

        TAB_MODELGROUPITEM_FOREIGNASSET_FILTER_DATA.AssetTypeID_CACHEITEM = APSV.DataLayer.AssetType_SimpleList.Get
        If Not TAB_MODELGROUPITEM_FOREIGNASSET_FILTER_DATA.AssetTypeID_CACHEITEM.Success Then Throw New ScreenDataException(TAB_MODELGROUPITEM_FOREIGNASSET_FILTER_DATA.AssetTypeID_CACHEITEM)
        ' Events are suppressed around Initialize so that loading the combo does not fire
        ' selection-change handlers while the filter is still being built.
        WFSV.IsSuppressEvents = True
        .ModelGroupItem_ForeignAsset_AssetTypeIDFilterComboBox.Initialize(TAB_MODELGROUPITEM_FOREIGNASSET_FILTER_DATA.AssetTypeID_CACHEITEM.Data, Silos.AssetType_SimpleList.Fields.ASSETTYPEID, Silos.AssetType_SimpleList.Fields.ASSETTYPENAME)
        WFSV.IsSuppressEvents = False

        If Not _cfg.ModelGroupItem_ForeignAssetTab_IsInitialised Then .ModelGroupItem_ForeignAsset_IsForeignAssetModelGroupFilter = True
        If Not _cfg.ModelGroupItem_ForeignAssetTab_IsInitialised Then .ModelGroupItem_ForeignAsset_IsNotDefaultFilterCheckBox.IsChecked = False

        ' Model groups are limited to the selected asset type and the current client. If no asset
        ' type is selected, SelectedValue is passed through unchanged to the data layer.
        TAB_MODELGROUPITEM_FOREIGNASSET_FILTER_DATA.ModelGroupID_CACHEITEM = (APSV.DataLayer.ModelGroup.Get(Nothing, Nothing, .ModelGroupItem_ForeignAsset_AssetTypeIDFilterComboBox.SelectedValue, .ClientID, True, False, False, False))
        If Not TAB_MODELGROUPITEM_FOREIGNASSET_FILTER_DATA.ModelGroupID_CACHEITEM.Success Then Throw New ScreenDataException(TAB_MODELGROUPITEM_FOREIGNASSET_FILTER_DATA.ModelGroupID_CACHEITEM)
        ' Suppression is turned on again for the second combo, because it was switched off after
        ' the asset type combo was loaded.
        WFSV.IsSuppressEvents = True
        .ModelGroupItem_ForeignAsset_ModelGroupIDFilterComboBox.Initialize(TAB_MODELGROUPITEM_FOREIGNASSET_FILTER_DATA.ModelGroupID_CACHEITEM.Data, Silos.ModelGroup.Fields.MODELGROUPID, Silos.ModelGroup.Fields.MODELGROUPNAME)
        WFSV.IsSuppressEvents = False
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub
End Class
End Namespace
