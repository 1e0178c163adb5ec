' Loads the selector's controls, filters and grid from the spawn parameters and the sales order
' search, using the shared Configuration. Refresh calls RefreshControls and
' RefreshTabFilters_MainTab on the first load, and Refresh_Grid whenever the grid must reload;
' BusinessLogic also calls Refresh_Grid after a search change. Refresh_Grid and
' BusinessLogic.SearchTextBox_Validated can call each other, and errors raised in Refresh_Grid are
' handled by whichever caller started it.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace SalesOrder.Selector
Public Class DataBinder


    Public Property IsDirty As Boolean = False
    Private ReadOnly _cfg As Configuration

    Public Sub New(configuration As Configuration)
        _cfg = configuration
        IsDirty = False
    End Sub

    Public Sub Refresh_Grid()
        With _cfg.Fields
            .Grid.ControlPermissions.ResetState()
            ' The grid is disabled without a query only when there is no order ID, no search text,
            ' no selected filter and no display-on-load request; for example, opening the dialog
            ' with no spawn order ID and no unconfirmed or separate flag shows an empty, disabled
            ' grid.
            If Not .SalesOrderID.HasValue And .SearchTextBox.Value Is Nothing And Not Filters_IsSelected() And Not _cfg.IsDisplayOnLoad Then
                .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Disabled

            Else
                .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Normal
                ' Once the screen is initialised, the query runs even with empty search text, so a
                ' later refresh lists orders by the filters alone.
                If .SalesOrderID.HasValue OrElse .SearchTextBox.Value IsNot Nothing OrElse _cfg.IsInitialised OrElse
                        _cfg.IsDisplayOnLoad Then
                    Grid_Data.CacheItem = APSV.DataLayer.SalesOrder_Search.Get( .SearchTextBox.Value,
                                                                                .Main_ConsignmentClientIDFilter,
                                                                                .SalesOrderID, .Main_IsUnconfirmedFilter,
                                                                                .Main_IsIncomingFilter,
                                                                                .Main_IsSeparateFilter,
                                                                                .Main_IsNotFullyInvoicedFilter)


                    ' A failed search throws ScreenDataException carrying the cache item; the
                    ' caller's handler turns it into an abort and close.
                    If Not Grid_Data.CacheItem.Success Then
                        Throw New ScreenDataException(Grid_Data.CacheItem, False, False)
                    End If
                    .Grid.RefreshGrid(Grid_Data.CacheItem.Data, Nothing)
                    ' On the first load, a spawn order ID is preselected and its full name is
                    ' shown in the search box. If that ID is not among the results, the search box
                    ' is cleared and the validation handler runs, which clears SalesOrderID and
                    ' searches again when it sees a text or filter change.
                    If .SalesOrderID.HasValue AndAlso Not _cfg.IsInitialised Then
                        .Grid.SelectRow(.SalesOrderID.Value)
                        If (.Grid.CurrentRow(False) Is Nothing) = False Then
                            .SearchTextBox.Value = .Grid.CurrentRow(False).Value(.Grid_Columns.SalesOrderFullName)
                        Else
                            .SearchTextBox.Value = Nothing
                            _cfg.BusinessLogic.SearchTextBox_Validated(Nothing, Nothing)
                        End If
                    End If
                End If
            End If
            .Grid.ApplyPermissionType()
            ' The flag is reset after every refresh, so SearchTextBox_Validated re-queries only
            ' for filter changes made after this point.
            .HasFiltersChanged = False
        End With
    End Sub

    Public Sub RefreshTabFilters_MainTab()
        Try

            With _cfg.Fields

                ' On the first load the filters start from empty defaults, and each spawn
                ' parameter that has a value then overrides its filter while MainTab_IsInitialised
                ' is False.
                If Not _cfg.IsInitialised Then
                    .Main_ConsignmentClientIDFilter = Nothing
                    .Main_IsUnconfirmedFilter = False
                    .Main_IsIncomingFilter = False
                    .Main_IsSeparateFilter = False
                    .Main_IsNotFullyInvoicedFilter = False
                End If
                If _cfg.SpawnParameters.Main_ConsignmentClientID IsNot Nothing AndAlso Not _cfg.MainTab_IsInitialised Then
                    .Main_ConsignmentClientIDFilter = _cfg.SpawnParameters.Main_ConsignmentClientID
                End If
                If _cfg.SpawnParameters.Main_IsUnconfirmed IsNot Nothing AndAlso Not _cfg.MainTab_IsInitialised Then
                    .Main_IsUnconfirmedFilter = CBool(_cfg.SpawnParameters.Main_IsUnconfirmed)
                End If
                If _cfg.SpawnParameters.Main_IsIncoming IsNot Nothing AndAlso Not _cfg.MainTab_IsInitialised Then
                    .Main_IsIncomingFilter = CBool(_cfg.SpawnParameters.Main_IsIncoming)
                End If
                If _cfg.SpawnParameters.Main_IsSeparate IsNot Nothing AndAlso Not _cfg.MainTab_IsInitialised Then
                    .Main_IsSeparateFilter = CBool(_cfg.SpawnParameters.Main_IsSeparate)
                End If
                If _cfg.SpawnParameters.Main_IsNotFullyInvoiced IsNot Nothing AndAlso Not _cfg.MainTab_IsInitialised Then
                    .Main_IsNotFullyInvoicedFilter = CBool(_cfg.SpawnParameters.Main_IsNotFullyInvoiced)
                End If
            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub RefreshControls()

        With _cfg.Fields


            ' Events are suppressed while values are set, so changing the search box here does not
            ' fire the validation handler; the flag is lowered before returning.
            WFSV.IsSuppressEvents = True

            If Not _cfg.IsInitialised Then
                .SalesOrderFullName = Nothing
                .SalesOrderID = Nothing

                .IsAutoSelect = False
                .SearchTextBox.Value = Nothing


            End If


            ' These two spawn values are applied on every call, not only on the first load, so
            ' they replace the defaults set just above.
            .IsAutoSelect = _cfg.SpawnParameters.IsAutoSelect
            .SalesOrderID = _cfg.SpawnParameters.SalesOrderID

            WFSV.IsSuppressEvents = False

            IsDirty = False
        End With
    End Sub

    Public Function Filters_IsSelected() As Boolean
        With _cfg.Fields
            Return False
        End With
    End Function

End Class
End Namespace
