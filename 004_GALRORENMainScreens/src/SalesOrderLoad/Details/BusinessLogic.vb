' Runs the screen logic for one sales order load record and the grid of sales orders attached to
' it. It handles keyboard shortcuts, field edits, grid buttons and tab changes, and calls data
' layer procedures. Every handler works through the injected configuration, which supplies the
' fields, the data binder and screen refresh. GetState takes a snapshot of the field values into a
' State. RefreshState then resets each control's state permission, raises restrictions from that
' snapshot and applies them in that order. Main_RefreshControlPermissions separately locks the
' rest of the application while there are unsaved edits. Most handlers send exceptions to
' SetAbortAndClose, and a Finally block raises ScreenCriticalError when the screen is flagged to
' abort.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace SalesOrderLoad.Details
''' <summary>
''' Keeps only two values of its own: the last computed State and the last dirty flag seen by
''' Main_RefreshControlPermissions. Everything else is read through _cfg on each call.
''' </summary>
Public Class BusinessLogic
#Region " Properties "

  ''' <summary>
  ''' Returns whatever RefreshState last stored. Before the first RefreshState call it is the
  ''' field's default value, because RefreshState_SalesOrderGrid builds its own State without
  ''' storing it.
  ''' </summary>
  Friend ReadOnly Property CurrentState As State
    Get
      Return _currentState
    End Get
  End Property

  ''' <summary>
  ''' Set once in the constructor and never replaced, so every method on this instance works against
  ''' the same screen configuration.
  ''' </summary>
  Private ReadOnly _cfg As Configuration
  Private _currentState As State

#End Region

#Region " Constructors "

  Public Sub New(config As Configuration)
    _cfg = config
  End Sub

#End Region

#Region " Methods "

#Region "TabChanged"
  ''' <summary>
  ''' Any tab switch reloads the whole screen through _cfg.Refresh, so the tab just shown displays
  ''' current data.
  ''' </summary>
  Friend Sub TabChanged(sender As Object, e As System.EventArgs)
    _cfg.Refresh()
  End Sub
#End Region

#Region " Custom Button Click Handlers "

  Public Sub SALESORDER_ADDSALESORDERBUTTON_Click(sender As Object, e As System.EventArgs)
    With _cfg.Fields
      ' Opens the sales order selector as a dialog, with the incoming and unconfirmed spawn flags
      ' both set to True. The selected fields are then passed on only when the dialog was not
      ' cancelled.
      Dim _Result = App.MainForm.OpenDialog(GetType(Screens.SalesOrder.Selector.Configuration), New Screens.SalesOrder.Selector.SpawnParameters With {
                                            .Main_IsIncoming = True,
                                            .Main_IsUnconfirmed = True
                                           })

      If _Result.Result <> DialogResult.Cancel Then

        Try
          ' The result is kept on _cfg rather than in a local variable. If the custom method
          ' throws, the exception is logged and the handler returns without showing any message.
          _cfg.CustomMethodResult = _cfg.CustomMethods.SALESORDER_ADDSALESORDERBUTTON_PostNav(sender, e, _Result.Fields)
          If _cfg.CustomMethodResult.HasMessage Then
            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage(), False)
          End If
        Catch ex As Exception
          MainForm.LogCustomMethodException(ex)
          Return
        End Try
      End If

    End With
  End Sub

  Public Sub CancelSalesOrderLoadButton_Click(sender As Object, e As System.EventArgs)
    With _cfg.Fields
      ' Delegates to Cancel, which asks the user to confirm before calling the data layer and then
      ' refreshes the screen.
      _cfg.BusinessLogic.Cancel()
    End With
  End Sub

#End Region

#Region " Keydown "

  ''' <summary>
  ''' F7 and F8 move focus backward and forward. F12 and F11 only focus the save or cancel button,
  ''' and only on the Main tab. Alt+S and Alt+C also run the click handler, but only when that
  ''' button is ReadWrite and the Main tab is selected.
  ''' </summary>
  Public Sub KeyDown(e As KeyEventArgs)
    Try
      With _cfg

        ' USER PRESSES F7 = Previous Control
        If e.KeyCode = Keys.F7 Then

          _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

          ' USER PRESSES F8 = Next Control
        ElseIf e.KeyCode = Keys.F8 Then

          _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

        ElseIf e.KeyCode = Keys.F12 Then

          If .Fields.Tabs.SelectedTab = "Main" Then
            _cfg.Fields.MainSaveButton.Select()
          End If

        ElseIf e.Alt And e.KeyCode = Keys.S Then

          ' MainSaveButton_Click checks ReadWrite again itself. Here the check also stops the
          ' button from taking focus when the user cannot save.
          If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite _
            AndAlso .Fields.Tabs.SelectedTab = "Main" Then

            .Fields.MainSaveButton.Select()
            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
          End If

        ElseIf e.KeyCode = Keys.F11 Then

          If .Fields.Tabs.SelectedTab = "Main" Then
            _cfg.Fields.MainCancelButton.Select()
          End If

        ElseIf e.Alt And e.KeyCode = Keys.C Then

          If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite _
            AndAlso .Fields.Tabs.SelectedTab = "Main" Then

            .Fields.MainCancelButton.Select()
            ' CancelButton_Click has no permission check of its own, so this ReadWrite test is the
            ' only guard for the Alt+C shortcut.
            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
          End If

        Else

        End If

      End With

    Catch ex As ScreenDataException
      ' A ScreenDataException passes its message, parameter text and user message along. Any other
      ' exception passes only itself. In both cases the Finally block then shows the critical
      ' error, because IsAbortAndClose is checked there.
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub
#End Region

#Region " Grid Refresh "

  'SalesOrder Tab'
  Public Sub RefreshGrids_SalesOrderTab(sender As System.Object, e As System.EventArgs)
    ' The grid is initialised once, on the first visit to the tab. After that, data is rebound
    ' only when the screen is not yet initialised, the grid is dirty, or SalesOrderGrid_DATA is
    ' not valid, so revisiting the tab does not re-query each time.
    If Not _cfg.Fields.SalesOrderGrid.IsInitialised Then
      _cfg.Fields.SalesOrderGrid.Initialise()
    End If
    ' Runs before any rebind, so the remove button's access reflects the current load state even
    ' when the data is not reloaded.
    _cfg.BusinessLogic.RefreshState_SalesOrderGrid()
    If Not _cfg.IsInitialised OrElse _cfg.Fields.SalesOrderGrid.IsDirty OrElse Not SalesOrderGrid_DATA.IsValid() Then
      _cfg.DataBinder.Refresh_SalesOrderGrid()
      _cfg.Fields.SalesOrderGrid.ControlPermissions.DependencyPermissionType = PermissionType.ReadWrite
    End If
  End Sub

  ''' <summary>
  ''' Builds a fresh State without storing it in _currentState, and only touches the grid and its
  ''' remove-order button.
  ''' </summary>
  Public Sub RefreshState_SalesOrderGrid()
    Try
      With _cfg.Fields
        Dim _State = GetState()

        ' The reset clears the earlier restriction, so the remove button comes back if the load is
        ' no longer complete. Without the reset, NoAccess would persist across refreshes.
        .SalesOrderGrid.ControlPermissions.ResetState()
        .SalesOrderGrid_Columns.RemoveSalesOrderButton.ControlPermissions.ResetState()

        If _State.IsComplete Then
          .SalesOrderGrid_Columns.RemoveSalesOrderButton.ControlPermissions.StatePermissionType = PermissionType.NoAccess
        End If

        ' Only the remove button's permission is applied here. The grid itself is reset above but
        ' not applied in this method.
        .SalesOrderGrid_Columns.RemoveSalesOrderButton.ControlPermissions.ApplyPermissionType()
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

#End Region

#Region " Grid Events "

  ''' <summary>
  ''' Dispatches on the button name string, so these literals must match the grid's button names;
  ''' any other name is ignored. Remove goes through RemoveSalesOrder and its confirmation. Edit
  ''' opens the sales order details screen for the row's SalesOrderID, but only when that ID is
  ''' present.
  ''' </summary>
  Public Sub SalesOrderGrid_ButtonClick(ByVal sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
    With _cfg.Fields
      Select Case buttonName
        Case "SALESORDERGRID_REMOVESALESORDERBUTTON"
          _cfg.BusinessLogic.RemoveSalesOrder(row)
        Case "SALESORDERGRID_EDITSALESORDERBUTTON"
          If row.Value(Fields.SalesOrderGrid_Columns.SalesOrderID) IsNot Nothing Then
            App.MainForm.OpenScreen(GetType(Screens.SalesOrder.Details.Configuration), New Screens.SalesOrder.Details.SpawnParameters With {
              .SalesOrderID = row.Value(Fields.SalesOrderGrid_Columns.SalesOrderID)
              }, False)
          End If
      End Select
    End With
  End Sub

  ' SalesOrder'
  Friend Sub SalesOrderGrid_RowDoubleClick(sender As System.Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
    With _cfg.Fields
      ' A double-click counts as Edit when the edit button is ReadWrite. It also counts when the
      ' button is ReadOnly but neither a data action nor modal. For example: ReadOnly,
      ' IsDataAction False and IsModal False opens the order; ReadOnly with IsModal True does
      ' nothing.
      If Fields.SalesOrderGrid_Columns.EditSalesOrderButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite OrElse
         (Fields.SalesOrderGrid_Columns.EditSalesOrderButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso Not Fields.SalesOrderGrid_Columns.EditSalesOrderButton.IsDataAction AndAlso Not Fields.SalesOrderGrid_Columns.EditSalesOrderButton.ControlPermissions.IsModal) Then
        SalesOrderGrid_ButtonClick(sender, "SALESORDERGRID_EDITSALESORDERBUTTON", row)
      End If
    End With
  End Sub

#End Region

#Region " Field Events "

  ''' <summary>
  ''' This handler and the other text and value change handlers share one pattern. They mark the
  ''' binder dirty, then recompute the modal lock and the save and cancel buttons, so the save
  ''' button becomes available as soon as the edit makes the screen valid.
  ''' </summary>
  Public Sub DriverNameTextBox_TextChanged(sender As Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.Normal, Nothing)
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Same pattern as the other change handlers: the dirty flag drives the modal lock and the
  ''' availability of save and cancel.
  ''' </summary>
  Public Sub HaulierBookingRefTextBox_TextChanged(sender As Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.Normal, Nothing)
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Changing the load type rebuilds the haulier list, or makes the haulier read-only when no load
  ''' type is chosen. It also clears dependent dates, marks the screen dirty and recomputes both the
  ''' modal permissions and the state permissions.
  ''' </summary>
  Public Sub LoadTypeIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        ' Cleared before the list is rebuilt, so a haulier picked under the previous load type
        ' never stays selected.
        .HaulierIDComboBox.SelectedValue = Nothing
        If .LoadTypeIDComboBox.SelectedValue IsNot Nothing Then
          .HaulierIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadWrite
          ' The first argument is True when the load has no SalesOrderLoadID yet. A failed fetch
          ' is turned into a ScreenDataException, which the catch below turns into
          ' abort-and-close.
          SCREENDATA.HaulierIDComboBox_CACHEITEM = APSV.DataLayer.Haulier_BySalesOrderLoadTypeID.Get(.SalesOrderLoadID Is Nothing, .LoadTypeIDComboBox.SelectedValue)
          If Not SCREENDATA.HaulierIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.HaulierIDComboBox_CACHEITEM, False, False)
          ' Events are suppressed only around Initialize, so loading the new haulier list does not
          ' fire the haulier change handler for each item.
          Settings.WFSV.IsSuppressEvents = True
          .HaulierIDComboBox.Initialize(SCREENDATA.HaulierIDComboBox_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Haulier_BySalesOrderLoadTypeID.Fields.HAULIERID, GALROREN.Common.DAL.Silos.Haulier_BySalesOrderLoadTypeID.Fields.HAULIERNAME)
          Settings.WFSV.IsSuppressEvents = False
        Else
          .HaulierIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
        End If
        ' Taken together with the next check, the collection date is cleared whether or not a load
        ' type is selected. The delivery date is cleared only when the load type is emptied.
        If .LoadTypeIDComboBox.SelectedValue Is Nothing Then
          .ScheduledCollectionDateDatePicker.Value = Nothing
        End If
        If .LoadTypeIDComboBox.SelectedValue IsNot Nothing Then
          .ScheduledCollectionDateDatePicker.Value = Nothing
        End If
        If .LoadTypeIDComboBox.SelectedValue Is Nothing Then
          .ScheduledDeliveryDateDatePicker.Value = Nothing
        End If

        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.Normal, Nothing)
        ' Needed because GetState reads the load type combo and its ISCOLLECTION value. Without
        ' this call the date pickers would keep permissions based on the old load type.
        RefreshState()
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Same dirty-and-recompute pattern. Notes has no state restriction in RefreshState, so it stays
  ''' editable whatever the load state.
  ''' </summary>
  Public Sub NotesTextBox_TextChanged(sender As Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.Normal, Nothing)
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Same pattern. Setting this value from the load type handler also triggers this handler,
  ''' marking the screen dirty.
  ''' </summary>
  Public Sub ScheduledCollectionDateDatePicker_ValueChanged(sender As Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.Normal, Nothing)
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Same pattern as the collection date handler.
  ''' </summary>
  Public Sub ScheduledDeliveryDateDatePicker_ValueChanged(sender As Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.Normal, Nothing)
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Same pattern. The vehicle registration becomes read-only through RefreshState once the load is
  ''' cancelled, complete or delivered.
  ''' </summary>
  Public Sub VehicleRegTextBox_TextChanged(sender As Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.Normal, Nothing)
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Same pattern. It also fires when the load type handler clears the haulier before events are
  ''' suppressed.
  ''' </summary>
  Public Sub HaulierIDComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(UserInteractionType.Normal, Nothing)
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

#End Region

#End Region

#Region " Form Level Security - Main_RefreshControlPermissions "

  ''' <summary>
  ''' Last dirty value seen, starting False. The modal block below runs only when the dirty value
  ''' changes, so repeated edits do not re-lock the application on every keystroke.
  ''' </summary>
  Private MainPrevIsDirty As Boolean
  ''' <summary>
  ''' Save and cancel buttons are recomputed on every call. For example, a new load with no edits
  ''' leaves save NoAccess and cancel ReadWrite. Once it is dirty with a load type chosen, save
  ''' becomes ReadWrite.
  ''' </summary>
  Public Sub Main_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)
    With _cfg.Fields


      Dim _isDirty = _cfg.DataBinder.IsDirty
      ' Determine if mandatory controls have values.
      Dim _isValid As Boolean = True

      ' Set IsValid to false if not all Main Attributes are valid. IsValid variable initialsied at True because if the screen didnt have any isvalid conditions to meet, then code would be ignored so therefore should default to true
      If Not Main_IsValid() Then _isValid = False

      ' On the first edit the value flips from False to True. The application goes modal, menus
      ' and other windows become ReadOnly, every tab except Main becomes ReadOnly, and the
      ' cancel-load button is hidden. When the value returns to False, all of these go back to
      ' ReadWrite.
      If _isDirty <> MainPrevIsDirty Then

        MainPrevIsDirty = _isDirty

        ' Handle screen modal and enabled
        App.MainForm.IsModal = _isDirty

        Dim _pModal As PermissionType
        Dim _pModalCancel As PermissionType

        If _isDirty Then
          _pModal = PermissionType.ReadOnly
          _pModalCancel = PermissionType.NoAccess
        Else
          _pModal = PermissionType.ReadWrite
          _pModalCancel = PermissionType.ReadWrite
        End If

        ' Disable any active windows
        App.MainForm.SetNonActiveWindows(_pModal)

        ' Disable (or enable) all controls in All Tabs (Prevent Main Form)
        App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = _pModal
        App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = _pModal

        ' Disable (or enable) all controls in except Screen Tab
        SetScreenTabModalPermissionType("Main", _pModal)

        ' Cancel Button
        .CancelSalesOrderLoadButton.ControlPermissions.ModalPermissionType = _pModalCancel
      End If

      ' Save needs both unsaved changes and a valid screen. A clean screen, or one with no load
      ' type, leaves save at NoAccess.
      If _isDirty AndAlso _isValid Then
        .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ReadWrite
      Else
        .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.NoAccess
      End If

      ' Cancel stays available for a new load even when clean. In that case CancelButton_Click is
      ' the route that closes the screen.
      If _isDirty OrElse .SalesOrderLoadID Is Nothing Then
        .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.ReadWrite
      Else
        .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.NoAccess
      End If


    End With
  End Sub

  ''' <summary>
  ''' Sets the modal permission on each listed tab whose name differs from the argument; with "Main"
  ''' only SalesOrderTab changes. Tab names are literals here, so a new tab needs its own line.
  ''' </summary>
  Friend Sub SetScreenTabModalPermissionType(excludeScreenTab As String, permissionType As PermissionType)
    With _cfg.Fields
      If excludeScreenTab <> "Main" Then .MainTab.ControlPermissions.ModalPermissionType = permissionType
      If excludeScreenTab <> "SalesOrder" Then .SalesOrderTab.ControlPermissions.ModalPermissionType = permissionType
    End With
  End Sub

#End Region

#Region " Form Level IsValid - Main_IsValid "

  ''' <summary>
  ''' Having a load type selected is the only mandatory rule for saving.
  ''' </summary>
  Public Function Main_IsValid() As Boolean
    If _cfg.Fields.LoadTypeIDComboBox.SelectedValue Is Nothing Then Return False
    Return True
  End Function

#End Region

#Region " State and Control Permissions "

  ''' <summary>
  ''' The arguments are positional and must stay in the order the State constructor expects. The
  ''' first two flags are opposites, based on whether SalesOrderLoadID exists. The last flag is True
  ''' when no load type is chosen or its ISCOLLECTION is not exactly True, and OrElse avoids reading
  ''' SelectedDataRow when nothing is selected.
  ''' </summary>
  Protected Function GetState() As State
    With _cfg.Fields
      Return New State(
        (.SalesOrderLoadID Is Nothing),
        (.SalesOrderLoadID IsNot Nothing),
        (.LoadTypeIDComboBox.SelectedValue Is Nothing),
        .IsCancelled.ExactMatch(True),
        .IsComplete.ExactMatch(True),
        .IsDelivered.ExactMatch(True),
        .IsDeliveredPartial.ExactMatch(True),
        (.LoadTypeIDComboBox.SelectedValue Is Nothing OrElse Not .LoadTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(Silos.LoadType.Fields.ISCOLLECTION).ExactMatch(True))
      )
    End With
  End Function

  ''' <summary>
  ''' Stores a new snapshot, then resets each control's state permission. Each following If can only
  ''' lower a control to ReadOnly or NoAccess, so any one matching flag is enough and the order of
  ''' the Ifs does not matter. The reset stops a restriction from an earlier state from lingering.
  ''' </summary>
  Public Sub RefreshState()
    Try
      With _cfg.Fields
        _currentState = GetState()

        ' Control Permissions
        .MainTab.ControlPermissions.ResetState()
        .SalesOrderTab.ControlPermissions.ResetState()
        If .Tabs.SelectedTab = .SalesOrderTab.Name Then .SalesOrderTab.ControlPermissions.ResetState()
        .DriverNameTextBox.ControlPermissions.ResetState()
        .HaulierBookingRefTextBox.ControlPermissions.ResetState()
        .LoadTypeIDComboBox.ControlPermissions.ResetState()
        .ScheduledCollectionDateDatePicker.ControlPermissions.ResetState()
        .ScheduledDeliveryDateDatePicker.ControlPermissions.ResetState()
        .VehicleRegTextBox.ControlPermissions.ResetState()
        .HaulierIDComboBox.ControlPermissions.ResetState()
        .CancelSalesOrderLoadButton.ControlPermissions.ResetState()
        .SalesOrder_AddSalesOrderButton.ControlPermissions.ResetState()

        If _currentState.IsCancelled Then
          .DriverNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.IsComplete Then
          .DriverNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.IsDelivered Then
          .DriverNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.IsDeliveredPartial Then
          .DriverNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.IsCancelled Then
          .HaulierBookingRefTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.IsComplete Then
          .HaulierBookingRefTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.IsDelivered Then
          .HaulierBookingRefTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.IsDeliveredPartial Then
          .HaulierBookingRefTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.IsCancelled Then
          .HaulierIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.IsComplete Then
          .HaulierIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.IsDelivered Then
          .HaulierIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.IsDeliveredPartial Then
          .HaulierIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        ' Once the load exists, its load type cannot change; it can only be chosen while adding.
        If _currentState.Edit Then
          .LoadTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.IsCancelled Then
          .ScheduledCollectionDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.IsComplete Then
          .ScheduledCollectionDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.IsDelivered Then
          .ScheduledCollectionDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.IsDeliveredPartial Then
          .ScheduledCollectionDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        ' Collection date is locked by the final-status flags and also by TBC. Delivery date,
        ' below, is locked when no load type is chosen.
        If _currentState.TBC Then
          .ScheduledCollectionDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.HasNoLoadTypeID Then
          .ScheduledDeliveryDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.IsCancelled Then
          .ScheduledDeliveryDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.IsComplete Then
          .ScheduledDeliveryDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.IsDelivered Then
          .ScheduledDeliveryDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.IsDeliveredPartial Then
          .ScheduledDeliveryDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.IsCancelled Then
          .VehicleRegTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.IsComplete Then
          .VehicleRegTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.IsDelivered Then
          .VehicleRegTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.IsDeliveredPartial Then
          .VehicleRegTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        ' A new load has no SalesOrderLoadID yet, so the sales order tab is hidden. If it was the
        ' selected tab, the default tab is selected instead, so the user is not left on a hidden
        ' tab.
        If _currentState.Add Then
          .SalesOrderTab.ControlPermissions.StatePermissionType = PermissionType.NoAccess
          If .Tabs.SelectedTab = .SalesOrderTab.Name Then
            .Tabs.SelectDefaultTab(False)
          End If
        End If
        ' The cancel-load button is hidden for new loads and for loads already cancelled,
        ' complete, delivered or partly delivered.
        If _currentState.Add Then
          .CancelSalesOrderLoadButton.ControlPermissions.StatePermissionType = PermissionType.NoAccess
        End If
        If _currentState.IsCancelled Then
          .CancelSalesOrderLoadButton.ControlPermissions.StatePermissionType = PermissionType.NoAccess
        End If
        If _currentState.IsComplete Then
          .CancelSalesOrderLoadButton.ControlPermissions.StatePermissionType = PermissionType.NoAccess
        End If
        If _currentState.IsDelivered Then
          .CancelSalesOrderLoadButton.ControlPermissions.StatePermissionType = PermissionType.NoAccess
        End If
        If _currentState.IsDeliveredPartial Then
          .CancelSalesOrderLoadButton.ControlPermissions.StatePermissionType = PermissionType.NoAccess
        End If
        ' Adding sales orders is blocked only for complete loads. Cancelled or delivered loads
        ' still allow it.
        If _currentState.IsComplete Then
          .SalesOrder_AddSalesOrderButton.ControlPermissions.StatePermissionType = PermissionType.NoAccess
        End If
        ' Applied only after every flag has been evaluated, so each control receives its final
        ' state permission in a single step.
        .DriverNameTextBox.ControlPermissions.ApplyPermissionType()
        .HaulierBookingRefTextBox.ControlPermissions.ApplyPermissionType()
        .LoadTypeIDComboBox.ControlPermissions.ApplyPermissionType()
        .ScheduledCollectionDateDatePicker.ControlPermissions.ApplyPermissionType()
        .ScheduledDeliveryDateDatePicker.ControlPermissions.ApplyPermissionType()
        .VehicleRegTextBox.ControlPermissions.ApplyPermissionType()
        .HaulierIDComboBox.ControlPermissions.ApplyPermissionType()
        .CancelSalesOrderLoadButton.ControlPermissions.ApplyPermissionType()
        .SalesOrder_AddSalesOrderButton.ControlPermissions.ApplyPermissionType()
        .MainTab.ControlPermissions.ApplyPermissionType()
        .SalesOrderTab.ControlPermissions.ApplyPermissionType()
        If .Tabs.SelectedTab = .SalesOrderTab.Name Then .SalesOrderTab.ControlPermissions.ApplyPermissionType()
      End With
    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

#End Region

#Region " Button Clicks "


  ' MainSaveButton_Click'
  Public Sub MainSaveButton_Click(sender As Object, e As System.EventArgs)

    ' Set whether to refresh after save
    Dim _refreshAfterSave As Boolean = True

    ' Set if database saved
    Dim _saved As Boolean = False

    ' Main Save Button click
    If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then

      ' Runs only when the save button is ReadWrite and PreSave agrees. After a successful save,
      ' PostSave recalculates totals. Its result is not checked, so a totals failure shows its own
      ' message but the screen still refreshes.
      If _cfg.DataBinder.Main_PreSave() Then
        Dim _success As Boolean = _cfg.DataBinder.Main_Save()

        If _success Then _saved = True

        ' model saved
        If _saved Then _cfg.BusinessLogic.PostSave()

        ' Refresh screen after save
        If _success And _refreshAfterSave Then _cfg.Refresh()
      End If
    End If
  End Sub


  ' MainCancelButton_Click'
  Public Sub CancelButton_Click(sender As Object, e As System.EventArgs)
    ' For a new load the dirty flag is cleared first. Main_RefreshControlPermissions then sees the
    ' change to False and releases the modal lock before the screen closes. For an existing load,
    ' Refresh reloads saved values and discards the edits.
    If _cfg.Fields.SalesOrderLoadID Is Nothing Then
      _cfg.DataBinder.IsDirty = False
      Main_RefreshControlPermissions(UserInteractionType.Cancel, Nothing)
      MainForm.CloseScreen(_cfg)
    Else
      _cfg.Refresh()
    End If
  End Sub

#End Region

#Region " Other Methods "

  ''' <summary>
  ''' Always starts from the helper's colours for 12, so a missing TrafficLightID still gets a
  ''' defined background. A present ID then overrides both foreground and background.
  ''' </summary>
  Friend Sub ApplyTrafficLight()
    With _cfg.Fields
      .SalesOrderLoadStatusNameTextBox.ForeColor = Nothing
      .SalesOrderLoadStatusNameTextBox.ReadOnlyBackColor = Common.Helpers.TrafficLightHelper.TrafficLightBGColour(12)
      If .TrafficLightID IsNot Nothing Then
        .SalesOrderLoadStatusNameTextBox.ForeColor = Common.Helpers.TrafficLightHelper.TrafficLightFGColour(.TrafficLightID)
        .SalesOrderLoadStatusNameTextBox.ReadOnlyBackColor = Common.Helpers.TrafficLightHelper.TrafficLightBGColour(.TrafficLightID)
      End If
      .SalesOrderLoadStatusNameTextBox.ControlPermissions.ApplyPermissionType()
    End With
  End Sub

  ''' <summary>
  ''' For an existing load, the caption shows SALESORDERCOUNT from the cached data, for example 3
  ''' gives "Consignment Orders (3)". If the count is Nothing, the &amp; operator adds an empty
  ''' string, giving "Consignment Orders ()".
  ''' </summary>
  Friend Sub ApplyTabCount()
    With _cfg.Fields
      If .SalesOrderLoadID Is Nothing Then
        .Tabs.SetCaption("SalesOrder", "Consignment Orders")
      Else
        .Tabs.SetCaption("SalesOrder", "Consignment Orders (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.SalesOrderLoad.Fields.SALESORDERCOUNT, True) & ")")
      End If
    End With
  End Sub

  ''' <summary>
  ''' Answering No returns False with no data calls. Otherwise the cancel and the totals
  ''' recalculation both run, and the screen always refreshes. Each failure shows the user message
  ''' but is logged only when it is not a validation error. The result is False if either call
  ''' failed.
  ''' </summary>
  Friend Function Cancel() As Boolean
    With _cfg.Fields
      Dim _Message As String = "Are you sure you want to cancel this Consignment Load?"
      If Not String.IsNullOrEmpty(_Message) AndAlso MessageBoxHelper.ShowYesNo(_Message, False) = DialogResult.No Then
        Return False
      End If

      Dim _result As Framework.ProcResult
      Dim _success As Boolean = True

      _result = APSV.DataLayer.SalesOrderLoad_Cancel.Execute(.SalesOrderLoadID)
      If Not _result.Success Then
        _success = False
        If _result.IsNotValidation Then
          MainForm.LogScreenProcResultError(_result)
        End If
        MessageBoxHelper.ShowOK(_result.UserErrorMessage(Nothing, Nothing), False)
      End If

      ' Runs even when the cancel call above failed, and it reuses the same result variable.
      _result = APSV.DataLayer.SalesOrder_CalcTotals.Execute(Nothing, Nothing, Nothing, Nothing, True, Nothing)
      If Not _result.Success Then
        _success = False
        If _result.IsNotValidation Then
          MainForm.LogScreenProcResultError(_result)
        End If
        MessageBoxHelper.ShowOK(_result.UserErrorMessage(Nothing, Nothing), False)
      End If

      _cfg.Refresh()

      Return _success
    End With
  End Function

  ''' <summary>
  ''' Recalculates totals for this load. A failure is logged only when it is not a validation error,
  ''' but it is always shown to the user, and it makes the method return False.
  ''' </summary>
  Friend Function PostSave() As Boolean
    With _cfg.Fields
      Dim _result As Framework.ProcResult
      Dim _success As Boolean = True
      _result = APSV.DataLayer.SalesOrder_CalcTotals.Execute(Nothing, Nothing, Nothing, .SalesOrderLoadID, False, Nothing)
      If Not _result.Success Then
        _success = False
        If _result.IsNotValidation Then
          MainForm.LogScreenProcResultError(_result)
        End If
        MessageBoxHelper.ShowOK(_result.UserErrorMessage(Nothing, Nothing), False)
      End If
      Return _success
    End With
  End Function

  ''' <summary>
  ''' Answering No returns False without changes. Otherwise SalesOrder_SalesOrderLoadID.Save is
  ''' called with the row's SalesOrderID and Nothing, then totals are recalculated for that order.
  ''' The screen always refreshes, and the result is False if either call failed.
  ''' </summary>
  Friend Function RemoveSalesOrder(row As RalnoRo.WinForms.Controls.Grids.GridRow) As Boolean
    With _cfg.Fields
      Dim _Message As String = "Are you sure you want to remove this Consignment Order from this Consignment Load?"
      If Not String.IsNullOrEmpty(_Message) AndAlso MessageBoxHelper.ShowYesNo(_Message, False) = DialogResult.No Then
        Return False
      End If

      Dim _result As Framework.ProcResult
      Dim _success As Boolean = True

      _result = APSV.DataLayer.SalesOrder_SalesOrderLoadID.Save(row.Value(Fields.SalesOrderGrid_Columns.SalesOrderID), Nothing)
      If Not _result.Success Then
        _success = False
        If _result.IsNotValidation Then
          MainForm.LogScreenProcResultError(_result)
        End If
        MessageBoxHelper.ShowOK(_result.UserErrorMessage(Nothing, Nothing), False)
      End If
      ' Runs even if the save above failed. It reads the SalesOrderID from the same row again.
      _result = APSV.DataLayer.SalesOrder_CalcTotals.Execute(row.Value(Fields.SalesOrderGrid_Columns.SalesOrderID), Nothing, Nothing, Nothing, False, Nothing)
      If Not _result.Success Then
        _success = False
        If _result.IsNotValidation Then
          MainForm.LogScreenProcResultError(_result)
        End If
        MessageBoxHelper.ShowOK(_result.UserErrorMessage(Nothing, Nothing), False)
      End If
      _cfg.Refresh()

      Return _success
    End With
  End Function

#End Region

End Class
End Namespace
