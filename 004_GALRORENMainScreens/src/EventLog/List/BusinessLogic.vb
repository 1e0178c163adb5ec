Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace EventLog.List

    ''' <summary>
    ''' Event handlers of the event log list: the edit button (and a double click) opens
    ''' EventLog.Editor; the job buttons clear the job's blocked-until time or reset it, then reload.
    ''' Written after ErrorLog.List's business logic.
    ''' </summary>
    Public Class BusinessLogic

        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Configuration.KeyDown forwards every key here, and this does nothing with it.
        ''' </summary>
        Sub KeyDown(e As KeyEventArgs)
        End Sub

        ''' <summary>
        ''' The grid is initialised on the first refresh of its tab. Data reloads while the screen
        ''' is not yet initialised, which ShowScreen's first Refresh always is, or when the cached
        ''' grid data is no longer valid. The grid is then enabled.
        ''' </summary>
        Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
            If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
            If Not _cfg.IsInitialised OrElse Not Grid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_Grid()
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
            End If
        End Sub

        Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
            Select Case buttonName
                Case GRID_EDITEVENTLOGBUTTON
                    ' Without an EventLogID the button does nothing. The list refreshes unless the
                    ' dialog was cancelled without a row version validation.
                    If row(Fields.Grid_Columns.EventLogID) IsNot Nothing Then
                        Dim result = App.MainForm.OpenDialog(GetType(Editor.Configuration), New Editor.SpawnParameters With {.EventLogID = row(Fields.Grid_Columns.EventLogID)})
                        If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then _cfg.Refresh()
                    End If
                Case GRID_DBSCHEDULEJOB_CLEARBLOCKEDUNTILDATETIMEBUTTON, GRID_DBSCHEDULEJOB_RESETBUTTON
                    ' Both job buttons share this path and differ only in which data layer call
                    ' runs. A row with no JobID does nothing.
                    Dim jobID As Integer? = row(Fields.Grid_Columns.JobID)
                    If jobID Is Nothing Then Exit Sub
                    Dim result = If(buttonName = GRID_DBSCHEDULEJOB_RESETBUTTON,
                                    APSV.DataLayer.DBScheduleJob_Reset.Execute(jobID),
                                    APSV.DataLayer.DBScheduleJob_ClearBlockedUntilDateTime.Execute(jobID))
                    ' On failure only non-validation errors are logged, the user always gets the
                    ' message, and the list is not refreshed.
                    If Not result.Success Then
                        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                        MessageBoxHelper.ShowOK(result.UserErrorMessage())
                        Exit Sub
                    End If
                    ' The cached item is cleared before Refresh, as ShowScreen also does.
                    Grid_DATA.CacheItem = Nothing
                    _cfg.Refresh()
            End Select
        End Sub

        Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
            ' A double click works like the edit button, but only while that button's column is
            ' Enabled.
            If Fields.Grid_Columns.EditEventLogButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                Grid_ButtonClick(sender, GRID_EDITEVENTLOGBUTTON, row)
            End If
        End Sub

    End Class

End Namespace
