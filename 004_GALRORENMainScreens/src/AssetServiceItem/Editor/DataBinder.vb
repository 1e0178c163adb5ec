' Moves one asset service item record between the data layer and the editor's fields.
' RefreshControls resets fields on the first run, has LoadScreenData put the record into the
' shared SCREENDATA cache by ID, and then copies each column into flags on _cfg.Fields or into
' controls. It also fills the two answer combo boxes from their lookup lists. Main_Save sends the
' control values back, keeps the returned ID and reports failures. Main_PreSave shows any
' collected error messages in one dialog and returns whether there were none. IsDirty is cleared
' after each load and each successful save.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports GALROREN.Common.Extensions_and_Helpers.List
Imports GALROREN.Common.Helpers.APSV.DataLayer
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Enums

Namespace AssetServiceItem.Editor

	Public Class DataBinder

#Region " Contructor / Destructor "

		''' <summary>
		''' Every method here reads or writes through this configuration: its Fields,
		''' SpawnParameters, CustomMethods and status flags.
		''' </summary>
		Public Sub New(configuration As Configuration)
			_cfg = configuration
			IsDirty = False
		End Sub

#End Region

#Region " Privates "

		Private ReadOnly _cfg As Configuration

#End Region

#Region " IsDirty "

		''' <summary>
		''' Only False is ever assigned in this class: at construction, at the end of a refresh and
		''' after a successful save.
		''' </summary>
		Public Property IsDirty As Boolean = False

#End Region

#Region " LoadScreenData "

		''' <summary>
		''' Fills SCREENDATA.CacheItem, which RefreshControls reads right after calling this. With
		''' no record ID the cache is set to Nothing, so every later read must be guarded by
		''' AssetServiceItemID.HasValue.
		''' </summary>
		Private Sub LoadScreenData()

			With _cfg.Fields

				'Load the actual screen data
				If .AssetServiceItemID.HasValue Then

					' Fetches the single record for the current ID from the data layer.
					Dim CI As CacheItem = APSV.DataLayer.AssetServiceItem.Get(.AssetServiceItemID)

					' A failed fetch throws, and the True passed on the next throw marks the other
					' case: a fetch that succeeded but did not return exactly one row.
					If Not CI.Success Then
						Throw New ScreenDataException(CI)
					ElseIf Not CI.IsSingleRow Then
						Throw New ScreenDataException(CI, True)
					End If

					SCREENDATA.CacheItem = CI

				Else
					' Clearing the cache stops a record from an earlier refresh being kept when no
					' ID is set.
					SCREENDATA.CacheItem = Nothing
				End If


			End With


		End Sub

#End Region

#Region " RefreshControls "

		''' <summary>
		''' Loads the current record onto the screen. It is called again for each refresh, and the
		''' first-run block only runs while _cfg.IsInitialised is False.
		''' </summary>
		Public Sub RefreshControls()

			With _cfg.Fields

				' Suppression is raised for the whole refresh and lowered again in Finally. An
				' exception from a lookup or the data layer therefore cannot leave it raised.
				WFSV.IsSuppressEvents = True
				Try


				'===============================================================================================================================
				'IMPORTANT NOTE:
				'	- Value Changed events may fire off any code you place in this method. (Including things like enable/disable code)
				'		- This may be the case even if the value hasn't technically changed. 
				'			* This code only tries to set the controls value; it doesn't know if the control was already set to the same value. (Which is often fine).
				'			* Many of our controls are locked down due to their parent controls values.
				'			* If the code is changed/moved to a different behaviour - then again is fine. ---
				'				* EXCEPT - IF YOU MOVE IT DOWN PAST THE SUPPRESS EVENTS AREA - See Note A (just below)
				'		- In short - make sure you don't set controls to the same value expecting them to stay locked.
				'	
				'					Note A:
				'	- IF YOU MOVE THE AREA BELOW SuppressEvents = false - THEN IT MUST BE THE FIRST THING BEFORE SuppressEvents = false
				'	 				* This is because all control values are cleared ON CONTROL LOCK - so if other code enables first
				'									then they get cleared later.
				'===============================================================================================================================

				' THIS IS WHERE WE INITIALIZE CONTROLS THAT ARE NOT INITIALIZED FROM A DATABASE OR SPINNER CONTROL

				If Not _cfg.IsInitialised Then

					' On the first refresh every flag and control is set to Nothing or False. The
					' ID from SpawnParameters is then the only state carried into the load.
					.AssetSerialNo = Nothing
					.AssetServiceItemID = Nothing
					.CompositeTrafficLightID = Nothing
					.HasSoftwareCode = False
					.IsAllSIMRecoveryOrReplacement = False
					.IsAutoDestructionApprovedOnCriticalFail = False
					.IsCannibaliseParts = False
					.IsCannibalisePartsReq = False
					.IsCompositeCriticalFail = False
					.IsCriticalFail = False
					.IsDestructionApproved = False
					.IsDispatchApproved = False
					.IsFail = False
					.IsNotSIMRecoveryOrReplacement = False
					.IsPass = False
					.IsProcessed = False
					.IsProcessingLocked = False
					.IsRepairable = False
					.IsSIMIMEINoReq = False
					.IsTestResultDiff = False
					.IsTransferred = False
					.NextAssetServiceItemID = Nothing
					.PrevAssetServiceItemID = Nothing
					.SalesOrderID = Nothing
					.SalesOrderLineID = Nothing
					.ServiceItemID = Nothing
					.SubsequentProcessedItemCount = Nothing
					.AssetServiceItemStatusNameTextBox.Value = Nothing
					.CannibalisePartsYNAnswerIDComboBox.SelectedValue = Nothing
					.CompositeFailureCodeTextBox.Value = Nothing
					.NotesTextBox.Value = Nothing
					.PostTestResultTextTextBox.Value = Nothing
					.PreTestResultTextTextBox.Value = Nothing
					.RepairSuccessYNAnswerIDComboBox.SelectedValue = Nothing
					.ServiceItemFullNameTextBox.Value = Nothing
					.SIMIMEINoTextBox.Value = Nothing
					.SoftwareCodeTextBox.Value = Nothing

					'Set our spawnparameters
					.AssetServiceItemID = _cfg.SpawnParameters.AssetServiceItemID
				End If


				'Always load our data
				LoadScreenData()

				' If the configuration asks to abort, the refresh stops before any cached value is
				' read into the fields.
				If _cfg.IsAbortAndClose Then
					WFSV.IsSuppressEvents = False
					Exit Sub
				End If

				' Every read is guarded by the ID because the cache is Nothing without one. With
				' no ID, each field keeps the value it already had.
				If .AssetServiceItemID.HasValue Then .AssetSerialNo = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.AssetServiceItem.Fields.ASSETSERIALNO, True)
				If .AssetServiceItemID.HasValue Then .CompositeTrafficLightID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.AssetServiceItem.Fields.COMPOSITETRAFFICLIGHTID, True)
				' The column is read as Boolean and widened to Boolean? to fit the field.
				If .AssetServiceItemID.HasValue Then .HasSoftwareCode = CType(SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.AssetServiceItem.Fields.HASSOFTWARECODE, True), Boolean?)
				If .AssetServiceItemID.HasValue Then .IsAllSIMRecoveryOrReplacement = CType(SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.AssetServiceItem.Fields.ISALLSIMRECOVERYORREPLACEMENT, True), Boolean?)
				If .AssetServiceItemID.HasValue Then .IsAutoDestructionApprovedOnCriticalFail = CType(SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.AssetServiceItem.Fields.ISAUTODESTRUCTIONAPPROVEDONCRITICALFAIL, True), Boolean?)
				If .AssetServiceItemID.HasValue Then .IsCannibaliseParts = CType(SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.AssetServiceItem.Fields.ISCANNIBALISEPARTS, True), Boolean?)
				If .AssetServiceItemID.HasValue Then .IsCannibalisePartsReq = CType(SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.AssetServiceItem.Fields.ISCANNIBALISEPARTSREQ, True), Boolean?)
				' The asterisk marks the combo box as required when the record says
				' cannibalisation is needed. False, including the first-run default when there is
				' no record, gives the plain caption.
				Select Case .IsCannibalisePartsReq
					Case True : .CannibalisePartsYNAnswerIDComboBox_Label.Caption = "Cannibalise Parts?: *"
					Case Else : .CannibalisePartsYNAnswerIDComboBox_Label.Caption = "Cannibalise Parts?: "
				End Select
				If .AssetServiceItemID.HasValue Then .IsCompositeCriticalFail = CType(SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.AssetServiceItem.Fields.ISCOMPOSITECRITICALFAIL, True), Boolean?)
				If .AssetServiceItemID.HasValue Then .IsCriticalFail = CType(SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.AssetServiceItem.Fields.ISCRITICALFAIL, True), Boolean?)
				If .AssetServiceItemID.HasValue Then .IsDestructionApproved = CType(SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.AssetServiceItem.Fields.ISDESTRUCTIONAPPROVED, True), Boolean?)
				If .AssetServiceItemID.HasValue Then .IsDispatchApproved = CType(SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.AssetServiceItem.Fields.ISDISPATCHAPPROVED, True), Boolean?)
				If .AssetServiceItemID.HasValue Then .IsFail = CType(SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.AssetServiceItem.Fields.ISFAIL, True), Boolean?)
				If .AssetServiceItemID.HasValue Then .IsNotSIMRecoveryOrReplacement = CType(SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.AssetServiceItem.Fields.ISNOTSIMRECOVERYORREPLACEMENT, True), Boolean?)
				If .AssetServiceItemID.HasValue Then .IsPass = CType(SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.AssetServiceItem.Fields.ISPASS, True), Boolean?)
				If .AssetServiceItemID.HasValue Then .IsProcessed = CType(SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.AssetServiceItem.Fields.ISPROCESSED, True), Boolean?)
				If .AssetServiceItemID.HasValue Then .IsProcessingLocked = CType(SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.AssetServiceItem.Fields.ISPROCESSINGLOCKED, True), Boolean?)
				If .AssetServiceItemID.HasValue Then .IsRepairable = CType(SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.AssetServiceItem.Fields.ISREPAIRABLE, True), Boolean?)
				If .AssetServiceItemID.HasValue Then .IsSIMIMEINoReq = CType(SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.AssetServiceItem.Fields.ISSIMIMEINOREQ, True), Boolean?)
				' Same rule as the cannibalise caption: the asterisk appears only when the record
				' requires a SIM IMEI number.
				Select Case .IsSIMIMEINoReq
					Case True : .SIMIMEINoTextBox_Label.Caption = "SIM IMEI No: *"
					Case Else : .SIMIMEINoTextBox_Label.Caption = "SIM IMEI No: "
				End Select
				If .AssetServiceItemID.HasValue Then .IsTestResultDiff = CType(SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.AssetServiceItem.Fields.ISTESTRESULTDIFF, True), Boolean?)
				If .AssetServiceItemID.HasValue Then .IsTransferred = CType(SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.AssetServiceItem.Fields.ISTRANSFERRED, True), Boolean?)
				' The neighbouring record IDs are read as Integer?, so a missing neighbour can be
				' held as Nothing.
				If .AssetServiceItemID.HasValue Then .NextAssetServiceItemID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.AssetServiceItem.Fields.NEXTASSETSERVICEITEMID, True)
				If .AssetServiceItemID.HasValue Then .PrevAssetServiceItemID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.AssetServiceItem.Fields.PREVASSETSERVICEITEMID, True)
				If .AssetServiceItemID.HasValue Then .SalesOrderID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.AssetServiceItem.Fields.SALESORDERID, True)
				If .AssetServiceItemID.HasValue Then .SalesOrderLineID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.AssetServiceItem.Fields.SALESORDERLINEID, True)
				If .AssetServiceItemID.HasValue Then .ServiceItemID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.AssetServiceItem.Fields.SERVICEITEMID, True)
				If .AssetServiceItemID.HasValue Then .SubsequentProcessedItemCount = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.AssetServiceItem.Fields.SUBSEQUENTPROCESSEDITEMCOUNT, True)
				If .AssetServiceItemID.HasValue Then .AssetServiceItemStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.AssetServiceItem.Fields.ASSETSERVICEITEMSTATUSNAME, True)

				' The yes/no lookup is fetched on every refresh. A failed fetch throws and leaves
				' through Finally.
				SCREENDATA.CannibalisePartsYNAnswerIDComboBox_CACHEITEM = APSV.DataLayer.YNAnswer_YesNo.Get()
				If Not SCREENDATA.CannibalisePartsYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.CannibalisePartsYNAnswerIDComboBox_CACHEITEM)
				' The list is bound before SelectedValue is set on the next line, because a
				' selected value can only match an item already in the list.
				.CannibalisePartsYNAnswerIDComboBox.Initialize(SCREENDATA.CannibalisePartsYNAnswerIDComboBox_CACHEITEM.Data, YNAnswer_YesNo.Fields.YNANSWERID, YNAnswer_YesNo.Fields.YNANSWERNAME)
				If .AssetServiceItemID.HasValue Then .CannibalisePartsYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.AssetServiceItem.Fields.CANNIBALISEPARTSYNANSWERID, True)
				If .AssetServiceItemID.HasValue Then .CompositeFailureCodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.AssetServiceItem.Fields.COMPOSITEFAILURECODE, True)
				' This runs only with no record ID and a value still in the box. The first refresh
				' has just set the box to Nothing, so it applies only to later refreshes.
				' CalcProcessed is then run on the box, and any user message in its result is
				' shown in an OK box.
				If Not .AssetServiceItemID.HasValue AndAlso .CompositeFailureCodeTextBox.Value IsNot Nothing Then
					_cfg.CustomMethodResult = _cfg.CustomMethods.CalcProcessed(.CompositeFailureCodeTextBox)
					If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
				End If
				If .AssetServiceItemID.HasValue Then .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.AssetServiceItem.Fields.NOTES, True)
				If .AssetServiceItemID.HasValue Then .PostTestResultTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.AssetServiceItem.Fields.POSTTESTRESULTTEXT, True)
				' Same rule as the failure code box, applied to the post-test text.
				If Not .AssetServiceItemID.HasValue AndAlso .PostTestResultTextTextBox.Value IsNot Nothing Then
					_cfg.CustomMethodResult = _cfg.CustomMethods.CalcProcessed(.PostTestResultTextTextBox)
					If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
				End If
				If .AssetServiceItemID.HasValue Then .PreTestResultTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.AssetServiceItem.Fields.PRETESTRESULTTEXT, True)
				' Same rule again, for the pre-test text.
				If Not .AssetServiceItemID.HasValue AndAlso .PreTestResultTextTextBox.Value IsNot Nothing Then
					_cfg.CustomMethodResult = _cfg.CustomMethods.CalcProcessed(.PreTestResultTextTextBox)
					If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
				End If

				' The repair success box uses the pass/fail lookup rather than yes/no, and it is
				' bound before its value is set for the same reason.
				SCREENDATA.RepairSuccessYNAnswerIDComboBox_CACHEITEM = APSV.DataLayer.YNAnswer_PassFail.Get()
				If Not SCREENDATA.RepairSuccessYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.RepairSuccessYNAnswerIDComboBox_CACHEITEM)
				.RepairSuccessYNAnswerIDComboBox.Initialize(SCREENDATA.RepairSuccessYNAnswerIDComboBox_CACHEITEM.Data, YNAnswer_PassFail.Fields.YNANSWERID, YNAnswer_PassFail.Fields.YNANSWERNAME)
				If .AssetServiceItemID.HasValue Then .RepairSuccessYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.AssetServiceItem.Fields.REPAIRSUCCESSYNANSWERID, True)
				If .AssetServiceItemID.HasValue Then .ServiceItemFullNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.AssetServiceItem.Fields.SERVICEITEMFULLNAME, True)
				If .AssetServiceItemID.HasValue Then .SIMIMEINoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.AssetServiceItem.Fields.SIMIMEINO, True)
				If .AssetServiceItemID.HasValue Then .SoftwareCodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.AssetServiceItem.Fields.SOFTWARECODE, True)

				WFSV.IsSuppressEvents = False
				' Reset after all the writes, so values loaded from the record do not count as
				' user edits.
				IsDirty = False
				Finally
					' Runs on every exit path: normal completion, the abort exit and any
					' exception.
					WFSV.IsSuppressEvents = False
				End Try

			End With

		End Sub

#End Region

#Region " SetControlInitialValues (Called Once Only) "

		Public Sub SetControlInitialValues()

		End Sub

#End Region

#Region " GetScreenSubTitle "

		''' <summary>
		''' Returns the serial number loaded with the record. It is Nothing after first-run clearing
		''' when no record has been loaded.
		''' </summary>
		Public Function GetScreenSubTitle() As String
			With _cfg.Fields

				Return .AssetSerialNo

			End With
		End Function


#End Region

#Region " Main PreSave/Save "

		''' <summary>
		''' Returns True when no errors were collected. Otherwise the errors are shown in one OK
		''' box, one per line.
		''' </summary>
		Public Function Main_PreSave() As Boolean

			With _cfg.Fields

				Dim ErrList As New List(Of String)

				If ErrList.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, ErrList))

				Return ErrList.Count = 0
			End With

		End Function

		''' <summary>
		''' Returns whether the data layer accepted the save.
		''' </summary>
		Public Function Main_Save() As Boolean

			With _cfg.Fields

				' The current ID is passed as it stands and may be Nothing. The last argument is
				' always Nothing.
				Dim CP As ProcResult = APSV.DataLayer.AssetServiceItem.Save(.AssetServiceItemID, .NotesTextBox.Value, .RepairSuccessYNAnswerIDComboBox.SelectedValue, .SoftwareCodeTextBox.Value, .PostTestResultTextTextBox.Value, .PreTestResultTextTextBox.Value, .CompositeFailureCodeTextBox.Value, .CannibalisePartsYNAnswerIDComboBox.SelectedValue, .SIMIMEINoTextBox.Value, Nothing)

				If CP.Success Then
					' Keeping the returned ID means the next save from this screen sends it
					' instead of the earlier value.
					.AssetServiceItemID = CP.ReturnValue
					IsDirty = False

				ElseIf CP.IsNotValidation Then
					MainForm.LogScreenProcResultError(CP)
					MessageBoxHelper.ShowOK(CP.UserErrorMessage())
				Else
					MessageBoxHelper.ShowOK(CP.UserErrorMessage())
				End If

				' Copied whether or not the save succeeded, so a caller can see a row version
				' conflict after a failure.
				_cfg.HasRowVersionValidation = CP.HasRowVersionValidation

				Return CP.Success
			End With
		End Function

#End Region

	End Class

End Namespace
