Imports RalnoRo.WinForms.Security

Namespace SalesOrderLine_ServiceContractReqSummary.List
''' <summary>
''' Loads the two filter lists and the summary grid (asset counts per consignment client and asset
''' type still needing a service contract) and checks the filters before a search. Written after
''' SalesOrderLine_ForeignAssetDecisionReview.List.DataBinder, with only what this screen calls.
''' </summary>
Public Class DataBinder

    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean = False

    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration
    End Sub

    ''' <summary>
    ''' Fetches the summary rows for the current filters. The grid is read only, so there are no
    ''' failed saves to merge back in.
    ''' </summary>
    Public Sub Refresh_Grid()

        With _cfg.Fields

            Try

                Grid_DATA.CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReqSummary.Get(
                    .AssetTypeIDFilterComboBox.SelectedValue,
                    .ConsignmentClientIDFilterComboBox.SelectedValue)

                If Not Grid_DATA.CacheItem.Success Then
                    Throw New GALROREN.Common.Structures.ScreenDataException(Grid_DATA.CacheItem, False, False)
                End If

                Dim dt As DataTable = Grid_DATA.CacheItem.Data

                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                .Grid.IsDirty = False
                .Grid.ErrorData = Nothing
                .Grid.RefreshGrid(dt, Nothing)

                .Grid.ControlPermissions.ApplyPermissionType()

            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End With

    End Sub

    ''' <summary>
    ''' Rebuilds both filter lists. On the first call it also clears the filters and applies spawn
    ''' values.
    ''' </summary>
    Public Sub RefreshMainFilters()
        With _cfg.Fields

            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

            If Not _cfg.IsInitialised Then
                .ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
                .AssetTypeIDFilterComboBox.SelectedValue = Nothing
            End If

            'Consignment Client.
            FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.Client_SimpleList.Get(Nothing, False, False, False, False, True, False, False, False, Nothing)

            If Not FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Success Then
                Throw New GALROREN.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM, False, False)
            End If

            .ConsignmentClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Client_SimpleList.Fields.CLIENTID, GALROREN.Common.DAL.Silos.Client_SimpleList.Fields.CLIENTNAME)

            If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
                .ConsignmentClientIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ConsignmentClientID
            End If

            'Asset Type.
            FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.AssetType_SimpleList.Get(Nothing, Nothing)

            If Not FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Success Then
                Throw New GALROREN.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM, False, False)
            End If

            .AssetTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPEID, GALROREN.Common.DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPENAME)

            If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
                .AssetTypeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.AssetTypeID
            End If

            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

            If Filters_IsValid() Then
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
            Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
            End If

        End With
    End Sub

    ''' <summary>
    ''' Valid when at least one filter is set; otherwise the validation label asks for one. As in
    ''' SalesOrderLine_ForeignAssetDecisionReview.List.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean

        With _cfg.Fields

            .Filter_ValidationLabel.Caption = ""

            'Consignment Client.
            If .ConsignmentClientIDFilterComboBox.SelectedValue.HasValue Then Return True

            'Asset Type.
            If .AssetTypeIDFilterComboBox.SelectedValue.HasValue Then Return True

            'No filter selected, inform the user
            .Filter_ValidationLabel.Caption = "Please select at least one filter"
            Return False

        End With

    End Function

End Class
End Namespace
