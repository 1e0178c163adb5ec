' Drives an editor screen for a service item failure category record, reading and writing every
' value through the field set held in _cfg. RefreshControls first calls LoadScreenData to fetch
' the record into SCREENDATA.CacheItem, then fills each control. It uses the loaded row when an ID
' exists, and otherwise uses defaults and values looked up from the service item, service contract
' and selected combo entries. Main_PreSave validates, Main_Save writes the values back and keeps
' the returned ID, and Delete removes the record, with IsDirty tracking unsaved changes.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.CheckBoxes

Namespace ServiceItemFailureCategory.Editor

	Public Class DataBinder

		''' <summary>
		''' Shared with the screen: holds the controls and values in Fields, the SpawnParameters,
		''' and the IsInitialised, IsAbortAndClose and HasRowVersionValidation flags that the
		''' methods below read or set.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		Public Sub New(configuration As Configuration)
			_cfg = configuration
			Me.IsDirty = False

		End Sub


		''' <summary>
		''' Loads the record only when an ID is set. A failed fetch throws a ScreenDataException,
		''' and a result that is not a single row throws one with the extra True argument.
		''' </summary>
		Private Sub LoadScreenData()

			With _cfg.Fields
				If .ServiceItemFailureCategoryID IsNot Nothing Then
					Dim screenCacheItem 			As CacheItem 			= APSV.DataLayer.ServiceItemFailureCategory.[Get](.ServiceItemFailureCategoryID)
					If Not screenCacheItem.Success Then Throw New ScreenDataException(screenCacheItem)
					If Not screenCacheItem.IsSingleRow Then Throw New ScreenDataException(screenCacheItem, True)
					SCREENDATA.CacheItem = screenCacheItem
				Else
					' Cleared so a screen with no ID never reads a row left over from an earlier
					' load.
					SCREENDATA.CacheItem = Nothing
				End If
			End With

		End Sub

		''' <summary>
		''' Works in two modes. With an ID, each value comes from the loaded row. Without one,
		''' defaults apply only before the screen is initialised, and the derived values are looked
		''' up. For example, a new record spawned with ServiceItemID 7 takes its contract, name and
		''' type from service item 7.
		''' </summary>
		Public Sub RefreshControls()

			With _cfg.Fields
				' Handlers stay silent while controls are filled; the Finally turns events back on
				' even if a ScreenDataException is thrown.
				WFSV.IsSuppressEvents = True
				Try

				' Runs only on the first refresh, so later refreshes of an unsaved record keep
				' what the user entered.
				If Not _cfg.IsInitialised Then
					.ServiceItemFailureCategoryID = Nothing
					.ServiceItemID = Nothing
					.FailureTypeIDComboBox.SelectedValue = Nothing
					.IsActiveCheckBox.IsChecked = False
					.IsRepairableCheckBox.IsChecked = False
					.IsWarrantyCheckBox.IsChecked = False
					.WarrantyYearTextBox.Value = Nothing
					.ServiceContractID = Nothing
					.ServiceItemFullName = Nothing
					.ServiceItemTypeID = Nothing
					.IsPhotoReqOnNonRepairableFailureCheckBox.IsChecked = False
					.HasProcessedAssetServiceItem = False
					.FailureCategoryIDComboBox.SelectedValue = Nothing
					.IsInvoiceAsMajorRepairCheckBox.IsChecked = False
					.IsInvoiceAsPaintRepairBossCheckBox.IsChecked = False
					.IsInvoiceAsPaintRepairCannisterCheckBox.IsChecked = False

					' Set after the reset so the reset cannot wipe it, and before LoadScreenData,
					' which reads it.
					.ServiceItemFailureCategoryID = _cfg.SpawnParameters.ServiceItemFailureCategoryID
				End If

				LoadScreenData()

				' The Finally below restores events on an early exit too.
				If _cfg.IsAbortAndClose Then
					Exit Sub
				End If

				If .ServiceItemFailureCategoryID IsNot Nothing Then .ServiceItemID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ServiceItemFailureCategory.Fields.SERVICEITEMID)
				' A new record takes its service item from the spawn parameters, but only on the
				' first refresh.
				If .ServiceItemFailureCategoryID Is Nothing AndAlso Not _cfg.IsInitialised Then .ServiceItemID = _cfg.SpawnParameters.ServiceItemID

				SCREENDATA.FailureTypeIDComboBox_CACHEITEM = APSV.DataLayer.FailureType.Get(Nothing)
				If Not SCREENDATA.FailureTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.FailureTypeIDComboBox_CACHEITEM)
				' The combo is filled before the next line assigns its selected value.
				.FailureTypeIDComboBox.Initialize(SCREENDATA.FailureTypeIDComboBox_CACHEITEM.Data, Silos.FailureType.Fields.FAILURETYPEID, Silos.FailureType.Fields.FAILURETYPENAME)
				If .ServiceItemFailureCategoryID IsNot Nothing Then .FailureTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ServiceItemFailureCategory.Fields.FAILURETYPEID)
				If .ServiceItemFailureCategoryID IsNot Nothing Then .IsActiveCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceItemFailureCategory.Fields.ISACTIVE)
				If .ServiceItemFailureCategoryID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsActiveCheckBox.IsChecked = True
				If .ServiceItemFailureCategoryID IsNot Nothing Then .IsRepairableCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceItemFailureCategory.Fields.ISREPAIRABLE)
				If .ServiceItemFailureCategoryID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsRepairableCheckBox.IsChecked = False
				If .ServiceItemFailureCategoryID IsNot Nothing Then .IsWarrantyCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceItemFailureCategory.Fields.ISWARRANTY)
				If .ServiceItemFailureCategoryID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsWarrantyCheckBox.IsChecked = False
				' The asterisk follows the warranty checkbox after it has been loaded or
				' defaulted.
				If .IsWarrantyCheckBox.IsChecked Then
					.WarrantyYearTextBox_Label.Caption = "Warranty Years: *"
				Else
					.WarrantyYearTextBox_Label.Caption = "Warranty Years: "
				End If
				If .ServiceItemFailureCategoryID IsNot Nothing Then .WarrantyYearTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ServiceItemFailureCategory.Fields.WARRANTYYEAR)
				If .ServiceItemFailureCategoryID IsNot Nothing Then .ServiceContractID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ServiceItemFailureCategory.Fields.SERVICECONTRACTID)
				' Each of these three lines makes its own ServiceItem.Get call for the same
				' ServiceItemID.
				If .ServiceItemFailureCategoryID Is Nothing AndAlso .ServiceItemID IsNot Nothing Then .ServiceContractID = APSV.DataLayer.ServiceItem.[Get](.ServiceItemID).GetSingleValue(Of Integer?)(Silos.ServiceItem.Fields.SERVICECONTRACTID)
				If .ServiceItemFailureCategoryID IsNot Nothing Then .ServiceItemFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ServiceItemFailureCategory.Fields.SERVICEITEMFULLNAME)
				If .ServiceItemFailureCategoryID Is Nothing AndAlso .ServiceItemID IsNot Nothing Then .ServiceItemFullName = APSV.DataLayer.ServiceItem.[Get](.ServiceItemID).GetSingleValue(Of String)(Silos.ServiceItem.Fields.SERVICEITEMFULLNAME)
				If .ServiceItemFailureCategoryID IsNot Nothing Then .ServiceItemTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ServiceItemFailureCategory.Fields.SERVICEITEMTYPEID)
				If .ServiceItemFailureCategoryID Is Nothing AndAlso .ServiceItemID IsNot Nothing Then .ServiceItemTypeID = APSV.DataLayer.ServiceItem.[Get](.ServiceItemID).GetSingleValue(Of Integer?)(Silos.ServiceItem.Fields.SERVICEITEMTYPEID)
				If .ServiceItemFailureCategoryID IsNot Nothing Then .IsPhotoReqOnNonRepairableFailureCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceItemFailureCategory.Fields.ISPHOTOREQONNONREPAIRABLEFAILURE)
				' For a new record, the photo checkbox copies the ISCRITICAL flag of the failure
				' type that is currently selected.
				If .ServiceItemFailureCategoryID Is Nothing AndAlso .FailureTypeIDComboBox.SelectedValue IsNot Nothing Then .IsPhotoReqOnNonRepairableFailureCheckBox.IsChecked = APSV.DataLayer.FailureType.[Get](.FailureTypeIDComboBox.SelectedValue).GetSingleValue(Of Boolean)(Silos.FailureType.Fields.ISCRITICAL)
				If .ServiceItemFailureCategoryID IsNot Nothing Then .HasProcessedAssetServiceItem = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceItemFailureCategory.Fields.HASPROCESSEDASSETSERVICEITEM)
				' Depends on ServiceContractID, which is set a few lines above, so the order of
				' these steps matters.
				If .ServiceItemFailureCategoryID Is Nothing AndAlso .ServiceContractID IsNot Nothing Then .HasProcessedAssetServiceItem = APSV.DataLayer.ServiceContract.[Get](.ServiceContractID).GetSingleValue(Of Boolean)(Silos.ServiceContract.Fields.HASPROCESSEDASSETSERVICEITEM)
				' The category list depends on the service item type. For a new record of type 5,
				' the call is Get(Nothing, True, 5, Nothing). With no type, the combo is locked
				' and left uninitialised.
				If .ServiceItemTypeID IsNot Nothing Then
					.FailureCategoryIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Full
					SCREENDATA.FailureCategoryIDComboBox_CACHEITEM = APSV.DataLayer.FailureCategory_List.Get(Nothing, (.ServiceItemFailureCategoryID Is Nothing), .ServiceItemTypeID, Nothing)
					If Not SCREENDATA.FailureCategoryIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.FailureCategoryIDComboBox_CACHEITEM)
					.FailureCategoryIDComboBox.Initialize(SCREENDATA.FailureCategoryIDComboBox_CACHEITEM.Data, Silos.FailureCategory_List.Fields.FAILURECATEGORYID, Silos.FailureCategory_List.Fields.FAILURECATEGORYNAME)
				Else
					.FailureCategoryIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Locked
				End If
				' Assigned only after the category list has been loaded above.
				If .ServiceItemFailureCategoryID IsNot Nothing Then .FailureCategoryIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ServiceItemFailureCategory.Fields.FAILURECATEGORYID)
				If .ServiceItemFailureCategoryID IsNot Nothing Then .IsInvoiceAsMajorRepairCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceItemFailureCategory.Fields.ISINVOICEASMAJORREPAIR)
				' For a new record, the three invoice flags are copied from the chosen category,
				' each through a separate FailureCategory_List.Get call.
				If .ServiceItemFailureCategoryID Is Nothing AndAlso .FailureCategoryIDComboBox.SelectedValue IsNot Nothing Then .IsInvoiceAsMajorRepairCheckBox.IsChecked = APSV.DataLayer.FailureCategory_List.[Get](.FailureCategoryIDComboBox.SelectedValue, False, Nothing, Nothing).GetSingleValue(Of Boolean)(Silos.FailureCategory_List.Fields.ISINVOICEASMAJORREPAIR)
				If .ServiceItemFailureCategoryID IsNot Nothing Then .IsInvoiceAsPaintRepairBossCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceItemFailureCategory.Fields.ISINVOICEASPAINTREPAIRBOSS)
				If .ServiceItemFailureCategoryID Is Nothing AndAlso .FailureCategoryIDComboBox.SelectedValue IsNot Nothing Then .IsInvoiceAsPaintRepairBossCheckBox.IsChecked = APSV.DataLayer.FailureCategory_List.[Get](.FailureCategoryIDComboBox.SelectedValue, False, Nothing, Nothing).GetSingleValue(Of Boolean)(Silos.FailureCategory_List.Fields.ISINVOICEASPAINTREPAIRBOSS)
				If .ServiceItemFailureCategoryID IsNot Nothing Then .IsInvoiceAsPaintRepairCannisterCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceItemFailureCategory.Fields.ISINVOICEASPAINTREPAIRCANNISTER)
				If .ServiceItemFailureCategoryID Is Nothing AndAlso .FailureCategoryIDComboBox.SelectedValue IsNot Nothing Then .IsInvoiceAsPaintRepairCannisterCheckBox.IsChecked = APSV.DataLayer.FailureCategory_List.[Get](.FailureCategoryIDComboBox.SelectedValue, False, Nothing, Nothing).GetSingleValue(Of Boolean)(Silos.FailureCategory_List.Fields.ISINVOICEASPAINTREPAIRCANNISTER)

				' The freshly populated state counts as unchanged.
				Me.IsDirty = False
				Finally
				WFSV.IsSuppressEvents = False
				End Try
			End With

		End Sub

		Public Sub SetControlInitialValues()

		End Sub

		''' <summary>
		''' Returns the ServiceItemFullName set by RefreshControls, which is Nothing before a
		''' refresh or when no service item is known.
		''' </summary>
		Public Function GetScreenSubTitle() As String

			Return _cfg.Fields.ServiceItemFullName

		End Function

		''' <summary>
		''' Collects every message and shows them in a single box, one per line, and returns True
		''' only when there are none. For example, a value of 0 with MinValue 1 adds one message and
		''' returns False. An empty value skips the check.
		''' </summary>
		Public Function Main_PreSave() As Boolean

			With _cfg.Fields
				Dim validationMessages As New List(Of String)

				If .WarrantyYearTextBox.Value IsNot Nothing AndAlso .WarrantyYearTextBox.Value < .WarrantyYearTextBox.MinValue Then validationMessages.Add($"* Warranty Years is less than the minimum value ({.WarrantyYearTextBox.MinValue})")

				If validationMessages.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, validationMessages))

				Return (validationMessages.Count.Equals(0))
			End With

		End Function

		''' <summary>
		''' On success, the ID takes the returned value, so the next refresh loads the saved row in
		''' edit mode. On failure, non-validation errors are logged before the message is shown.
		''' HasRowVersionValidation is copied from the result in both cases.
		''' </summary>
		Public Function Main_Save() As Boolean

			With _cfg.Fields
				Dim result As ProcResult = APSV.DataLayer.ServiceItemFailureCategory.Save(.FailureCategoryIDComboBox.SelectedValue,.FailureTypeIDComboBox.SelectedValue,.IsRepairableCheckBox.IsChecked,.IsWarrantyCheckBox.IsChecked,.ServiceItemFailureCategoryID,.ServiceItemID,.WarrantyYearTextBox.Value,.IsActiveCheckBox.IsChecked,.IsPhotoReqOnNonRepairableFailureCheckBox.IsChecked)
				If result.Success Then
					.ServiceItemFailureCategoryID = result.ReturnValue
					Me.IsDirty = False
				Else
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
					MessageBoxHelper.ShowOK(result.UserErrorMessage)
				End If
				_cfg.HasRowVersionValidation = result.HasRowVersionValidation
				Return result.Success
			End With

		End Function

		''' <summary>
		''' Deletes the record with the current ID and handles errors the same way as Main_Save,
		''' returning whether the delete succeeded.
		''' </summary>
		Public Function Delete() As Boolean

			Dim result As ProcResult = APSV.DataLayer.ServiceItemFailureCategory.Delete(_cfg.Fields.ServiceItemFailureCategoryID)
			If Not result.Success Then
				If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
				MessageBoxHelper.ShowOK(result.UserErrorMessage)
				Return False
			Else
				Return True
			End If

		End Function

		''' <summary>
		''' Reset to False by the constructor, by RefreshControls and by a successful save.
		''' </summary>
		Public Property IsDirty As Boolean = False

	End Class

End Namespace
