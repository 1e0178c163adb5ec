' Handles the GUI side of a destruction certificate list screen: keyboard shortcuts, filter panel
' edits, the filter and clear buttons, grid button and double-click actions, and signing. Every
' handler reaches controls, the data binder and screen-level actions through the Configuration
' object passed to the constructor. Each filter-change handler clears the cached grid data, hides
' the content panel once the screen is initialised, and then calls RefreshState. RefreshState
' builds a State snapshot from the status filter and the cache, and uses it to enable or disable
' the sign button. Signing sends the current filter values to a data-layer call, refreshes the
' screen whether or not the call succeeded, and reports the outcome.
Option Explicit On

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Extensions
Imports RalnoRo.WinForms.Interfaces

'''<remarks>This class should only contain code that MANIPULATES the GUI (e.g. hides fields, raises events, etc)
'''                              It should NOT contain code that manipulates DATA directly</remarks>
Namespace DestructionCertificate.List
Public Class BusinessLogic

#Region "Declarations"

  ''' <summary>
  ''' Set once in the constructor and never replaced; every handler reads Fields, DataBinder and
  ''' screen actions through it, and KeyDown and the sign button call back into logic through
  ''' _cfg.BusinessLogic rather than through Me.
  ''' </summary>
  Private ReadOnly _cfg As Configuration
  ' A basic object that holds all the data for the initial STATE of the screen
  Private _currentState As State
  ' A separate read-only INSTANCE of the STATE object (that can be used in any of the Methods in this class)
  Friend ReadOnly Property CurrentState() As State
    Get
      ' Returns the snapshot from the last RefreshState call, so it is Nothing until RefreshState
      ' has run at least once.
      Return _currentState
    End Get
  End Property

#End Region

#Region "Constructors"

  ''' <summary>
  ''' Only stores the configuration; no state is built here, so CurrentState stays empty until the
  ''' first RefreshState call.
  ''' </summary>
  Public Sub New(config As Configuration)
    _cfg = config
  End Sub

#End Region

#Region "Events"

#Region "Form"

  ''' <summary>
  ''' Goes through the configuration's BusinessLogic instance to reach DestructionCertificate_Sign,
  ''' which asks for confirmation itself, so a click can still end with nothing being signed.
  ''' </summary>
  Public Sub DestructionCertificate_SignButton_Click(sender As Object, e As EventArgs)

    With _cfg.Fields
      _cfg.BusinessLogic.DestructionCertificate_Sign()
    End With

  End Sub

  Public Sub KeyDown(e As KeyEventArgs)
    Try
      With _cfg
        ' Select Case True runs only the first Case whose condition is true; F11 and Alt+C are
        ' matched and deliberately left without action.
        Select Case True
          Case e.KeyCode = Keys.F11
            ' do nothing

          Case (e.Alt And e.KeyCode = Keys.C)
            ' do nothing

          Case e.KeyCode = Keys.F4
            ' A zero-width expanded filter column means the panel is collapsed, so F4 highlights
            ' the expand button in that case and the collapse button otherwise.
            If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
              _cfg.Fields.FilterPanelExpandButton.Highlight()
            Else
              _cfg.Fields.FilterPanelCollapseButton.Highlight()
            End If

          Case (e.Alt And e.KeyCode = Keys.F)
            ' Alt+F filters only when the filter button's current permission is Visible; selecting
            ' the button first moves focus, so the focused filter control's Leave range check can
            ' run before filtering.
            If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Visible Then
              .Fields.FilterPanelFilterButton.Select()
              .BusinessLogic.FilterButton_Click(Nothing, Nothing)
            End If

          Case (e.Alt And e.KeyCode = Keys.L)
            If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Visible Then
              .Fields.FilterPanelClearButton.Select()
              .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
            End If

        End Select
      End With
    Catch ex As Common.Structures.ScreenDataException
      ' A ScreenDataException passes its message, parameter text and user-facing text to the abort
      ' call; any other exception is passed on its own.
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      ' The critical-error screen appears whenever the abort flag is set at this point, whichever
      ' catch set it.
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

#End Region

#Region "ControlTabs"

  ''' <summary>
  ''' The grid is initialised once and then rebound only when needed: for example, an initialised
  ''' screen with a clean grid and valid Grid_DATA skips Refresh_Grid entirely, while clearing the
  ''' cache through any filter change forces a rebind on the next call.
  ''' </summary>
  Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
    If Not _cfg.Fields.Grid.IsInitialised Then
      ' Always initialise the Grid (don't use the IsReadOnly setting)
      _cfg.Fields.Grid.Initialise()
    End If
    If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
      _cfg.DataBinder.Refresh_Grid()
      ' The dependency permission is set to Visible only after a rebind, so a grid that was never
      ' bound does not get that permission from this method.
      _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Visible
    End If
  End Sub

#End Region

#Region "Grid"

  ''' <summary>
  ''' Only the edit button name is acted on; any other button name falls through the Select and does
  ''' nothing.
  ''' </summary>
  Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As Controls.Grids.GridRow)
    With _cfg.Fields
      Select Case buttonName
        Case Fields.Grid_Columns.EditDestructionCertificateButton.Name
          ' A row with no certificate ID opens nothing; otherwise the ID is cast to a nullable
          ' Integer and passed to the Details screen through its spawn parameters.
          If row.Value(Fields.Grid_Columns.DestructionCertificateID) IsNot Nothing Then
            Dim sp As New Screens.DestructionCertificate.Details.SpawnParameters With {.DestructionCertificateID = DirectCast(row.Value(Fields.Grid_Columns.DestructionCertificateID), Integer?)}
            App.MainForm.OpenScreen(GetType(Screens.DestructionCertificate.Details.Configuration), sp, False)
          End If
      End Select
    End With
  End Sub

  Friend Sub Grid_RowDoubleClick(sender As Object, row As Controls.Grids.GridRow)
    With _cfg.Fields
      ' A double-click acts like the edit button when the button is Visible, or when it is
      ' Enabled, is not a data action and is not modal; for example, an Enabled button whose
      ' IsDataAction is True ignores double-clicks.
      If Fields.Grid_Columns.EditDestructionCertificateButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Visible OrElse
          (Fields.Grid_Columns.EditDestructionCertificateButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled AndAlso
           Not Fields.Grid_Columns.EditDestructionCertificateButton.IsDataAction AndAlso
           Not Fields.Grid_Columns.EditDestructionCertificateButton.ControlPermissions.IsModal) Then
        Grid_ButtonClick(sender, Fields.Grid_Columns.EditDestructionCertificateButton.Name, row)
      End If
    End With
  End Sub

#End Region

#Region "FilterPanel"

  Public Sub FilterButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      Dim modalMessages As New List(Of String)
      ' A From date later than the To date adds a message and stops the method before the cache is
      ' cleared or the screen is refreshed.
      If .DestroyedDateFromFilterDatePicker.Value > .DestroyedDateToFilterDatePicker.Value Then modalMessages.Add("'Destroyed Date From' cannot be after 'Destroyed Date To'")
      If modalMessages.Count > 0 Then
        MessageBoxHelper.ShowOK(String.Join(Environment.NewLine, modalMessages), False)
        Return
      End If
      ' Clearing the cache before Refresh forces the grid to reload, because RefreshGrids_GridTab
      ' rebinds when Grid_DATA is not valid.
      Grid_DATA.CacheItem = Nothing
      _cfg.IsFilterButtonClicked = True
      _cfg.Refresh()
    End With
  End Sub

  ''' <summary>
  ''' Resets the spawn parameters and every filter; the status filter goes back to 1 rather than
  ''' Nothing, while the other filters become empty.
  ''' </summary>
  Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      Grid_DATA.CacheItem = Nothing
      _cfg.SpawnParameters = New SpawnParameters
      .DBSearchTextFilterTextBox.Value = Nothing
      .DestructionCertificateStatusIDFilterComboBox.SelectedValue = 1
      .DestroyedDateFromFilterDatePicker.Value = Nothing
      .DestroyedDateToFilterDatePicker.Value = Nothing
      .ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
      .AssetTypeIDFilterComboBox.SelectedValue = Nothing
      .SalesOrderNoFilterTextBox.Value = Nothing
      ' The flag is set False before Refresh so the refreshed screen treats the filter as not yet
      ' applied.
      _cfg.IsFilterButtonClicked = False
      _cfg.Refresh()
    End With
  End Sub

  Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
    App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
    ' After collapsing the panel, focus moves relative to the first control of the content panel,
    ' so keyboard input lands in the content area.
    _cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing).Controls(0), True)
  End Sub

  Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
    App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
    ' Expanding the panel puts focus on the first filter control.
    _cfg.SelectFirstFilter()
  End Sub

  ''' <summary>
  ''' The filter-change handlers share one sequence: the filter button is enabled or disabled from
  ''' Filters_IsValid, cached data is cleared, and once the screen is initialised the applied-filter
  ''' flag is reset and content hidden until the filter is applied again; the initialised check
  ''' keeps this from running while controls are filled during load.
  ''' </summary>
  Public Sub DBSearchTextFilterTextBox_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Visible
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
        End If
        Grid_DATA.CacheItem = Nothing
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
        ' Because the cache is now Nothing, GetState reports an invalid grid, so the sign button
        ' is disabled until the filter is run again.
        Me.RefreshState()
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

    ''' <summary>
    ''' Same sequence as the search text handler; because the status filter also feeds GetState,
    ''' changing it can by itself decide whether the sign button is enabled.
    ''' </summary>
    Public Sub DestructionCertificateStatusIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Visible
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
        End If
        Grid_DATA.CacheItem = Nothing
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
        Me.RefreshState()
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

    ''' <summary>
    ''' Same sequence as the search text handler, for the lower destroyed-date bound.
    ''' </summary>
    Public Sub DestroyedDateFromFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Visible
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
        End If
        Grid_DATA.CacheItem = Nothing
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
        Me.RefreshState()
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

    ''' <summary>
    ''' Same sequence as the search text handler, for the upper destroyed-date bound.
    ''' </summary>
    Public Sub DestroyedDateToFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Visible
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
        End If
        Grid_DATA.CacheItem = Nothing
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
        Me.RefreshState()
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

    ''' <summary>
    ''' Same sequence as the search text handler, for the consignment client filter.
    ''' </summary>
    Public Sub ConsignmentClientIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Visible
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
        End If
        Grid_DATA.CacheItem = Nothing
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
        Me.RefreshState()
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

    ''' <summary>
    ''' Same sequence as the search text handler, for the asset type filter.
    ''' </summary>
    Public Sub AssetTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Visible
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
        End If
        Grid_DATA.CacheItem = Nothing
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
        Me.RefreshState()
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

    ''' <summary>
    ''' Same sequence as the search text handler, for the sales order number filter.
    ''' </summary>
    Public Sub SalesOrderNoFilterTextBox_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Visible
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
        End If
        Grid_DATA.CacheItem = Nothing
        If _cfg.IsInitialised Then
          _cfg.IsFilterButtonClicked = False
          _cfg.SetContentPanelVisibility(False)
        End If
        Me.RefreshState()
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' On leaving the field, a date outside the picker's MinValue to MaxValue range is reported in
  ''' dd/MM/yyyy form and cleared; once the first check clears the value, the second check is
  ''' skipped because it requires a non-empty value.
  ''' </summary>
  Public Sub DestroyedDateFromFilterDatePicker_Leave(sender As Object, e As EventArgs)

    With _cfg.Fields

      If .DestroyedDateFromFilterDatePicker.Value IsNot Nothing AndAlso
          .DestroyedDateFromFilterDatePicker.Value < .DestroyedDateFromFilterDatePicker.MinValue Then
        MessageBoxHelper.ShowOK($"'Destroyed Date From' cannot be before {.DestroyedDateFromFilterDatePicker.MinValue:dd/MM/yyyy}", False)
        .DestroyedDateFromFilterDatePicker.Value = Nothing
      End If

      If .DestroyedDateFromFilterDatePicker.Value IsNot Nothing AndAlso
          .DestroyedDateFromFilterDatePicker.Value > .DestroyedDateFromFilterDatePicker.MaxValue Then
        MessageBoxHelper.ShowOK($"'Destroyed Date From' cannot be after {.DestroyedDateFromFilterDatePicker.MaxValue:dd/MM/yyyy}", False)
        .DestroyedDateFromFilterDatePicker.Value = Nothing
      End If

    End With

  End Sub

  ''' <summary>
  ''' Same range check as the From picker, applied to the To picker's own limits.
  ''' </summary>
  Public Sub DestroyedDateToFilterDatePicker_Leave(sender As Object, e As EventArgs)

    With _cfg.Fields

      If .DestroyedDateToFilterDatePicker.Value IsNot Nothing AndAlso
          .DestroyedDateToFilterDatePicker.Value < .DestroyedDateToFilterDatePicker.MinValue Then
        MessageBoxHelper.ShowOK($"'Destroyed Date To' cannot be before {.DestroyedDateToFilterDatePicker.MinValue:dd/MM/yyyy}", False)
        .DestroyedDateToFilterDatePicker.Value = Nothing
      End If

      If .DestroyedDateToFilterDatePicker.Value IsNot Nothing AndAlso
          .DestroyedDateToFilterDatePicker.Value > .DestroyedDateToFilterDatePicker.MaxValue Then
        MessageBoxHelper.ShowOK($"'Destroyed Date To' cannot be after {.DestroyedDateToFilterDatePicker.MaxValue:dd/MM/yyyy}", False)
        .DestroyedDateToFilterDatePicker.Value = Nothing
      End If

    End With

  End Sub

  ''' <summary>
  ''' The sales order number is compared numerically against its limits; the custom format prints
  ''' the limit as a plain integer with no group separators and at least one digit, so a MinValue of
  ''' 1 shows as "1".
  ''' </summary>
  Public Sub SalesOrderNoFilterTextBox_Leave(sender As Object, e As EventArgs)

    With _cfg.Fields

      If .SalesOrderNoFilterTextBox.Value IsNot Nothing AndAlso
          .SalesOrderNoFilterTextBox.Value < .SalesOrderNoFilterTextBox.MinValue Then
        MessageBoxHelper.ShowOK($"'Consignment Order No' cannot be less than {.SalesOrderNoFilterTextBox.MinValue:################0}", False)
        .SalesOrderNoFilterTextBox.Value = Nothing
      End If

      If .SalesOrderNoFilterTextBox.Value IsNot Nothing AndAlso
          .SalesOrderNoFilterTextBox.Value > .SalesOrderNoFilterTextBox.MaxValue Then
        MessageBoxHelper.ShowOK($"'Consignment Order No' cannot be greater than {.SalesOrderNoFilterTextBox.MaxValue:################0}", False)
        .SalesOrderNoFilterTextBox.Value = Nothing
      End If

    End With

  End Sub

#End Region

#End Region

#Region "Methods"

  ''' <summary>
  ''' Builds the snapshot from two flags: the first is True when ExactMatch says the status filter
  ''' does not match the Unsigned status value, and the second is True when no grid data is cached.
  ''' </summary>
  Protected Function GetState() As State
    With _cfg.Fields
      Return New State(Not ExactMatch(.DestructionCertificateStatusIDFilterComboBox.SelectedValue, CInt(GALROREN.Common.DAL.Constants.Enums.DestructionCertificateStatus.Unsigned)), Grid_DATA.CacheItem Is Nothing)
    End With
  End Function

  Public Sub RefreshState()
    Try
      With _cfg.Fields
        ' The snapshot is taken once up front so both checks below see the same values.
        _currentState = GetState()

        ' ResetState clears any earlier state-based restriction before the checks, so a sign
        ' button disabled earlier becomes usable again once both conditions clear.
        .GridTab.ControlPermissions.ResetState()

        .DestructionCertificate_SignButton.ControlPermissions.ResetState()

        ' Either condition alone disables signing: a status filter of Unsigned with an empty cache
        ' (filters edited since the last load) still leaves the button disabled.
        If _currentState.DestructionCertificateStatusIDFilter_NotUnSigned Then
          .DestructionCertificate_SignButton.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
        End If

        If _currentState.HasInvalidGrid Then
          .DestructionCertificate_SignButton.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
        End If

        ' The permission is applied only after both checks so the button changes once, with the
        ' combined result.
        .DestructionCertificate_SignButton.ControlPermissions.ApplyPermissionType()

        .GridTab.ControlPermissions.ApplyPermissionType()
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Returns False when the user answers No or the data-layer call fails, and True only after a
  ''' successful call.
  ''' </summary>
  Friend Function DestructionCertificate_Sign() As Boolean

    With _cfg.Fields

      Dim confirmationQuestion As String = "Are you sure you want to sign these Destruction Certificate(s)?"

      If Not String.IsNullOrEmpty(confirmationQuestion) AndAlso
          MessageBoxHelper.ShowYesNo(confirmationQuestion, False) = DialogResult.No Then
        Return False
      End If

      Dim result As Common.DAL.Framework.ProcResult
      Dim success As Boolean = True

      ' Signing is driven by the current filter values rather than by selected grid rows, so the
      ' filters on screen decide which certificates the call targets.
      result = Common.Helpers.APSV.DataLayer.DestructionCertificate_Sign.Execute(
                .AssetTypeIDFilterComboBox.SelectedValue,
                .ConsignmentClientIDFilterComboBox.SelectedValue,
                .DBSearchTextFilterTextBox.Value,
                .DestroyedDateFromFilterDatePicker.Value,
                .DestroyedDateToFilterDatePicker.Value,
                SalesOrderNo:=.SalesOrderNoFilterTextBox.Value)


      If Not result.Success Then
        success = False
        ' Only non-validation failures are logged; the user message is shown for every failure.
        If result.IsNotValidation Then
          MainForm.LogScreenProcResultError(result)
        End If
        MessageBoxHelper.ShowOK(result.UserErrorMessage, False)
      End If

      ' The screen refreshes after both success and failure, before the success message is shown.
      _cfg.Refresh()

      If success Then MessageBoxHelper.ShowOK("Destruction Certificate(s) have been successfully signed (pending file upload)", False)

      Return success

    End With

  End Function

#End Region

End Class
End Namespace
