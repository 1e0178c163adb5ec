' Moves data between the selector's fields, the spawn parameters and the load search.
' RefreshControls and RefreshTabFilters_MainTab seed the load ID, search text and active filter on
' first load. Refresh_Grid then decides from those values whether to query, keeps the result in
' the shared Grid_DATA cache and fills the grid.
Imports GALROREN.Common.Structures
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers.APSV.DataLayer

Namespace SalesOrderLoad.Selector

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

                ' With no load ID, no search text, no selected filter and no display-on-load
                ' request, no query runs and the grid is left in Read_Apply state.
                If Not .SalesOrderLoadID.HasValue And .SearchTextBox.Value Is Nothing And Not Filters_IsSelected() AndAlso Not _cfg.IsDisplayOnLoad Then ' BL23 ' BL26
                    .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Read_Apply
                Else
                    .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Not_Applicable
                    ' For example, opened with a spawn load ID of 42 and empty text, the search
                    ' runs by ID. On first load, if a row is current, the grid selects load 42 and
                    ' copies its load number into the search box.
                    If .SalesOrderLoadID.HasValue OrElse .SearchTextBox.Value IsNot Nothing OrElse _cfg.IsInitialised OrElse _cfg.IsDisplayOnLoad Then ' BL24
                        '   BL20.2 Check for Results from Search Criteria
                        ' BL25
                        Grid_DATA.CacheItem = APSV.DataLayer.SalesOrderLoad_Search.Get(.SearchTextBox.Value, .Main_IsActiveFilter, .SalesOrderLoadID)

                        ' A failed search throws ScreenDataException, and the calling handler
                        ' turns it into abort-and-close.
                        If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)
                        .Grid.RefreshGrid(Grid_DATA.CacheItem.Data)

                        If .SalesOrderLoadID.HasValue AndAlso Not _cfg.IsInitialised Then
                            If .Grid.CurrentRow IsNot Nothing Then
                                .Grid.SelectRow(.SalesOrderLoadID.Value)
                                .SearchTextBox.Value = .Grid.CurrentRow.Value(Fields.Grid_Columns.LoadNo)
                            Else
                                .SearchTextBox.Value = Nothing
                                _cfg.BusinessLogic.SearchTextBox_Validated(Nothing, Nothing)
                            End If
                        End If

                    End If

                End If
                .Grid.ApplyPermissionType()
                ' Filters are marked unchanged after each refresh, so the next validation
                ' re-queries only after new edits.
                .HasFiltersChanged = False ' BL25.1, BL20.1

            End With

        End Sub

        Public Sub RefreshTabFilters_MainTab()
            ' BL15
            Try

                With _cfg.Fields
                    If (Not _cfg.IsInitialised) Then
                        .Main_IsActiveFilter = False
                    End If
                    ' The active flag from the spawn parameters overrides the default of False
                    ' while the main tab is not yet marked initialised.
                    If (_cfg.SpawnParameters.Main_IsActive.HasValue AndAlso Not _cfg.MainTab_IsInitialised) Then
                        .Main_IsActiveFilter = _cfg.SpawnParameters.Main_IsActive
                    End If
                End With

            Catch ex As ScreenDataException

                _cfg.SetAbortAndClose(ex)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try
        End Sub

        Public Sub RefreshControls()
            With _cfg.Fields
                ' Events are suppressed while fields are set, so setting values here does not
                ' raise control events.
                WFSV.IsSuppressEvents = True

                '   BL18.1.1 Other Properties
                If (Not _cfg.IsInitialised) Then
                    .LoadNo = Nothing
                    .SalesOrderLoadID = Nothing
                    .SearchTextBox.Value = Nothing
                End If

                '   BL18.1.3 Consignment Load ID
                .SalesOrderLoadID = _cfg.SpawnParameters.SalesOrderLoadID 'BL20

                WFSV.IsSuppressEvents = False
                IsDirty = False

            End With
        End Sub

        ''' <summary>
        ''' The body checks no filters and returns False, so Refresh_Grid's decision rests on the
        ''' ID, the text and the display-on-load flag.
        ''' </summary>
        Public Function Filters_IsSelected() As Boolean
            Dim outp As Boolean = False

            With _cfg.Fields

            End With

            Return outp
        End Function


    End Class

End Namespace
