' Drives the asset service item editor screen. It confirms saves that would overwrite later
' processed steps, picks the focus after a refresh and steps through items with the Prev and Next
' buttons or Enter. It also works out the processed, pass and critical-fail flags from the entered
' process result, and recalculates totals when the screen closes. Every method works through the
' shared _cfg, and _isCalcTotalsReq carries a "saved since last close" signal from the save paths
' to ScreenClosed. NextStep saves and refreshes through SaveAndRefresh, then asks NextControl for
' the first empty required input. It moves to another item or closes only when no required input
' is left empty.
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Interfaces.BusinessLogic
Imports GALROREN.Common.Structures
Imports GALROREN.Main.CMF

Namespace AssetServiceItem.Editor

Public Class CustomMethods : Inherits RalnoRo.WinForms.Base.CustomMethods
 
  ''' <summary>
  ''' Screen configuration that holds field values and controls, the data binder, spawn parameters,
  ''' business logic and the dialog form; every method reads and writes screen state through it.
  ''' </summary>
  Private ReadOnly _cfg As Configuration
  ''' <summary>
  ''' Set True after a successful save, either in Main_PostSave or in SaveAndRefresh. ScreenClosed
  ''' runs the total recalculations only while it is set and then clears it, so several saves lead
  ''' to one recalculation per close.
  ''' </summary>
  Friend _isCalcTotalsReq As Boolean

  Friend Sub New(config As Configuration)

    _cfg = config

  End Sub

#Region "Screen Methods"

  ''' <summary>
  ''' When the result is a critical fail and later steps are already processed, the user must
  ''' confirm. No returns CustomMethodCancel; otherwise the result is success. For example, 3
  ''' processed later steps puts the count 3 in the prompt.
  ''' </summary>
  Friend Function Main_PreSave(ByVal sender As Object, ByVal e As System.EventArgs) As ICustomMethodResult

    With _cfg.Fields

      Dim isProcessed As Boolean? = (.IsCriticalFail And .SubsequentProcessedItemCount > 0)

      If isProcessed Then
        Dim answer = MessageBoxHelper.ShowYesNo($"Are you sure you want to change this Process Result?{Chr(13) & Chr(10)}{Chr(13) & Chr(10)}All information on {.SubsequentProcessedItemCount} subsequent steps will be deleted including any images.")
        If answer = DialogResult.No Then
          Return New CustomMethodCancel
        End If
      End If

    End With

    Return New CustomMethodSuccess

  End Function

  ''' <summary>
  ''' Only marks totals as needing recalculation when the save succeeded; the recalculation itself
  ''' waits until ScreenClosed.
  ''' </summary>
  Friend Function Main_PostSave(ByVal sender As Object, ByVal e As System.EventArgs, ByVal isTabSuccess As Boolean) As ICustomMethodResult

    With _cfg.Fields

      If isTabSuccess Then
        _isCalcTotalsReq = True
      End If

    End With

    Return New CustomMethodSuccess

  End Function

  ''' <summary>
  ''' Initial focus goes to the first empty required input from NextControl. If none is empty, it
  ''' goes to the pre-test result box when the test results differ, otherwise to the composite
  ''' failure code box. The flags are then recomputed, and a failure from CalcProcessed is returned
  ''' unchanged.
  ''' </summary>
  Friend Function PostRefresh() As ICustomMethodResult
    Dim nextCtl As Control

    With _cfg.Fields

      'Set focus
      nextCtl = NextControl()

      If nextCtl IsNot Nothing Then
        _cfg.InitialControl = nextCtl
      ElseIf .IsTestResultDiff = True Then
        _cfg.InitialControl = .PreTestResultTextTextBox
      Else
        _cfg.InitialControl = .CompositeFailureCodeTextBox
      End If

      'Calc Processed/Pass/Fail flags
      Dim cmr = CalcProcessed(Nothing, Nothing)
      If cmr.Success = False Then
        Return cmr
      End If

    End With

    Return New CustomMethodSuccess

  End Function

  ''' <summary>
  ''' Prev, Next and the Enter key all route into NextStep; these handlers always return success
  ''' because NextStep reports no outcome.
  ''' </summary>
  Friend Function Main_EditAssetServiceItem_PrevButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) As ICustomMethodResult

    NextStep(isPrev:=True)

    Return New CustomMethodSuccess()

  End Function

  Friend Function Main_EditAssetServiceItem_NextButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) As ICustomMethodResult

    NextStep(isNext:=True)

    Return New CustomMethodSuccess()

  End Function

  ''' <summary>
  ''' Queries categories with no failure code for this service item and line, then shows the
  ''' distinct composite failure codes one per line. A failed query or an empty result is returned
  ''' as an error instead of showing the message.
  ''' </summary>
  Friend Function Main_ShowFailureCategoryButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) As ICustomMethodResult

    With _cfg.Fields

      Dim cacheItem = APSV.DataLayer.FailureCategory_ByServiceItem.Get(compositeFailureCode:=Nothing, serviceItemID:=.ServiceItemID, salesOrderLineId:=.SalesOrderLineID)
      If cacheItem.Success = False Then
        Return New CustomMethodError(cacheItem)
      ElseIf cacheItem.IsEmpty Then
        Return New CustomMethodEmptyDataError(cacheItem)
      End If

      MessageBoxHelper.ShowOK($"Valid Process Results are:{Chr(13) & Chr(10)}{Chr(13) & Chr(10)}{String.Join(Chr(13) & Chr(10), Helpers.GeneralHelpers.DistinctValues(Of String)(cacheItem.Data, Common.DAL.Silos.FailureCategory_ByServiceItem.Fields.COMPOSITEFAILURECODE))}")

    End With

    Return New CustomMethodSuccess()

  End Function

  Friend Function ScreenClosed() As ICustomMethodResult

    With _cfg.Fields

      ' With no sales order line there is nothing to recalculate, so closing returns cancel.
      If .SalesOrderLineID Is Nothing Then Return New CustomMethodCancel

      If _isCalcTotalsReq Then

        ' The item, line and order calculations all run before any result is checked, and the flag
        ' is cleared before the checks, so a failure is reported once and not retried on a later
        ' close.
        Dim spr = APSV.DataLayer.SalesOrderLine_AssetServiceItemCalcTotals.Execute(False, .SalesOrderLineID)
        Dim soli_ct = APSV.DataLayer.SalesOrderLine_CalcTotals.Execute(.SalesOrderLineID, False)
        Dim so_ct = APSV.DataLayer.SalesOrder_CalcTotals.Execute(.SalesOrderID)

        _isCalcTotalsReq = False

        If spr.Success = False Then
          Return New CustomMethodError(spr)
        End If

        If soli_ct.Success = False Then
          Return New CustomMethodError(soli_ct)
        End If

        If so_ct.Success = False Then
          Return New CustomMethodError(so_ct)
        End If

        ' Reloads the line after the totals to read its stock location settings; anything other
        ' than exactly one row is an error.
        Dim cacheItem = APSV.DataLayer.SalesOrderLine_AssetServiceItem.Get(.SalesOrderLineID)
        If cacheItem.Success = False Then
          Return New CustomMethodError(cacheItem)
        ElseIf cacheItem.IsSingleRow = False Then
          Return New CustomMethodSingleRowDataError(cacheItem)
        End If


        Dim isStockLocationRequired As Boolean = cacheItem.Data.Rows(0).Field(Of Boolean)(Common.DAL.Silos.SalesOrderLine_AssetServiceItem.Fields.ISSTOCKLOCATIONREQUIREDAFTERPROCESSING)
        Dim stockLayer_StockLocationID As Integer? = cacheItem.Data.Rows(0).Field(Of Integer?)(Common.DAL.Silos.SalesOrderLine_AssetServiceItem.Fields.STOCKLAYERSTOCKLOCATIONID)

        ' When a stock location is required after processing but none is set, the stock location
        ' editor for this line is queued as a dialog for the next screen.
        If isStockLocationRequired AndAlso stockLayer_StockLocationID Is Nothing Then
          MainForm.NextScreenNavigation = New RalnoRo.WinForms.Models.NavigationItem With
                   {.ConfigurationType = GetType(Screens.SalesOrderLine_StockLayerStockLocationID.Editor.Configuration),
                    .SpawnParameters = New Screens.SalesOrderLine_StockLayerStockLocationID.Editor.SpawnParameters With
                                       {.SalesOrderLineID = _cfg.Fields.SalesOrderLineID,
                                        .IsAssetServiceItem = True
                                        },
                         .IsDialog = True}
        End If

      End If

      Return New CustomMethodSuccess

    End With
  End Function


#End Region


#Region "Shortcut Keys"

  ''' <summary>
  ''' F1, F2 and F3 only highlight the Prev, Next and File buttons here; DoEvents lets the highlight
  ''' paint at once.
  ''' </summary>
  Friend Sub KeyDown(e As KeyEventArgs)

    With _cfg.Fields
      Select Case e.KeyCode
        Case Keys.F1
          With .Main_EditAssetServiceItem_PrevButton
            .Highlight()
            Application.DoEvents()
          End With
        Case Keys.F2
          With .Main_EditAssetServiceItem_NextButton
            .Highlight()
            Application.DoEvents()
          End With
        Case Keys.F3
          With .Main_EditAssetServiceItem_FileButton
            .Highlight()
            Application.DoEvents()
          End With
      End Select
    End With

  End Sub

  ''' <summary>
  ''' Enter acts exactly like the Next button.
  ''' </summary>
  Friend Sub EnterKeyPressed(sender As System.Object, e As System.Windows.Forms.KeyEventArgs)

    NextStep(isNext:=True)

  End Sub


#End Region

#Region "Helper Functions"

  ''' <summary>
  ''' Saves first and stops if the user declines or the save fails. Next on a composite critical
  ''' fail with no empty input closes the dialog with OK. Prev, or no empty input left, loads the
  ''' neighbouring item, or closes with OK when there is none. Otherwise focus moves to the empty
  ''' input. Example: Next, all inputs filled, NextAssetServiceItemID Nothing, closes the dialog.
  ''' </summary>
  Private Sub NextStep(Optional ByVal isPrev As Boolean = False, Optional ByVal isNext As Boolean = False)

    With _cfg.Fields

      If SaveAndRefresh(isNotSave:=False) = False Then Return

      Dim nextCtl = NextControl()

      If (isNext AndAlso .IsCompositeCriticalFail) AndAlso nextCtl Is Nothing Then

        _cfg.DialogForm.DialogResult = DialogResult.OK

      ElseIf isPrev OrElse nextCtl Is Nothing Then

        ' The second SaveAndRefresh passes isNotSave True because the save already ran above; it
        ' only swaps the item ID and reloads.
        If If(isPrev, .PrevAssetServiceItemID, .NextAssetServiceItemID) IsNot Nothing Then  'Load Prev/Next screen

          If SaveAndRefresh(isNotSave:=True, isPrev:=isPrev, isNext:=isNext) = False Then Return

        Else  'We have reached either the first or last record, so close screen
          _cfg.DialogForm.DialogResult = DialogResult.OK
        End If

      Else

        ' The user stays on the current item at the first required input still empty.
        nextCtl.Focus()

      End If

    End With


  End Sub

  ''' <summary>
  ''' Saves if isNotSave=False, then refreshes the screen
  ''' </summary>
  Private Function SaveAndRefresh(Optional ByVal isNotSave As Boolean = False, Optional ByVal isPrev As Boolean = False, Optional ByVal isNext As Boolean = False) As Boolean

    With _cfg.Fields

      ' The save runs only when the save button itself may save (Write, as MainSaveButton_Click asks);
      ' otherwise the screen still refreshes.
      If isNotSave = False AndAlso .MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Write Then

        ' Same confirmation as Main_PreSave; answering No returns False before saving, which makes
        ' NextStep stop too.
        Dim isProcessed As Boolean? = (.IsCriticalFail AndAlso .SubsequentProcessedItemCount > 0)

        If isProcessed Then
          Dim answer = MessageBoxHelper.ShowYesNo($"Are you sure you want to change this Process Result?{Chr(13) & Chr(10)}{Chr(13) & Chr(10)}All information on {.SubsequentProcessedItemCount} subsequent steps will be deleted.")
          If answer = DialogResult.No Then
            Return False
          End If
        End If

        If _cfg.DataBinder.Main_Save = False Then Return False

        ' Any save through this path also marks totals for recalculation on close.
        _isCalcTotalsReq = True

      End If

      ' Setting the spawn ID before Refresh makes the refresh load the neighbouring item instead
      ' of the current one.
      If isPrev Then
        _cfg.SpawnParameters.AssetServiceItemID = .PrevAssetServiceItemID
      End If
      If isNext Then
        _cfg.SpawnParameters.AssetServiceItemID = .NextAssetServiceItemID
      End If


      ' IsInitialised is cleared before Refresh on every path, including when nothing was saved.
      _cfg.IsInitialised = False
      _cfg.Refresh()

    End With

    Return True

  End Function

  ''' <summary>
  ''' Returns the first empty required input in a fixed priority order, or Nothing when every
  ''' applicable input is filled. The flags decide which inputs apply, and a Nothing
  ''' IsTestResultDiff counts as not different, so the failure code is then required. Example:
  ''' results differ, pre-test filled, post-test empty gives the post-test box.
  ''' </summary>
  Private Function NextControl() As Control

    With _cfg.Fields

      If If(.IsTestResultDiff, False) <> True AndAlso .CompositeFailureCodeTextBox.Value Is Nothing Then
        Return .CompositeFailureCodeTextBox

      ElseIf .IsTestResultDiff = True AndAlso .PreTestResultTextTextBox.Value Is Nothing Then
        Return .PreTestResultTextTextBox

      ElseIf .IsTestResultDiff = True AndAlso .PostTestResultTextTextBox.Value Is Nothing Then
        Return .PostTestResultTextTextBox

      ElseIf .HasSoftwareCode AndAlso .SoftwareCodeTextBox.Value Is Nothing Then
        Return .SoftwareCodeTextBox

      ElseIf (.IsRepairable AndAlso .IsFail) AndAlso .RepairSuccessYNAnswerIDComboBox.SelectedValue Is Nothing Then
        Return .RepairSuccessYNAnswerIDComboBox

      ElseIf (.IsCompositeCriticalFail AndAlso .IsCannibaliseParts) AndAlso .CannibalisePartsYNAnswerIDComboBox.SelectedValue Is Nothing Then
        Return .CannibalisePartsYNAnswerIDComboBox

      ElseIf .IsCompositeCriticalFail AndAlso .NotesTextBox.Value Is Nothing Then
        Return .NotesTextBox

      ElseIf ((.IsPass AndAlso .IsAllSIMRecoveryOrReplacement) And .SIMIMEINoTextBox.Value Is Nothing) Then
        Return .SIMIMEINoTextBox

      End If

    End With

    Return Nothing

  End Function


#End Region

#Region "Business Logic"

  ''' <summary>
  ''' An item counts as processed with a failure code, or with both test results. All three empty,
  ''' or only one test result, leaves it unprocessed. Example: pre-test filled and post-test empty
  ''' gives False even with a failure code.
  ''' </summary>
  Friend Function CalcProcessed(ByVal sender As Object, Optional ByVal e As KeyEventArgs = Nothing) As ICustomMethodResult

    With _cfg.Fields

      Dim isProcessed As Boolean = True

      If .CompositeFailureCodeTextBox.Value Is Nothing AndAlso .PreTestResultTextTextBox.Value Is Nothing AndAlso .PostTestResultTextTextBox.Value Is Nothing Then
        isProcessed = False
      End If
      If .PreTestResultTextTextBox.Value IsNot Nothing AndAlso .PostTestResultTextTextBox.Value Is Nothing Then
        isProcessed = False
      End If
      If .PreTestResultTextTextBox.Value Is Nothing AndAlso .PostTestResultTextTextBox.Value IsNot Nothing Then
        isProcessed = False
      End If

      ' A failure code must match exactly one category for this item and line. Otherwise
      ' IsProcessed is cleared, state is refreshed and an error naming the code is returned, with
      ' IsCriticalFail and IsPass left as they were.
      If .CompositeFailureCodeTextBox.Value IsNot Nothing Then

        Dim cacheItem = APSV.DataLayer.FailureCategory_ByServiceItem.Get(compositeFailureCode:=CStr(.CompositeFailureCodeTextBox.Value), serviceItemID:=.ServiceItemID, salesOrderLineId:=.SalesOrderLineID)
        If cacheItem.Success = False Then
          Return New CustomMethodError(cacheItem)
        End If

        If cacheItem.IsSingleRow = False Then

          .IsProcessed = False
          _cfg.BusinessLogic.RefreshState()
          Return New CustomMethodError($"'{.CompositeFailureCodeTextBox.Value}' is not a valid Process Result")

        End If

        ' The critical and pass flags come from the single matching category row; with no failure
        ' code both are cleared.
        .IsCriticalFail = cacheItem.Data.Rows(0).Field(Of Boolean)(Common.DAL.Silos.FailureCategory_ByServiceItem.Fields.ISCRITICAL)
        .IsPass = cacheItem.Data.Rows(0).Field(Of Boolean)(Common.DAL.Silos.FailureCategory_ByServiceItem.Fields.ISPASS)

      Else

        .IsCriticalFail = False
        .IsPass = False

      End If

      .IsProcessed = isProcessed

      ' The IsPass handler runs after all flags are set, and RefreshState runs last so it sees the
      ' final values.
      _cfg.BusinessLogic.IsPass_TextChanged(sender, e)

      _cfg.BusinessLogic.RefreshState()
      Return New CustomMethodSuccess
    End With

  End Function

#End Region


End Class

End Namespace
