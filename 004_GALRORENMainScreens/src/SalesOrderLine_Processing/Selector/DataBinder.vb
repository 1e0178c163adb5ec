' Loads the selector grid and the control values. On first Refresh, RefreshControls copies the
' auto-select flag and the preset sales order line ID from the spawn parameters while events are
' suppressed. Refresh_Grid hides the grid when there is nothing to search and loading on display
' is off. Otherwise it queries by search text and ID, fills the grid, and on first load selects
' the preset row. It always ends by running PostRefresh, which may close the dialog.
Option Explicit On
Option Infer Off
Option Strict On

Imports RalnoRo.WinForms.Settings

Namespace SalesOrderLine_Processing.Selector

    Public Class DataBinder

        Public Property IsDirty As Boolean = False

        Private ReadOnly _cfg As Configuration

        Sub New(configuration As Configuration)

            _cfg = configuration

            Me.IsDirty = False

        End Sub

        Public Sub Refresh_Grid()

            With _cfg.Fields

                .Grid.ControlPermissions.ResetState()

                ' With no ID, no search text and IsDisplayOnLoad False, as under auto-select, the
                ' grid is hidden and no query runs.
                If Not .SalesOrderLineID.HasValue _
                  And .SearchTextBox.Value Is Nothing _
                    And Not _cfg.IsDisplayOnLoad Then

                    .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.HIDDEN

                Else

                    .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.READWRITE

                    If .SalesOrderLineID.HasValue _
                      OrElse .SearchTextBox.Value IsNot Nothing _
                        OrElse _cfg.IsInitialised _
                           OrElse _cfg.IsDisplayOnLoad Then

                        Grid_DATA.CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ProcessingSearch.Get(CType(.SearchTextBox.Value, String), .SalesOrderLineID)

                        ' A failed query throws ScreenDataException, which the calling Refresh or
                        ' search handler turns into an abort.
                        If Not Grid_DATA.CacheItem.Success Then

                            Throw New GALROREN.Common.Structures.ScreenDataException(Grid_DATA.CacheItem, False, False)

                        End If

                        .Grid.RefreshGrid(Grid_DATA.CacheItem.Data, Nothing)

                        If .SalesOrderLineID.HasValue _
                         AndAlso Not _cfg.IsInitialised Then

                            ' When the preset ID returned no row, the search text is cleared and
                            ' the search handler reruns; if the text had changed, that clears the
                            ' ID and reloads by text.
                            If .Grid.CurrentRow(False) IsNot Nothing Then

                                .Grid.SelectRow(.SalesOrderLineID.Value)
                                .SearchTextBox.Value = .Grid.CurrentRow(False).Value(Fields.Grid_Columns.AssetSerialNo)

                            Else

                                .SearchTextBox.Value = Nothing

                                _cfg.BusinessLogic.SearchTextBox_Validated(Nothing, Nothing)

                            End If

                        End If

                    End If

                End If

                .Grid.ApplyPermissionType()

                ' PostRefresh runs whether or not the grid was hidden or queried, and its result
                ' is kept on the configuration.
                _cfg.CustomMethodResult = _cfg.CustomMethods.PostRefresh()

                If (_cfg.CustomMethodResult.HasMessage) Then

                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)

                End If

            End With

        End Sub

        Public Sub RefreshControls()

            With _cfg.Fields

                WFSV.IsSuppressEvents = True

                If Not _cfg.IsInitialised Then

                    .AssetSerialNo = Nothing
                    .SalesOrderLineID = Nothing
                    .IsAutoSelect = False
                    .SearchTextBox.Value = Nothing

                End If

                ' The spawn parameters set the ID and auto-select flag on every call, including
                ' after initialisation.
                .IsAutoSelect = _cfg.SpawnParameters.IsAutoSelect
                .SalesOrderLineID = _cfg.SpawnParameters.SalesOrderLineID

                WFSV.IsSuppressEvents = False

            End With

            Me.IsDirty = False

        End Sub

    End Class

End Namespace
