Option Explicit On
Option Strict On

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security

Namespace EventLog.List
    ''' <summary>
    ''' The event log grid: one row per job run (usp_System_GetEventLog), its status coloured by the
    ''' traffic light, with buttons to open the event and to clear or reset its scheduled job. Written
    ''' after ErrorLog.List's fields.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Kept for the TabStrip key handlers set up at the end of the constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The header labels are placed by View; the subtitle gets no caption here.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Labels.Label
        Public Property HeaderPanelSubTitleLabel As Labels.Label
        Public Property HeaderPanelUserInfoLabel As Labels.Label
        Public Property AppScreenID As Integer?
        Public Property Tabs As TabStrip
        Public Property GridTab As Tab
        Public Property Grid As Controls.Grids.Grid

        ''' <summary>
        ''' The column definitions are Shared properties, so each new Fields reassigns them and a
        ''' second open instance of the screen replaces the objects the first one built. The grid is
        ''' given this structure's type, and DataBinder reads the COLUMN_ names from it.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property COLUMN_ISVALID As Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As Controls.Grids.GridColumn
            Public Shared Property EventLogID As Controls.Grids.GridColumn
            Public Shared Property JobID As Controls.Grids.GridColumn
            Public Shared Property TrafficLightID As Controls.Grids.GridColumn
            Public Shared Property StartLocalDateTime As Controls.Grids.GridColumn
            Public Shared Property EndLocalDateTime As Controls.Grids.GridColumn
            Public Shared Property JobDisplayName As Controls.Grids.GridColumn
            Public Shared Property ScheduleName As Controls.Grids.GridColumn
            Public Shared Property SchedulerName As Controls.Grids.GridColumn
            Public Shared Property UserName As Controls.Grids.GridColumn
            Public Shared Property EventSeconds As Controls.Grids.GridColumn
            Public Shared Property CompositeEventStatusName As Controls.Grids.GridColumn
            Public Shared Property ClearBlockedUntilDateTimeButton As Controls.Grids.GridColumn
            Public Shared Property ResetButton As Controls.Grids.GridColumn
            Public Shared Property EditEventLogButton As Controls.Grids.GridColumn
        End Structure

        ''' <summary>
        ''' _cfg is assigned first because the last step passes it to the TabStrip.
        ''' </summary>
        Public Sub New(configuration As Configuration)

            Me._cfg = configuration

            Me.HeaderPanelTitleLabel = New Labels.Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Event Log"}
            Me.HeaderPanelSubTitleLabel = New Labels.Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
            ' The user caption is built once, as display name, " - ", then role, so it does not
            ' follow later changes to the current user.
            Me.HeaderPanelUserInfoLabel = New Labels.Label() With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

            Me.GridTab = New Tab() With {.Name = "Grid", .Caption = "Event Log"}
            ' "Data Admin" is the same security group given to the visible columns and to the grid
            ' itself.
            Me.GridTab.ControlPermissions.SecurityGroup = "Data Admin"

            ' These five hidden bookkeeping columns must keep the same names as the columns
            ' DataBinder adds to the data table, because DataBinder takes its names from these
            ' objects.
            Grid_Columns.COLUMN_ISVALID = New Controls.Grids.GridColumn("COLUMN_ISVALID", Controls.Grids.ColumnType.Text, designPermissionType:=PermissionType.Hidden)
            Grid_Columns.COLUMN_HASCHANGED = New Controls.Grids.GridColumn("COLUMN_HASCHANGED", Controls.Grids.ColumnType.Text, designPermissionType:=PermissionType.Hidden)
            Grid_Columns.COLUMN_ISDELETED = New Controls.Grids.GridColumn("COLUMN_ISDELETED", Controls.Grids.ColumnType.Text, designPermissionType:=PermissionType.Hidden)
            Grid_Columns.COLUMN_ERRORFLAG = New Controls.Grids.GridColumn("COLUMN_ERRORFLAG", Controls.Grids.ColumnType.Text, designPermissionType:=PermissionType.Hidden)
            ' The error button column is 21 pixels wide, pinned to the left, and hidden like the
            ' other bookkeeping columns.
            Grid_Columns.COLUMN_ERRORBUTTON = New Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", Controls.Grids.ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden)
            Grid_Columns.COLUMN_ERRORTEXT = New Controls.Grids.GridColumn("COLUMN_ERRORTEXT", Controls.Grids.ColumnType.Text, designPermissionType:=PermissionType.Hidden)
            ' The ID columns take their names from the data layer's field constants and stay
            ' hidden. EventLogID is also the key the grid is built with below.
            Grid_Columns.EventLogID = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.EventLog.Fields.EVENTLOGID, Controls.Grids.ColumnType.Number, designPermissionType:=PermissionType.Hidden)
            Grid_Columns.JobID = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.EventLog.Fields.JOBID, Controls.Grids.ColumnType.Number, designPermissionType:=PermissionType.Hidden)
            Grid_Columns.TrafficLightID = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.EventLog.Fields.TRAFFICLIGHTID, Controls.Grids.ColumnType.Number, designPermissionType:=PermissionType.Hidden)
            ' The caption is split by vbCrLf onto two header lines. The value is shown as day,
            ' short month name, year and 24-hour time with seconds.
            Grid_Columns.StartLocalDateTime = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.EventLog.Fields.STARTLOCALDATETIME, Controls.Grids.ColumnType.Text, "Start" & vbCrLf & "Date/Time", 140, designPermissionType:=PermissionType.Read, securityGroup:="Data Admin", textAlignment:=ContentAlignment.MiddleCenter, formatString:="dd MMM yyyy HH:mm:ss")
            Grid_Columns.EndLocalDateTime = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.EventLog.Fields.ENDLOCALDATETIME, Controls.Grids.ColumnType.Text, "End" & vbCrLf & "Date/Time", 140, designPermissionType:=PermissionType.Read, securityGroup:="Data Admin", textAlignment:=ContentAlignment.MiddleCenter, formatString:="dd MMM yyyy HH:mm:ss")
            ' Job gets no width, unlike the other visible columns, which all get fixed widths.
            Grid_Columns.JobDisplayName = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.EventLog.Fields.JOBDISPLAYNAME, Controls.Grids.ColumnType.Text, "Job", Nothing, designPermissionType:=PermissionType.Read, securityGroup:="Data Admin")
            Grid_Columns.ScheduleName = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.EventLog.Fields.SCHEDULENAME, Controls.Grids.ColumnType.Text, "Schedule", 110, designPermissionType:=PermissionType.Read, securityGroup:="Data Admin")
            Grid_Columns.SchedulerName = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.EventLog.Fields.SCHEDULERNAME, Controls.Grids.ColumnType.Text, "Scheduler", 90, designPermissionType:=PermissionType.Read, securityGroup:="Data Admin")
            Grid_Columns.UserName = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.EventLog.Fields.USERNAME, Controls.Grids.ColumnType.Text, "User", 90, designPermissionType:=PermissionType.Read, securityGroup:="Data Admin")
            ' The format shows whole seconds with at least one digit: 0 shows as "0", and 12.6
            ' rounds to "13".
            Grid_Columns.EventSeconds = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.EventLog.Fields.EVENTSECONDS, Controls.Grids.ColumnType.Number, "Seconds", 60, designPermissionType:=PermissionType.Read, securityGroup:="Data Admin", textAlignment:=ContentAlignment.MiddleRight, formatString:="################0")
            Grid_Columns.CompositeEventStatusName = New Controls.Grids.GridColumn(GALROREN.Common.DAL.Silos.EventLog.Fields.COMPOSITEEVENTSTATUSNAME, Controls.Grids.ColumnType.Text, "Status", 110, designPermissionType:=PermissionType.Read, securityGroup:="Data Admin")
            ' The job buttons act on the row's scheduled job (JobID); a run with no job leaves them idle.
            Grid_Columns.ClearBlockedUntilDateTimeButton = New Controls.Grids.GridColumn(GRID_DBSCHEDULEJOB_CLEARBLOCKEDUNTILDATETIMEBUTTON, Controls.Grids.ColumnType.Button, "Unblock", 60, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Ignore, False, True, securityGroup:="Data Admin")
            ' The Unblock, Reset and ">>" buttons are pinned to the right, so they stay in view
            ' when the grid scrolls sideways.
            Grid_Columns.ResetButton = New Controls.Grids.GridColumn(GRID_DBSCHEDULEJOB_RESETBUTTON, Controls.Grids.ColumnType.Button, "Reset", 50, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Ignore, False, True, securityGroup:="Data Admin")
            ' The ">>" button is 29 pixels wide and is the last of the three right-pinned button
            ' columns.
            Grid_Columns.EditEventLogButton = New Controls.Grids.GridColumn(GRID_EDITEVENTLOGBUTTON, Controls.Grids.ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Ignore, True, securityGroup:="Data Admin")

            ' The grid is keyed on EVENTLOGID, the same field as the hidden EventLogID column, and
            ' shares the "Data Admin" security group.
            Me.Grid = New Controls.Grids.Grid("Grid", GetType(Grid_Columns), GALROREN.Common.DAL.Silos.EventLog.Fields.EVENTLOGID, PermissionType.Ignore, False, False, True, False, False, False, "Data Admin", False, Nothing, Nothing, Nothing, False, False)
            ' "Grid" is the tab selected by default. It must match the tab's Name and the names
            ' View passes to AddTabToTabDock and SelectTab.
            Me.Tabs = New TabStrip(New List(Of Tab) From {GridTab}, "Grid")
            ' This needs _cfg to be set already, which the first line of the constructor ensures.
            Me.Tabs.UseCustomKeyHandlers(Me._cfg)

        End Sub

    End Class

End Namespace
