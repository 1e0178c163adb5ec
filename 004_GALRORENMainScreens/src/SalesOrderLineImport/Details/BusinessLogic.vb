' Drives a review screen for an imported set of sales order lines. It derives a State from the
' configuration's import flags and uses it to show or hide the commit, cancel, discard and export
' buttons and the invalid-rows tab. The button handlers first run the matching CustomMethods
' routine and stop on a failed result or an exception; otherwise they open the sales order details
' screen for the same SalesOrderID. Tab-open handlers set up and reload the two grids only when
' needed. Every member works through the single Configuration passed to the constructor.
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Security

Imports GALROREN.Common.DAL
Imports GALROREN.Common.Enums.Notifications
Imports GALROREN.Common.[Error]
Imports GALROREN.Common.Extensions
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.APSV
Imports GALROREN.Common.Reports
Imports GALROREN.Common.Structures

Imports Structures = GALROREN.Common.Structures

Imports Telerik.WinControls
Imports Telerik.WinControls.UI
Imports Telerik.WinControls.GridView

Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.TelerikPanels

Imports RalnoRo.WinForms.Attributes
Imports RalnoRo.WinForms.Helpers


Imports RalnoRo.Reporting.Helpers


Namespace SalesOrderLineImport.Details
  Public Class BusinessLogic

    ''' <summary>
    ''' Shared with the screen: every handler reaches fields, custom methods and the data binder
    ''' through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(ByVal config As Configuration)

      Me._cfg = config

    End Sub

#Region " State "

    ''' <summary>
    ''' Holds the State computed by the last RefreshState call; before the first call it is the
    ''' field's default value.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
      Get
        Return Me._currentState
      End Get
    End Property
    Private _currentState As State

    ''' <summary>
    ''' Gets the state that the screen is currently in.
    ''' </summary>
    Protected Function GetState() As State

      ' Each flag is true only when ExactMatch finds the field equal to the literal. The combined
      ' flag is true when there are no valid rows or there are invalid rows. For example,
      ' HasValidImport = True with HasInvalidImport = True gives False OrElse True, which is True.
      With Me._cfg.Fields

        Return New State(hasNoInvalidImport:=Common.Helpers.GeneralHelpers.ExactMatch(.HasInvalidImport, False),
                         hasNoSalesOrderLineImport:=Common.Helpers.GeneralHelpers.ExactMatch(.HasNoSalesOrderLineImport, True),
                         hasNoValidImport:=Common.Helpers.GeneralHelpers.ExactMatch(.HasValidImport, False),
                         hasNoValidImportOrInvalidImport:=(Common.Helpers.GeneralHelpers.ExactMatch(.HasValidImport, False) OrElse Common.Helpers.GeneralHelpers.ExactMatch(.HasInvalidImport, True)))

      End With

    End Function

    ''' <summary>
    ''' Works in three passes: reset each affected control to its default permissions, set a Hide
    ''' state on the controls the State rules out, then apply. Resetting first is what lets a
    ''' control hidden by an earlier State reappear once its condition clears.
    ''' </summary>
    Public Sub RefreshState()

      Try

        With Me._cfg.Fields

          Me._currentState = Me.GetState

          'first let's set the permissions back to default state,
          'i.e. permissions set in me.Permissions() screen level custom method.

          .SalesOrderLine_ValidImportTab.ControlPermissions.ResetState()
          .SalesOrderLine_InvalidImportTab.ControlPermissions.ResetState()

          If .Tabs.SelectedTab = .SalesOrderLine_InvalidImportTab.Name Then

            .SalesOrderLine_InvalidImportTab.ControlPermissions.ResetState()

          End If

          .CommitImportButton.ControlPermissions.ResetState()
          .CancelImportButton.ControlPermissions.ResetState()

          .DiscardInvalidRowsButton.ControlPermissions.ResetState()

          .ExportSalesOrderLineImportButton.ControlPermissions.ResetState()

          'now let's set the state

          If Me._currentState.HasNoInvalidImport Then

            ' With no invalid rows the tab is hidden, and if it was selected the default tab is
            ' chosen so the user is not left on a hidden tab.
            .SalesOrderLine_InvalidImportTab.ControlPermissions.StatePermissionType = PermissionType.Hide

            If .Tabs.SelectedTab = .SalesOrderLine_InvalidImportTab.Name Then

              Me._cfg.Fields.Tabs.SelectDefaultTab()

            End If

          End If

          ' Commit is offered only when valid rows exist and no invalid rows remain. For example,
          ' 10 valid plus 2 invalid rows hides it until the invalid rows are discarded.
          If Me._currentState.HasNoValidImportOrInvalidImport Then

            .CommitImportButton.ControlPermissions.StatePermissionType = PermissionType.Hide

          End If

          If Me._currentState.HasNoSalesOrderLineImport Then

            .CancelImportButton.ControlPermissions.StatePermissionType = PermissionType.Hide

          End If

          ' Together with the check below, Discard stays visible only when both invalid and valid
          ' rows exist.
          If Me._currentState.HasNoInvalidImport Then

            .DiscardInvalidRowsButton.ControlPermissions.StatePermissionType = PermissionType.Hide

          End If

          If Me._currentState.HasNoValidImport Then

            .DiscardInvalidRowsButton.ControlPermissions.StatePermissionType = PermissionType.Hide

          End If

          ' Export covers only invalid rows, so it is hidden when there are none.
          If Me._currentState.HasNoInvalidImport Then

            .ExportSalesOrderLineImportButton.ControlPermissions.StatePermissionType = PermissionType.Hide

          End If

          'now let's apply the permissions

          .CommitImportButton.ControlPermissions.ApplyPermissionType()
          ' Permissions are applied only after every Hide rule has been set, so each control gets
          ' its final combined permission.
          .CancelImportButton.ControlPermissions.ApplyPermissionType()

          .DiscardInvalidRowsButton.ControlPermissions.ApplyPermissionType()

          .ExportSalesOrderLineImportButton.ControlPermissions.ApplyPermissionType()

          .SalesOrderLine_ValidImportTab.ControlPermissions.ApplyPermissionType()
          .SalesOrderLine_InvalidImportTab.ControlPermissions.ApplyPermissionType()

          If .Tabs.SelectedTab = .SalesOrderLine_InvalidImportTab.Name Then

            .SalesOrderLine_InvalidImportTab.ControlPermissions.ApplyPermissionType()

          End If

        End With

      Catch ex As Common.Structures.ScreenDataException

        ' A screen data error passes its parameter text and user message to the abort; any other
        ' exception aborts with the exception alone.
        Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception

        Me._cfg.SetAbortAndClose(ex)

      Finally

        ' Checked in Finally so an abort flagged by either catch still reaches the critical-error
        ' handler.
        If Me._cfg.IsAbortAndClose Then

          MainForm.ScreenCriticalError(Me._cfg)

        End If

      End Try

    End Sub

#End Region

    Friend Sub TabChanged(ByVal sender As Object, ByVal e As EventArgs)

      'handles Tabs.TabChanged

      Me._cfg.Refresh()

    End Sub

#Region "Buttons"

    ''' <summary>
    ''' The custom method does the confirmation, commit and import cleanup, and this handler
    ''' navigates only when it reports success. A cancelled or failed result, or a logged exception,
    ''' leaves the user on this screen. A message appears only when the result carries one.
    ''' </summary>
    Public Sub COMMITIMPORTBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)

      'handles CommitImportButton.Click

      With Me._cfg.Fields

        Try

          Me._cfg.CustomMethodResult = Me._cfg.CustomMethods.CommitImportButton_PreNav(sender, e)

          If Not Me._cfg.CustomMethodResult.Success Then

            If Me._cfg.CustomMethodResult.HasMessage Then

              MessageBoxHelper.ShowOK(Me._cfg.CustomMethodResult.UserMessage)

            End If

            Exit Sub

          End If

        Catch ex As Exception

          MainForm.LogCustomMethodException(ex)

          Exit Sub

        End Try

        RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Screens.SalesOrder.Details.Configuration), New Screens.SalesOrder.Details.SpawnParameters With {.IsSalesOrderLineTab = True, .SalesOrderID = Me._cfg.Fields.SalesOrderID}, False)

      End With

    End Sub

    ''' <summary>
    ''' Same flow as commit, but here the custom method only deletes the pending import.
    ''' </summary>
    Public Sub CANCELIMPORTBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)

      'handles CancelImportButton.Click

      With Me._cfg.Fields

        Try

          Me._cfg.CustomMethodResult = Me._cfg.CustomMethods.CancelImportButton_PreNav(sender, e)

          If Not Me._cfg.CustomMethodResult.Success Then

            If Me._cfg.CustomMethodResult.HasMessage Then

              MessageBoxHelper.ShowOK(Me._cfg.CustomMethodResult.UserMessage)

            End If

            Exit Sub

          End If

        Catch ex As Exception

          MainForm.LogCustomMethodException(ex)

          Exit Sub

        End Try

        RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Screens.SalesOrder.Details.Configuration), New Screens.SalesOrder.Details.SpawnParameters With {.IsSalesOrderLineTab = True, .SalesOrderID = Me._cfg.Fields.SalesOrderID}, False)

      End With

    End Sub

    ''' <summary>
    ''' Navigates straight to the order with no custom method or confirmation.
    ''' </summary>
    Public Sub EDITSALESORDERBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)

      'handles EditSalesOrderButton.Click

      With Me._cfg.Fields

        RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Screens.SalesOrder.Details.Configuration), New Screens.SalesOrder.Details.SpawnParameters With {.IsSalesOrderLineTab = True, .SalesOrderID = Me._cfg.Fields.SalesOrderID}, False)

      End With

    End Sub

    Public Sub DiscardInvalidRowsButton_Click(sender As Object, e As EventArgs)

      'handles DiscardInvalidRowsButton.Click

      With Me._cfg.Fields

        ' The called method shows its own messages and refreshes the screen, so nothing further
        ' happens here.
        Me._cfg.BusinessLogic.SalesOrderLineImport_DeleteInvalid()

      End With

    End Sub

    Public Sub ExportSalesOrderLineImportButton_Click(sender As Object, e As EventArgs)

      'handles ExportSalesOrderLineImportButton.Click

      With Me._cfg.Fields

        Try

          ' Builds the invalid-rows Excel report for this order; when OpenAsExcel returns False,
          ' the helper's error text is shown.
          Dim helper As New ReportHelper(New Common.Reports.SalesOrderLine_InvalidImport.Excel.Report(Me._cfg.Fields.SalesOrderID))

          If Not helper.OpenAsExcel() Then

            MessageBoxHelper.ShowOK(helper.ErrorMessage)

          End If

        Catch ex As CacheItemException

          ' Both branches log first; a cache failure then shows its user-facing message, while any
          ' other exception shows its raw message.
          MainForm.LogCustomMethodException(ex)

          MessageBoxHelper.ShowOK(ex.UserErrorMessage)

        Catch ex As Exception

          MainForm.LogCustomMethodException(ex)
          MessageBoxHelper.ShowOK(ex.Message)

        End Try

      End With

    End Sub

#End Region

    Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)

      'handles MyBase.KeyDown

      Const KEY_CODE_RECALCULATE_TAB_COUNTS As Keys = Keys.F11
      Const KEY_CODE_LOOKUP As Keys = Keys.F
      Const KEY_CODE_SWITCH_TO_RIBBON As Keys = Keys.F10

      Const KEY_CODE_HELP As Keys = Keys.F1

      Try

        With Me._cfg

          ' In VB, = binds tighter than And, so the second test reads e.Alt And (e.KeyCode =
          ' Keys.F).
          If e.KeyCode = KEY_CODE_RECALCULATE_TAB_COUNTS Then

          ElseIf e.Alt And e.KeyCode = KEY_CODE_LOOKUP Then

          End If

        End With

      Catch ex As Structures.ScreenDataException

        Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception

        Me._cfg.SetAbortAndClose(ex)

      Finally

        If Me._cfg.IsAbortAndClose Then

          MainForm.ScreenCriticalError(Me._cfg)

        End If

      End Try

    End Sub

#Region "Grids"

    ''' <summary>
    ''' The grid is initialised once. Its data is reloaded only when the screen is still
    ''' initialising, the grid is dirty, or its cached data is no longer valid, so reopening a tab
    ''' with current data does no reload.
    ''' </summary>
    Public Sub RefreshGrids_SalesOrderLine_ValidImportTab(ByVal sender As Object, ByVal e As EventArgs)

      'handles Tabs.TabOpened

      With Me._cfg.Fields

        If Not .SalesOrderLine_ValidImportGrid.IsInitialised Then

          .SalesOrderLine_ValidImportGrid.Initialise()

        End If

        If Not Me._cfg.IsInitialised OrElse
           .SalesOrderLine_ValidImportGrid.IsDirty OrElse
           Not SalesOrderLine_ValidImportGrid_DATA.IsValid Then

          Me._cfg.DataBinder.Refresh_SalesOrderLine_ValidImportGrid()

          .SalesOrderLine_ValidImportGrid.ControlPermissions.DependencyPermissionType = PermissionType.DoAction

        End If

      End With

    End Sub

    ''' <summary>
    ''' Same lazy initialise-and-reload rule as the valid grid, applied to the invalid rows.
    ''' </summary>
    Public Sub RefreshGrids_SalesOrderLine_InvalidImportTab(ByVal sender As Object, ByVal e As EventArgs)

      'handles Tabs.TabOpened

      With Me._cfg.Fields

        If Not .SalesOrderLine_InvalidImportGrid.IsInitialised Then

          .SalesOrderLine_InvalidImportGrid.Initialise()

        End If

        If Not Me._cfg.IsInitialised OrElse
           .SalesOrderLine_InvalidImportGrid.IsDirty OrElse
           Not SalesOrderLine_InvalidImportGrid_DATA.IsValid Then

          Me._cfg.DataBinder.Refresh_SalesOrderLine_InvalidImportGrid()

          .SalesOrderLine_InvalidImportGrid.ControlPermissions.DependencyPermissionType = PermissionType.DoAction

        End If

      End With

    End Sub

#Region "SalesOrderLine_InvalidImportGrid"

    ''' <summary>
    ''' Dispatches by button name: only the edit button's name is handled, and any other name does
    ''' nothing. The custom method's message is shown whether or not it succeeded.
    ''' </summary>
    Public Sub SalesOrderLine_InvalidImportGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)

      'handles SalesOrderLine_InvalidImportGrid.ButtonClick, SalesOrderLine_InvalidImportGridMenuItem.ItemClick, SalesOrderLine_InvalidImportGridRibbonButton.ItemClick

      'isn't raised by controller

      With Me._cfg.Fields

        Select Case buttonName

          Case "SALESORDERLINE_INVALIDIMPORTGRID_EDITSALESORDERLINEIMPORTBUTTON"

            Try

              Me._cfg.CustomMethodResult = Me._cfg.CustomMethods.SalesOrderLine_InvalidImportGrid_EditSalesOrderLineImportButton_Click(sender, row)

              If Me._cfg.CustomMethodResult.HasMessage Then

                MessageBoxHelper.ShowOK(Me._cfg.CustomMethodResult.UserMessage)

              End If

            Catch ex As Exception

              MainForm.LogCustomMethodException(ex)

              Exit Sub

            End Try

        End Select

      End With

    End Sub

    Friend Sub SalesOrderLine_InvalidImportGrid_RowDoubleClick(ByVal sender As Object, ByVal row As GridRow)

      'handles SalesOrderLine_InvalidImportGrid.RowDoubleClick

      With Me._cfg.Fields

        ' A double-click stands in for the edit button only when that button could act: its
        ' permission is DoAction, or ModifyData when the button is neither a data action nor
        ' modal.
        If Fields.SalesOrderLine_InvalidImportGrid_Columns.EditSalesOrderLineImportButton.ControlPermissions.CurrentPermissionType = PermissionType.DoAction OrElse
           (Fields.SalesOrderLine_InvalidImportGrid_Columns.EditSalesOrderLineImportButton.ControlPermissions.CurrentPermissionType = PermissionType.ModifyData AndAlso Not Fields.SalesOrderLine_InvalidImportGrid_Columns.EditSalesOrderLineImportButton.IsDataAction AndAlso Not Fields.SalesOrderLine_InvalidImportGrid_Columns.EditSalesOrderLineImportButton.ControlPermissions.IsModal) Then

          Me.SalesOrderLine_InvalidImportGrid_ButtonClick(sender, "SALESORDERLINE_INVALIDIMPORTGRID_EDITSALESORDERLINEIMPORTBUTTON", row)

        End If

      End With

    End Sub

#End Region

#End Region

#Region "Helpers"

    ''' <summary>
    ''' With a SalesOrderID, the counts read from the cached sales order data are appended; a cached
    ''' valid count of 12 gives "Valid Rows (12)", and a Nothing count leaves empty parentheses.
    ''' Without an order, the plain captions are restored.
    ''' </summary>
    Friend Sub ApplyTabCount()

      'sets the tab captions to include a count of irems on the back of them

      With Me._cfg.Fields

        If .SalesOrderID IsNot Nothing Then

          .Tabs.SetCaption("SalesOrderLine_ValidImport", $"Valid Rows ({SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.SalesOrder.Fields.SALESORDERLINEIMPORT_VALIDCOUNT, True)})")
          .Tabs.SetCaption("SalesOrderLine_InvalidImport", $"Invalid Rows ({SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.SalesOrder.Fields.SALESORDERLINEIMPORT_INVALIDCOUNT, True)})")

        Else


          .Tabs.SetCaption("SalesOrderLine_ValidImport", "Valid Rows")
          .Tabs.SetCaption("SalesOrderLine_InvalidImport", "Invalid Rows")

        End If

      End With

    End Sub

    ''' <summary>
    ''' Answering No returns False without touching data. On a failed delete the method returns
    ''' False, logs the error only when it is not a validation failure, and always shows the user
    ''' message.
    ''' </summary>
    Friend Function SalesOrderLineImport_DeleteInvalid() As Boolean

      'returns False if user aborted, True if by some miracle it works!

      Dim res As Common.DAL.Framework.ProcResult

      With Me._cfg.Fields

        Dim customMessage As String = $"Are you sure you want to discard all invalid row(s)?{vbCrLf}{vbCrLf}You will not be able to add these invalid rows to the Consigment Order after discarding them. Alternatively you could cancel the import, correct the Excel file and try importing again."

        If Not String.IsNullOrEmpty(customMessage) Then

          If MessageBoxHelper.ShowYesNo(customMessage) = DialogResult.No Then

            Return False

          End If

        End If

        Dim isValid As Boolean = True

        res = Common.Helpers.APSV.DataLayer.SalesOrderLineImport_DeleteInvalid.Execute(.SalesOrderID)

        If Not res.Success Then

          isValid = False

          If res.IsNotValidation Then

            MainForm.LogScreenProcResultError(res)

          End If

          MessageBoxHelper.ShowOK(res.UserErrorMessage())

        End If

        ' Refresh runs after both success and failure, but not when the user answered No.
        Me._cfg.Refresh()

        Return isValid

      End With

    End Function

#End Region

  End Class

End Namespace
