' Handles the user actions of a dispatch-load list screen: filter edits, the filter, clear and
' export buttons, grid buttons, double-clicks, keyboard shortcuts and the dispatch action. Every
' handler reaches the screen's controls, data binder and screen-level flags through the
' Configuration passed to the constructor. Each filter change clears the cached grid data, hides
' the content once the screen is initialised, and recomputes the control state, so nothing is
' shown until Filter is clicked again. Entering a dispatch load ref acts as a super filter: it
' saves and blanks the other filters and locks them, then restores them when the ref is cleared.
' Unexpected errors in most handlers are passed to SetAbortAndClose, and a Finally block then
' raises ScreenCriticalError.
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Helpers
Imports RalnoRo.Reporting.Helpers
Imports GALROREN.Common.Helpers.APSV.DataLayer
Imports GALROREN.Common.Reports.DispatchLoad.Excel
Imports GALROREN.Common.Structures
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.BaseLookups
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Options
Imports GALROREN.Main.Screens.DispatchLoad.Details
Imports GALROREN.Main.Screens.StockLocation_AssignDispatchLoad
Imports GALROREN.Common.Helpers.MISC
Imports GALROREN.Main.Screens.DispatchLoad

Namespace DispatchLoad.List
Public Class BusinessLogic

#Region "Private Fields"

    ''' <summary>
    ''' Set once in the constructor; the controls (Fields), DataBinder, Refresh and the abort flags
    ''' used by every handler all come from here.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Recomputed only by RefreshState, so it reflects the grid cache as it was at the last
    ''' RefreshState call.
    ''' </summary>
    Private _currentState As State

#End Region

#Region "Internal Properties"

    ''' <summary>
    ''' Exposes the state from the most recent RefreshState to the rest of the screen; reading it
    ''' never recomputes anything.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

#End Region

#Region "Constructors"

    ''' <summary>
    ''' The config is stored as given, so this instance works against that one screen's controls and
    ''' flags for its whole life.
    ''' </summary>
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

#End Region

#Region "Event Routines"

#Region "General Routines"

    Public Sub ADDDISPATCHLOADBUTTON_Click(sender As Object, e As EventArgs)
        Dim m As Fields = _cfg.Fields

        ' Empty spawn parameters carry no DispatchLoadID, unlike the grid's edit button, which
        ' passes the row's id.
        App.MainForm.OpenScreen(GetType(Details.Configuration), New Details.SpawnParameters, False)

    End Sub

    Public Sub ExportDispatchLoadButton_Click(sender As Object, e As EventArgs)
        Dim m As Fields = _cfg.Fields
        Try
            ' The report is built from the filter values currently in the controls, which may
            ' differ from the ones last applied with Filter. The argument order must match the
            ' Report constructor.
            Dim helper As New RalnoRo.Reporting.Helpers.ReportHelper(New Report(m.DispatchLoadNoFilterTextBox.Value, m.FilterDispatchLoadStatusIDFilterComboBox.SelectedValue, m.LoadTypeIDFilterComboBox.SelectedValue, m.HaulierIDFilterComboBox.SelectedValue, CType(m.DateFromFilterDatePicker, DateTimePicker).Value, CType(m.DateToFilterDatePicker, DateTimePicker).Value, m.IsChargeableFilterCheckBox.IsChecked))
            ' OpenAsExcel signals failure by returning False rather than by throwing, and the
            ' reason is read from helper.ErrorMessage.
            If Not helper.OpenAsExcel() Then
                MessageBoxHelper.ShowOK(helper.ErrorMessage)
            End If
        Catch ex As CacheItemException
            Call MainForm.LogCustomMethodException(ex)
            Call MessageBoxHelper.ShowOK(ex.UserErrorMessage)
            Return
        Catch ex As Exception
            Call MainForm.LogCustomMethodException(ex)
            Call MessageBoxHelper.ShowOK(ex.Message)
            Return
        End Try
    End Sub

    Public Sub KeyDown(e As KeyEventArgs)
        Try
            Dim cfg As Configuration = _cfg

            ' F11 and Alt+C are consumed here with no action, before any of the other shortcut
            ' checks run.
            If e.KeyCode = Keys.F11 Then
                Return
            ElseIf e.Alt And e.KeyCode = Keys.C Then
                Return
            End If

            If e.KeyCode = Keys.F4 Then
                ' A zero-width expanded-filter column means the filter panel is collapsed, so F4
                ' highlights whichever button would change that state instead of toggling the
                ' panel directly.
                If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0.0 Then
                    _cfg.Fields.FilterPanelExpandButton.Highlight()
                Else
                    _cfg.Fields.FilterPanelCollapseButton.Highlight()
                End If
                Return
            End If

            If e.Alt And e.KeyCode = Keys.F Then
                ' The shortcut obeys the same permission as the button. When a filter handler has
                ' set the button's modal permission to DisableNoColour because the filters are
                ' invalid, Alt+F does nothing.
                If cfg.Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enable Then
                    cfg.Fields.FilterPanelFilterButton.Select()
                    ' Null sender and args are passed; FilterButton_Click reads neither.
                    cfg.BusinessLogic.FilterButton_Click(Nothing, Nothing)
                End If
                Return
            End If

            If e.Alt And e.KeyCode = Keys.L Then
                ' Alt+L follows the same pattern as Alt+F, running Clear only while the Clear
                ' button is enabled.
                If cfg.Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enable Then
                    cfg.Fields.FilterPanelClearButton.Select()
                    cfg.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                End If
                Return
            End If
        Catch ex As ScreenDataException
            ' A ScreenDataException passes its parameter text and user message to the abort call,
            ' while other exceptions get the generic form.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Return
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
            Return
        Finally
            ' Finally runs on every exit path, so ScreenCriticalError fires whenever the abort
            ' flag is set when the handler ends, including the early Return paths above.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

        ' The grid is initialised lazily on the first tab refresh, before any data is bound to it.
        If Not _cfg.Fields.Grid.IsInitialised Then
            _cfg.Fields.Grid.Initialise()
        End If

        ' Data is reloaded while the screen is still initialising, when the grid is marked dirty,
        ' or when the shared Grid_DATA cache is no longer valid. Filter changes clear that cache,
        ' so they force a reload here.
        If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
            _cfg.DataBinder.Refresh_Grid()
            ' The grid's dependency permission is enabled only after a reload, so it stays as it
            ' was when the cached data is reused.
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enable
        End If

    End Sub

    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

        Dim m As Fields = _cfg.Fields

        Select Case buttonName
            ' The edit button is matched by its column's Name, while the other two buttons are
            ' matched by constants.
            Case m.Grid_Columns.EditDispatchLoadButton.Name
                ' Rows without a DispatchLoadID are ignored instead of opening the details screen
                ' with an empty id.
                If row.Value(m.Grid_Columns.DispatchLoadID) IsNot Nothing Then
                    App.MainForm.OpenScreen(GetType(Details.Configuration), New Details.SpawnParameters With {.DispatchLoadID = row.Value(m.Grid_Columns.DispatchLoadID)}, False)
                End If


            Case GRID_EDITSTOCKLOCATION_ASSIGNDISPATCHLOADBUTTON
                If row.Value(m.Grid_Columns.DispatchLoadID) IsNot Nothing Then
                    ' Opens the stock-location assignment screen for the same dispatch load as the
                    ' row, using the same id guard as the edit case.
                    App.MainForm.OpenScreen(GetType(StockLocation_AssignDispatchLoad.Details.Configuration), New StockLocation_AssignDispatchLoad.Details.SpawnParameters With {.DispatchLoadID = row.Value(m.Grid_Columns.DispatchLoadID)}, False)
                End If

            Case GRID_DISPATCHBUTTON

                ' Confirmation, the database call and the refresh all happen inside Dispatch; its
                ' Boolean result is not used here.
                _cfg.BusinessLogic.Dispatch(row)

        End Select


    End Sub

    Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)

        Dim m As Fields = _cfg.Fields

        ' A double-click acts like the edit button when that button is enabled. It also acts when
        ' the button is disabled, provided the button is neither a data action nor
        ' modal-restricted. In every other case the double-click does nothing.
        If m.Grid_Columns.EditDispatchLoadButton.ControlPermissions.CurrentPermissionType = PermissionType.Enable OrElse (m.Grid_Columns.EditDispatchLoadButton.ControlPermissions.CurrentPermissionType = PermissionType.Disable AndAlso Not m.Grid_Columns.EditDispatchLoadButton.IsDataAction AndAlso Not m.Grid_Columns.EditDispatchLoadButton.ControlPermissions.IsModal) Then
            Grid_ButtonClick(sender, m.Grid_Columns.EditDispatchLoadButton.Name, row)
        End If

    End Sub

#End Region

#Region "Filters Panel"

#Region "Operation Buttons"

    Public Sub FilterButton_Click(sender As Object, e As EventArgs)
        Dim m As Fields = _cfg.Fields

        ' Validate Filters here
        Dim errorList As New List(Of String)

        'Compare the 2 dates
        If CType(m.DateFromFilterDatePicker, DateTimePicker).Value > CType(m.DateToFilterDatePicker, DateTimePicker).Value Then
            errorList.Add("'Dispatch Date From' cannot be after 'Dispatch Date To'")
        End If

        If errorList.Count > 0 Then
            ' All messages are shown together in one box, one per line, and the refresh is
            ' skipped.
            MessageBoxHelper.ShowOK(String.Join(vbCrLf, errorList))
            Return
        End If

        ' The cache is cleared before Refresh so the grid is reloaded from the database instead of
        ' reusing rows fetched under the old filters.
        Grid_DATA.CacheItem = Nothing
        ' IsFilterButtonClicked is set before Refresh so the refresh treats this as an explicit
        ' filter request. The clear and filter-change handlers reset it to False.
        _cfg.IsFilterButtonClicked = True
        _cfg.Refresh()


    End Sub

    Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
        Dim m As Fields = _cfg.Fields

        Grid_DATA.CacheItem = Nothing
        ' New spawn parameters drop any values the screen was opened with, so they are not applied
        ' again by the Refresh below.
        _cfg.SpawnParameters = New SpawnParameters
        ' The super-filter lock values are emptied before the ref box is blanked. If the ref's
        ' TextChanged handler then runs, it restores empty values instead of the ones saved
        ' earlier.
        ResetSuperFilterValues()
        m.DispatchLoadNoFilterTextBox.Value = Nothing
        ' The status combo is reset to -1, while the other combos are reset to Nothing.
        m.FilterDispatchLoadStatusIDFilterComboBox.SelectedValue = -1
        m.LoadTypeIDFilterComboBox.SelectedValue = Nothing
        m.HaulierIDFilterComboBox.SelectedValue = Nothing
        CType(m.DateFromFilterDatePicker, DateTimePicker).Value = Nothing
        CType(m.DateToFilterDatePicker, DateTimePicker).Value = Nothing
        m.IsChargeableFilterCheckBox.IsChecked = False

        ' After Clear, Refresh runs with the filter flag off, the cache empty and every filter
        ' blank.
        _cfg.IsFilterButtonClicked = False
        _cfg.Refresh()

    End Sub

    Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)

        App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
        ' Focus moves to the control after the first control of the content panel, so keyboard
        ' input lands in the content once the filters are hidden.
        _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)

    End Sub

    Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)

        App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
        ' Focus moves to the first filter so the user can type straight into the newly shown
        ' panel.
        _cfg.SelectFirstFilter()

    End Sub

#End Region

#Region "Filters"

    Public Sub DispatchLoadNoFilterTextBox_TextChanged(sender As Object, e As EventArgs)

        Try
            Dim m As Fields = _cfg.Fields
            ' The Filter button's modal permission follows the data binder's filter validation on
            ' every change, and it also blocks the Alt+F shortcut.
            If _cfg.DataBinder.Filters_IsValid Then
                m.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enable
            Else
                m.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisableNoColour
            End If
            ' Clearing the ref restores the values saved when it was first filled and unlocks the
            ' other filters. For example, with status 2 and haulier 5, typing "1" saves 2 and 5
            ' and blanks both; typing "12" changes nothing more; clearing the ref puts 2 and 5
            ' back.
            If m.DispatchLoadNoFilterTextBox.Value Is Nothing Then
                _isDispatchLoadNoSuperFilterActive = False
                m.FilterDispatchLoadStatusIDFilterComboBox.SelectedValue = _FilterDispatchLoadStatusIDLockValue
                m.LoadTypeIDFilterComboBox.SelectedValue = _LoadTypeIDLockValue
                m.HaulierIDFilterComboBox.SelectedValue = _HaulierIDLockValue
                CType(m.DateFromFilterDatePicker, DateTimePicker).Value = _DateFromLockValue
                CType(m.DateToFilterDatePicker, DateTimePicker).Value = _DateToLockValue
                m.IsChargeableFilterCheckBox.IsChecked = _IsChargeableLockValue
                m.FilterDispatchLoadStatusIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enable
                m.LoadTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enable
                m.HaulierIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enable
                m.DateFromFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enable
                m.DateToFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enable
                m.IsChargeableFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enable
            ElseIf Not _isDispatchLoadNoSuperFilterActive Then
                _isDispatchLoadNoSuperFilterActive = True
                _FilterDispatchLoadStatusIDLockValue = m.FilterDispatchLoadStatusIDFilterComboBox.SelectedValue
                _LoadTypeIDLockValue = m.LoadTypeIDFilterComboBox.SelectedValue
                _HaulierIDLockValue = m.HaulierIDFilterComboBox.SelectedValue
                _DateFromLockValue = CType(m.DateFromFilterDatePicker, DateTimePicker).Value
                _DateToLockValue = CType(m.DateToFilterDatePicker, DateTimePicker).Value
                _IsChargeableLockValue = m.IsChargeableFilterCheckBox.IsChecked
                m.FilterDispatchLoadStatusIDFilterComboBox.SelectedValue = Nothing
                m.LoadTypeIDFilterComboBox.SelectedValue = Nothing
                m.HaulierIDFilterComboBox.SelectedValue = Nothing
                CType(m.DateFromFilterDatePicker, DateTimePicker).Value = Nothing
                CType(m.DateToFilterDatePicker, DateTimePicker).Value = Nothing
                m.IsChargeableFilterCheckBox.IsChecked = False
                ' SuperFilterLock Disable keeps the other filters unusable while the ref is being
                ' searched, so a ref search is never combined with the other criteria.
                m.FilterDispatchLoadStatusIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Disable
                m.LoadTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Disable
                m.HaulierIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Disable
                m.DateFromFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Disable
                m.DateToFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Disable
                m.IsChargeableFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Disable
            End If
            ' Any filter change invalidates the cached rows. Once the screen is initialised, the
            ' content is also hidden and the filter flag reset, so the grid never shows rows that
            ' do not match the visible filters.
            Grid_DATA.CacheItem = Nothing
            ' Before initialisation only the cache is cleared, so filling the filters while the
            ' screen loads does not hide its content.
            If _cfg.IsInitialised Then
                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)
            End If
            ' With the cache now empty, RefreshState finds no grid data and disables Export until
            ' the next filter.
            RefreshState()
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Return
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
            Return
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Applies the same sequence as the ref handler (validity check, cache clear, hide content,
    ''' state refresh), without the super-filter logic.
    ''' </summary>
    Public Sub FilterDispatchLoadStatusIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try
            Dim m As Fields = _cfg.Fields
            If _cfg.DataBinder.Filters_IsValid Then
                m.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enable
            Else
                m.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisableNoColour
            End If
            Grid_DATA.CacheItem = Nothing
            If _cfg.IsInitialised Then
                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)
            End If
            RefreshState()

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Return
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
            Return
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Load type changes use the same invalidation sequence as the status filter.
    ''' </summary>
    Public Sub LoadTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try
            Dim m As Fields = _cfg.Fields
            If _cfg.DataBinder.Filters_IsValid Then
                m.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enable
            Else
                m.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisableNoColour
            End If
            Grid_DATA.CacheItem = Nothing
            If _cfg.IsInitialised Then
                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)
            End If
            RefreshState()

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Return
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
            Return
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Haulier changes use the same invalidation sequence as the status filter.
    ''' </summary>
    Public Sub HaulierIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try
            Dim m As Fields = _cfg.Fields
            If _cfg.DataBinder.Filters_IsValid Then
                m.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enable
            Else
                m.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisableNoColour
            End If
            Grid_DATA.CacheItem = Nothing
            If _cfg.IsInitialised Then
                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)
            End If
            RefreshState()

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Return
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
            Return
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' The From date is checked against To only when Filter is clicked; here it just invalidates
    ''' the current results.
    ''' </summary>
    Public Sub DateFromFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

        Try
            Dim m As Fields = _cfg.Fields
            If _cfg.DataBinder.Filters_IsValid Then
                m.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enable
            Else
                m.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisableNoColour
            End If
            Grid_DATA.CacheItem = Nothing
            If _cfg.IsInitialised Then
                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)
            End If
            RefreshState()

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Return
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
            Return
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' A To-date change invalidates the results like the From date; its own range is checked on
    ''' Leave.
    ''' </summary>
    Public Sub DateToFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

        Try
            Dim m As Fields = _cfg.Fields
            If _cfg.DataBinder.Filters_IsValid Then
                m.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enable
            Else
                m.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisableNoColour
            End If
            Grid_DATA.CacheItem = Nothing
            If _cfg.IsInitialised Then
                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)
            End If
            RefreshState()

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Return
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
            Return
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' A tick-box change invalidates the cached results like the other filters.
    ''' </summary>
    Public Sub IsChargeableFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

        Try
            Dim m As Fields = _cfg.Fields
            If _cfg.DataBinder.Filters_IsValid Then
                m.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enable
            Else
                m.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisableNoColour
            End If
            Grid_DATA.CacheItem = Nothing
            If _cfg.IsInitialised Then
                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)
            End If
            RefreshState()

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Return
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
            Return
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

#Region "Leave Events / Date Restrictions"

    Public Sub DispatchLoadNoFilterTextBox_Leave(sender As Object, e As EventArgs)
        Dim m As Fields = _cfg.Fields

        ' An out-of-range ref is cleared after the message rather than corrected. For example,
        ' with MinValue 1 and 0 entered, the user sees "cannot be less than 1" and the box becomes
        ' empty. The format prints the limit as a plain integer with no decimals or separators.
        If m.DispatchLoadNoFilterTextBox.Value IsNot Nothing AndAlso m.DispatchLoadNoFilterTextBox.Value < m.DispatchLoadNoFilterTextBox.MinValue Then
            MessageBoxHelper.ShowOK($"'Dispatch Load Ref' cannot be less than {m.DispatchLoadNoFilterTextBox.MinValue:################0}")
            m.DispatchLoadNoFilterTextBox.Value = Nothing
        End If

        ' This check runs on the value as left by the check above, so a value already cleared
        ' there is skipped and at most one message is shown.
        If m.DispatchLoadNoFilterTextBox.Value IsNot Nothing AndAlso m.DispatchLoadNoFilterTextBox.Value > m.DispatchLoadNoFilterTextBox.MaxValue Then
            MessageBoxHelper.ShowOK($"'Dispatch Load Ref' cannot be greater than {m.DispatchLoadNoFilterTextBox.MaxValue:################0}")
            m.DispatchLoadNoFilterTextBox.Value = Nothing
        End If
    End Sub

    Public Sub DateFromFilterDatePicker_Leave(sender As Object, e As EventArgs)

        Dim m As Fields = _cfg.Fields

        ' Dates are checked against the picker's own MinValue and MaxValue and shown as
        ' dd/MM/yyyy. A date out of range is cleared instead of clamped.
        If CType(m.DateFromFilterDatePicker, DateTimePicker).Value IsNot Nothing AndAlso CType(m.DateFromFilterDatePicker, DateTimePicker).Value < CType(m.DateFromFilterDatePicker, DateTimePicker).MinValue Then
            MessageBoxHelper.ShowOK($"'Dispatch Date From' cannot be before {CType(m.DateFromFilterDatePicker, DateTimePicker).MinValue:dd/MM/yyyy}")
            CType(m.DateFromFilterDatePicker, DateTimePicker).Value = Nothing
        End If

        If CType(m.DateFromFilterDatePicker, DateTimePicker).Value IsNot Nothing AndAlso CType(m.DateFromFilterDatePicker, DateTimePicker).Value > CType(m.DateFromFilterDatePicker, DateTimePicker).MaxValue Then
            MessageBoxHelper.ShowOK($"'Dispatch Date From' cannot be after {CType(m.DateFromFilterDatePicker, DateTimePicker).MaxValue:dd/MM/yyyy}")
            CType(m.DateFromFilterDatePicker, DateTimePicker).Value = Nothing
        End If

    End Sub

    Public Sub DateToFilterDatePicker_Leave(sender As Object, e As EventArgs)

        Dim m As Fields = _cfg.Fields

        ' Applies the same Min/Max handling to the To date. Ordering against the From date is
        ' checked only in FilterButton_Click.
        If CType(m.DateToFilterDatePicker, DateTimePicker).Value IsNot Nothing AndAlso CType(m.DateToFilterDatePicker, DateTimePicker).Value < CType(m.DateToFilterDatePicker, DateTimePicker).MinValue Then
            MessageBoxHelper.ShowOK($"'Dispatch Date To' cannot be before {CType(m.DateToFilterDatePicker, DateTimePicker).MinValue:dd/MM/yyyy}")
            CType(m.DateToFilterDatePicker, DateTimePicker).Value = Nothing
        End If

        If CType(m.DateToFilterDatePicker, DateTimePicker).Value IsNot Nothing AndAlso CType(m.DateToFilterDatePicker, DateTimePicker).Value > CType(m.DateToFilterDatePicker, DateTimePicker).MaxValue Then
            MessageBoxHelper.ShowOK($"'Dispatch Date To' cannot be after {CType(m.DateToFilterDatePicker, DateTimePicker).MaxValue:dd/MM/yyyy}")
            CType(m.DateToFilterDatePicker, DateTimePicker).Value = Nothing
        End If

    End Sub

#End Region

#End Region

#End Region

#Region "Super Filter Lock and Populate Logic"

    ''' <summary>
    ''' True from the first non-empty ref until the ref is cleared or Clear is clicked. It stops the
    ''' save step from running again while the ref is being edited.
    ''' </summary>
    Private _isDispatchLoadNoSuperFilterActive As Boolean

    ''' <summary>
    ''' Saved filter values from just before the ref was filled. They are written back when the ref
    ''' is cleared.
    ''' </summary>
    Private _FilterDispatchLoadStatusIDLockValue As Integer?

    Private _LoadTypeIDLockValue As Integer?

    Private _HaulierIDLockValue As Integer?

    Private _DateFromLockValue As DateTime?

    Private _DateToLockValue As DateTime?

    ''' <summary>
    ''' A plain Boolean, so an empty saved state means unticked.
    ''' </summary>
    Private _IsChargeableLockValue As Boolean

    ''' <summary>
    ''' Empties the saved values and unlocks the other filters without changing their current
    ''' values. Clear calls it before blanking the controls.
    ''' </summary>
    Friend Sub ResetSuperFilterValues()

        Dim m As Fields = _cfg.Fields

        _isDispatchLoadNoSuperFilterActive = False
        _FilterDispatchLoadStatusIDLockValue = Nothing
        _LoadTypeIDLockValue = Nothing
        _HaulierIDLockValue = Nothing
        _DateFromLockValue = Nothing
        _DateToLockValue = Nothing
        _IsChargeableLockValue = False

        m.FilterDispatchLoadStatusIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enable
        m.LoadTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enable
        m.HaulierIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enable
        m.DateFromFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enable
        m.DateToFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enable
        m.IsChargeableFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Enable

    End Sub

#End Region

#Region "Performs State Of Controls"

    Protected Function GetState() As State
        Dim m As Fields = _cfg.Fields
        ' No grid data means either no cached item (for example, just after a filter change) or a
        ' cached item whose Data the helper reports as empty.
        Return New State(Grid_DATA.CacheItem Is Nothing OrElse Helpers.GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))
    End Function

    Public Sub RefreshState()
        Try
            Dim m As Fields = _cfg.Fields

            _currentState = GetState()

            'Grid Tab
            m.GridTab.ControlPermissions.ResetState()
            m.ExportDispatchLoadButton.ControlPermissions.ResetState()

            If _currentState.HasNoGridData Then
                ' DisableNoColour blocks export when there are no rows, so it never runs on an
                ' empty result.
                m.ExportDispatchLoadButton.ControlPermissions.StatePermissionType = PermissionType.DisableNoColour
            End If
            ' Reset and re-applied in the same way; only Export has a permission that depends on
            ' the state.
            m.ExportDispatchLoadButton.ControlPermissions.ApplyPermissionType()
            m.GridTab.ControlPermissions.ApplyPermissionType()
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Return
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
            Return
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

#End Region

    Friend Function Dispatch(row As GridRow) As Boolean

        Dim m As Fields = _cfg.Fields
        Dim userMessage As String = "Are you sure you want to Dispatch this Dispatch Load?"

        ' The prompt always appears because userMessage is set just above. Answering No returns
        ' False before any database call.
        If Not String.IsNullOrEmpty(userMessage) AndAlso MessageBoxHelper.ShowYesNo(userMessage) = DialogResult.No Then Return False

        Dim success As Boolean = True

        ' The procedure is given the row's DispatchLoadID; unlike the edit cases, no null check is
        ' made on it here.
        Dim warning As ProcResult = APSV.DataLayer.DispatchLoad_Dispatch.Execute(row.Value(m.Grid_Columns.DispatchLoadID))
        If Not warning.Success Then

            success = False
            ' Only failures that are not validation results are logged, while every failure shows
            ' its user message.
            If warning.IsNotValidation Then
                Call MainForm.LogScreenProcResultError(warning)
            End If

            MessageBoxHelper.ShowOK(warning.UserErrorMessage())
        End If

        ' The screen refreshes after both success and failure, so the grid shows the load's
        ' current status whatever the procedure did.
        _cfg.Refresh()

        Return success
    End Function

#End Region

End Class

End Namespace
