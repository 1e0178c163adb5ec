' Handles the user actions on the confirmed foreign asset summary list: the emailer buttons, the
' grid row buttons, double-click and grid refresh. Each emailer action first calls a
' pre-navigation check in CustomMethods, and only a successful result lets the matching method
' queue the scheduled job. Row buttons open related screens for the row's originator client.
' RefreshState rebuilds the screen state from the cached grid data and disables the all-clients
' button when that data is empty. Failures in key handling and state refresh mark the screen for
' abort-and-close and then report a critical error.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports Newtonsoft.Json

Namespace SalesOrderLine_ForeignAssetConfirmedSummary.List

  Partial Public Class BusinessLogic
  
#Region "Declarations"

    ''' <summary>
    ''' Shared screen configuration that gives access to the fields, data binder, custom methods and
    ''' abort flags.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Read-only to callers, but RefreshState assigns it through the auto-property's backing field
    ''' _currentState.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State

#End Region

#Region "Constructors"

    Public Sub New(config As Configuration)
      MyBase.New
      _cfg = config
    End Sub

#End Region

#Region "Default Methods"

    ''' <summary>
    ''' The pre-nav check runs first and can cancel the action; an exception in it is logged and the
    ''' send is skipped.
    ''' </summary>
    Public Sub ForeignAssetOriginatorClientEmailer_AllClientsButton_Click(sender As System.Object, e As System.EventArgs)

      Dim f = _cfg.Fields

      Try
        _cfg.CustomMethodResult = _cfg.CustomMethods.FOREIGNASSETORIGINATORCLIENTEMAILER_ALLCLIENTSBUTTON_PreNav(sender, e)
        If Not _cfg.CustomMethodResult.Success Then
          If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
          Return
        End If
      Catch ex As Exception
        MainForm.LogCustomMethodException(ex)
        Return
      End Try

      _cfg.BusinessLogic.ForeignAssetOriginatorClientEmailer_AllClients()

    End Sub

    ''' <summary>
    ''' Both key checks return early, just as the final Return does, so no key is handled yet; only
    ''' errors reach the abort path.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)

      Try

        Dim f = _cfg.Fields

        If e.KeyCode = Keys.F11 Then Return
        If e.Alt And e.KeyCode = Keys.C Then Return

        Return

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    ''' <summary>
    ''' Initialises the grid on first use, then reloads it only when needed and grants it full
    ''' dependency permission afterwards.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(sender As Object, e As System.EventArgs)

      If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
      ' A reload happens when the screen is not yet initialised, the grid has pending changes, or
      ' the cached grid data is no longer valid.
      If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
        _cfg.DataBinder.Refresh_Grid()
        _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.FullControl
      End If

    End Sub

    ''' <summary>
    ''' Dispatches on the grid button's name; each navigation case needs a non-null originator
    ''' client ID on the row.
    ''' </summary>
    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)

      Dim f = _cfg.Fields

      Select Case buttonName

        Case GRID_FOREIGNASSETORIGINATORCLIENTEMAILERBUTTON

          Try
            _cfg.CustomMethodResult = _cfg.CustomMethods.Grid_ForeignAssetOriginatorClientEmailerButton_PreNav(sender, row)
            If Not _cfg.CustomMethodResult.Success Then
              If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
              Return
            End If
          Catch ex As Exception
            MainForm.LogCustomMethodException(ex)
            Return
          End Try
          ' Reached only after the pre-nav check succeeds without throwing.
          _cfg.BusinessLogic.ForeignAssetOriginatorClientEmailer(row)

        Case GRID_VIEWSALESORDERLINE_FOREIGNASSETCONFIRMEDDISPATCHBUTTON
          If row.Value(f.Grid_Columns.OriginatorClientID) Is Nothing Then Return
          ' Opens the dispatch list filtered to this row's originator client.
          App.MainForm.OpenScreen(GetType(SalesOrderLine_ForeignAssetConfirmedDispatch.List.Configuration), New SalesOrderLine_ForeignAssetConfirmedDispatch.List.SpawnParameters() With {.OriginatorClientID = row.Value(f.Grid_Columns.OriginatorClientID)})

        Case GRID_VIEWSALESORDERLINE_FOREIGNASSETCONFIRMEDBREAKDOWNBUTTON
          If row.Value(f.Grid_Columns.OriginatorClientID) Is Nothing Then Return
          App.MainForm.OpenScreen(GetType(SalesOrderLine_ForeignAssetConfirmedBreakdown.List.Configuration), New SalesOrderLine_ForeignAssetConfirmedBreakdown.List.SpawnParameters() With {.OriginatorClientID = row.Value(f.Grid_Columns.OriginatorClientID)})

        Case GRID_EDITCLIENTBUTTON
          If row.Value(f.Grid_Columns.OriginatorClientID) Is Nothing Then Return
          ' The originator client ID is passed as the ClientID of the client details screen.
          App.MainForm.OpenScreen(GetType(Client.Details.Configuration), New Client.Details.SpawnParameters() With {.ClientID = row.Value(f.Grid_Columns.OriginatorClientID)})

      End Select

    End Sub


#End Region

#Region "Stock Methods"

    ''' <summary>
    ''' Double-click opens the breakdown screen, but only if the dropdown's third menu item would be
    ''' allowed.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(sender As System.Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)

      Dim f = _cfg.Fields

      ' Allowed means full control, or update access on an item that is neither a data action nor
      ' modal.
      If f.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(2).ControlPermissions.CurrentPermissionType = PermissionType.FullControl OrElse (f.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(2).ControlPermissions.CurrentPermissionType = PermissionType.Update AndAlso Not f.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(2).IsDataAction AndAlso Not f.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(2).ControlPermissions.IsModal) Then
        Grid_ButtonClick(sender, GRID_VIEWSALESORDERLINE_FOREIGNASSETCONFIRMEDBREAKDOWNBUTTON, row)
      End If

    End Sub

#End Region

#Region "State Methods"

    Protected Function GetState() As State

      Dim f = _cfg.Fields

      ' The flag passed is true when there is no cache item, or when its data is empty.
      Return New State((Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data)))

    End Function

    ''' <summary>
    ''' Order matters: permissions are reset, then state overrides are set, then they are applied,
    ''' so that an earlier Disabled does not carry over.
    ''' </summary>
    Public Sub RefreshState()

      Try

        Dim f = _cfg.Fields

        _currentState = GetState()

        f.GridTab.ControlPermissions.ResetState()
        f.ForeignAssetOriginatorClientEmailer_AllClientsButton.ControlPermissions.ResetState()

        ' With no grid rows, the all-clients emailer is disabled.
        If _currentState.HasNoGridData Then
          f.ForeignAssetOriginatorClientEmailer_AllClientsButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
        End If

        f.ForeignAssetOriginatorClientEmailer_AllClientsButton.ControlPermissions.ApplyPermissionType()

        f.GridTab.ControlPermissions.ApplyPermissionType()
      
        Return

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

#End Region

#Region "Special Methods"

    ''' <summary>
    ''' Asks the user to confirm for this row's client; No returns False with nothing queued.
    ''' </summary>
    Friend Function ForeignAssetOriginatorClientEmailer(row As GridRow) As Boolean

      Dim f = _cfg.Fields

      Dim msg As String = String.Format("Are you sure you want to send the Foreign Assets Originator Email to '{0}'?", row.Value(f.Grid_Columns.OriginatorClientName))
      If Not String.IsNullOrEmpty(msg) Then If MessageBoxHelper.ShowYesNo(msg) = DialogResult.No Then Return False

      Dim result As ProcResult
      Dim success As Boolean = True

      ' Queues the job with a JSON payload naming the client, for example
      ' {"OriginatorClientID":42} for ID 42.
      result = APSV.DataLayer.DBSchedule_Immediate.Execute(639, JsonConvert.SerializeObject(New With {.OriginatorClientID = row.Value(f.Grid_Columns.OriginatorClientID)}))
      If Not result.Success Then
        success = False
        ' Only failures that are not validation failures are logged, but the user sees the error
        ' message in either case.
        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
        MessageBoxHelper.ShowOK(result.UserErrorMessage)
      End If

      If success Then MessageBoxHelper.ShowOK("The 'Foreign Asset Originator Client Emailer' process has been added to the execution queue.")

      Return success

    End Function

    ''' <summary>
    ''' Queues the same job with no payload, so it is not limited to one client; the confirmation
    ''' was already given in the pre-nav check.
    ''' </summary>
    Friend Function ForeignAssetOriginatorClientEmailer_AllClients() As Boolean

      Dim f = _cfg.Fields

      Dim result As ProcResult
      Dim success As Boolean = True

      result = APSV.DataLayer.DBSchedule_Immediate.Execute(639)
      If Not result.Success Then
        success = False
        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
        MessageBoxHelper.ShowOK(result.UserErrorMessage)
      End If

      If success Then MessageBoxHelper.ShowOK("The 'Foreign Asset Originator Client Emailer' process has been added to the execution queue.")

      Return success

    End Function


#End Region

  End Class

End Namespace
