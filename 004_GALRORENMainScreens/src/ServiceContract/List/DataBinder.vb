' Loads the service contract list screen: it fills the filter combo boxes from lookup queries,
' checks that at least one filter is set, and queries the contract list into the grid.
' RefreshMainFilters sets default filter values only before the screen is initialised, with events
' suppressed, and then shows or hides the filter button through Filters_IsValid. Refresh_Grid adds
' status columns to the returned table and merges the rows held in the grid's ErrorData back in,
' so failed edits survive a reload. A failed query or any exception marks the configuration to
' abort and close, and the main form then reports a critical error.
Imports GALROREN.Common.DataObjects.Bases.QueryProperties
Imports GALROREN.Common.DataObjects
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DataObjects.Structures
Imports RalnoRo.WinForms.Components
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Silos
Imports Newtonsoft.Json
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Utilities
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Forms
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports CSExtensions
Imports RalnoRo.WinForms.Controls
Imports Telerik.WinControls.UI
Imports Telerik.WinControls.Data

Namespace ServiceContract.List

    Public Class DataBinder
        ''' <summary>
        ''' Shared screen configuration, which supplies the Fields controls, the initialised and
        ''' abort flags, the spawn parameters and this binder itself.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Property IsDirty As Boolean = False

        Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

        Public Overloads Sub Refresh_Grid()
            Dim f As Fields = _cfg.Fields
            Try
                ' Every current filter value is passed to the query, and the result is kept in the
                ' shared Grid_DATA.CacheItem.
                Grid_DATA.CacheItem = APSV.DataLayer.ServiceContract_List.Get(f.AssetTypeIDFilterComboBox.SelectedValue, f.ClientIDFilterComboBox.SelectedValue, f.IsActiveFilterCheckBox.IsChecked, f.ServiceTypeIDFilterComboBox.SelectedValue, f.IsDefaultFilterCheckBox.IsChecked, f.DBSearchTextFilterTextBox.Value)

                ' Throw exception if the query was not successful.
                If Not Grid_DATA.CacheItem.Success Then Throw New Structures.ScreenDataException(Grid_DATA.CacheItem)
                ' The grid is made editable before binding, and the permission takes effect when
                ' ApplyPermissionType runs after the grid is refreshed.
                f.Grid.ControlPermissions.RuntimePermissionType = PermissionType.Editable
                Dim dt = Grid_DATA.CacheItem.Data

                ' Define new grid columns
                dt.Columns.Add(New System.Data.DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                ' These columns exist only on the client. Their defaults mark each freshly loaded
                ' row as valid, not deleted, unchanged and free of errors.
                dt.Columns.Add(New System.Data.DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New System.Data.DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New System.Data.DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New System.Data.DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                ' Apply row errors from previous grid
                If f.Grid.ErrorData IsNot Nothing Then
                    ' Collects a description of each error row whose key is missing from the new
                    ' data, so the user can be told about it once.
                    Dim AffectedRowIdentifiers As New List(Of String)
                    For Each r As DataRow In f.Grid.ErrorData.Rows
                        ' Get Primary Key
                        Dim ServiceContractID = r.Field(Of Integer?)(Fields.Grid_Columns.ServiceContractID.ColumnName)

                        ' Update any changed rows, insert any new rows
                        If ServiceContractID.HasValue Then
                            ' A row with a null ServiceContractID never matches here, because
                            ' comparing a null Integer? gives Nothing, and Where treats that as
                            ' false.
                            Dim MatchingRows = From row As DataRow In dt.Rows
                                               Where row.Field(Of Integer?)(Fields.Grid_Columns.ServiceContractID.ColumnName) = ServiceContractID
                                               Select row

                            If Not MatchingRows.Any Then
                                ' Can't find the row in the new data, perhaps it was deleted, even though hasChanged is True, so report it to sender
                                Dim ErrorText = r.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                ' Only the part of the error text from the first "*" onward is
                                ' kept. For example, ID 42 with "x *Start required" gives
                                ' "ServiceContractID: 42", a newline, then "*Start required" and a
                                ' newline. Text without "*" adds nothing after the ID.
                                AffectedRowIdentifiers.Add($"{Fields.Grid_Columns.ServiceContractID.ColumnName}: {ServiceContractID}{vbNewLine}{If(ErrorText IsNot Nothing AndAlso ErrorText.IndexOf("*"c) >= 0, ErrorText.Substring(ErrorText.IndexOf("*"c)) & vbNewLine, "")}")
                            Else
                                ' Row found
                                dt.Rows(dt.Rows.IndexOf(MatchingRows(0))).ItemArray = r.ItemArray
                            End If
                        Else
                            ' Insert new row at the top
                            Dim NewRow = dt.NewRow
                            NewRow.ItemArray = r.ItemArray
                            ' A row without a key is a new row that has not been saved. Each one
                            ' is inserted at index 0, so these rows appear at the top in the
                            ' reverse order of ErrorData.
                            dt.Rows.InsertAt(NewRow, 0)
                        End If
                    Next r

                    If AffectedRowIdentifiers.Count > 0 Then
                        MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, AffectedRowIdentifiers.ToArray)}", False)
                    End If

                    ' Set error button visibility/permissions
                    If f.Grid.ErrorData.Rows.Count > AffectedRowIdentifiers.Count Then
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Visible
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                    End If
                    ' The restored rows still hold unsaved changes, so the grid stays dirty.
                    f.Grid.IsDirty = True
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                    f.Grid.IsDirty = False
                End If

                ' ErrorData is cleared so the next refresh does not apply the same errors again.
                f.Grid.ErrorData = Nothing
                f.Grid.RefreshGrid(dt)

                f.Grid.ControlPermissions.ApplyPermissionType()

            Catch ex As Structures.ScreenDataException
                ' The screen exception also carries the query's parameter text and a message meant
                ' for the user.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Both catch paths set the abort flag, so any failure ends in a critical-error
                ' report for this screen.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


        Public Sub RefreshMainFilters()
            Dim f As Fields = _cfg.Fields
            ' Setting values from code must not fire the filter handlers. The Finally block turns
            ' events back on even when a lookup throws, and the exception still reaches the
            ' caller.
            WFSV.IsSuppressEvents = True
            Try

            ' On first load every filter is reset, so the defaults below start from a known state.
            If Not _cfg.IsInitialised Then
                f.ClientIDFilterComboBox.SelectedValue = Nothing
                f.ServiceTypeIDFilterComboBox.SelectedValue = Nothing
                f.AssetTypeIDFilterComboBox.SelectedValue = Nothing
                f.IsDefaultFilterCheckBox.IsChecked = False
                f.IsActiveFilterCheckBox.IsChecked = False
                f.DBSearchTextFilterTextBox.Value = Nothing
            End If

            FILTER_PANEL_DATA.ClientID_CACHEITEM = APSV.DataLayer.Client_SimpleList.Get()
            If Not FILTER_PANEL_DATA.ClientID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.ClientID_CACHEITEM)
            f.ClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Client_SimpleList.Fields.CLIENTID, GALROREN.Common.DAL.Silos.Client_SimpleList.Fields.CLIENTNAME)

            ' The combo box must be initialised before the spawning screen's client can be
            ' selected, so this step comes after Initialize.
            If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
                f.ClientIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ClientID
            End If

            FILTER_PANEL_DATA.ServiceTypeID_CACHEITEM = APSV.DataLayer.ServiceType.Get()
            If Not FILTER_PANEL_DATA.ServiceTypeID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.ServiceTypeID_CACHEITEM)
            f.ServiceTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ServiceTypeID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.ServiceType.Fields.SERVICETYPEID, GALROREN.Common.DAL.Silos.ServiceType.Fields.SERVICETYPENAME)

            FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = APSV.DataLayer.AssetType_SimpleList.Get()
            If Not FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM)
            f.AssetTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPEID, GALROREN.Common.DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPENAME)

            ' Without a spawn value, the first load defaults to Active only. A spawned screen
            ' keeps both checkboxes unchecked from the reset, so the chosen client alone drives
            ' the query.
            If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
                f.IsDefaultFilterCheckBox.IsChecked = False
            End If

            If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
                f.IsActiveFilterCheckBox.IsChecked = True
            End If

            Finally
            WFSV.IsSuppressEvents = False
            End Try

            ' This check runs after events are turned back on, and it hides the filter button when
            ' no filter is set.
            If _cfg.DataBinder.Filters_IsValid Then
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
            Else
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
            End If

        End Sub

#Region " Filter Validation "

        ''' <summary>
        ''' At present the only rule is that some filter is selected. Further checks would go before
        ''' the final Return True.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean
            ' Runs all filter validation 
            Dim f As Fields = _cfg.Fields
            If Not Filters_IsSelected() Then Return False
            Return True
        End Function
        Public Function Filters_IsSelected() As Boolean
            ' Ensures that one or more filters within the filter panel have been selected.
            Dim f As Fields = _cfg.Fields
            ' The label is cleared first so that an old message disappears once the filters become
            ' valid.
            f.Filter_ValidationLabel.Caption = ""
            If f.ClientIDFilterComboBox.SelectedValue.HasValue Then Return True
            If f.ServiceTypeIDFilterComboBox.SelectedValue.HasValue Then Return True
            If f.AssetTypeIDFilterComboBox.SelectedValue.HasValue Then Return True
            If f.IsDefaultFilterCheckBox.IsChecked Then Return True
            ' Active being checked is the default, so only an unchecked box counts as a chosen
            ' filter. For example, a first load with only Active checked and nothing else fails
            ' the check and shows the message.
            If f.IsActiveFilterCheckBox.IsChecked = False Then Return True
            If f.DBSearchTextFilterTextBox.Value IsNot Nothing Then Return True

            f.Filter_ValidationLabel.Caption = "Please select at least one filter"
            Return False
        End Function

#End Region

    End Class

End Namespace
