' Handles the VAT rate list screen's shortcut keys, button clicks, grid events and validation, and
' keeps control permissions in step with unsaved edits. Grid edits flow through Grid_GridChanged,
' which stores each row's validity in a hidden column and then calls
' Grid_RefreshControlPermissions. That method reads the dirty flags and Grid_IsValid to decide
' whether the screen is modal and whether Save and Cancel show. Filter, clear, save and cancel all
' end in a configuration refresh. Handlers reached from keys reuse the click handlers with Nothing
' arguments.
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.Structures

Namespace VatRate.List
''' <summary>
''' Event and validation logic for the VAT rate list screen (a filtered grid-edit list), written
''' from its callers (Controller, Configuration) after StockLocation_StockLocation.List. All screen
''' state is reached through _cfg.
''' </summary>
Public Class BusinessLogic

#Region "Declarations"
  Private ReadOnly _cfg As Configuration
#End Region

#Region "Constructors"
  Public Sub New(ByVal config As Configuration)
    _cfg = config
  End Sub
#End Region

#Region "Events"
  ''' <summary>
  ''' F12 and F11 only move focus to Save or Cancel on the Grid tab. Alt+S and Alt+C also run the
  ''' click handler, but only when that button's current permission is Enabled, which
  ''' Grid_RefreshControlPermissions grants only while edits are unsaved. Alt+F and Alt+L ignore the
  ''' selected tab.
  ''' </summary>
  Public Sub KeyDown(ByVal e As KeyEventArgs)
    Try
      With _cfg
        If e.KeyCode = Keys.F12 Then
          If .Fields.Tabs.SelectedTab = "Grid" Then
            _cfg.Fields.GridSaveButton.Select()
          End If
        ElseIf e.Alt And e.KeyCode = Keys.S Then
          If .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
            If .Fields.Tabs.SelectedTab = "Grid" Then
              _cfg.Fields.GridSaveButton.Select()
              .BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
            End If
          End If
        ElseIf e.KeyCode = Keys.F11 Then
          If .Fields.Tabs.SelectedTab = "Grid" Then
            _cfg.Fields.GridCancelButton.Select()
          End If
        ElseIf e.Alt And e.KeyCode = Keys.C Then
          If .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
            If .Fields.Tabs.SelectedTab = "Grid" Then
              _cfg.Fields.GridCancelButton.Select()
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If
          End If
        ElseIf e.KeyCode = Keys.F4 Then 'Expand filters
          ' A filter panel column of zero width means the panel is collapsed, so F4 highlights the
          ' expand button; otherwise it highlights collapse.
          If RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
            _cfg.Fields.FilterPanelExpandButton.Highlight()
          Else
            _cfg.Fields.FilterPanelCollapseButton.Highlight()
          End If
        ElseIf e.Alt And e.KeyCode = Keys.F Then 'Filter
          If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
            _cfg.Fields.FilterPanelFilterButton.Select()
            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
          End If
        ElseIf e.Alt And e.KeyCode = Keys.L Then 'Clear
          If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
            _cfg.Fields.FilterPanelClearButton.Select()
            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
          End If
        End If
      End With
    Catch exScreenData As ScreenDataException
      ' Screen data errors pass on their parameter text and user message; any other exception
      ' marks the screen for abort with the exception alone.
      _cfg.SetAbortAndClose(exScreenData, exScreenData.Message, exScreenData.ParameterText, exScreenData.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      ' Runs on every path, so the abort flag, whichever catch set it, ends in the screen's
      ' critical error handling.
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Initialises the grid once. It then reloads the grid when the screen is not yet initialised,
  ''' the grid holds edits, or the cached data reference is not valid; otherwise the loaded rows are
  ''' kept. A reload also enables the grid's dependency permission.
  ''' </summary>
  Public Sub RefreshGrids_GridTab()
    If Not _cfg.Fields.Grid.IsInitialised Then
      _cfg.Fields.Grid.Initialise()
    End If

    If (Not _cfg.IsInitialised) OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
      _cfg.DataBinder.Refresh_Grid()
      _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
    End If
  End Sub

  Public Sub Grid_GridChanged(ByVal sender As Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
    ' Validity is stored in a hidden column so Grid_IsValid can scan every row without rerunning
    ' the checks. A Nothing row skips the store but still refreshes permissions.
    If Not row Is Nothing Then row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
    Grid_RefreshControlPermissions()
  End Sub

  Public Sub Grid_CellEditorInitialised(ByVal sender As Object, ByVal column As RalnoRo.WinForms.Controls.Grids.GridColumn, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
    With _cfg.Fields
      ' A new row with no VAT type takes the one chosen in the filter.
      If row.Value(Fields.Grid_Columns.VATRateID) Is Nothing AndAlso row.Value(Fields.Grid_Columns.VATTypeID) Is Nothing Then row.Value(Fields.Grid_Columns.VATTypeID) = .VatTypeIDFilterComboBox.SelectedValue
    End With
  End Sub

  ''' <summary>
  ''' Only the delete button is handled. A row not added in this session that has no VATRateID is
  ''' refused with a message. Rows with a Nothing or DBNull id are removed outright. Rows with an id
  ''' only have their delete flag toggled, so a second click restores them. Either way the grid is
  ''' marked dirty and revalidated, which makes the screen modal.
  ''' </summary>
  Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
    With _cfg.Fields
      Select Case buttonName
        Case Fields.Grid_Columns.DeleteButton.ButtonName
          If Not .Grid.CurrentRow(False).IsAdded AndAlso .Grid.CurrentRow(False).Value(Fields.Grid_Columns.VATRateID) Is Nothing Then
            MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
          Else
            If .Grid.CurrentRow(False).Value(Fields.Grid_Columns.VATRateID) Is Nothing OrElse .Grid.CurrentRow(False).Value(Fields.Grid_Columns.VATRateID) Is DBNull.Value Then
              .Grid.DeleteCurrentRow()
            Else
              .Grid.CurrentRow(False).Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not .Grid.CurrentRow(False).Value(Fields.Grid_Columns.COLUMN_ISDELETED)
            End If
            .Grid.RepaintCurrentRow()
            .Grid.IsDirty = True
            Grid_GridChanged(.Grid, .Grid.CurrentRow(False))
          End If
      End Select
    End With
  End Sub

  Friend Sub Grid_RowClick(ByVal sender As Object, ByVal column As RalnoRo.WinForms.Controls.Grids.GridColumn, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
    With _cfg.Fields
      ' Clicking the error button column does nothing unless the row's error flag is set; an empty
      ' error text falls back to a fixed message.
      If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG) Then
        If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
          MessageBoxHelper.ShowOK(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT))
        Else
          MessageBoxHelper.ShowOK("The error message could not be retrieved")
        End If
      End If
    End With
  End Sub

  ''' <summary>
  ''' Drops the cached grid reference and records that Filter was pressed before the full refresh.
  ''' ClearFilterButton_Click resets that flag to False after also clearing the spawn parameters and
  ''' the VAT type filter.
  ''' </summary>
  Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
    Grid_DATA.CacheItem = Nothing
    _cfg.IsFilterButtonClicked = True
    _cfg.Refresh()
  End Sub

  Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
    With _cfg.Fields
      Grid_DATA.CacheItem = Nothing
      _cfg.SpawnParameters = New SpawnParameters
      .VatTypeIDFilterComboBox.SelectedValue = Nothing
      _cfg.IsFilterButtonClicked = False
      _cfg.Refresh()
    End With
  End Sub

  Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
    RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
    ' After collapsing, focus moves forward from the first child of the content panel, which is
    ' found by its id in the screen panel.
    _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)
  End Sub

  Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
    RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
    _cfg.SelectFirstFilter()
  End Sub

  Public Sub VatTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
    Try
      With _cfg.Fields
        ' Filtering needs a VAT type, so the filter button shows only when one is chosen.
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
        End If

        Grid_DATA.CacheItem = Nothing

        ' Once the screen is loaded, a filter change hides the grid until Filter is pressed again,
        ' so rows from an old filter are never shown.
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
      End With
    Catch exScreenData As ScreenDataException
      _cfg.SetAbortAndClose(exScreenData, exScreenData.Message, exScreenData.ParameterText, exScreenData.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' The last modal state applied. The broad permission changes below run only when it flips.
  ''' </summary>
  Private _isModal As Boolean
  ''' <summary>
  ''' The screen counts as modal when either the binder or the grid is dirty. The broad changes
  ''' below run only when that state flips, while Save, Cancel and the grid's permissions are set on
  ''' every call. Example: the first edit on a clean grid flips to modal, so menus become read-only
  ''' and Filter and Clear hide. Because _isModal starts False, a first call on a clean screen
  ''' changes nothing broad.
  ''' </summary>
  Public Sub Grid_RefreshControlPermissions()
    With _cfg.Fields
      Dim isModal As Boolean = _cfg.DataBinder.IsDirty
      If _cfg.Fields.Grid.IsDirty Then isModal = True
      Dim isValid = Grid_IsValid()

      If Not isModal = _isModal Then
        _isModal = isModal

        RalnoRo.WinForms.Base.App.MainForm.IsModal = isModal

        Dim modalPermission As RalnoRo.WinForms.Security.PermissionType
        Dim anotherEntityPermission As RalnoRo.WinForms.Security.PermissionType

        ' While modal, other windows and menus become read-only, and Filter and Clear are hidden,
        ' so unsaved edits cannot be lost by refiltering.
        If isModal Then
          modalPermission = RalnoRo.WinForms.Security.PermissionType.Readonly
          anotherEntityPermission = RalnoRo.WinForms.Security.PermissionType.Hidden
        Else
          modalPermission = RalnoRo.WinForms.Security.PermissionType.Enabled
          anotherEntityPermission = RalnoRo.WinForms.Security.PermissionType.Enabled
        End If

        RalnoRo.WinForms.Base.App.MainForm.SetNonActiveWindows(modalPermission)
        RalnoRo.WinForms.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermission
        RalnoRo.WinForms.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermission

        .VatTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermission
        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = anotherEntityPermission
        .FilterPanelClearButton.ControlPermissions.ModalPermissionType = anotherEntityPermission
      End If

      ' Save needs both unsaved edits and valid rows; Cancel needs only unsaved edits.
      If isModal AndAlso isValid Then
        .GridSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
      Else
        .GridSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
      End If
      If isModal Then .GridCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Else .GridCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden

      .Grid.ApplyPermissionType()
    End With
  End Sub

#Region "Validation"
  ''' <summary>
  ''' Returns True when the grid is hidden or has no data. Otherwise any row whose stored validity
  ''' flag is not true makes it False. When every stored flag passes and the grid is dirty, the
  ''' current row is checked afresh and that result is returned.
  ''' </summary>
  Public Function Grid_IsValid() As Boolean
    With _cfg.Fields
      If .Grid.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden OrElse .Grid.Data Is Nothing Then
        Return True
      Else
        Dim hasInvalidRow = .Grid.Data.AsEnumerable().Any(Function(row) Not CBool(row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName)))
        If Not hasInvalidRow AndAlso .Grid.IsDirty Then
          Return Grid_RowIsValid(.Grid.CurrentRow(True))
        Else
          Return Not hasInvalidRow
        End If
      End If
    End With
  End Function

  Public Function Grid_RowIsValid(ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow) As Boolean
    If row Is Nothing Then Return False
    ' A row marked for deletion passes whatever its fields hold, so flagging a bad row for
    ' deletion never blocks Save.
    If row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED) Then Return True

    ' The columns marked required in Fields: VAT type, rate and from date.
    If row.ValidationValue(Fields.Grid_Columns.VATTypeID) Is Nothing Then Return False
    If row.ValidationValue(Fields.Grid_Columns.VATRate) Is Nothing Then Return False
    If row.ValidationValue(Fields.Grid_Columns.FromDate) Is Nothing Then Return False

    Return True
  End Function
#End Region

  ''' <summary>
  ''' Enabled is checked again here, so the keyboard path cannot save while Save is hidden. An error
  ''' count of 2 gives "2 record(s) could not be saved...". On success the whole screen refreshes;
  ''' on failure only the grid reloads, and the message is shown if the grid still reports errors.
  ''' </summary>
  Public Sub GridSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
    With _cfg.Fields
      If .GridSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then

        Dim processSucceeded = _cfg.DataBinder.Grid_Save()

        If .Grid.HasError Then
          .Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
        Else
          .Grid.SaveErrorMessage = Nothing
        End If

        If processSucceeded Then
          _cfg.Refresh()
        Else
          _cfg.DataBinder.Refresh_Grid()
          If .Grid.HasError Then MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage)
        End If

      End If
    End With
  End Sub

  Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
    ' Cancel has no logic of its own; it runs the same full refresh as a filter.
    _cfg.Refresh()
  End Sub

  ''' <summary>
  ''' Leaving the grid while it is invalid removes the current row only if it is a new row; existing
  ''' rows are kept.
  ''' </summary>
  Friend Sub Grid_Leave(sender As Object, e As EventArgs)
    With _cfg.Fields
      If Not Grid_IsValid() AndAlso .Grid.CurrentRow(False) IsNot Nothing Then
        If .Grid.CurrentRow(False).IsNewRow Then
          .Grid.DeleteCurrentRow()
        End If
      End If
    End With
  End Sub
#End Region

End Class
End Namespace
