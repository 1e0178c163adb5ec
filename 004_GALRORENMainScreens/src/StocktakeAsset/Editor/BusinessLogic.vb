Option Infer Off
Option Explicit On

Imports RalnoRo.WinForms.Extensions
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL

Namespace StocktakeAsset.Editor

''' <summary>
''' Handlers for the stocktake asset editor. Every guarded handler routes a ScreenDataException,
''' with its message, parameter text and user message, into SetAbortAndClose. Any other exception is
''' passed without those details. The Finally block raises ScreenCriticalError once the abort flag
''' is set.
''' </summary>
Public Class BusinessLogic
   ''' <summary>
   ''' Most state this class reads or writes lives behind this configuration: the field bag returned
   ''' by Fields(), the data binder's dirty flag, the custom-method result slot, the abort flag and
   ''' the dialog form. Handlers keep no local copies of field values, so each handler sees whatever
   ''' the previous one left on the shared field bag.
   ''' </summary>
   ReadOnly _cfg As Configuration
   ''' <summary>
   ''' This holds the snapshot taken by the last RefreshState. It is stale until the next
   ''' RefreshState.
   ''' </summary>
   Dim _currentState As State

   ''' <summary>
   ''' RefreshState stores a fresh snapshot in the backing field and then reads every rule through
   ''' this property, so all rules in one pass see the same flag values even if a field changes
   ''' while the pass runs.
   ''' </summary>
   Friend ReadOnly Property CurrentState As State
      Get
         Return _currentState
      End Get
   End Property

   ''' <summary>
   ''' The configuration is kept for the life of this object and supplies fields, binder, custom
   ''' methods and the dialog.
   ''' </summary>
   Sub New(ByVal config As Configuration)

      ' The constructor only stores the reference. It does not call RefreshState or
      ' ApplyTrafficLight, so permission state and status colours stay as they are until one of
      ' those methods is run.
      _cfg = config

   End Sub

   ''' <summary>
   ''' Each call overwrites _cfg.CustomMethodResult. A throw from the custom method is only logged,
   ''' and the screen stays open. The handlers further down abort the screen on errors instead.
   ''' </summary>
   Public Sub Main_AddStockLocationButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
      With _cfg.Fields()
         Try
            ' The custom method receives the original sender and e. Its result replaces whatever
            ' an earlier handler left in CustomMethodResult, so any later code reading that slot
            ' sees this call's outcome.
            _cfg.CustomMethodResult = _cfg.CustomMethods.Main_AddStockLocationButton_Click(sender, e)

            ' Unlike the model-change and Validated handlers, this one does not test
            ' IsScreenDataException. A result flagged that way is not rethrown here: its message,
            ' if any, is shown and editing continues.
            If (_cfg.CustomMethodResult.HasMessage) Then
               RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
            End If
         Catch ex As Exception
            ' This path calls neither SetAbortAndClose nor ScreenCriticalError and has no Finally
            ' block, so a custom-method failure leaves the dialog open with the record as it was.
            MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "Main_AddStockLocationButton_Click")
         End Try
      End With

   End Sub

   ''' <summary>
   ''' This behaves like the add-stock-location button: a custom method error is logged, not treated
   ''' as a screen abort.
   ''' </summary>
   Public Sub Main_AddPhotoButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
      With _cfg.Fields()
         Try
            ' This follows the same pattern as the stock-location button and writes into the same
            ' shared result slot, replacing any earlier result.
            _cfg.CustomMethodResult = _cfg.CustomMethods.Main_AddPhotoButton_Click(sender, e)

            ' Only HasMessage is tested here. A result marked as a data exception is therefore
            ' treated like an ordinary message and does not abort the screen.
            If (_cfg.CustomMethodResult.HasMessage) Then
               RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
            End If
         Catch ex As Exception
            MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "Main_AddPhotoButton_Click")
         End Try
      End With

   End Sub

   ''' <summary>
   ''' FileRefID is passed as it is, with no check in this handler.
   ''' </summary>
   Public Sub Main_ViewPhotoButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
      ' RefreshState gives this button SaveDisabled when IsAllFoundInAssetAudit is exactly False
      ' or the photo check box is exactly unchecked. This handler has no Try block, so any
      ' exception from ViewItem leaves this method unhandled here.
      MainFormHelpers.ViewItem(_cfg.Fields.FileRefID)
   End Sub

   ''' <summary>
   ''' F7 moves focus backward and F8 forward. F12 and F11 only highlight Save and Cancel. Alt+S and
   ''' Alt+C act only when that button is currently Enabled, and they pass Nothing for sender and e.
   ''' </summary>
   Sub KeyDown(ByVal e As KeyEventArgs)

      Try
         With _cfg
            ' The branches are tested in order and the first match wins. Each one tests a
            ' different key code, so one key press runs at most one action.
            If e.KeyCode = Keys.F7 Then
               ' ActiveControl is cast to Control and passed as the anchor for the move. The
               ' Boolean argument chooses the direction, which is the only difference between the
               ' F7 and F8 branches.
               _cfg.SelectNextControl(DirectCast(_cfg.Screen.ActiveControl, Control), False)

            ElseIf e.KeyCode = Keys.F8 Then
               _cfg.SelectNextControl(DirectCast(_cfg.Screen.ActiveControl, Control), True)

            ElseIf e.KeyCode = Keys.F12 Then
               _cfg.Fields.MainSaveButton.Highlight()

            ElseIf e.Alt And e.KeyCode = Keys.S Then
               ' Main_RefreshControlPermissions sets Save's modal layer to SaveDisabled on a clean
               ' record or while Main_IsValid fails. In either case this test fails and Alt+S does
               ' nothing at all, not even moving focus.
               If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                  ' The button takes focus before the save is invoked, as it would on a mouse
                  ' click, and only then is the save routine called.
                  _cfg.Fields.MainSaveButton.Select()
                  ' MainSaveButton_Click repeats the Enabled check itself.
                  .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
               End If

            ElseIf e.KeyCode = Keys.F11 Then
               _cfg.Fields.MainCancelButton.Highlight()

            ElseIf e.Alt And e.KeyCode = Keys.C Then
               ' The same Enabled gate is applied to Cancel. Main_RefreshControlPermissions sets
               ' Cancel's modal layer to Enabled on every refresh, so only other permission layers
               ' can block Alt+C.
               If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                  _cfg.Fields.MainCancelButton.Select()
                  ' Cancel closes the dialog with no dirty-data prompt here.
                  .BusinessLogic.CancelButton_Click(Nothing, Nothing)
               End If
            End If
         End With
      Catch ex As Structures.ScreenDataException
         ' When Alt+S or Alt+C is used, an exception from MainSaveButton_Click outside its
         ' Main_PostSave guard, such as one from Main_PreSave or Main_Save, comes back through
         ' this Try and aborts the screen here.
         _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "KeyDown")
      Catch ex As Exception
         _cfg.SetAbortAndClose(ex, ,,,, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "KeyDown")
      Finally
         ' The flag is read from the shared configuration, not from a local variable. An abort
         ' flag that was already set before this handler ran therefore also triggers
         ' ScreenCriticalError here.
         If (_cfg.IsAbortAndClose) Then
            MainForm.ScreenCriticalError(_cfg)
         End If
      End Try


   End Sub

   ''' <summary>
   ''' A null status clears the traffic-light ID, so ApplyTrafficLight falls back to its default
   ''' colours.
   ''' </summary>
   Sub [AssetStatusID_TextChanged](ByVal sender As Object, ByVal e As System.EventArgs)

      Try
         With _cfg.Fields()
            ' HasValue guards the lookup, so the data layer is queried only when a status ID is
            ' present.
            If .AssetStatusID.HasValue Then
               ' GetSingleValue reads TRAFFICLIGHTID from the lookup result as Integer?. This
               ' handler only stores the ID; the status box is repainted from it only when
               ' ApplyTrafficLight is next called, and this handler does not call it.
               .AssetStatusTrafficLightID = GALROREN.Common.Helpers.APSV.DataLayer.AssetStatus.Get(.AssetStatusID, False, False, False, False, False, False, False).GetSingleValue(Of Integer?)(Silos.AssetStatus.Fields.TRAFFICLIGHTID)
            Else
               .AssetStatusTrafficLightID = Nothing
            End If
         End With
      Catch ex As Structures.ScreenDataException
         _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "AssetStatusID_TextChanged")
      Catch ex As Exception
         _cfg.SetAbortAndClose(ex, ,,,, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "AssetStatusID_TextChanged")
      Finally
         If (_cfg.IsAbortAndClose) Then
            MainForm.ScreenCriticalError(_cfg)
         End If
      End Try


   End Sub

   ''' <summary>
   ''' A type change always drops the current model first, so a model from the previous type cannot
   ''' stay selected. The model combo is enabled only while a type is set, and its list is reloaded
   ''' filtered by that type.
   ''' </summary>
   Sub [AssetTypeID_TextChanged](ByVal sender As Object, ByVal e As System.EventArgs)

      Try
         With _cfg.Fields()

            ' This step is outside the suppressed block below, so change handling on the model
            ' combo is not held back for it.
            .AssetModelIDComboBox.SelectedValue = CType(Nothing, Integer?)

            ' With a type set, the model combo is enabled on the dependency layer and its list is
            ' rebuilt. With no type, it is disabled, and the list loaded for the previous type is
            ' left in the combo.
            If .AssetTypeID.HasValue Then
               ' This sets the dependency layer of the model combo's permissions. RefreshState
               ' resets and sets only the state layer.
               .AssetModelIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled

               ' The result goes into the shared SCREENDATA cache slot and overwrites the list
               ' loaded for any earlier type. The combo is then built from that cached data, not
               ' from a local copy.
               SCREENDATA.AssetModelIDComboBox_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, .AssetTypeID, False)
               ' A failed list load becomes a ScreenDataException and aborts the screen rather
               ' than leaving a stale list.
               If (Not SCREENDATA.AssetModelIDComboBox_CACHEITEM.Success) Then
                  Throw New Structures.ScreenDataException(SCREENDATA.AssetModelIDComboBox_CACHEITEM)
               Else
                  ' Events are suppressed while the list is repopulated, so filling the combo does
                  ' not run the model-change handling. That handling clears the module serial,
                  ' marks the record dirty and calls the custom method.
                  WFSV.IsSuppressEvents = True
                  ' Initialize binds ASSETMODELID as the value and ASSETMODELNAME as the display
                  ' text. SelectedValue therefore holds a model ID, which
                  ' AssetModelIDComboBox_SelectedValueChanged passes back to the same data source
                  ' to read HASMODULESERIALNO.
                  .AssetModelIDComboBox.Initialize(SCREENDATA.AssetModelIDComboBox_CACHEITEM.Data, Silos.AssetModel_SimpleList.Fields.ASSETMODELID, Silos.AssetModel_SimpleList.Fields.ASSETMODELNAME)
                  ' Suppression is switched off straight after the fill, so a later selection by
                  ' the user runs the model-change handling again.
                  WFSV.IsSuppressEvents = False
               End If
            Else
               ' The model value was already cleared at the top of this handler, so the combo is
               ' locked with no selection and no stale model remains.
               .AssetModelIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Disabled
            End If
         End With
      Catch ex As Structures.ScreenDataException
         _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "AssetTypeID_TextChanged")
      Catch ex As Exception
         _cfg.SetAbortAndClose(ex, ,,,, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "AssetTypeID_TextChanged")
      Finally
         If (_cfg.IsAbortAndClose) Then
            MainForm.ScreenCriticalError(_cfg)
         End If
      End Try


   End Sub

   ''' <summary>
   ''' A null flag is treated as False, so the label drops its required marker. This handler also
   ''' calls RefreshState because both photo buttons depend on IsAllFoundInAssetAudit. The other
   ''' Is*Req handlers only change label captions.
   ''' </summary>
   Sub [IsAllFoundInAssetAudit_TextChanged](ByVal sender As Object, ByVal e As System.EventArgs)

      Try
         With _cfg.Fields()
            If (.IsAllFoundInAssetAudit.GetValueOrDefault) Then
               .HasStocktakeAssetFileCheckBox_Label.Caption = "Asset Audit Photo?: *"
            Else
               .HasStocktakeAssetFileCheckBox_Label.Caption = "Asset Audit Photo?: "
            End If
            ' RefreshState recomputes IsNotAllFoundInAssetAudit, which gives both photo buttons
            ' SaveDisabled when the flag is exactly False. RefreshState has its own Catch blocks,
            ' so a failure inside it sets the shared abort flag without reaching the Catch blocks
            ' below, and this handler's Finally then reads that same flag.
            Me.RefreshState()
         End With
      Catch ex As Structures.ScreenDataException
         _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "IsAllFoundInAssetAudit_TextChanged")
      Catch ex As Exception
         _cfg.SetAbortAndClose(ex, ,,,, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "IsAllFoundInAssetAudit_TextChanged")
      Finally
         If (_cfg.IsAbortAndClose) Then
            MainForm.ScreenCriticalError(_cfg)
         End If
      End Try


   End Sub

   Sub [IsAssetModelReq_TextChanged](ByVal sender As Object, ByVal e As System.EventArgs)

      Try
         With _cfg.Fields()
            ' The star shown here mirrors the IsAssetModelReq rule in Main_IsValid, which fails
            ' while no model is selected. Only the caption changes here; Save is not recomputed
            ' until some other handler calls Main_RefreshControlPermissions.
            If (.IsAssetModelReq.GetValueOrDefault) Then
               .AssetModelIDComboBox_Label.Caption = "Model: *"
            Else
               .AssetModelIDComboBox_Label.Caption = "Model: "
            End If
         End With
      Catch ex As Structures.ScreenDataException
         _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "IsAssetModelReq_TextChanged")
      Catch ex As Exception
         _cfg.SetAbortAndClose(ex, ,,,, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "IsAssetModelReq_TextChanged")
      Finally
         If (_cfg.IsAbortAndClose) Then
            MainForm.ScreenCriticalError(_cfg)
         End If
      End Try


   End Sub

   Sub [IsBadgeClientReq_TextChanged](ByVal sender As Object, ByVal e As System.EventArgs)

      Try
         With _cfg.Fields()
            ' For example, IsBadgeClientReq = True shows "Badge: *", and Main_IsValid then returns
            ' False until a badge is selected, so the next permission refresh leaves Save
            ' SaveDisabled. GetState reads the same flag: exactly False disables the badge combo
            ' in RefreshState, but Nothing does not.
            If (.IsBadgeClientReq.GetValueOrDefault) Then
               .BadgeClientIDComboBox_Label.Caption = "Badge: *"
            Else
               .BadgeClientIDComboBox_Label.Caption = "Badge: "
            End If
         End With
      Catch ex As Structures.ScreenDataException
         _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "IsBadgeClientReq_TextChanged")
      Catch ex As Exception
         _cfg.SetAbortAndClose(ex, ,,,, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "IsBadgeClientReq_TextChanged")
      Finally
         If (_cfg.IsAbortAndClose) Then
            MainForm.ScreenCriticalError(_cfg)
         End If
      End Try


   End Sub

   Sub [IsCompositeModuleSerialNoReq_TextChanged](ByVal sender As Object, ByVal e As System.EventArgs)

      Try
         With _cfg.Fields()
            ' This flag governs the module serial box in three places: this caption, the
            ' Main_IsValid check on ModuleSerialNoTextBox, and the state rule in RefreshState that
            ' disables the box when the flag is exactly False.
            If (.IsCompositeModuleSerialNoReq.GetValueOrDefault) Then
               .ModuleSerialNoTextBox_Label.Caption = "Module Serial No: *"
            Else
               .ModuleSerialNoTextBox_Label.Caption = "Module Serial No: "
            End If
         End With
      Catch ex As Structures.ScreenDataException
         _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "IsCompositeModuleSerialNoReq_TextChanged")
      Catch ex As Exception
         _cfg.SetAbortAndClose(ex, ,,,, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "IsCompositeModuleSerialNoReq_TextChanged")
      Finally
         If (_cfg.IsAbortAndClose) Then
            MainForm.ScreenCriticalError(_cfg)
         End If
      End Try


   End Sub

   Sub [IsLabelClientReq_TextChanged](ByVal sender As Object, ByVal e As System.EventArgs)

      Try
         With _cfg.Fields()
            ' This matches the IsLabelClientReq check in Main_IsValid that requires a label
            ' selection. A null flag shows no star and, through ExactMatch in GetState, also
            ' leaves the label combo's not-required disable rule off.
            If (.IsLabelClientReq.GetValueOrDefault) Then
               .LabelClientIDComboBox_Label.Caption = "Label: *"
            Else
               .LabelClientIDComboBox_Label.Caption = "Label: "
            End If
         End With
      Catch ex As Structures.ScreenDataException
         _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "IsLabelClientReq_TextChanged")
      Catch ex As Exception
         _cfg.SetAbortAndClose(ex, ,,,, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "IsLabelClientReq_TextChanged")
      Finally
         If (_cfg.IsAbortAndClose) Then
            MainForm.ScreenCriticalError(_cfg)
         End If
      End Try


   End Sub

   Sub [IsManufacturerSerialNoReq_TextChanged](ByVal sender As Object, ByVal e As System.EventArgs)

      Try
         With _cfg.Fields()
            ' Only the caption changes here. Main_IsValid reads the flag directly each time it
            ' runs, so the required-serial rule follows the new value as soon as any handler
            ' recomputes Save.
            If (.IsManufacturerSerialNoReq.GetValueOrDefault) Then
               .ManufacturerSerialNoTextBox_Label.Caption = "Manufacturer Serial / GUID: *"
            Else
               .ManufacturerSerialNoTextBox_Label.Caption = "Manufacturer Serial / GUID: "
            End If
         End With
      Catch ex As Structures.ScreenDataException
         _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "IsManufacturerSerialNoReq_TextChanged")
      Catch ex As Exception
         _cfg.SetAbortAndClose(ex, ,,,, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "IsManufacturerSerialNoReq_TextChanged")
      Finally
         If (_cfg.IsAbortAndClose) Then
            MainForm.ScreenCriticalError(_cfg)
         End If
      End Try


   End Sub

   ''' <summary>
   ''' Each field does its own StockTake_Simple lookup on the same ID, which is three data-layer
   ''' calls per change. With no stocktake selected, both flags fall back to False and the name to
   ''' Nothing.
   ''' </summary>
   Sub [StocktakeID_TextChanged](ByVal sender As Object, ByVal e As System.EventArgs)

      Try
         With _cfg.Fields()
            ' The three lookups each repeat the same HasValue test, so either all three fields are
            ' loaded from the stocktake or all three take their fallbacks together.
            If .StocktakeID.HasValue Then
               ' The value is read as a non-nullable Boolean. It feeds GetState's dispatch-pallet
               ' flag and both gas-regulator expressions there. This handler does not call
               ' RefreshState, so the rules that depend on it take effect at the next
               ' RefreshState.
               .IsDispatchPalletAssetWithReSort = GALROREN.Common.Helpers.APSV.DataLayer.StockTake_Simple.Get(.StocktakeID).GetSingleValue(Of Boolean)(Silos.StockTake_Simple.Fields.ISDISPATCHPALLETASSETWITHRESORT)
            Else
               .IsDispatchPalletAssetWithReSort = False
            End If
            If .StocktakeID.HasValue Then
               ' This flag drives the RefreshState rule that disables the re-sort cage box. Like
               ' the flag above, it takes effect only when RefreshState next runs.
               .IsStockCageAssetWithoutReSort = GALROREN.Common.Helpers.APSV.DataLayer.StockTake_Simple.Get(.StocktakeID).GetSingleValue(Of Boolean)(Silos.StockTake_Simple.Fields.ISSTOCKCAGEASSETWITHOUTRESORT)
            Else
               .IsStockCageAssetWithoutReSort = False
            End If
            If .StocktakeID.HasValue Then
               ' The full name is only stored on the field bag; no rule or check in this class
               ' reads it.
               .StocktakeFullName = GALROREN.Common.Helpers.APSV.DataLayer.StockTake_Simple.Get(.StocktakeID).GetSingleValue(Of String)(Silos.StockTake_Simple.Fields.STOCKTAKEFULLNAME)
            Else
               .StocktakeFullName = Nothing
            End If
         End With
      Catch ex As Structures.ScreenDataException
         _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "StocktakeID_TextChanged")
      Catch ex As Exception
         _cfg.SetAbortAndClose(ex, ,,,, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "StocktakeID_TextChanged")
      Finally
         If (_cfg.IsAbortAndClose) Then
            MainForm.ScreenCriticalError(_cfg)
         End If
      End Try


   End Sub

   ''' <summary>
   ''' Two separate lookups are made on the same status ID. With no status, the traffic light and
   ''' the name are both cleared.
   ''' </summary>
   Sub [StocktakeItemStatusID_TextChanged](ByVal sender As Object, ByVal e As System.EventArgs)

      Try
         With _cfg.Fields()
            If .StocktakeItemStatusID.HasValue Then
               ' The ID is read as Integer? and is later turned into colours for
               ' StocktakeItemStatusNameTextBox by ApplyTrafficLight. This handler does not
               ' repaint the box itself.
               .StocktakeItemStatusTrafficLightID = GALROREN.Common.Helpers.APSV.DataLayer.StocktakeItemStatus.Get(.StocktakeItemStatusID).GetSingleValue(Of Integer?)(Silos.StocktakeItemStatus.Fields.TRAFFICLIGHTID)
            Else
               .StocktakeItemStatusTrafficLightID = Nothing
            End If
            If .StocktakeItemStatusID.HasValue Then
               ' The status name is written straight into the box's Value. A set status ID also
               ' makes HasStocktakeItemStatusID True in GetState, which locks the asset serial box
               ' at the next RefreshState.
               .StocktakeItemStatusNameTextBox.Value = GALROREN.Common.Helpers.APSV.DataLayer.StocktakeItemStatus.Get(.StocktakeItemStatusID).GetSingleValue(Of String)(Silos.StocktakeItemStatus.Fields.STOCKTAKEITEMSTATUSNAME)
            Else
               .StocktakeItemStatusNameTextBox.Value = Nothing
            End If
         End With
      Catch ex As Structures.ScreenDataException
         _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "StocktakeItemStatusID_TextChanged")
      Catch ex As Exception
         _cfg.SetAbortAndClose(ex, ,,,, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "StocktakeItemStatusID_TextChanged")
      Finally
         If (_cfg.IsAbortAndClose) Then
            MainForm.ScreenCriticalError(_cfg)
         End If
      End Try


   End Sub

   Sub [StocktakeStockLocationID_TextChanged](ByVal sender As Object, ByVal e As System.EventArgs)

      Try
         With _cfg.Fields()
            If .StocktakeStockLocationID.HasValue Then
               ' Only the displayed name is filled from the lookup. Main_IsValid tests the ID
               ' itself, so clearing the ID fails validation whatever the name box shows.
               .StockLocationNameTextBox.Value = GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation_SimpleList.Get(.StocktakeStockLocationID).GetSingleValue(Of String)(Silos.StocktakeStockLocation_SimpleList.Fields.STOCKLOCATIONNAME)
            Else
               .StockLocationNameTextBox.Value = Nothing
            End If
         End With
      Catch ex As Structures.ScreenDataException
         _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "StocktakeStockLocationID_TextChanged")
      Catch ex As Exception
         _cfg.SetAbortAndClose(ex, ,,,, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "StocktakeStockLocationID_TextChanged")
      Finally
         If (_cfg.IsAbortAndClose) Then
            MainForm.ScreenCriticalError(_cfg)
         End If
      End Try


   End Sub

   ''' <summary>
   ''' One flag marks both the cage and the layer as required, matching the two paired checks in
   ''' Main_IsValid.
   ''' </summary>
   Sub [IsStockLayerRequired_TextChanged](ByVal sender As Object, ByVal e As System.EventArgs)

      Try
         With _cfg.Fields()
            If (.IsStockLayerRequired.GetValueOrDefault) Then
               .ReSortParentStockLocationNameTextBox_Label.Caption = "Re-Sort to Stock Cage Ref: *"
            Else
               .ReSortParentStockLocationNameTextBox_Label.Caption = "Re-Sort to Stock Cage Ref: "
            End If
            ' The second test reads the same flag, so the cage and layer captions always change
            ' together: either both carry the star or neither does.
            If (.IsStockLayerRequired.GetValueOrDefault) Then
               .ReSortStockLayerStockLocationNameTextBox_Label.Caption = "Layer: *"
            Else
               .ReSortStockLayerStockLocationNameTextBox_Label.Caption = "Layer: "
            End If
         End With
      Catch ex As Structures.ScreenDataException
         _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "IsStockLayerRequired_TextChanged")
      Catch ex As Exception
         _cfg.SetAbortAndClose(ex, ,,,, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "IsStockLayerRequired_TextChanged")
      Finally
         If (_cfg.IsAbortAndClose) Then
            MainForm.ScreenCriticalError(_cfg)
         End If
      End Try


   End Sub

   ''' <summary>
   ''' AssetID is cleared only when the serial is emptied. The re-sort cage and layer are cleared on
   ''' every serial edit, empty or not, so a re-sort target never outlives a serial change. This
   ''' handler does not call RefreshState, so rules based on HasNoAssetID are not re-applied here.
   ''' </summary>
   Sub [AssetSerialNoTextBox_TextChanged](ByVal sender As Object, ByVal e As System.EventArgs)

      Try
         With _cfg.Fields()
            If (.AssetSerialNoTextBox.Value Is Nothing) Then
               .AssetID = Nothing
            End If
            If (.AssetSerialNoTextBox.Value Is Nothing) Then
               .ReSortParentStockLocationNameTextBox.Value = Nothing
            End If
            If Not (.AssetSerialNoTextBox.Value Is Nothing) Then
               .ReSortParentStockLocationNameTextBox.Value = Nothing
            End If
            If (.AssetSerialNoTextBox.Value Is Nothing) Then
               .ReSortStockLayerStockLocationNameTextBox.Value = Nothing
            End If
            If Not (.AssetSerialNoTextBox.Value Is Nothing) Then
               .ReSortStockLayerStockLocationNameTextBox.Value = Nothing
            End If
            ' The dirty flag must be set before the permission refresh, because
            ' Main_RefreshControlPermissions reads IsDirty once at its start. The reverse order
            ' would compute Save from the old flag.
            _cfg.DataBinder.IsDirty = True
            ' Main_IsValid runs inside this call and sees the re-sort fields just cleared. When
            ' IsStockLayerRequired is True, Save therefore becomes SaveDisabled until both the
            ' cage and the layer are entered again.
            Me.Main_RefreshControlPermissions(UserInteractionType.None, Nothing)
         End With
      Catch ex As Structures.ScreenDataException
         _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "AssetSerialNoTextBox_TextChanged")
      Catch ex As Exception
         _cfg.SetAbortAndClose(ex, ,,,, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "AssetSerialNoTextBox_TextChanged")
      Finally
         If (_cfg.IsAbortAndClose) Then
            MainForm.ScreenCriticalError(_cfg)
         End If
      End Try


   End Sub

   ''' <summary>
   ''' Selecting a badge marks the record dirty and recomputes Save and Cancel. It does not change
   ''' state-based permissions.
   ''' </summary>
   Sub [BadgeClientIDComboBox_SelectedValueChanged](ByVal sender As Object, ByVal e As System.EventArgs)

      Try
         With _cfg.Fields()
            ' For example, take a clean record with every required value present. After a badge is
            ' picked, IsDirty is True and Main_IsValid passes, so Save's modal layer becomes
            ' Enabled and Cancel's caption becomes "&Cancel".
            _cfg.DataBinder.IsDirty = True
            Me.Main_RefreshControlPermissions(UserInteractionType.None, Nothing)
         End With
      Catch ex As Structures.ScreenDataException
         _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "BadgeClientIDComboBox_SelectedValueChanged")
      Catch ex As Exception
         _cfg.SetAbortAndClose(ex, ,,,, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "BadgeClientIDComboBox_SelectedValueChanged")
      Finally
         If (_cfg.IsAbortAndClose) Then
            MainForm.ScreenCriticalError(_cfg)
         End If
      End Try


   End Sub

   Sub [LabelClientIDComboBox_SelectedValueChanged](ByVal sender As Object, ByVal e As System.EventArgs)

      Try
         With _cfg.Fields()
            ' A label selection is handled the same way. Whether it satisfies the IsLabelClientReq
            ' rule is decided only inside the permission refresh, through Main_IsValid.
            _cfg.DataBinder.IsDirty = True
            Me.Main_RefreshControlPermissions(UserInteractionType.None, Nothing)
         End With
      Catch ex As Structures.ScreenDataException
         _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "LabelClientIDComboBox_SelectedValueChanged")
      Catch ex As Exception
         _cfg.SetAbortAndClose(ex, ,,,, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "LabelClientIDComboBox_SelectedValueChanged")
      Finally
         If (_cfg.IsAbortAndClose) Then
            MainForm.ScreenCriticalError(_cfg)
         End If
      End Try


   End Sub

   Sub [ManufacturerIDComboBox_SelectedValueChanged](ByVal sender As Object, ByVal e As System.EventArgs)

      Try
         With _cfg.Fields()
            ' No rule in Main_IsValid reads the manufacturer combo, so this change affects Save
            ' only through the dirty flag.
            _cfg.DataBinder.IsDirty = True
            Me.Main_RefreshControlPermissions(UserInteractionType.None, Nothing)
         End With
      Catch ex As Structures.ScreenDataException
         _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "ManufacturerIDComboBox_SelectedValueChanged")
      Catch ex As Exception
         _cfg.SetAbortAndClose(ex, ,,,, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "ManufacturerIDComboBox_SelectedValueChanged")
      Finally
         If (_cfg.IsAbortAndClose) Then
            MainForm.ScreenCriticalError(_cfg)
         End If
      End Try


   End Sub

   Sub [ManufacturerSerialNoTextBox_TextChanged](ByVal sender As Object, ByVal e As System.EventArgs)

      Try
         With _cfg.Fields()
            ' Typing a value here can satisfy the IsManufacturerSerialNoReq rule, so Save may
            ' switch to Enabled in this same refresh.
            _cfg.DataBinder.IsDirty = True
            Me.Main_RefreshControlPermissions(UserInteractionType.None, Nothing)
         End With
      Catch ex As Structures.ScreenDataException
         _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "ManufacturerSerialNoTextBox_TextChanged")
      Catch ex As Exception
         _cfg.SetAbortAndClose(ex, ,,,, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "ManufacturerSerialNoTextBox_TextChanged")
      Finally
         If (_cfg.IsAbortAndClose) Then
            MainForm.ScreenCriticalError(_cfg)
         End If
      End Try


   End Sub

   Sub [ManufactureYearComboBox_SelectedValueChanged](ByVal sender As Object, ByVal e As System.EventArgs)

      Try
         With _cfg.Fields()
            ' Like the manufacturer combo, the year has no rule in Main_IsValid, so only the dirty
            ' flag changes Save here.
            _cfg.DataBinder.IsDirty = True
            Me.Main_RefreshControlPermissions(UserInteractionType.None, Nothing)
         End With
      Catch ex As Structures.ScreenDataException
         _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "ManufactureYearComboBox_SelectedValueChanged")
      Catch ex As Exception
         _cfg.SetAbortAndClose(ex, ,,,, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "ManufactureYearComboBox_SelectedValueChanged")
      Finally
         If (_cfg.IsAbortAndClose) Then
            MainForm.ScreenCriticalError(_cfg)
         End If
      End Try


   End Sub

   Sub [ModuleSerialNoTextBox_TextChanged](ByVal sender As Object, ByVal e As System.EventArgs)

      Try
         With _cfg.Fields()
            ' Emptying this box while IsCompositeModuleSerialNoReq is True makes Main_IsValid
            ' fail, so Save becomes SaveDisabled in this refresh.
            _cfg.DataBinder.IsDirty = True
            Me.Main_RefreshControlPermissions(UserInteractionType.None, Nothing)
         End With
      Catch ex As Structures.ScreenDataException
         _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "ModuleSerialNoTextBox_TextChanged")
      Catch ex As Exception
         _cfg.SetAbortAndClose(ex, ,,,, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "ModuleSerialNoTextBox_TextChanged")
      Finally
         If (_cfg.IsAbortAndClose) Then
            MainForm.ScreenCriticalError(_cfg)
         End If
      End Try


   End Sub

   ''' <summary>
   ''' RefreshState runs because the view-photo button is disabled while the box is exactly
   ''' unchecked.
   ''' </summary>
   Sub [HasStocktakeAssetFileCheckBox_ToggleStateChanged](ByVal sender As Object, ByVal e As System.EventArgs)

      Try
         With _cfg.Fields()
            _cfg.DataBinder.IsDirty = True
            ' Save is recomputed first, reading IsChecked through Main_IsValid. RefreshState then
            ' takes a new snapshot so that HasNoStocktakeAssetFile matches the current check
            ' state.
            Me.Main_RefreshControlPermissions(UserInteractionType.None, Nothing)
            Me.RefreshState()
         End With
      Catch ex As Structures.ScreenDataException
         _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "HasStocktakeAssetFileCheckBox_ToggleStateChanged")
      Catch ex As Exception
         _cfg.SetAbortAndClose(ex, ,,,, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "HasStocktakeAssetFileCheckBox_ToggleStateChanged")
      Finally
         If (_cfg.IsAbortAndClose) Then
            MainForm.ScreenCriticalError(_cfg)
         End If
      End Try


   End Sub

   Sub [LayerCountTextBox_TextChanged](ByVal sender As Object, ByVal e As System.EventArgs)

      Try
         With _cfg.Fields()
            ' The layer count has no rule in Main_IsValid, so this edit changes Save only through
            ' the dirty flag.
            _cfg.DataBinder.IsDirty = True
            Me.Main_RefreshControlPermissions(UserInteractionType.None, Nothing)
         End With
      Catch ex As Structures.ScreenDataException
         _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "LayerCountTextBox_TextChanged")
      Catch ex As Exception
         _cfg.SetAbortAndClose(ex, ,,,, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "LayerCountTextBox_TextChanged")
      Finally
         If (_cfg.IsAbortAndClose) Then
            MainForm.ScreenCriticalError(_cfg)
         End If
      End Try


   End Sub

   ''' <summary>
   ''' The layer is cleared on every cage edit, whichever branch runs, so a layer always has to be
   ''' re-entered after the cage changes. RefreshState is needed because one of the gas-regulator
   ''' state flags depends on whether the cage text is present.
   ''' </summary>
   Sub [ReSortParentStockLocationNameTextBox_TextChanged](ByVal sender As Object, ByVal e As System.EventArgs)

      Try
         With _cfg.Fields()
            If (.ReSortParentStockLocationNameTextBox.Value Is Nothing) Then
               .ReSortStockLayerStockLocationNameTextBox.Value = Nothing
            End If
            If Not (.ReSortParentStockLocationNameTextBox.Value Is Nothing) Then
               .ReSortStockLayerStockLocationNameTextBox.Value = Nothing
            End If
            _cfg.DataBinder.IsDirty = True
            Me.Main_RefreshControlPermissions(UserInteractionType.None, Nothing)

            ' Among the state flags, only the second gas-regulator flag reads this box's text. For
            ' example, take a gas regulator whose IsDispatchPalletAssetWithReSort is exactly False
            ' and whose cage is marked exactly not internal: typing a cage name makes the flag
            ' True and locks the layer box, and clearing the name makes it False again.
            Me.RefreshState()
         End With
      Catch ex As Structures.ScreenDataException
         _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "ReSortParentStockLocationNameTextBox_TextChanged")
      Catch ex As Exception
         _cfg.SetAbortAndClose(ex, ,,,, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "ReSortParentStockLocationNameTextBox_TextChanged")
      Finally
         If (_cfg.IsAbortAndClose) Then
            MainForm.ScreenCriticalError(_cfg)
         End If
      End Try


   End Sub

   Sub [ReSortStockLayerStockLocationNameTextBox_TextChanged](ByVal sender As Object, ByVal e As System.EventArgs)

      Try
         With _cfg.Fields()
            ' No state flag reads the layer text, so unlike the cage box this handler needs no
            ' RefreshState. Main_IsValid still checks the layer whenever IsStockLayerRequired is
            ' True.
            _cfg.DataBinder.IsDirty = True
            Me.Main_RefreshControlPermissions(UserInteractionType.None, Nothing)

         End With
      Catch ex As Structures.ScreenDataException
         _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "ReSortStockLayerStockLocationNameTextBox_TextChanged")
      Catch ex As Exception
         _cfg.SetAbortAndClose(ex, ,,,, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "ReSortStockLayerStockLocationNameTextBox_TextChanged")
      Finally
         If (_cfg.IsAbortAndClose) Then
            MainForm.ScreenCriticalError(_cfg)
         End If
      End Try


   End Sub

   Sub [SuggestedParentStockLocationFullNameTextBox_TextChanged](ByVal sender As Object, ByVal e As System.EventArgs)

      Try
         With _cfg.Fields()
            ' GetState reads SuggestedStockLocationID, not this text, so editing the text marks
            ' the record dirty without changing any state-based permission.
            _cfg.DataBinder.IsDirty = True
            Me.Main_RefreshControlPermissions(UserInteractionType.None, Nothing)

         End With
      Catch ex As Structures.ScreenDataException
         _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "SuggestedParentStockLocationFullNameTextBox_TextChanged")
      Catch ex As Exception
         _cfg.SetAbortAndClose(ex, ,,,, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "SuggestedParentStockLocationFullNameTextBox_TextChanged")
      Finally
         If (_cfg.IsAbortAndClose) Then
            MainForm.ScreenCriticalError(_cfg)
         End If
      End Try


   End Sub

    ''' <summary>
    ''' Together, these two checks clear the module serial on every model change, whether the new
    ''' value is null or set. A serial entered for one model therefore never carries over to
    ''' another.
    ''' </summary>
    Sub [AssetModelIDComboBox_SelectedValueChanged](ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            With _cfg.Fields()
                If .AssetModelIDComboBox.SelectedValue Is Nothing Then
                    .ModuleSerialNoTextBox.Value = Nothing
                End If

                If .AssetModelIDComboBox.SelectedValue.HasValue Then
                    .ModuleSerialNoTextBox.Value = Nothing
                End If

                If .AssetModelIDComboBox.SelectedValue.HasValue Then
                    ' HasModuleSerialNo is read from the selected model and falls back to False
                    ' when no model is selected.
                    .HasModuleSerialNo = GALROREN.Common.Helpers.APSV.DataLayer.AssetModel_SimpleList.Get(.AssetModelIDComboBox.SelectedValue).GetSingleValue(Of Boolean)(Silos.AssetModel_SimpleList.Fields.HASMODULESERIALNO)
                Else
                    .HasModuleSerialNo = False
                End If

                ' Dirty and Save are updated before the custom method runs, so the custom code
                ' sees the record already marked dirty, with the module serial cleared and
                ' HasModuleSerialNo set for the new model.
                _cfg.DataBinder.IsDirty = True
                Me.Main_RefreshControlPermissions(UserInteractionType.None, Nothing)

                ' The custom method receives the original sender and e. Unlike the button
                ' handlers, an exception thrown inside it is caught by the general Catch below and
                ' aborts the screen.
                _cfg.CustomMethodResult = _cfg.CustomMethods.AssetModelIDComboBox_SelectedValueChanged(sender, e)

                ' A custom result flagged as a data exception is rethrown so that it aborts the
                ' screen like any other data failure. A result that only carries a message is
                ' shown and editing continues.
                If (_cfg.CustomMethodResult.IsScreenDataException) Then
                    Throw New Structures.ScreenDataException(_cfg.CustomMethodResult)
                ElseIf (_cfg.CustomMethodResult.HasMessage) Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                End If
            End With
        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "AssetModelIDComboBox_SelectedValueChanged")
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, ,,,, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "AssetModelIDComboBox_SelectedValueChanged")
        Finally
            If (_cfg.IsAbortAndClose) Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The custom validation runs only when the text differs from the last accepted value.
    ''' ResetPrevText then records the current text, so leaving the box again without an edit does
    ''' not repeat the call.
    ''' </summary>
    Sub AssetSerialNoTextBox_Validated(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            With _cfg.Fields()
                If .AssetSerialNoTextBox.HasTextChanged Then
                    ' A result flagged as a data exception is rethrown before ResetPrevText runs,
                    ' so on that path the previous text is not updated and the screen aborts
                    ' instead.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.AssetSerialNoTextBox_Validated(sender, e)

                    If (_cfg.CustomMethodResult.IsScreenDataException) Then
                        Throw New Structures.ScreenDataException(_cfg.CustomMethodResult)
                    ElseIf (_cfg.CustomMethodResult.HasMessage) Then
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    End If

                    ' If the custom method throws instead of returning a result, this reset is
                    ' skipped as well, and the general Catch aborts the screen.
                    .AssetSerialNoTextBox.ResetPrevText()
                End If
            End With
        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "AssetSerialNoTextBox_Validated")
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, ,,,, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "AssetSerialNoTextBox_Validated")
        Finally
            If (_cfg.IsAbortAndClose) Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' This uses the same changed-text gate as the serial box. Validation runs once per edit, not
    ''' once per focus loss.
    ''' </summary>
    Sub ReSortParentStockLocationNameTextBox_Validated(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            With _cfg.Fields()
                ' By this point the cage box's TextChanged handler has already cleared the layer
                ' and re-run RefreshState during typing. This check only decides whether the
                ' custom validation runs on leaving the box.
                If .ReSortParentStockLocationNameTextBox.HasTextChanged Then
                    _cfg.CustomMethodResult = _cfg.CustomMethods.ReSortParentStockLocationNameTextBox_Validated(sender, e)

                    If (_cfg.CustomMethodResult.IsScreenDataException) Then
                        Throw New Structures.ScreenDataException(_cfg.CustomMethodResult)
                    ElseIf (_cfg.CustomMethodResult.HasMessage) Then
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    End If

                    .ReSortParentStockLocationNameTextBox.ResetPrevText()
                End If
            End With
        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "ReSortParentStockLocationNameTextBox_Validated")
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, ,,,, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "ReSortParentStockLocationNameTextBox_Validated")
        Finally
            If (_cfg.IsAbortAndClose) Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub


    ' Public methods

    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

        With _cfg.Fields()

            Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
            Dim isValid As Boolean = True
            Static lastIsDirty As Boolean

            ' Main_IsValid runs on every refresh, and every tracked edit triggers a refresh. Its
            ' checks only read field values and make no data-layer calls, so calling it this often
            ' costs little.
            If Not Main_IsValid() Then
                isValid = False
            End If

            If isDirty <> lastIsDirty Then
                lastIsDirty = isDirty
            End If

            ' For example, dirty and valid gives Enabled. Dirty but missing the stock location
            ' gives SaveDisabled. A clean record gives SaveDisabled even when every rule holds.
            If (isDirty AndAlso isValid) Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.SaveDisabled
            End If

            ' The "&Cancel" caption makes C the Alt mnemonic, matching the Alt+C shortcut in
            ' KeyDown. A clean record gets the default caption back.
            If Not isDirty Then
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel"
            End If
            ' Cancel is always enabled on the modal layer, whatever the dirty or valid state.
            .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
        End With

    End Sub

    ''' <summary>
    ''' This returns False at the first unmet rule. A stock location and an asset serial are always
    ''' required. Every other rule is gated by an Is*Req flag. A null flag in an AndAlso condition
    ''' evaluates as False in an If, so a null flag counts as not required here.
    ''' </summary>
    Public Function Main_IsValid() As Boolean

        With _cfg.Fields()

            If .IsLabelClientReq AndAlso Not .IsLabelClientReq.HasValue Then
                Return False
            End If
            ' The stock location ID is required outright, with no flag. The test is on the ID, not
            ' on the name box filled by StocktakeStockLocationID_TextChanged.
            If Not .StocktakeStockLocationID.HasValue Then
                Return False
            End If
            If .AssetSerialNoTextBox.Value Is Nothing Then
                Return False
            End If
            ' For example, IsBadgeClientReq = True with no badge selected returns False here. With
            ' the flag False or Nothing, this check is skipped and the remaining rules decide.
            If .IsBadgeClientReq AndAlso Not .BadgeClientIDComboBox.SelectedValue.HasValue Then
                Return False
            End If
            If .IsLabelClientReq AndAlso Not .LabelClientIDComboBox.SelectedValue.HasValue Then
                Return False
            End If
            If .IsManufacturerSerialNoReq AndAlso .ManufacturerSerialNoTextBox.Value Is Nothing Then
                Return False
            End If
            If .IsCompositeModuleSerialNoReq AndAlso .ModuleSerialNoTextBox.Value Is Nothing Then
                Return False
            End If
            ' This passes when the photo box is checked or unchecked. Only a null IsChecked fails
            ' it.
            If .IsAllFoundInAssetAudit AndAlso Not .HasStocktakeAssetFileCheckBox.IsChecked.HasValue Then
                Return False
            End If
            ' These two checks share one flag, so with IsStockLayerRequired True both the cage and
            ' the layer must be filled. A cage edit clears the layer, so every new cage needs a
            ' layer entered after it before Save can enable.
            If .IsStockLayerRequired AndAlso .ReSortParentStockLocationNameTextBox.Value Is Nothing Then
                Return False
            End If
            If .IsStockLayerRequired AndAlso .ReSortStockLayerStockLocationNameTextBox.Value Is Nothing Then
                Return False
            End If
            ' The model check runs last. Its flag also sets the model caption in
            ' IsAssetModelReq_TextChanged, so the star and this rule follow the same value.
            If .IsAssetModelReq AndAlso Not .AssetModelIDComboBox.SelectedValue.HasValue Then
                Return False
            End If

            ' Reaching this point means both unconditional rules held and every flagged rule whose
            ' flag is True was satisfied.
            Return True

        End With

    End Function


    ''' <summary>
    ''' The State constructor is positional, so these arguments must stay in the same order as its
    ''' parameters. ExactMatch against True or False treats a null flag as matching neither. For
    ''' example, IsAssetModelReq = Nothing yields False for that argument, so a null flag never
    ''' triggers a "not required" disable rule.
    ''' </summary>
    Protected Function GetState() As State
        ' Every argument is computed from the field bag at the moment of the call, with no
        ' data-layer access, so the state reflects the field values as they stand when
        ' RefreshState runs.
        With _cfg.Fields()
            ' Example for the first gas-regulator argument: IsGasRegulator True,
            ' IsDispatchPalletAssetWithReSort True and a dispatch order UID present gives True
            ' AndAlso (False OrElse False), which is False; without the UID it becomes True. The
            ' second gas-regulator argument adds two conditions, cage text present and
            ' ReSortParentStockLocationName_IsInternal exactly False, so an IsInternal of Nothing
            ' makes it False.
            Return New State(
            Not .StocktakeAssetID.HasValue,
            .StocktakeAssetID.HasValue,
            Not .AssetID.HasValue,
            ExactMatch(.HasStocktakeAssetFileCheckBox.IsChecked, False),
            .StocktakeItemStatusID.HasValue,
            .SuggestedStockLocationID.HasValue,
            ExactMatch(.IsDispatchPalletAssetWithReSort, True),
            (ExactMatch(.IsGasRegulator, True) AndAlso
            ((ExactMatch(.IsDispatchPalletAssetWithReSort, False) OrElse
            Not .DispatchOrderAvailableToProcessByUID.HasValue))),
            (ExactMatch(.IsGasRegulator, True) AndAlso
            (Not .ReSortParentStockLocationNameTextBox.Value Is Nothing AndAlso
            ExactMatch(.ReSortParentStockLocationName_IsInternal, False) AndAlso
            ((ExactMatch(.IsDispatchPalletAssetWithReSort, False) OrElse
            Not .DispatchOrderAvailableToProcessByUID.HasValue)))),
            ExactMatch(.IsInternalStockCageReq, True),
            ExactMatch(.IsAllFoundInAssetAudit, False),
            ExactMatch(.IsAssetModelReq, False),
            ExactMatch(.IsBadgeClientReq, False),
            ExactMatch(.IsCompositeModuleSerialNoReq, False),
            ExactMatch(.IsLabelClientReq, False),
            ExactMatch(.IsManufacturerSerialNoReq, False),
            ExactMatch(.IsStockLayerRequired, False),
            ExactMatch(.IsStockCageAssetWithoutReSort, True))

        End With
    End Function

    ''' <summary>
    ''' Every control's state layer is reset before any rule runs, so the rules below can only
    ''' restrict. Any one matching rule disables a control and none re-enables it, so the order of
    ''' the If blocks for a control does not matter. Nothing takes effect until the
    ''' ApplyPermissionType calls at the end.
    ''' </summary>
    Sub RefreshState()
        Try
            With _cfg.Fields()
                ' The snapshot is taken before any reset, so every rule below reads one consistent
                ' set of flags. A field changed after this point is not seen until the next
                ' RefreshState.
                _currentState = GetState()

                ' Only the controls listed here have their state layer reset and later reapplied.
                ' Any other control keeps whatever state permission it already had.
                .MainSaveButton.ControlPermissions.ResetState()
                .AssetSerialNoTextBox.ControlPermissions.ResetState()
                .BadgeClientIDComboBox.ControlPermissions.ResetState()
                .LabelClientIDComboBox.ControlPermissions.ResetState()
                .ManufacturerIDComboBox.ControlPermissions.ResetState()
                .ManufacturerSerialNoTextBox.ControlPermissions.ResetState()
                .ManufactureYearComboBox.ControlPermissions.ResetState()
                .ModuleSerialNoTextBox.ControlPermissions.ResetState()
                .LayerCountTextBox.ControlPermissions.ResetState()
                .ReSortParentStockLocationNameTextBox.ControlPermissions.ResetState()
                .ReSortStockLayerStockLocationNameTextBox.ControlPermissions.ResetState()
                .SuggestedParentStockLocationFullNameTextBox.ControlPermissions.ResetState()
                .AssetModelIDComboBox.ControlPermissions.ResetState()
                .Main_AddStockLocationButton.ControlPermissions.ResetState()
                .Main_AddPhotoButton.ControlPermissions.ResetState()
                .Main_ViewPhotoButton.ControlPermissions.ResetState()

                ' A new or cleared asset (no AssetID) locks the asset detail fields until an asset
                ' is resolved.
                If Me.CurrentState.HasNoAssetID Then
                    .AssetModelIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                End If
                ' A dispatch-pallet asset with re-sort locks the model and, further down, the
                ' badge, label, manufacturer, manufacturer serial, year and module serial fields.
                If Me.CurrentState.IsDispatchPalletAssetWithReSort Then
                    .AssetModelIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                End If
                If Me.CurrentState.IsNotAssetModelReq Then
                    .AssetModelIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                End If
                ' When IsStockLayerRequired is exactly False, nearly every editable field and the
                ' add-stock-location button are disabled. The asset serial box is the exception.
                If Me.CurrentState.IsNotStockLayerRequired Then
                    .AssetModelIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                End If
                ' The asset serial box is locked only once the stocktake item has a status.
                If Me.CurrentState.HasStocktakeItemStatusID Then
                    .AssetSerialNoTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                End If
                ' The badge combo has four disabling rules. It stays enabled on the state layer
                ' only when none of them match. For example, with AssetID set, no dispatch
                ' re-sort, and IsBadgeClientReq and IsStockLayerRequired both True, it stays
                ' enabled; setting IsBadgeClientReq to False disables it.
                If Me.CurrentState.HasNoAssetID Then
                    .BadgeClientIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                End If
                If Me.CurrentState.IsDispatchPalletAssetWithReSort Then
                    .BadgeClientIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                End If
                If Me.CurrentState.IsNotBadgeClientReq Then
                    .BadgeClientIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                End If
                If Me.CurrentState.IsNotStockLayerRequired Then
                    .BadgeClientIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                End If
                If Me.CurrentState.HasNoAssetID Then
                    .LabelClientIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                End If
                If Me.CurrentState.IsDispatchPalletAssetWithReSort Then
                    .LabelClientIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                End If
                If Me.CurrentState.IsNotLabelClientReq Then
                    .LabelClientIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                End If
                If Me.CurrentState.IsNotStockLayerRequired Then
                    .LabelClientIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                End If
                ' The manufacturer and year combos have no not-required rule of their own. Only
                ' the missing-asset, dispatch and stock-layer rules apply to them.
                If Me.CurrentState.HasNoAssetID Then
                    .ManufacturerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                End If
                If Me.CurrentState.IsDispatchPalletAssetWithReSort Then
                    .ManufacturerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                End If
                If Me.CurrentState.IsNotStockLayerRequired Then
                    .ManufacturerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                End If
                If Me.CurrentState.HasNoAssetID Then
                    .ManufacturerSerialNoTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                End If
                If Me.CurrentState.IsDispatchPalletAssetWithReSort Then
                    .ManufacturerSerialNoTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                End If
                If Me.CurrentState.IsNotManufacturerSerialNoReq Then
                    .ManufacturerSerialNoTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                End If
                If Me.CurrentState.IsNotStockLayerRequired Then
                    .ManufacturerSerialNoTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                End If
                If Me.CurrentState.HasNoAssetID Then
                    .ManufactureYearComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                End If
                If Me.CurrentState.IsDispatchPalletAssetWithReSort Then
                    .ManufactureYearComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                End If
                If Me.CurrentState.IsNotStockLayerRequired Then
                    .ManufactureYearComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                End If
                If Me.CurrentState.HasNoAssetID Then
                    .ModuleSerialNoTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                End If
                If Me.CurrentState.IsDispatchPalletAssetWithReSort Then
                    .ModuleSerialNoTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                End If
                If Me.CurrentState.IsNotCompositeModuleSerialNoReq Then
                    .ModuleSerialNoTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                End If
                If Me.CurrentState.IsNotStockLayerRequired Then
                    .ModuleSerialNoTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                End If
                ' The layer count box has its own extra rules: it also locks when a suggested
                ' stock location exists, for a gas regulator in the non-dispatch-layer case, and
                ' when an internal stock cage is required.
                If Me.CurrentState.HasNoAssetID Then
                    .LayerCountTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                End If
                If Me.CurrentState.HasSuggestedStockLocationID Then
                    .LayerCountTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                End If
                ' This flag is true for a gas regulator that is either not a dispatch-pallet
                ' re-sort or has no dispatch order UID.
                If Me.CurrentState.IsGasRegulatorAndNotForDispatchLayer Then
                    .LayerCountTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                End If
                If Me.CurrentState.IsInternalStockCageReq Then
                    .LayerCountTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                End If
                If Me.CurrentState.IsNotStockLayerRequired Then
                    .LayerCountTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                End If
                ' The re-sort cage box does not use the dispatch flag. It locks for a missing
                ' asset, for an explicitly not-required stock layer, or for a stock-cage asset
                ' without re-sort.
                If Me.CurrentState.HasNoAssetID Then
                    .ReSortParentStockLocationNameTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                End If
                If Me.CurrentState.IsNotStockLayerRequired Then
                    .ReSortParentStockLocationNameTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                End If
                If Me.CurrentState.IsStockCageAssetWithoutReSort Then
                    .ReSortParentStockLocationNameTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                End If
                ' The layer box has no IsStockCageAssetWithoutReSort rule, so its state layer can
                ' stay enabled while the cage box above is locked.
                If Me.CurrentState.HasNoAssetID Then
                    .ReSortStockLayerStockLocationNameTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                End If
                ' This flag also requires cage text to be present and the cage to be marked
                ' exactly as not internal.
                If Me.CurrentState.IsGasRegulatorAndNotReSortParentStockLocationName_IsInternal Then
                    .ReSortStockLayerStockLocationNameTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                End If
                If Me.CurrentState.IsNotStockLayerRequired Then
                    .ReSortStockLayerStockLocationNameTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                End If
                ' The suggested-location box uses the same rules as the layer count box, except
                ' the gas-regulator rule.
                If Me.CurrentState.HasNoAssetID Then
                    .SuggestedParentStockLocationFullNameTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                End If
                If Me.CurrentState.HasSuggestedStockLocationID Then
                    .SuggestedParentStockLocationFullNameTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                End If
                If Me.CurrentState.IsInternalStockCageReq Then
                    .SuggestedParentStockLocationFullNameTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                End If
                If Me.CurrentState.IsNotStockLayerRequired Then
                    .SuggestedParentStockLocationFullNameTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                End If
                ' Buttons are restricted with SaveDisabled, while the data fields above use
                ' Disabled.
                If Me.CurrentState.HasNoAssetID Then
                    .Main_AddStockLocationButton.ControlPermissions.StatePermissionType = Security.PermissionType.SaveDisabled
                End If
                If Me.CurrentState.HasSuggestedStockLocationID Then
                    .Main_AddStockLocationButton.ControlPermissions.StatePermissionType = Security.PermissionType.SaveDisabled
                End If
                If Me.CurrentState.IsInternalStockCageReq Then
                    .Main_AddStockLocationButton.ControlPermissions.StatePermissionType = Security.PermissionType.SaveDisabled
                End If
                If Me.CurrentState.IsNotStockLayerRequired Then
                    .Main_AddStockLocationButton.ControlPermissions.StatePermissionType = Security.PermissionType.SaveDisabled
                End If
                ' The add-photo button has a single rule. The view button below adds the photo
                ' check-box rule, so viewing needs the audit flag not exactly False and the box
                ' not exactly unchecked.
                If Me.CurrentState.IsNotAllFoundInAssetAudit Then
                    .Main_AddPhotoButton.ControlPermissions.StatePermissionType = Security.PermissionType.SaveDisabled
                End If
                If Me.CurrentState.HasNoStocktakeAssetFile Then
                    .Main_ViewPhotoButton.ControlPermissions.StatePermissionType = Security.PermissionType.SaveDisabled
                End If
                If Me.CurrentState.IsNotAllFoundInAssetAudit Then
                    .Main_ViewPhotoButton.ControlPermissions.StatePermissionType = Security.PermissionType.SaveDisabled
                End If

                ' The apply list holds the same controls as the reset list. The only difference is
                ' order: Save moves from first to last.
                .AssetSerialNoTextBox.ControlPermissions.ApplyPermissionType()
                .BadgeClientIDComboBox.ControlPermissions.ApplyPermissionType()
                .LabelClientIDComboBox.ControlPermissions.ApplyPermissionType()
                .ManufacturerIDComboBox.ControlPermissions.ApplyPermissionType()
                .ManufacturerSerialNoTextBox.ControlPermissions.ApplyPermissionType()
                .ManufactureYearComboBox.ControlPermissions.ApplyPermissionType()
                .ModuleSerialNoTextBox.ControlPermissions.ApplyPermissionType()
                .LayerCountTextBox.ControlPermissions.ApplyPermissionType()
                .ReSortParentStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
                .ReSortStockLayerStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
                .SuggestedParentStockLocationFullNameTextBox.ControlPermissions.ApplyPermissionType()
                .AssetModelIDComboBox.ControlPermissions.ApplyPermissionType()
                .Main_AddStockLocationButton.ControlPermissions.ApplyPermissionType()
                .Main_AddPhotoButton.ControlPermissions.ApplyPermissionType()
                .Main_ViewPhotoButton.ControlPermissions.ApplyPermissionType()

                ' The save button's state layer was reset but no rule here sets it. It is applied
                ' last, after every field.
                .MainSaveButton.ControlPermissions.ApplyPermissionType()

            End With
        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "RefreshState")
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, ,,,, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "RefreshState")
        Finally
            ' RefreshState is also called from other handlers. After this Finally raises
            ' ScreenCriticalError, the calling handler's Finally reads the same shared abort flag.
            If (_cfg.IsAbortAndClose) Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
    ' Generic Business Logic

    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        ' isValid stays True, so only the save result decides the branches below.
        Dim isSaved As Boolean = True
        Dim isValid As Boolean = True

        ' This repeats the gate in KeyDown, so a direct button click is checked the same way. A
        ' button that is not Enabled leaves the record untouched and runs no custom method.
        If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then

            ' If Main_PreSave returns False, nothing else in this method runs: no save, no
            ' post-save custom method and no refresh.
            If _cfg.DataBinder.Main_PreSave() Then

                'SAVE MAIN DATA
                isSaved = _cfg.DataBinder.Main_Save()


                If (isSaved And isValid) Then
                    ' Setting DialogResult on a form shown modally closes it in WinForms, which is
                    ' how a close-on-save screen ends after a successful save.
                    If _cfg.IsCloseOnSave Then
                        _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
                    Else
                        ' Without reset-on-save, the screen refreshes here, before Main_PostSave.
                        ' With reset-on-save, the refresh waits until after it. For example,
                        ' IsCloseOnSave False and IsResetOnSave False refreshes here, while
                        ' IsCloseOnSave False and IsResetOnSave True refreshes after the post-save
                        ' step.
                        If Not _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False
                            _cfg.Refresh()
                        End If
                    End If
                End If

                Try
                    ' Main_PostSave runs even when Main_Save returned False and receives that
                    ' result. If it throws, the error is only logged and the sub exits, so the
                    ' reset-on-save refresh below is skipped.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PostSave(sender, e, isSaved)

                    If (_cfg.CustomMethodResult.HasMessage) Then
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    End If
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StocktakeAsset\StocktakeAsset.Editor\BusinessLogic.vb", "MainSaveButton_Click")
                    Exit Sub
                End Try

                ' This second check reads only IsResetOnSave. With IsCloseOnSave and IsResetOnSave
                ' both True, the refresh still runs after DialogResult has been set to OK.
                If (isSaved And isValid) Then
                    If _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Cancel sets the Cancel result and closes the dialog whether or not the record is dirty.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg.Fields()
            ' KeyDown calls this method with Nothing for sender and e, which it never reads, so
            ' the shortcut and a real click behave the same.
            _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
            _cfg.DialogForm.Close()
        End With
    End Sub

    ''' <summary>
    ''' Each status box is first reset to the default fore colour and the background from
    ''' TrafficLightBGColour(12). A cleared traffic-light ID therefore never leaves the previous
    ''' colours showing.
    ''' </summary>
    Friend Sub ApplyTrafficLight()
        With _cfg.Fields()
            .AssetStatusNameTextBox.ForeColor = Nothing
            .AssetStatusNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(12)
            ' AssetStatusTrafficLightID is set by AssetStatusID_TextChanged, which does not call
            ' this method, so the new colours appear only when ApplyTrafficLight is next called.
            ' The ID goes unchanged to both colour functions, with no range check here.
            If .AssetStatusTrafficLightID.HasValue Then
                .AssetStatusNameTextBox.ForeColor = TrafficLightHelper.TrafficLightFGColour(.AssetStatusTrafficLightID.Value)
                .AssetStatusNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(.AssetStatusTrafficLightID.Value)
            End If
            ' Permissions are re-applied after the colour change for each box.
            .AssetStatusNameTextBox.ControlPermissions.ApplyPermissionType()

            .WorkflowTypeNameTextBox.ForeColor = Nothing
            .WorkflowTypeNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(12)
            ' No handler in this class sets WorkflowTypeTrafficlightID, so this box is coloured
            ' from whatever value the field bag holds when this method runs.
            If .WorkflowTypeTrafficlightID.HasValue Then
                .WorkflowTypeNameTextBox.ForeColor = TrafficLightHelper.TrafficLightFGColour(.WorkflowTypeTrafficlightID.Value)
                .WorkflowTypeNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(.WorkflowTypeTrafficlightID.Value)
            End If
            .WorkflowTypeNameTextBox.ControlPermissions.ApplyPermissionType()

            .StocktakeItemStatusNameTextBox.ForeColor = Nothing
            .StocktakeItemStatusNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(12)
            ' StocktakeItemStatusTrafficLightID comes from StocktakeItemStatusID_TextChanged,
            ' which stores the ID but does not repaint. As with the other two boxes, the colours
            ' follow that ID only once this method runs.
            If .StocktakeItemStatusTrafficLightID.HasValue Then
                .StocktakeItemStatusNameTextBox.ForeColor = TrafficLightHelper.TrafficLightFGColour(.StocktakeItemStatusTrafficLightID.Value)
                .StocktakeItemStatusNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(.StocktakeItemStatusTrafficLightID.Value)
            End If
            .StocktakeItemStatusNameTextBox.ControlPermissions.ApplyPermissionType()

        End With

    End Sub

End Class

End Namespace
