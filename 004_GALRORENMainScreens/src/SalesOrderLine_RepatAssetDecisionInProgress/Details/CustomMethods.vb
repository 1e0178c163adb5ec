' Drives a screen where the user applies a repat asset decision to asset rows in a grid, and
' reacts to its filter and grid controls. All state is shared through the configuration's Fields
' object. Main_PreSave validates the selection, asks for confirmation, runs a clearing step and
' remembers the chosen decision. Grid_GridSave then writes one grid row using the screen's combo
' values. Main_PostSave confirms pending transfer sales orders when the grid saved only partly,
' resets the decision combo and opens the review list for that remembered decision.
Imports GALROREN.Common.Helpers.APSV.CustomMethods
Imports GALROREN.Common.Helpers.APSV
Imports Telerik.WinControls.Enumerations
Imports GALROREN.Common
Imports RalnoRo

Namespace SalesOrderLine_RepatAssetDecisionInProgress.Details
  Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods


#Region "Configuration"

    ''' <summary>
    ''' Supplies the fields, business logic, data binder and this instance to every handler, so it
    ''' must be set through the constructor before any handler runs.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Friend Sub New(ByVal config As Configuration)
      _cfg = config
    End Sub

#End Region

    '--------------------------------------------------------------------------------------------------------'
    '----------------------------------------- Main Custom Methods --------------------------------------------'
    '--------------------------------------------------------------------------------------------------------'

#Region "Main.Custom.vb"

    ''' <summary>
    ''' Returns a validation result when nothing is selected, a cancel result when the user
    ''' declines, and an error result when the clearing procedure fails; otherwise it returns
    ''' success. For example, 10 grid rows with 3 ticked in a dirty grid give a prompt about 3
    ''' Asset(s).
    ''' </summary>
    Friend Function Main_PreSave(ByVal sender As Object, ByVal e As EventArgs) As Structures.ICustomMethodResult
      Dim fld = _cfg.Fields
      Dim sel = fld.Grid.Data
      ' When the grid is not dirty, sel stays as the whole data table, so every row counts toward
      ' the total and the empty check.
      If fld.Grid.IsDirty Then sel = Helpers.GeneralHelpers.Filter(sel, DAL.Silos.SalesOrderLine_RepatAssetDecisionInProgressList.Fields.ISSELECTED, True)

      If sel.Rows.Count = 0 Then Return New Structures.CustomMethodValidation("* No Asset(s) have been selected")

      Dim msg = $"Are you sure you want to apply Repat Asset Decision '{fld.RepatAssetDecisionIDComboBox.SelectedText}' to {sel.Rows.Count} Asset(s)?"

      ' Value 3 is the decision for which the prompt says a transfer consignment order will be
      ' created and confirmed. Grid_GridSave and ConfirmTransferSalesOrders branch on the same
      ' value.
      If fld.RepatAssetDecisionIDComboBox.SelectedValue = 3 Then
        msg &= vbCrLf & " * This will create and confirm a Repatriation Transfer Consignment Order"
      End If
      ' This only warns and does not block the save. For example, two selected rows with different
      ' short action texts give a distinct count of 2 and add this line.
      If Helpers.GeneralHelpers.DistinctValues(Of String)(sel, DAL.Silos.SalesOrderLine_RepatAssetDecisionInProgressList.Fields.SHORTREPATASSETACTIONTEXT).Count > 1 Then
        msg &= vbCrLf & " * More than one Action Text has been selected"
      End If

      If WinForms.Helpers.MessageBoxHelper.ShowYesNo(msg, False) <> Windows.Forms.DialogResult.Yes Then Return New Structures.CustomMethodCancel()

      ' Runs only after the user answers Yes. A failure returns the error result and leaves
      ' PrevRepatAssetDecisionID unchanged.
      Dim res = DataLayer.SalesOrderLine_ClearLastRepatAssetDecisionByUID.Execute()
      If Not res.Success Then Return New Structures.CustomMethodError(res)

      ' Kept in a field because Main_PostSave clears the combo before
      ' ViewSalesOrderLine_RepatAssetDecision needs the decision for the review screen.
      fld.PrevRepatAssetDecisionID = fld.RepatAssetDecisionIDComboBox.SelectedValue

      Return New Structures.CustomMethodSuccess
    End Function

    ''' <summary>
    ''' Writes one row by passing the chosen decision, the row's sales order line ID and the invoice
    ''' group, group type and consignment client from the screen. The service contract ID is sent
    ''' only for decision 3 and is Nothing otherwise. The procedure result is returned as is.
    ''' </summary>
    Friend Function Grid_GridSave(ByVal row As DataRow) As DAL.Framework.ProcResult
      Dim fld = _cfg.Fields
      Dim soID = row.Field(Of Integer?)(DAL.Silos.SalesOrderLine_RepatAssetDecisionInProgressList.Fields.SALESORDERLINEID)
      Dim sosdID As Integer? = Nothing
      If fld.RepatAssetDecisionIDComboBox.SelectedValue = 3 Then
        sosdID = row.Field(Of Integer?)(DAL.Silos.SalesOrderLine_RepatAssetDecisionInProgressList.Fields.SERVICECONTRACTID)
      End If

      Return DataLayer.SalesOrderLine_RepatAssetDecision.Execute(
        Nothing, Nothing, Nothing, Nothing,
        fld.RepatAssetDecisionIDComboBox.SelectedValue,
        soID,
        sosdID,
        fld.ClientInvoiceGroupIDComboBox.SelectedValue, fld.ClientInvoiceGroupTypeIDComboBox.SelectedValue,
        fld.ConsignmentClientIDFilterComboBox.SelectedValue
      )
    End Function

    Friend Function Main_PostSave(ByVal sender As Object, ByVal e As EventArgs, ByVal isTabSuccess As Boolean) As Structures.ICustomMethodResult
      Dim fld = _cfg.Fields
      ' Pending transfers are confirmed only on partial success, and any failure there is returned
      ' straight away.
      If fld.Grid.IsPartialSuccess Then
        Dim res = _cfg.CustomMethods.ConfirmTransferSalesOrders(Nothing, Nothing)
        If Not res.Success Then Return res
      End If

      ' Returning here leaves the decision combo set and opens no review screen.
      If fld.Grid.HasError Then Return New Structures.CustomMethodCancel()

      ' The reset has to come after ConfirmTransferSalesOrders, because that method reads this
      ' combo to check for value 3.
      fld.RepatAssetDecisionIDComboBox.SelectedValue = Nothing

      Dim r = _cfg.CustomMethods.ViewSalesOrderLine_RepatAssetDecision(Nothing, Nothing)
      If Not r.Success Then Return r

      Return New Structures.CustomMethodSuccess
    End Function

#End Region

    '--------------------------------------------------------------------------------------------------------'
    '--------------------------------------- Filter Custom Methods --------------------------------------------'
    '--------------------------------------------------------------------------------------------------------'

#Region "Filter.Custom.vb"


    ''' <summary>
    ''' ExactMatch keeps the field from being rewritten when the same value is reselected. Unlike
    ''' the other filter handlers, this one calls no business-logic method.
    ''' </summary>
    Friend Function ConsignmentClientIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs) As Structures.ICustomMethodResult
      Dim fld = _cfg.Fields

      If Helpers.GeneralHelpers.ExactMatch(fld.ConsignmentClientIDFilterComboBox.SelectedValue, fld.ConsignmentClientID) = False Then
        fld.ConsignmentClientID = fld.ConsignmentClientIDFilterComboBox.SelectedValue
      End If

      Return New Structures.CustomMethodSuccess
    End Function

    ''' <summary>
    ''' The business-logic notification runs only when the value actually changes, so reselecting
    ''' the current asset type triggers nothing.
    ''' </summary>
    Friend Function AssetTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs) As Structures.ICustomMethodResult
      Dim fld = _cfg.Fields

      If Helpers.GeneralHelpers.ExactMatch(fld.AssetTypeIDFilterComboBox.SelectedValue, fld.AssetTypeID) = False Then
        fld.AssetTypeID = fld.AssetTypeIDFilterComboBox.SelectedValue
        _cfg.BusinessLogic.AssetTypeID_TextChanged(Nothing, Nothing)
      End If

      Return New Structures.CustomMethodSuccess
    End Function

    ''' <summary>
    ''' This follows the same change-only pattern as the asset type filter, storing the model ID
    ''' before the business logic is notified.
    ''' </summary>
    Friend Function AssetModelIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs) As Structures.ICustomMethodResult
      Dim fld = _cfg.Fields

      If Helpers.GeneralHelpers.ExactMatch(fld.AssetModelIDFilterComboBox.SelectedValue, fld.AssetModelID) = False Then
        fld.AssetModelID = fld.AssetModelIDFilterComboBox.SelectedValue
        _cfg.BusinessLogic.AssetModelID_TextChanged(Nothing, Nothing)
      End If

      Return New Structures.CustomMethodSuccess
    End Function

    ''' <summary>
    ''' The field is updated before RepatAssetActionTextID_TextChanged is called, so the business
    ''' logic sees the new action text ID.
    ''' </summary>
    Friend Function RepatAssetActionTextIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs) As Structures.ICustomMethodResult
      Dim fld = _cfg.Fields

      If Helpers.GeneralHelpers.ExactMatch(fld.RepatAssetActionTextIDFilterComboBox.SelectedValue, fld.RepatAssetActionTextID) = False Then
        fld.RepatAssetActionTextID = fld.RepatAssetActionTextIDFilterComboBox.SelectedValue
        _cfg.BusinessLogic.RepatAssetActionTextID_TextChanged(Nothing, Nothing)
      End If

      Return New Structures.CustomMethodSuccess
    End Function

#End Region

    '--------------------------------------------------------------------------------------------------------'
    '---------------------------------------- Grid Custom Methods ---------------------------------------------'
    '--------------------------------------------------------------------------------------------------------'

#Region "Grid.Custom.vb"

    ''' <summary>
    ''' Grid state is refreshed before the data binder rebinds the grid, so the rebind runs against
    ''' the updated state.
    ''' </summary>
    Friend Function RepatAssetDecisionIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs) As Structures.ICustomMethodResult
      Dim fld = _cfg.Fields

      _cfg.BusinessLogic.RefreshState_Grid()
      _cfg.DataBinder.Refresh_Grid()

      Return New Structures.CustomMethodSuccess
    End Function

    Friend Function Grid_CellValueChanged(ByVal sender As Object, ByVal column As WinForms.Controls.Grids.GridColumn, ByVal row As WinForms.Controls.Grids.GridRow) As Structures.ICustomMethodResult
      ' A full state refresh follows each cell edit only while the decision combo's permission
      ' state is Filter. In any other state, cell edits change nothing here.
      If CType(_cfg.Fields.RepatAssetDecisionIDComboBox, WinForms.Controls.Base.BaseControl).ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.Filter Then
        _cfg.BusinessLogic.RefreshState()
      End If

      Return New Structures.CustomMethodSuccess
    End Function


    ''' <summary>
    ''' Shows the clicked row's full action text in an OK message box.
    ''' </summary>
    Friend Function Grid_ViewActionTextButton_Click(sender As Object, row As WinForms.Controls.Grids.GridRow) As Structures.ICustomMethodResult
      Dim fld = _cfg.Fields

      WinForms.Helpers.MessageBoxHelper.ShowOK(row.Value(Fields.Grid_Columns.RepatAssetActionText))

      Return New Structures.CustomMethodSuccess
    End Function

#End Region

    '--------------------------------------------------------------------------------------------------------'
    '----------------------------------------- Screen Custom Methods ------------------------------------------'
    '--------------------------------------------------------------------------------------------------------'

#Region "Screen.Custom.vb"

    ''' <summary>
    ''' Clears the filter-clicked flag whenever the window is hidden.
    ''' </summary>
    Friend Function HideScreenWindow(sender As Object, e As EventArgs) As Structures.ICustomMethodResult
      Dim fld = _cfg.Fields

      _cfg.IsFilterButtonClicked = False
      Return New Structures.CustomMethodSuccess
    End Function

#End Region

    '--------------------------------------------------------------------------------------------------------'
    '------------------------------------- Action.Visibility Custom Methods -----------------------------------'
    '--------------------------------------------------------------------------------------------------------'

#Region "Action.Visibility.Custom.vb"

    ''' <summary>
    ''' Does work only for decision 3. It loads the review list with the eighth argument set to
    ''' True, then confirms and recalculates totals for each pending transfer sales order. The first
    ''' failure stops the loop, and orders already handled stay confirmed. An empty list returns an
    ''' empty-data error; other decisions return success without doing anything.
    ''' </summary>
    Friend Function ConfirmTransferSalesOrders(sender As Object, e As EventArgs) As Structures.ICustomMethodResult
      If _cfg.Fields.RepatAssetDecisionIDComboBox.SelectedValue = 3 Then
        Dim res = DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.Get(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing)
        If Not res.Success Then Return New Structures.CustomMethodError(res)
        If res.IsEmpty Then Return New Structures.CustomMethodEmptyDataError(res)

        ' Distinct values make an order shared by several lines get confirmed once. For example,
        ' pending IDs 7, 7 and 9 lead to two confirm calls.
        For Each repatID In Helpers.GeneralHelpers.DistinctValues(Of Integer?)(res.Data, DAL.Silos.SalesOrderLine_RepatAssetDecisionReviewList.Fields.PENDINGTRANSFERSALESORDERID)
          Dim confRes = DataLayer.SalesOrder_Confirm.Execute(repatID, False)
          If Not confRes.Success Then Return New Structures.CustomMethodError(confRes)

          Dim calcRes = DataLayer.SalesOrder_CalcTotals.Execute(repatID, Nothing, Nothing, Nothing, False, Nothing)
          If Not calcRes.Success Then Return New Structures.CustomMethodError(calcRes)
        Next
      End If

      Return New Structures.CustomMethodSuccess()
    End Function

    ''' <summary>
    ''' Opens the review list filtered by the current asset model and type filters, the owner
    ''' client, today's system date, the current user and the remembered decision, limited to last
    ''' decisions.
    ''' </summary>
    Friend Function ViewSalesOrderLine_RepatAssetDecision(sender As Object, e As EventArgs) As Structures.ICustomMethodResult
      Dim fld = _cfg.Fields

      WinForms.Base.App.MainForm.OpenScreen(GetType(Screens.SalesOrderLine_RepatAssetDecisionReview.List.Configuration),
        New Screens.SalesOrderLine_RepatAssetDecisionReview.List.SpawnParameters With {
          .AssetModelID = fld.AssetModelIDFilterComboBox.SelectedValue,
          .AssetTypeID = fld.AssetTypeIDFilterComboBox.SelectedValue,
          .OwnerClientID = fld.OwnerClientID,
          .CompositeRepatAssetDecisionDate = SysDate,
          .CompositeRepatAssetDecisionByUID = WinForms.Settings.WFSV.CurrentUser.UserID,
          .CompositeRepatAssetDecisionID = fld.PrevRepatAssetDecisionID,
          .IsCompositeLastRepatAssetDecision = True
        }, False
      )

      Return New Structures.CustomMethodSuccess()
    End Function

#End Region

  End Class
End Namespace
