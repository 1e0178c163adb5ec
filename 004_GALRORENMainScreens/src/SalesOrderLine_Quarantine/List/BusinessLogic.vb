Option Explicit On
Option Strict On

Imports GALROREN.Common
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security

Namespace SalesOrderLine_Quarantine.List
	''' <summary>
	''' Screen logic for the quarantine list: filter panel handling, keyboard shortcuts, grid
	''' buttons and re-validating suggested service contracts. Screen-level failures set the abort
	''' flag and close the screen through ScreenCriticalError.
	''' </summary>
	Public Class BusinessLogic
    
		Private ReadOnly _cfg As Configuration

		Public Sub New(ByVal config As Configuration)
			_cfg = config
		End Sub

#Region "Control Events"

   Public Sub CalcSuggestedServiceContractButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            _cfg.BusinessLogic.CalcSuggestedServiceContract()
        End With
    End Sub

      Public Sub KeyDown(ByVal e As KeyEventArgs)
        Try
            With _cfg

                'Don't mess with the function keys
                If e.KeyCode = Keys.F11 Then Exit Sub

                'Don't mess with the keys used by the browsers
                If e.Alt And e.KeyCode = Keys.C Then Exit Sub

                'Collapse/Expand Filter Panel
                If e.KeyCode = Keys.F4 Then
                    ' A zero-width expanded filter column means the panel is collapsed, so F4
                    ' highlights Expand; otherwise it highlights Collapse.
                    If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                        _cfg.Fields.FilterPanelExpandButton.Highlight()
                    Else
                        _cfg.Fields.FilterPanelCollapseButton.Highlight()
                    End If
                    Exit Sub
                End If

                'Filter Button (only fire the click if it's enabled according to permissions and is visible)
                If e.Alt And e.KeyCode = Keys.F Then
                    ' The shortcut runs the click only while the button's current permission is
                    ' Enabled; in any other state the key is swallowed.
                    If _cfg.Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        _cfg.Fields.FilterPanelFilterButton.Select()
                        _cfg.BusinessLogic.FilterButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If

                'Clear Button (only fire the click if it's enabled according to permissions and is visible)
                If e.Alt And e.KeyCode = Keys.L Then
                    If _cfg.Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        _cfg.Fields.FilterPanelClearButton.Select()
                        _cfg.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If

            End With
            
        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' Both catch blocks set the abort flag, so any exception in the handler ends in
            ' ScreenCriticalError.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

   ''' <summary>
    ''' Load Databound Controls prior to the call of the Initialise().
    ''' It gets called only if the Parent calls the Initialise() in the first place.
    ''' Test against the individual databound controls Initialised flag, i.e.
    ''' If FISTabControl.Initialised = False
    '''		FISTabControl.Initialise()
    ''' Endif
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

        'Lazy load Grid tab and ignore if already loaded
        If _cfg.Fields.Grid.IsInitialised = False Then
            _cfg.Fields.Grid.Initialise()
        End If

        ' Data is reloaded only before initialisation, when the grid is dirty or when the cached
        ' data is invalid; otherwise the grid keeps its current rows.
        If _cfg.IsInitialised = False OrElse _cfg.Fields.Grid.IsDirty OrElse Grid_DATA.IsValid = False Then
            _cfg.DataBinder.Refresh_Grid()
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
        End If
       
    End Sub

    ''' <summary>
    ''' Button click Method for all Grid buttons.
    ''' Use the BusinessLogic method (below) if you need to use objects located in the Fields\DataObjects folders.
    ''' </summary>
    ''' <param name="row">Is the row for the record you're interacting with. Use row.Value(Fields.Grid_Columns.[name of the column]) to get the value of the column that isn't represented here (replace [name of the column] with whatever the column name in the Field folder is). If the the underlying table has a primary key column, then this needs to be in your procs.Make sure the procs passed in includes the Primary Key. Usage e.g.
    '''   Dim idx as Integer = row.Value(Fields.Grid_Columns.FKField_id).ToInt()</param>
    Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)
        With _cfg.Fields
            ' An unmatched button name does nothing. The two add cases catch and log their own
            ' exceptions, so a failed create leaves the screen open; a message box appears only
            ' when the result HasMessage.
            Select Case buttonName
                Case "GRID_ADDQUARANTINEADDSALESORDERBUTTON"
                    Try
                        _cfg.CustomMethodResult = _cfg.CustomMethods.Grid_AddQuarantineAddSalesOrderButton_Click(sender, row)
                        If _cfg.CustomMethodResult.HasMessage Then
                            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                        End If
                    Catch ex As Exception
                        MainForm.LogCustomMethodException(ex)
                    End Try
                Case "GRID_ADDQUARANTINEREMOVESALESORDERBUTTON"
                    Try
                        _cfg.CustomMethodResult = _cfg.CustomMethods.Grid_AddQuarantineRemoveSalesOrderButton_Click(sender, row)
                        If _cfg.CustomMethodResult.HasMessage Then
                            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                        End If
                    Catch ex As Exception
                        MainForm.LogCustomMethodException(ex)
                    End Try
                Case "GRID_EDITSALESORDER_QUARANTINEADDBUTTON"
                    ' The order ID cell is read through DirectCast to Integer?, so it must hold an
                    ' Integer or Nothing; any other boxed type throws InvalidCastException.
                    If row.Value(Fields.Grid_Columns.QuarantineAddSalesOrderID) IsNot Nothing Then
                        App.MainForm.OpenScreen(GetType(Screens.SalesOrder.Details.Configuration), New Screens.SalesOrder.Details.SpawnParameters With {.SalesOrderID = DirectCast(row.Value(Fields.Grid_Columns.QuarantineAddSalesOrderID), Integer?)})
                    End If
                Case "GRID_EDITSALESORDER_QUARANTINEREMOVEBUTTON"
                    If row.Value(Fields.Grid_Columns.QuarantineRemoveSalesOrderID) IsNot Nothing Then
                        App.MainForm.OpenScreen(GetType(Screens.SalesOrder.Details.Configuration), New Screens.SalesOrder.Details.SpawnParameters With {.SalesOrderID = DirectCast(row.Value(Fields.Grid_Columns.QuarantineRemoveSalesOrderID), Integer?)})
                    End If
            End Select
        End With
    End Sub

    'NOTE: can have either sender and e or row only
    ' if grid dropdown is first menu therein or is only grid button then can have sender and e
    Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
        With _cfg.Fields
            ' Double-click only ever creates a quarantine add order. It needs the first dropdown
            ' item to be enabled, or disabled but neither a data action nor modal. The row must
            ' also report HasNoQuarantineAddSalesOrder.
            If (.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = PermissionType.Enabled _
                OrElse (.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = PermissionType.Disabled _
                        AndAlso Not .Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).IsDataAction AndAlso Not .Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.IsModal)) _
                AndAlso CBool(row.Value(Fields.Grid_Columns.HasNoQuarantineAddSalesOrder)) Then
                Grid_ButtonClick(sender, "GRID_ADDQUARANTINEADDSALESORDERBUTTON", row)
            End If
        End With
    End Sub
#End Region

#Region "Module Specific BusinessLogic"
    Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            ' Dropping the cached item makes the refresh fetch data again instead of reusing the
            ' previous result.
            Grid_DATA.CacheItem = Nothing
            _cfg.IsFilterButtonClicked = True
            _cfg.Refresh()
        End With
    End Sub

    Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            'clear the cached data
            Grid_DATA.CacheItem = Nothing
            'clear the filter items
            _cfg.SpawnParameters = New SpawnParameters
            .ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
            'show button untreated
            _cfg.IsFilterButtonClicked = False
            _cfg.Refresh()
        End With
    End Sub

    Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        'shrink the container to 0 and remove the expanded columns from the CONTENT area to expose it
        App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
        'set focus anywhere within this screen so that the ShortcutKey function works
        _cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL).Controls(0), True)
    End Sub

    Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        'expand the container back and show the expanded columns in the filter area
        App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
        _cfg.SelectFirstFilter()
    End Sub

    Public Sub ConsignmentClientIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        'force the user to validate their filters before the Filter button can be enabled to get the data
        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid() = True Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If
                Grid_DATA.CacheItem = Nothing
                ' Before initialisation the content panel is left as it is; afterwards a filter
                ' change hides it until the user filters again.
                If _cfg.IsInitialised Then
                    'Collapse the content panel so the user is encouraged to Filter again
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False) ' this dependency changes the view requiring the screen to be refreshed and the filterpanel enabling to be set
                End If
            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    'fields needed: ConsignmentClientIDFilterComboBox (value)
    Friend Function CalcSuggestedServiceContract() As Boolean

        With _cfg.Fields
            Dim strConfirm As String = "Are you sure you want to Re-validate Service Contracts?"
            If String.IsNullOrEmpty(strConfirm) = False Then
                ' Declining returns False without calling the stored procedure or refreshing the
                ' screen.
                If MessageBoxHelper.ShowYesNo(strConfirm) = DialogResult.No Then Return False
            End If
            Dim success As Boolean = True
            Dim ret As DAL.Framework.ProcResult = APSV.DataLayer.SalesOrderLine_CalcSuggestedServiceContractID.Execute(.ConsignmentClientIDFilterComboBox.SelectedValue)
            If Not ret.Success Then
                success = False
                ' Validation failures are shown but not logged; other failures are logged and
                ' shown. The screen refreshes whether or not the call succeeded.
                If ret.IsNotValidation Then
                    MainForm.LogScreenProcResultError(ret)
                End If
                MessageBoxHelper.ShowOK(ret.UserErrorMessage())
            End If
            _cfg.Refresh()
            Return success
        End With

    End Function


#End Region

	End Class
End Namespace
