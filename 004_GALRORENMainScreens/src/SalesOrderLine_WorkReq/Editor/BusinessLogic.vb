' Connects the editor's controls to its logic. When the sales order line ID changes, it loads
' every display and requirement field for that line. Each edit marks the binder dirty and
' recomputes the Save and Cancel permissions, and validated edits and the add-cage button are
' passed to the custom methods. When a requirement flag is loaded, its label is refreshed too, so
' the asterisk on screen agrees with Main_IsValid. Every event handler except the add-cage click
' hands exceptions to SetAbortAndClose and calls ScreenCriticalError in Finally whenever the abort
' flag is set.
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security

Namespace SalesOrderLine_WorkReq.Editor
Partial Public Class BusinessLogic

  ''' <summary>
  ''' Shared screen configuration: fields, data binder, custom methods and abort state. It is set
  ''' once in the constructor and read by every handler.
  ''' </summary>
  Private ReadOnly _cfg As Configuration
  ''' <summary>
  ''' Snapshot from GetState. RefreshState replaces it on each call, and CurrentState exposes it
  ''' read-only.
  ''' </summary>
  Private _currentState As State

  Friend ReadOnly Property CurrentState As State
    Get
      Return _currentState
    End Get
  End Property

  Public Sub New(config As Configuration)
    _cfg = config
  End Sub

  ''' <summary>
  ''' Passes the add-cage action to the custom methods and shows any user message. Unlike the other
  ''' handlers, a failure here is only logged, so the screen stays open.
  ''' </summary>
  Public Sub Main_AddStockCageButton_Click(sender As Object, e As System.EventArgs)
    With _cfg.Fields

      Try

        _cfg.CustomMethodResult = _cfg.CustomMethods.Main_AddStockCageButton_Click(sender, e)
        If _cfg.CustomMethodResult.HasMessage Then
          MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
        End If

      Catch ex As Exception
        MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_WorkReq\SalesOrderLine_WorkReq.Editor\BusinessLogic.vb", "Main_AddStockCageButton_Click")
      End Try
    End With
  End Sub

  ''' <summary>
  ''' F7 and F8 call SelectNextControl from the active control with False and True, F12 and F11
  ''' highlight Save and Cancel, and Alt+S or Alt+C press them. In VB, = binds tighter than And, so
  ''' each Alt test reads as e.Alt And (KeyCode = key).
  ''' </summary>
  Public Sub KeyDown(e As KeyEventArgs)

    Try
      With _cfg
        If e.KeyCode = Keys.F7 Then
          _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

        ElseIf e.KeyCode = Keys.F8 Then
          _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

        ElseIf e.KeyCode = Keys.F12 Then
          _cfg.Fields.MainSaveButton.Highlight()

        ElseIf e.Alt And e.KeyCode = Keys.S Then
          ' Alt+S selects and runs Save only while its permission is Edit, which is the same check
          ' MainSaveButton_Click makes before saving.
          If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then
            .Fields.MainSaveButton.Select()
            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
          End If

        ElseIf e.KeyCode = Keys.F11 Then
          _cfg.Fields.MainCancelButton.Highlight()

        ElseIf e.Alt And e.KeyCode = Keys.C Then
          ' Alt+C is guarded the same way before CancelButton_Click sets the Cancel result and
          ' closes the dialog.
          If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then
            .Fields.MainCancelButton.Select()
            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
          End If

        End If
      End With

    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_WorkReq\SalesOrderLine_WorkReq.Editor\BusinessLogic.vb", "KeyDown")

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_WorkReq\SalesOrderLine_WorkReq.Editor\BusinessLogic.vb", "KeyDown")

    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If

    End Try

  End Sub

  ''' <summary>
  ''' Reloads every field that depends on the line whenever its ID changes. With no ID, each value
  ''' is cleared: numbers, texts and combo answers become Nothing and Boolean flags become False.
  ''' With an ID, each value comes from its own Get call on the line followed by GetSingleValue for
  ''' one column, so there is one Get call per field.
  ''' </summary>
  Public Sub SalesOrderLineID_TextChanged(sender As Object, e As EventArgs)

    Try
      With _cfg.Fields
        If .SalesOrderLineID Is Nothing Then
          .AssetID = Nothing
        Else
          .AssetID = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Integer?)(DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ASSETID, True)
        End If
        If .SalesOrderLineID Is Nothing Then
          .AssetInstanceID = Nothing
        Else
          .AssetInstanceID = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Integer?)(DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ASSETINSTANCEID, True)
        End If
        If .SalesOrderLineID Is Nothing Then
          .DeliveryPalletStockLocationID = Nothing
        Else
          .DeliveryPalletStockLocationID = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Integer?)(DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.DELIVERYPALLETSTOCKLOCATIONID, True)
        End If
        If .SalesOrderLineID Is Nothing Then
          .HasCheckInPhoto = False
        Else
          .HasCheckInPhoto = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Boolean)(DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.HASCHECKINPHOTO, True)
        End If
        If .SalesOrderLineID Is Nothing Then
          .IsCleanAtCheckInReq = False
        Else
          .IsCleanAtCheckInReq = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Boolean)(DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ISCLEANATCHECKINREQ, True)
        End If
        ' Each requirement handler is called right after its flag loads, so the label asterisks
        ' follow the new line's flags.
        IsCleanAtCheckInReq_TextChanged(sender, e)
        If .SalesOrderLineID Is Nothing Then
          .IsConveyor = False
        Else
          .IsConveyor = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Boolean)(DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ISCONVEYOR, True)
        End If
        If .SalesOrderLineID Is Nothing Then
          .IsGasRegulator = False
        Else
          .IsGasRegulator = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Boolean)(DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ISGASREGULATOR, True)
        End If
        If .SalesOrderLineID Is Nothing Then
          .IsNoOfCapsReq = False
        Else
          .IsNoOfCapsReq = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Boolean)(DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ISNOOFCAPSREQ, True)
        End If
        IsNoOfCapsReq_TextChanged(sender, e)
        If .SalesOrderLineID Is Nothing Then
          .IsRepairAtCheckInReq = False
        Else
          .IsRepairAtCheckInReq = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Boolean)(DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ISREPAIRATCHECKINREQ, True)
        End If
        IsRepairAtCheckInReq_TextChanged(sender, e)
        If .SalesOrderLineID Is Nothing Then
          .IsReverseRepairChildAssetReq = False
        Else
          .IsReverseRepairChildAssetReq = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Boolean)(DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ISREVERSEREPAIRCHILDASSETREQ, True)
        End If
        If .SalesOrderLineID Is Nothing Then
          .IsReverseRepairReq = False
        Else
          .IsReverseRepairReq = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Boolean)(DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ISREVERSEREPAIRREQ, True)
        End If
        IsReverseRepairReq_TextChanged(sender, e)
        If .SalesOrderLineID Is Nothing Then
          .LocationID = Nothing
        Else
          .LocationID = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Integer?)(DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.LOCATIONID, True)
        End If
        If .SalesOrderLineID Is Nothing Then
          .PrevNoOfCaps = Nothing
        Else
          ' PrevNoOfCaps reads the same NOOFCAPS column as the caps box below. Once it has a
          ' value, RefreshState makes the caps box read-only; for example, a line loaded with 3
          ' caps can't be changed there.
          .PrevNoOfCaps = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Integer?)(DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.NOOFCAPS, True)
        End If
        If .SalesOrderLineID Is Nothing Then
          .TrafficLightID = Nothing
        Else
          .TrafficLightID = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Integer?)(DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.TRAFFICLIGHTID, True)
        End If
        If .SalesOrderLineID Is Nothing Then
          .WorkflowTypeTrafficLightID = Nothing
        Else
          .WorkflowTypeTrafficLightID = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Integer?)(DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.WORKFLOWTYPETRAFFICLIGHTID, True)
        End If
        If .SalesOrderLineID Is Nothing Then
          .WorkReqAtCheckInYNAnswerID_IsYes = False
        Else
          .WorkReqAtCheckInYNAnswerID_IsYes = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Boolean)(DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.WORKREQATCHECKINYNANSWERID_ISYES, True)
        End If
        If .SalesOrderLineID Is Nothing Then
          .AssetModelNameTextBox.Value = Nothing
        Else
          .AssetModelNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of String)(DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ASSETMODELNAME, True)
        End If
        If .SalesOrderLineID Is Nothing Then
          .AssetStatusNameTextBox.Value = Nothing
        Else
          .AssetStatusNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of String)(DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ASSETSTATUSNAME, True)
        End If
        If .SalesOrderLineID Is Nothing Then
          .AssetTypeNameTextBox.Value = Nothing
        Else
          .AssetTypeNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of String)(DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.ASSETTYPENAME, True)
        End If
        If .SalesOrderLineID Is Nothing Then
          .CleanAtCheckInYNAnswerIDComboBox.SelectedValue = Nothing
        Else
          ' Combo answers are set through SelectedValue from a nullable integer. A line with no
          ' answer leaves the combo empty, and Main_IsValid then blocks Save if that answer is
          ' required.
          .CleanAtCheckInYNAnswerIDComboBox.SelectedValue = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Integer?)(DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.CLEANATCHECKINYNANSWERID, True)
        End If
        If .SalesOrderLineID Is Nothing Then
          .CompositeOwnerClientNameTextBox.Value = Nothing
        Else
          .CompositeOwnerClientNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of String)(DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.COMPOSITEOWNERCLIENTNAME, True)
        End If
        If .SalesOrderLineID Is Nothing Then
          .ConsignmentClientNameTextBox.Value = Nothing
        Else
          .ConsignmentClientNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of String)(DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.CONSIGNMENTCLIENTNAME, True)
        End If
        If .SalesOrderLineID Is Nothing Then
          .CriticalFailureCategoryNameTextBox.Value = Nothing
        Else
          .CriticalFailureCategoryNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of String)(DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.CRITICALFAILURECATEGORYNAME, True)
        End If
        If .SalesOrderLineID Is Nothing Then
          .ModelGroupNameTextBox.Value = Nothing
        Else
          .ModelGroupNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of String)(DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.MODELGROUPNAME, True)
        End If
        If .SalesOrderLineID Is Nothing Then
          .NoOfCapsTextBox.Value = Nothing
        Else
          .NoOfCapsTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Integer?)(DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.NOOFCAPS, True)
        End If
        ' Calling the caps handler directly marks the binder dirty and recalculates the Save and
        ' Cancel permissions for the loaded values.
        NoOfCapsTextBox_TextChanged(sender, e)
        If .SalesOrderLineID Is Nothing Then
          .ParentStockLocationFullNameTextBox.Value = Nothing
        Else
          .ParentStockLocationFullNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of String)(DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.PARENTSTOCKLOCATIONFULLNAME, True)
        End If
        If .SalesOrderLineID Is Nothing Then
          .RepairAtCheckInYNAnswerIDComboBox.SelectedValue = Nothing
        Else
          .RepairAtCheckInYNAnswerIDComboBox.SelectedValue = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Integer?)(DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.REPAIRATCHECKINYNANSWERID, True)
        End If
        If .SalesOrderLineID Is Nothing Then
          .ReturnReasonNameTextBox.Value = Nothing
        Else
          .ReturnReasonNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of String)(DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.RETURNREASONNAME, True)
        End If
        If .SalesOrderLineID Is Nothing Then
          .ReverseRepairYNAnswerIDComboBox.SelectedValue = Nothing
        Else
          .ReverseRepairYNAnswerIDComboBox.SelectedValue = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of Integer?)(DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.REVERSEREPAIRYNANSWERID, True)
        End If
        If .SalesOrderLineID Is Nothing Then
          .ServiceContractFullNameTextBox.Value = Nothing
        Else
          .ServiceContractFullNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of String)(DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.SERVICECONTRACTFULLNAME, True)
        End If
        If .SalesOrderLineID Is Nothing Then
          .StockLocationFullNameTextBox.Value = Nothing
        Else
          .StockLocationFullNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of String)(DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.STOCKLOCATIONFULLNAME, True)
        End If
        If .SalesOrderLineID Is Nothing Then
          .WorkFlowTypeNameTextBox.Value = Nothing
        Else
          .WorkFlowTypeNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID, Nothing).GetSingleValue(Of String)(DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.Fields.WORKFLOWTYPENAME, True)
        End If
      End With

    Catch ex As Common.Structures.ScreenDataException
      ' A screen data exception passes its message, parameter text and user message on; any other
      ' exception passes only the exception object.
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_WorkReq\SalesOrderLine_WorkReq.Editor\BusinessLogic.vb", "SalesOrderLineID_TextChanged")

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_WorkReq\SalesOrderLine_WorkReq.Editor\BusinessLogic.vb", "SalesOrderLineID_TextChanged")

    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If

    End Try

  End Sub

  ''' <summary>
  ''' Like the other plain edit handlers, marks the binder dirty and recomputes the Save and Cancel
  ''' permissions without touching the state permissions.
  ''' </summary>
  Public Sub AssetSerialNoTextBox_TextChanged(sender As Object, e As EventArgs)

    Try
      With _cfg.Fields

        _cfg.DataBinder.IsDirty = True

        Main_RefreshControlPermissions(UserInteractionType.Any)

      End With

    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_WorkReq\SalesOrderLine_WorkReq.Editor\BusinessLogic.vb", "AssetSerialNoTextBox_TextChanged")

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_WorkReq\SalesOrderLine_WorkReq.Editor\BusinessLogic.vb", "AssetSerialNoTextBox_TextChanged")

    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If

    End Try

  End Sub

  ''' <summary>
  ''' Layer count isn't checked by Main_IsValid, so an edit here affects Save only through the dirty
  ''' flag.
  ''' </summary>
  Public Sub LayerCountTextBox_TextChanged(sender As Object, e As EventArgs)

    Try
      With _cfg.Fields

        _cfg.DataBinder.IsDirty = True

        Main_RefreshControlPermissions(UserInteractionType.Any)

      End With

    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_WorkReq\SalesOrderLine_WorkReq.Editor\BusinessLogic.vb", "LayerCountTextBox_TextChanged")

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_WorkReq\SalesOrderLine_WorkReq.Editor\BusinessLogic.vb", "LayerCountTextBox_TextChanged")

    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If

    End Try

  End Sub

  ''' <summary>
  ''' Any change to the cage name clears the layer name; for example, choosing a new cage leaves
  ''' Save hidden until a layer is entered. RefreshState then runs because the gas-regulator state
  ''' flag depends on the cage name.
  ''' </summary>
  Public Sub StockCageStockLocationNameTextBox_TextChanged(sender As Object, e As EventArgs)

    Try
      With _cfg.Fields

        ' These two checks between them cover every case, so the layer is cleared on every cage
        ' change.
        If .StockCageStockLocationNameTextBox.Value Is Nothing Then
          .StockLayerStockLocationNameTextBox.Value = Nothing
        End If
        If Not .StockCageStockLocationNameTextBox.Value Is Nothing Then
          .StockLayerStockLocationNameTextBox.Value = Nothing
        End If

        _cfg.DataBinder.IsDirty = True

        Main_RefreshControlPermissions(UserInteractionType.Any)

        ' RefreshState runs after the button permissions are updated, and among the edit handlers
        ' only this one calls it.
        RefreshState()

      End With

    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_WorkReq\SalesOrderLine_WorkReq.Editor\BusinessLogic.vb", "StockCageStockLocationNameTextBox_TextChanged")

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_WorkReq\SalesOrderLine_WorkReq.Editor\BusinessLogic.vb", "StockCageStockLocationNameTextBox_TextChanged")

    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If

    End Try

  End Sub

  ''' <summary>
  ''' The layer name is required by Main_IsValid, so clearing it hides Save even though the form is
  ''' dirty.
  ''' </summary>
  Public Sub StockLayerStockLocationNameTextBox_TextChanged(sender As Object, e As EventArgs)

    Try
      With _cfg.Fields

        _cfg.DataBinder.IsDirty = True

        Main_RefreshControlPermissions(UserInteractionType.Any)

      End With

    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_WorkReq\SalesOrderLine_WorkReq.Editor\BusinessLogic.vb", "StockLayerStockLocationNameTextBox_TextChanged")

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_WorkReq\SalesOrderLine_WorkReq.Editor\BusinessLogic.vb", "StockLayerStockLocationNameTextBox_TextChanged")

    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If

    End Try

  End Sub

  ''' <summary>
  ''' The suggested parent location isn't part of validity; editing it only makes the form dirty.
  ''' </summary>
  Public Sub SuggestedParentStockLocationFullNameTextBox_TextChanged(sender As Object, e As EventArgs)

    Try
      With _cfg.Fields

        _cfg.DataBinder.IsDirty = True

        Main_RefreshControlPermissions(UserInteractionType.Any)

      End With

    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_WorkReq\SalesOrderLine_WorkReq.Editor\BusinessLogic.vb", "SuggestedParentStockLocationFullNameTextBox_TextChanged")

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_WorkReq\SalesOrderLine_WorkReq.Editor\BusinessLogic.vb", "SuggestedParentStockLocationFullNameTextBox_TextChanged")

    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If

    End Try

  End Sub

  ''' <summary>
  ''' Adds the required asterisk to the Cleaned label when IsCleanAtCheckInReq is True, which is the
  ''' same flag Main_IsValid tests. SalesOrderLineID_TextChanged calls it right after loading the
  ''' flag.
  ''' </summary>
  Public Sub IsCleanAtCheckInReq_TextChanged(sender As Object, e As System.EventArgs)

    Try
      With _cfg.Fields

        If .IsCleanAtCheckInReq = True Then
          .CleanAtCheckInYNAnswerIDComboBox_Label.Caption = "Cleaned?: *"
        Else
          .CleanAtCheckInYNAnswerIDComboBox_Label.Caption = "Cleaned?: "
        End If

      End With

    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_WorkReq\SalesOrderLine_WorkReq.Editor\BusinessLogic.vb", "IsCleanAtCheckInReq_TextChanged")

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_WorkReq\SalesOrderLine_WorkReq.Editor\BusinessLogic.vb", "IsCleanAtCheckInReq_TextChanged")

    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If

    End Try

  End Sub

  ''' <summary>
  ''' Same asterisk rule for the caps label, driven by IsNoOfCapsReq.
  ''' </summary>
  Public Sub IsNoOfCapsReq_TextChanged(sender As Object, e As System.EventArgs)

    Try
      With _cfg.Fields

        If .IsNoOfCapsReq = True Then
          .NoOfCapsTextBox_Label.Caption = "No of Caps Replaced: *"
        Else
          .NoOfCapsTextBox_Label.Caption = "No of Caps Replaced: "
        End If

      End With

    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_WorkReq\SalesOrderLine_WorkReq.Editor\BusinessLogic.vb", "IsNoOfCapsReq_TextChanged")

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_WorkReq\SalesOrderLine_WorkReq.Editor\BusinessLogic.vb", "IsNoOfCapsReq_TextChanged")

    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If

    End Try

  End Sub

  ''' <summary>
  ''' Same asterisk rule for the repair label, driven by IsRepairAtCheckInReq.
  ''' </summary>
  Public Sub IsRepairAtCheckInReq_TextChanged(sender As Object, e As System.EventArgs)

    Try
      With _cfg.Fields

        If .IsRepairAtCheckInReq = True Then
          .RepairAtCheckInYNAnswerIDComboBox_Label.Caption = "Non-Separation Repair?: *"
        Else
          .RepairAtCheckInYNAnswerIDComboBox_Label.Caption = "Non-Separation Repair?: "
        End If

      End With

    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_WorkReq\SalesOrderLine_WorkReq.Editor\BusinessLogic.vb", "IsRepairAtCheckInReq_TextChanged")

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_WorkReq\SalesOrderLine_WorkReq.Editor\BusinessLogic.vb", "IsRepairAtCheckInReq_TextChanged")

    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If

    End Try

  End Sub

  ''' <summary>
  ''' Same asterisk rule for the reverse-repair label, driven by IsReverseRepairReq.
  ''' </summary>
  Public Sub IsReverseRepairReq_TextChanged(sender As Object, e As System.EventArgs)

    Try
      With _cfg.Fields

        If .IsReverseRepairReq = True Then
          .ReverseRepairYNAnswerIDComboBox_Label.Caption = "Reverse Repair?: *"
        Else
          .ReverseRepairYNAnswerIDComboBox_Label.Caption = "Reverse Repair?: "
        End If

      End With

    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_WorkReq\SalesOrderLine_WorkReq.Editor\BusinessLogic.vb", "IsReverseRepairReq_TextChanged")

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_WorkReq\SalesOrderLine_WorkReq.Editor\BusinessLogic.vb", "IsReverseRepairReq_TextChanged")

    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If

    End Try

  End Sub

  ''' <summary>
  ''' A chosen answer here can satisfy the IsCleanAtCheckInReq check in Main_IsValid, which may make
  ''' Save editable.
  ''' </summary>
  Public Sub CleanAtCheckInYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

    Try
      With _cfg.Fields

        _cfg.DataBinder.IsDirty = True

        Main_RefreshControlPermissions(UserInteractionType.Any)

      End With

    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_WorkReq\SalesOrderLine_WorkReq.Editor\BusinessLogic.vb", "CleanAtCheckInYNAnswerIDComboBox_SelectedValueChanged")

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_WorkReq\SalesOrderLine_WorkReq.Editor\BusinessLogic.vb", "CleanAtCheckInYNAnswerIDComboBox_SelectedValueChanged")

    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If

    End Try

  End Sub

  ''' <summary>
  ''' Also called by SalesOrderLineID_TextChanged after the caps value loads, not only when the user
  ''' edits the box.
  ''' </summary>
  Public Sub NoOfCapsTextBox_TextChanged(sender As Object, e As EventArgs)

    Try
      With _cfg.Fields

        _cfg.DataBinder.IsDirty = True

        Main_RefreshControlPermissions(UserInteractionType.Any)

      End With

    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_WorkReq\SalesOrderLine_WorkReq.Editor\BusinessLogic.vb", "NoOfCapsTextBox_TextChanged")

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_WorkReq\SalesOrderLine_WorkReq.Editor\BusinessLogic.vb", "NoOfCapsTextBox_TextChanged")

    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If

    End Try

  End Sub

  ''' <summary>
  ''' Same pattern as the cleaned answer, for the repair requirement.
  ''' </summary>
  Public Sub RepairAtCheckInYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

    Try
      With _cfg.Fields

        _cfg.DataBinder.IsDirty = True

        Main_RefreshControlPermissions(UserInteractionType.Any)

      End With

    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_WorkReq\SalesOrderLine_WorkReq.Editor\BusinessLogic.vb", "RepairAtCheckInYNAnswerIDComboBox_SelectedValueChanged")

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_WorkReq\SalesOrderLine_WorkReq.Editor\BusinessLogic.vb", "RepairAtCheckInYNAnswerIDComboBox_SelectedValueChanged")

    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If

    End Try

  End Sub

  ''' <summary>
  ''' Same pattern as the cleaned answer, for the reverse-repair requirement.
  ''' </summary>
  Public Sub ReverseRepairYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

    Try
      With _cfg.Fields

        _cfg.DataBinder.IsDirty = True

        Main_RefreshControlPermissions(UserInteractionType.Any)

      End With

    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_WorkReq\SalesOrderLine_WorkReq.Editor\BusinessLogic.vb", "ReverseRepairYNAnswerIDComboBox_SelectedValueChanged")

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_WorkReq\SalesOrderLine_WorkReq.Editor\BusinessLogic.vb", "ReverseRepairYNAnswerIDComboBox_SelectedValueChanged")

    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If

    End Try

  End Sub

  ''' <summary>
  ''' Runs the custom validation only when the text differs from the stored previous text. Any
  ''' message is shown, and then the previous text is reset, so leaving the box again without an
  ''' edit skips the call.
  ''' </summary>
  Public Sub AssetSerialNoTextBox_Validated(sender As Object, e As EventArgs)

    Try
      With _cfg.Fields

        If .AssetSerialNoTextBox.HasTextChanged Then

          _cfg.CustomMethodResult = _cfg.CustomMethods.AssetSerialNoTextBox_Validated(sender, e)

          ' A result flagged as a screen data exception is thrown, so the catch below aborts the
          ' screen, and ResetPrevText is skipped.
          If _cfg.CustomMethodResult.IsScreenDataException Then
            Throw New GALROREN.Common.Structures.ScreenDataException(_cfg.CustomMethodResult)
          End If
          If _cfg.CustomMethodResult.HasMessage Then
            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
          End If

          .AssetSerialNoTextBox.ResetPrevText()
        End If

      End With

    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_WorkReq\SalesOrderLine_WorkReq.Editor\BusinessLogic.vb", "AssetSerialNoTextBox_Validated")

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_WorkReq\SalesOrderLine_WorkReq.Editor\BusinessLogic.vb", "AssetSerialNoTextBox_Validated")

    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If

    End Try

  End Sub

  ''' <summary>
  ''' Same flow as the serial number, applied to the cage name.
  ''' </summary>
  Public Sub StockCageStockLocationNameTextBox_Validated(sender As Object, e As EventArgs)

    Try
      With _cfg.Fields

        If .StockCageStockLocationNameTextBox.HasTextChanged Then

          _cfg.CustomMethodResult = _cfg.CustomMethods.StockCageStockLocationNameTextBox_Validated(sender, e)

          If _cfg.CustomMethodResult.IsScreenDataException Then
            Throw New GALROREN.Common.Structures.ScreenDataException(_cfg.CustomMethodResult)
          End If
          If _cfg.CustomMethodResult.HasMessage Then
            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
          End If

          .StockCageStockLocationNameTextBox.ResetPrevText()
        End If

      End With

    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_WorkReq\SalesOrderLine_WorkReq.Editor\BusinessLogic.vb", "StockCageStockLocationNameTextBox_Validated")

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_WorkReq\SalesOrderLine_WorkReq.Editor\BusinessLogic.vb", "StockCageStockLocationNameTextBox_Validated")

    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If

    End Try

  End Sub

End Class
End Namespace
