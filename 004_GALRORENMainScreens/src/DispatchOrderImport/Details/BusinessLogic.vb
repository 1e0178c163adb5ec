' Drives a screen for reviewing a staged import of rows for one dispatch order, with the valid
' rows and the invalid rows in separate grids on two tabs. Button handlers either run the
' confirmation and data work in CustomMethods or call a data-layer procedure directly. After a
' successful commit or cancel, they open the dispatch order details screen. RefreshState turns the
' import flags in the screen fields into a State, hides the tabs and buttons that do not apply,
' and then applies the permissions. Each grid loads lazily when its tab is refreshed, and a
' failure in KeyDown or RefreshState marks the screen to abort and close.
Imports RalnoRo.WinForms.Controls.Grids
Imports GALROREN.Common.Events
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Screens.My.Resources
Imports GALROREN.Common
Imports RalnoRo.WinForms.Controls.Base
Imports GALROREN.Common.DTO
Imports GALROREN.Common.DAL.Framework

Namespace DispatchOrderImport.Details


' *** YOU MUST FULLY QUALIFY WINFORMS OR COMMON STRUCTURES ITEMS
' *** AS THERE CAN SOMETIMES BE A CONFLICT BETWEEN THEM

Public Class BusinessLogic

  ''' <summary>
  ''' Screen configuration shared with CustomMethods; it gives access to the fields, grids, data
  ''' binder, custom methods and abort flag.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  ''' <summary>
  ''' Last State computed by RefreshState and exposed through CurrentState; it stays unset until
  ''' RefreshState first runs.
  ''' </summary>
  Private _currentState As State

  Public Sub New(config As Configuration)
    _cfg = config
  End Sub

  ''' <summary>
  ''' Reloads the screen through the configuration on every tab change.
  ''' </summary>
  Friend Sub TabChanged(sender As Object, e As EventArgs)

    ' *** RELOADS THE DATA ON A GIVEN TAB
    ' *** IF A VALIDATION IS TRIGGERED BY THE TAB COMPONENT
    _cfg.Refresh()

  End Sub

  ''' <summary>
  ''' Runs CommitImportButton_PreNav first, which asks for confirmation, commits the import and
  ''' closes this screen. The dispatch order details open on the sales order line tab only when that
  ''' result reports success. A failed result shows its message, if it has one, and stops. An
  ''' exception from the custom code is logged and also stops, so the order screen opens only after
  ''' all three commit steps succeeded.
  ''' </summary>
  Public Sub COMMITIMPORTBUTTON_Click(sender As Object, e As EventArgs)
    
    With _cfg.Fields
      
      ' *** CALL CUSTOM CODE  
      ' *** THIS IS SAFER AS IT ENSURES CUSTOM CODE EXECUTES WITHIN GENERATED CODE EXCEPTIONS ARE CAUGHT AND LOGGED TO FILE
      Try
        _cfg.CustomMethodResult = _cfg.CustomMethods.CommitImportButton_PreNav(sender, e)

        If Not _cfg.CustomMethodResult.Success Then
          If _cfg.CustomMethodResult.HasMessage Then
            WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
          End If
          Exit Sub
        End If
      Catch ex As Exception
        MainForm.LogCustomMethodException(ex)
        Exit Sub
      End Try
      
      
      ' Navigation sits after the Try block, so every failure path above has already exited before
      ' this point.
      RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(DispatchOrder.Details.Configuration), New DispatchOrder.Details.SpawnParameters() With {
                              .DispatchOrderID = _cfg.Fields.DispatchOrderID,
                              .IsSalesOrderLineTab = True
                              })
      
      
    End With

  End Sub
  ''' <summary>
  ''' Same flow as the commit handler, but CancelImportButton_PreNav deletes the staged import
  ''' instead of committing it; on success the same order screen opens at the sales order line tab.
  ''' </summary>
  Public Sub CANCELIMPORTBUTTON_Click(sender As Object, e As EventArgs)
    
    With _cfg.Fields
      
      ' *** CALL CUSTOM CODE  
      ' *** THIS IS SAFER AS IT ENSURES CUSTOM CODE EXECUTES WITHIN GENERATED CODE EXCEPTIONS ARE CAUGHT AND LOGGED TO FILE
      Try
        _cfg.CustomMethodResult = _cfg.CustomMethods.CancelImportButton_PreNav(sender, e)

        If Not _cfg.CustomMethodResult.Success Then
          If _cfg.CustomMethodResult.HasMessage Then
            WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
          End If
          Exit Sub
        End If
      Catch ex As Exception
        MainForm.LogCustomMethodException(ex)
        Exit Sub
      End Try
      
      
      RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(DispatchOrder.Details.Configuration), New DispatchOrder.Details.SpawnParameters() With {
                              .DispatchOrderID = _cfg.Fields.DispatchOrderID,
                              .IsSalesOrderLineTab = True
                              })
      
      
    End With

  End Sub
  ''' <summary>
  ''' Opens the dispatch order details for the current order without touching the import and without
  ''' setting the sales order line tab flag.
  ''' </summary>
  Public Sub EDITDISPATCHORDERBUTTON_Click(sender As Object, e As EventArgs)
    
    With _cfg.Fields
      
      ' *** NAVIGATE TO ANOTHER SCREEN 
      RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(DispatchOrder.Details.Configuration), New DispatchOrder.Details.SpawnParameters With {.DispatchOrderID = _cfg.Fields.DispatchOrderID})
      
    End With

  End Sub
  ''' <summary>
  ''' Deletes the invalid rows at once, with no custom confirmation step. The Boolean result is
  ''' ignored because DispatchOrderImport_DeleteInvalid already shows any error and refreshes the
  ''' screen.
  ''' </summary>
  Public Sub DiscardInvalidRowsButton_Click(sender As Object, e As EventArgs)
    
    With _cfg.Fields
      
      _cfg.BusinessLogic.DispatchOrderImport_DeleteInvalid()

    End With

  End Sub
  ''' <summary>
  ''' Builds the invalid-import Excel report for the current order and opens it; a False return from
  ''' OpenAsExcel shows the report's own error message.
  ''' </summary>
  Public Sub ExportDispatchOrderImportButton_Click(sender As Object, e As EventArgs)
    
    With _cfg.Fields
      
      Try
        ' *** CREATE THE INSTANCE OF APREPORT AND PARSE IN THE REPORT PARAMETERS
        Dim report As New RalnoRo.Reporting.Helpers.ReportHelper(New Common.Reports.DispatchOrder_InvalidImport.Excel.Report(.DispatchOrderID))
        
        If report.OpenAsExcel(Nothing, Nothing) = False Then
          WinForms.Helpers.MessageBoxHelper.ShowOK(report.ErrorMessage)
        End If
      Catch ex As Common.Structures.CacheItemException
        ' The cache-specific handler must come before the general one because the first matching
        ' Catch wins; it shows the user-facing message rather than the raw exception text.
        MainForm.LogCustomMethodException(ex)
        WinForms.Helpers.MessageBoxHelper.ShowOK(ex.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        MainForm.LogCustomMethodException(ex)
        MessageBoxHelper.ShowOK(ex.Message)
        Exit Sub
      End Try
      
    End With

  End Sub


  ''' <summary>
  ''' Both shortcuts, F11 and Alt+C, return here without further handling. Any failure is caught,
  ''' and the Finally block still checks the abort flag.
  ''' </summary>
  Public Sub KeyDown(e As KeyEventArgs)

    Try

      With _cfg

        ' *** ENSURES THAT TOP FILTER OF ANY GRID CAN BE FOCUSED
        If e.KeyCode = Keys.F11 Then
          Exit Sub
        End If

        ' *** SHORTCUT KEY ACCESS TO DEFAULT OPERATION BUTTON COPY FORM COPY 
        If e.Alt And e.KeyCode = Keys.C Then
          Exit Sub
        End If

      End With

    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      ' Checked in Finally so that an abort flag set by either Catch is reported through
      ' ScreenCriticalError, whichever path ended the Try.
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Initialises the valid-rows grid on first use. It then rebinds the grid only when the screen is
  ''' not yet initialised, the grid is dirty, or its cached data is no longer valid. After a rebind,
  ''' the grid's dependency permission is set to HasAccess.
  ''' </summary>
  Public Sub RefreshGrids_DispatchOrder_ValidImportTab(sender As Object, e As EventArgs)

    If Not _cfg.Fields.DispatchOrder_ValidImportGrid.IsInitialised Then
      _cfg.Fields.DispatchOrder_ValidImportGrid.Initialise()
    End If

    If (Not _cfg.IsInitialised) OrElse (_cfg.Fields.DispatchOrder_ValidImportGrid.IsDirty) OrElse (Not DispatchOrder_ValidImportGrid_DATA.IsValid()) Then
      _cfg.DataBinder.Refresh_DispatchOrder_ValidImportGrid()
      _cfg.Fields.DispatchOrder_ValidImportGrid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.HasAccess
    End If

  End Sub

  ''' <summary>
  ''' Same lazy load as the valid-rows tab, applied to the invalid-rows grid and its cached data.
  ''' </summary>
  Public Sub RefreshGrids_DispatchOrder_InvalidImportTab(sender As Object, e As EventArgs)

    If Not _cfg.Fields.DispatchOrder_InvalidImportGrid.IsInitialised Then
      _cfg.Fields.DispatchOrder_InvalidImportGrid.Initialise()
    End If

    If (Not _cfg.IsInitialised) OrElse (_cfg.Fields.DispatchOrder_InvalidImportGrid.IsDirty) OrElse (Not DispatchOrder_InvalidImportGrid_DATA.IsValid()) Then
      _cfg.DataBinder.Refresh_DispatchOrder_InvalidImportGrid()
      _cfg.Fields.DispatchOrder_InvalidImportGrid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.HasAccess
    End If

  End Sub


  ''' <summary>
  ''' Dispatches grid button clicks by name; only the edit button is handled, and any other name
  ''' does nothing. Unlike the toolbar handlers, this one shows a message from the custom result
  ''' whether or not the result succeeded, and takes no follow-up action.
  ''' </summary>
  Public Sub DispatchOrder_InvalidImportGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
    
    With _cfg.Fields
       
      Select Case buttonName
        Case "DISPATCHORDER_INVALIDIMPORTGRID_EDITDISPATCHORDERIMPORTBUTTON"
        
          ' *** CALL CUSTOM CODE  
          ' *** THIS IS SAFER AS IT ENSURES CUSTOM CODE EXECUTES WITHIN GENERATED CODE EXCEPTIONS ARE CAUGHT AND LOGGED TO FILE
          Try
            _cfg.CustomMethodResult = _cfg.CustomMethods.DispatchOrder_InvalidImportGrid_EditDispatchOrderImportButton_Click(sender, row)

            If _cfg.CustomMethodResult.HasMessage Then
              WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
            End If

          Catch ex As Exception
            MainForm.LogCustomMethodException(ex)
            Exit Sub
          End Try
        
      End Select
      
    End With

  End Sub
  ''' <summary>
  ''' A double-click acts as pressing the edit button. It does so only when that button has access,
  ''' or is visible but disabled while being neither a data action nor modal, so the row's error
  ''' text can still be viewed.
  ''' </summary>
  Friend Sub DispatchOrder_InvalidImportGrid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
    
    With _cfg.Fields
      
      If Fields.DispatchOrder_InvalidImportGrid_Columns.EditDispatchOrderImportButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.HasAccess OrElse (Fields.DispatchOrder_InvalidImportGrid_Columns.EditDispatchOrderImportButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.VisibleButDisabled AndAlso Not Fields.DispatchOrder_InvalidImportGrid_Columns.EditDispatchOrderImportButton.IsDataAction AndAlso Not Fields.DispatchOrder_InvalidImportGrid_Columns.EditDispatchOrderImportButton.ControlPermissions.IsModal) Then
        DispatchOrder_InvalidImportGrid_ButtonClick(sender, "DISPATCHORDER_INVALIDIMPORTGRID_EDITDISPATCHORDERIMPORTBUTTON", row)
      End If
      
    End With

  End Sub

  ''' <summary>
  ''' Builds a State from the nullable import flags. The fourth value is HasInvalidImport when
  ''' HasValidImport does not match False, and True otherwise; for example, HasValidImport = True
  ''' with HasInvalidImport = False gives False.
  ''' </summary>
  Protected Function GetState() As State

    With _cfg.Fields

      Dim hasNoDispatchOrderImport As Boolean = GeneralHelpers.ExactMatch(.HasNoDispatchOrderImport, True)
      Dim hasInvalidImport As Boolean = GeneralHelpers.ExactMatch(.HasInvalidImport, False)
      Dim hasValidImport As Boolean = GeneralHelpers.ExactMatch(.HasValidImport, False)
      Dim hasNoValidImportOrInvalidImport As Boolean? = If(Not GeneralHelpers.ExactMatch(.HasValidImport, False), .HasInvalidImport, True)


      Return New State(hasNoDispatchOrderImport, hasInvalidImport, hasValidImport, hasNoValidImportOrInvalidImport)

    End With

  End Function

  Friend ReadOnly Property CurrentState As State
    Get
      Return _currentState
    End Get
  End Property

 
  ''' <summary>
  ''' Order matters here. The state is recomputed first, and every affected control's permissions
  ''' are reset so that hiding from an earlier state does not persist. Hidden is then set according
  ''' to the current state, and only after that are the permissions applied. Any failure marks the
  ''' screen to abort, which is reported in Finally.
  ''' </summary>
  Public Sub RefreshState()

    Try

      With _cfg.Fields

        ' *** SET THE CURRENT STATE FOR THIS SCREEN
        _currentState = GetState()

        ' *** RESET PERMISSIONS
        .DispatchOrder_ValidImportTab.ControlPermissions.ResetState()
        .DispatchOrder_InvalidImportTab.ControlPermissions.ResetState()

        If .Tabs.SelectedTab = .DispatchOrder_InvalidImportTab.Name Then
          .DispatchOrder_InvalidImportTab.ControlPermissions.ResetState()
        End If

        .CommitImportButton.ControlPermissions.ResetState()
        .CancelImportButton.ControlPermissions.ResetState()
        .DiscardInvalidRowsButton.ControlPermissions.ResetState()
        .ExportDispatchOrderImportButton.ControlPermissions.ResetState()

        ' If the invalid tab is hidden while it is selected, the default tab is chosen so the user
        ' is not left on a hidden page.
        If _currentState.HasNoInvalidImport Then
          .DispatchOrder_InvalidImportTab.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          If .Tabs.SelectedTab = .DispatchOrder_InvalidImportTab.Name Then
            .Tabs.SelectDefaultTab()
          End If
        End If

        If _currentState.HasNoValidImportOrInvalidImport Then
          .CommitImportButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
        End If

        If _currentState.HasNoDispatchOrderImport Then
          .CancelImportButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
        End If

        ' The discard button is hidden when either invalid rows or valid rows are absent, because
        ' each check can only set Hidden and never restores it.
        If _currentState.HasNoInvalidImport Then
          .DiscardInvalidRowsButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
        End If

        If _currentState.HasNoValidImport Then
          .DiscardInvalidRowsButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
        End If

        If _currentState.HasNoInvalidImport Then
          .ExportDispatchOrderImportButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
        End If
        
        ' *** APPLY PERMISSIONS
        .CommitImportButton.ControlPermissions.ApplyPermissionType()
        .CancelImportButton.ControlPermissions.ApplyPermissionType()
        .DiscardInvalidRowsButton.ControlPermissions.ApplyPermissionType()
        .ExportDispatchOrderImportButton.ControlPermissions.ApplyPermissionType()
        
        .DispatchOrder_ValidImportTab.ControlPermissions.ApplyPermissionType()
        .DispatchOrder_InvalidImportTab.ControlPermissions.ApplyPermissionType()
       
        If .Tabs.SelectedTab = .DispatchOrder_InvalidImportTab.Name Then
          .DispatchOrder_InvalidImportTab.ControlPermissions.ApplyPermissionType()
        End If

      End With

    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

  End Sub

  ''' <summary>
  ''' Tab captions show row counts read from the cached dispatch order values; for example, a valid
  ''' count of 12 gives "Valid Rows (12)". Without a DispatchOrderID, the captions carry no counts.
  ''' </summary>
  Friend Sub ApplyTabCount()

    With _cfg.Fields
      If .DispatchOrderID IsNot Nothing Then
        .Tabs.SetCaption("DispatchOrder_ValidImport", "Valid Rows (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.DispatchOrder.Fields.DISPATCHORDERIMPORT_VALIDCOUNT) & ")")
        .Tabs.SetCaption("DispatchOrder_InvalidImport", "Invalid Rows (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.DispatchOrder.Fields.DISPATCHORDERIMPORT_INVALIDCOUNT) & ")")
      Else
        .Tabs.SetCaption("DispatchOrder_ValidImport", "Valid Rows")
        .Tabs.SetCaption("DispatchOrder_InvalidImport", "Invalid Rows")
      End If
    End With

  End Sub

  ''' <summary>
  ''' Runs the delete-invalid procedure for the current order. On failure it logs only
  ''' non-validation errors but always shows the user message. The screen is refreshed in every
  ''' case, so the grids and tab counts reload after the attempt. Returns False on failure.
  ''' </summary>
  Friend Function DispatchOrderImport_DeleteInvalid() As Boolean

    With _cfg.Fields

      Dim procResult As ProcResult = Nothing

      Dim success As Boolean = True

      procResult = Common.Helpers.APSV.DataLayer.DispatchOrderImport_DeleteInvalid.Execute(.DispatchOrderID)

      If Not procResult.Success Then
        success = False

        If procResult.IsNotValidation Then
          MainForm.LogScreenProcResultError(procResult)
        End If

        WinForms.Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
      End If


      _cfg.Refresh()

      Return success
    End With

  End Function

End Class

End Namespace
