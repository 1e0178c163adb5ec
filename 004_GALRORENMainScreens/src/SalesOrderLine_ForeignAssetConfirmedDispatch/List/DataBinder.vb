' Written for SalesOrderLine_ForeignAssetConfirmedDispatch.List from its callers (Configuration,
' BusinessLogic), following the DataBinder of the sibling screen SalesOrderLine_ForeignAssetConfirmedBreakdown.List.
Namespace SalesOrderLine_ForeignAssetConfirmedDispatch.List

''' <summary>
''' Loads the data for the dispatch and destruction list. The originator client list goes into
''' FILTER_PANEL_DATA and the grid rows go into Grid_DATA. Any failed load is handed to
''' Configuration, which aborts and closes the screen.
''' </summary>
Public Class DataBinder

    ''' <summary>
    ''' Gives access to the screen's Fields, its spawn parameters and the abort state it shares with
    ''' the other screen classes.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
        _cfg = configuration
    End Sub

    ''' <summary>Reads the originator client filter and data-binds the grid.</summary>
    Public Sub Refresh_Grid()

        With _cfg.Fields
            Try
                ' Passes the combo box's SelectedValue straight through, so an empty selection
                ' sends Nothing. The result is kept in the module-level Grid_DATA, so
                ' Grid_DATA.IsValid can later check it against the cache and its expiry.
                Grid_DATA.CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.Get(.OriginatorClientIDFilterComboBox.SelectedValue)

                ' A failed load throws before the grid is touched, so the grid keeps whatever it
                ' showed before.
                If Not Grid_DATA.CacheItem.Success Then Throw New GALROREN.Common.Structures.ScreenDataException(Grid_DATA.CacheItem, False, False)

                .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Dim DataTable = Grid_DATA.CacheItem.Data
                ' Each of the five added columns has a default value. Each loaded row therefore
                ' starts valid, not deleted, unchanged, with no error and with empty error text.
                DataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                DataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                DataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                DataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                DataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
                ' Clearing the dirty flag and the error data means a fresh load starts with no
                ' pending edits or errors.
                .Grid.IsDirty = False
                .Grid.ErrorData = Nothing
                ' Binds the same table that the five columns were just added to.
                .Grid.RefreshGrid(Grid_DATA.CacheItem.Data, Nothing)
                ' Applied after binding, so the Enabled type set above takes effect on the newly
                ' bound grid.
                .Grid.ControlPermissions.ApplyPermissionType()

            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Finally runs on success too, so the critical error is raised only when the abort
                ' flag is set.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End With

    End Sub

    ''' <summary>Loads the originator client list; the selection is cleared on first load only, then set from the spawn call.</summary>
    Public Sub RefreshMainFilters()
        With _cfg.Fields
            ' Suppressing events keeps the programmatic SelectedValue changes below from firing
            ' the screen's change handlers.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

            If Not _cfg.IsInitialised Then
                .OriginatorClientIDFilterComboBox.SelectedValue = Nothing
            End If

            FILTER_PANEL_DATA.OriginatorClientID_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.Client_SimpleList.Get(Nothing, False, False, False, False, False, False, False, False, Nothing)
            If Not FILTER_PANEL_DATA.OriginatorClientID_CACHEITEM.Success Then Throw New GALROREN.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.OriginatorClientID_CACHEITEM, False, False)
            ' CLIENTID is the value member, so SelectedValue is a client id and can be matched
            ' against the spawn value.
            .OriginatorClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.OriginatorClientID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Client_SimpleList.Fields.CLIENTID, GALROREN.Common.DAL.Silos.Client_SimpleList.Fields.CLIENTNAME)
            ' This runs after Initialize, so the id is looked up in the freshly loaded list. For
            ' example, a spawn OriginatorClientID of 42 selects client 42 on the first load only,
            ' and later refreshes keep the user's choice.
            If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters IsNot Nothing AndAlso _cfg.SpawnParameters.OriginatorClientID.HasValue Then
                .OriginatorClientIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.OriginatorClientID
            End If

            ' Events are turned back on before the button state is set.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
            ' Filters_IsValid returns True, so the Filter button is made Enabled.
            If Filters_IsValid() Then
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
            Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
            End If
        End With
    End Sub

    ''' <summary>The originator client filter may be left empty (the list then covers every originator).</summary>
    Public Function Filters_IsValid() As Boolean
        Return True
    End Function

End Class
End Namespace
