' Binds a service item editor's controls to data-layer records and writes them back.
' RefreshControls clears the fields on first load, caches the item row in SCREENDATA through
' LoadScreenData, and then fills each control while WFSV events are suppressed. An existing item
' takes its values from the cached row; a new item takes its defaults or looks them up from its
' selected type or contract. Main_PreSave returns False and lists range errors. Main_Save sends
' the control values to the data layer and stores the returned id, and Delete removes the current
' item.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers

Namespace ServiceItem.Editor

Public Class DataBinder

#Region "Declarations"

	''' <summary>
	''' Holds the editor's field set, spawn parameters and state flags; all methods read and write
	''' the screen through it.
	''' </summary>
	Private ReadOnly _cfg As Configuration

	''' <summary>
	''' Cleared after a refresh and after a successful save, so the controls then match what the
	''' data layer holds.
	''' </summary>
	Public Property IsDirty As Boolean

#End Region

#Region "Constructors"

	''' <summary>
	''' The constructor stores the configuration and loads nothing; RefreshControls must run before
	''' the fields hold data.
	''' </summary>
	Sub New(configuration As Configuration)

		Me.IsDirty = False

		_cfg = configuration

		Me.IsDirty = False

	End Sub
#End Region

#Region "Methods"

	''' <summary>
	''' Caches the item's row in SCREENDATA.CacheItem so RefreshControls can read every field from a
	''' single fetch; a new item (no id) leaves the cache empty.
	''' </summary>
	Private Sub LoadScreenData()

		With _cfg.Fields

			If .ServiceItemID IsNot Nothing Then
				Dim item = APSV.DataLayer.ServiceItem.Get(.ServiceItemID)
				' The second flag on the exception tells a failed call apart from a call that
				' succeeded but returned zero rows or more than one.
				If Not item.Success Then Throw New Structures.ScreenDataException(item, False, False)
				If Not item.IsSingleRow Then Throw New Structures.ScreenDataException(item, True, False)
				SCREENDATA.CacheItem = item
			Else
				SCREENDATA.CacheItem = Nothing
			End If

		End With

	End Sub

	''' <summary>
	''' Events stay suppressed for the whole refresh, so filling the controls one after another does
	''' not fire their change handlers or mark the screen dirty.
	''' </summary>
	Public Sub RefreshControls()

		With _cfg.Fields

			WFSV.IsSuppressEvents = True

#Region "Reset"
			' Resets only on the first refresh; later refreshes of a new item keep what the user
			' already entered instead of clearing it.
			If Not (_cfg.IsInitialised) Then

				.ServiceContractID = Nothing
				.ServiceItemFullName = Nothing
				.ServiceItemID = Nothing
				.HasSoftwareCodeCheckBox.IsChecked = False
				.IsActiveCheckBox.IsChecked = False
				.IsAutoDestructionApprovedOnCriticalFailCheckBox.IsChecked = False
				.IsTestResultDiffCheckBox.IsChecked = False
				.MaxTestResultDiffTextBox.Value = Nothing
				.MinTestResultDiffTextBox.Value = Nothing
				.ServiceItemNameTextBox.Value = Nothing
				.ServiceItemTypeIDComboBox.SelectedValue = Nothing
				.CanHaveSoftwareCode = False
				.CanHaveTestResultDiff = False
				.HasProcessedAssetServiceItem = False
				.InvoiceLineTypeIDComboBox.SelectedValue = Nothing

				' The id comes from how the screen was opened; if it is Nothing, the screen edits
				' a new item.
				.ServiceItemID = _cfg.SpawnParameters.ServiceItemID

			End If
#End Region

#Region "Get Screen Data"

			LoadScreenData()
			' Events are switched back on before this early return; otherwise they would stay
			' suppressed after the abort.
			If _cfg.IsAbortAndClose Then
				WFSV.IsSuppressEvents = False
				Return
			End If

#End Region

#Region "Set Control Values"

			If .ServiceItemID IsNot Nothing Then
				.ServiceContractID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ServiceItem.Fields.SERVICECONTRACTID, True)
			End If
			' Example: a new item opened from a contract gets that contract's id here on its first
			' refresh only.
			If .ServiceItemID Is Nothing AndAlso Not _cfg.IsInitialised Then
				.ServiceContractID = _cfg.SpawnParameters.ServiceContractID
			End If

			If .ServiceItemID IsNot Nothing Then .ServiceItemFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ServiceItem.Fields.SERVICEITEMFULLNAME, True)

			If .ServiceItemID IsNot Nothing Then .HasSoftwareCodeCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceItem.Fields.HASSOFTWARECODE, True)

			If .ServiceItemID Is Nothing AndAlso Not _cfg.IsInitialised Then

				.HasSoftwareCodeCheckBox.IsChecked = False

			End If

			If .ServiceItemID IsNot Nothing Then .IsActiveCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceItem.Fields.ISACTIVE, True)

			' A new item starts active, while its other check boxes start unchecked.
			If .ServiceItemID Is Nothing AndAlso Not _cfg.IsInitialised Then

				.IsActiveCheckBox.IsChecked = True

			End If

			If .ServiceItemID IsNot Nothing Then .IsAutoDestructionApprovedOnCriticalFailCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceItem.Fields.ISAUTODESTRUCTIONAPPROVEDONCRITICALFAIL, True)

			If .ServiceItemID Is Nothing AndAlso Not _cfg.IsInitialised Then

				.IsAutoDestructionApprovedOnCriticalFailCheckBox.IsChecked = False

			End If

			If .ServiceItemID IsNot Nothing Then .IsTestResultDiffCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceItem.Fields.ISTESTRESULTDIFF, True)

			If .ServiceItemID Is Nothing AndAlso Not _cfg.IsInitialised Then

				.IsTestResultDiffCheckBox.IsChecked = False

			End If

			If .ServiceItemID IsNot Nothing Then .MaxTestResultDiffTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.ServiceItem.Fields.MAXTESTRESULTDIFF, True)

			If .ServiceItemID IsNot Nothing Then .MinTestResultDiffTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.ServiceItem.Fields.MINTESTRESULTDIFF, True)

			If .ServiceItemID IsNot Nothing Then .ServiceItemNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ServiceItem.Fields.SERVICEITEMNAME, True)

			' The type list is reloaded on every refresh and bound before the selection is set, so
			' the saved type id has a matching entry to select.
			SCREENDATA.ServiceItemTypeIDComboBox_CACHEITEM = APSV.DataLayer.ServiceItemType.Get(Nothing)
			If Not SCREENDATA.ServiceItemTypeIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.ServiceItemTypeIDComboBox_CACHEITEM, False, False)
			.ServiceItemTypeIDComboBox.Initialize(SCREENDATA.ServiceItemTypeIDComboBox_CACHEITEM.Data, Silos.ServiceItemType.Fields.SERVICEITEMTYPEID, Silos.ServiceItemType.Fields.SERVICEITEMTYPENAME)
			If .ServiceItemID IsNot Nothing Then .ServiceItemTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ServiceItem.Fields.SERVICEITEMTYPEID, True)

			If .ServiceItemID IsNot Nothing Then .CanHaveSoftwareCode = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceItem.Fields.CANHAVESOFTWARECODE, True)
			' A new item takes this flag from its selected type's record; with no type selected
			' the flag keeps its earlier value, which is False after a reset.
			If .ServiceItemID Is Nothing AndAlso .ServiceItemTypeIDComboBox.SelectedValue IsNot Nothing Then .CanHaveSoftwareCode = APSV.DataLayer.ServiceItemType.Get(.ServiceItemTypeIDComboBox.SelectedValue).GetSingleValue(Of Boolean)(Silos.ServiceItemType.Fields.CANHAVESOFTWARECODE, True)

			If .ServiceItemID IsNot Nothing Then .CanHaveTestResultDiff = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceItem.Fields.CANHAVETESTRESULTDIFF, True)
			If .ServiceItemID Is Nothing AndAlso .ServiceItemTypeIDComboBox.SelectedValue IsNot Nothing Then .CanHaveTestResultDiff = APSV.DataLayer.ServiceItemType.Get(.ServiceItemTypeIDComboBox.SelectedValue).GetSingleValue(Of Boolean)(Silos.ServiceItemType.Fields.CANHAVETESTRESULTDIFF, True)

			If .ServiceItemID IsNot Nothing Then .HasProcessedAssetServiceItem = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.ServiceItem.Fields.HASPROCESSEDASSETSERVICEITEM, True)
			' A new item takes this flag from its parent contract; an existing item takes it from
			' its own row.
			If .ServiceItemID Is Nothing AndAlso .ServiceContractID IsNot Nothing Then .HasProcessedAssetServiceItem = APSV.DataLayer.ServiceContract.Get(.ServiceContractID).GetSingleValue(Of Boolean)(Silos.ServiceContract.Fields.HASPROCESSEDASSETSERVICEITEM, True)

			' The invoice line list depends on the chosen type: it is loaded for that type, and it
			' is hidden while no type is chosen.
			If .ServiceItemTypeIDComboBox.SelectedValue IsNot Nothing Then
				.InvoiceLineTypeIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Control
				SCREENDATA.InvoiceLineTypeIDComboBox_CACHEITEM = APSV.DataLayer.InvoiceLineType_SimpleList.Get(.ServiceItemTypeIDComboBox.SelectedValue)
				If Not SCREENDATA.InvoiceLineTypeIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.InvoiceLineTypeIDComboBox_CACHEITEM, False, False)
				.InvoiceLineTypeIDComboBox.Initialize(SCREENDATA.InvoiceLineTypeIDComboBox_CACHEITEM.Data, Silos.InvoiceLineType_SimpleList.Fields.INVOICELINETYPEID, Silos.InvoiceLineType_SimpleList.Fields.INVOICELINETYPENAME)
			Else
				.InvoiceLineTypeIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Hide
			End If

			' Set after the list is bound, for the same reason as the type selection.
			If .ServiceItemID IsNot Nothing Then .InvoiceLineTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ServiceItem.Fields.INVOICELINETYPEID, True)


			WFSV.IsSuppressEvents = False
			IsDirty = False

#End Region

		End With

	End Sub
	Public Sub SetControlInitialValues()

	End Sub

	''' <summary>
	''' Returns Nothing for a new item until a save and a refresh load its full name.
	''' </summary>
	Public Function GetScreenSubTitle() As String
		Return _cfg.Fields.ServiceItemFullName
	End Function


	''' <summary>
	''' Checks only the lower bounds of the two diff values; an empty value passes. Example: with a
	''' minimum of 0, a value of -1 adds a message and the method returns False.
	''' </summary>
	Public Function Main_PreSave() As Boolean

		Dim _errs As New List(Of String)

		With _cfg.Fields

			If .MaxTestResultDiffTextBox.Value IsNot Nothing AndAlso .MaxTestResultDiffTextBox.Value < .MaxTestResultDiffTextBox.MinValue Then
				_errs.Add(String.Format("* Max Diff? is less than the minimum value ({0})", .MaxTestResultDiffTextBox.MinValue))
			End If

			If .MinTestResultDiffTextBox.Value IsNot Nothing AndAlso .MinTestResultDiffTextBox.Value < .MinTestResultDiffTextBox.MinValue Then
				_errs.Add(String.Format("* Min Diff to Pass? is less than the minimum value ({0})", .MinTestResultDiffTextBox.MinValue))
			End If

			If _errs.Count > 0 Then
				' All the errors are shown together in a single message, one per line.
				MessageBoxHelper.ShowOK(String.Join(vbNewLine, _errs), False)
			End If

			Return _errs.Count = 0

		End With

	End Function

	Public Function Main_Save() As Boolean

		With _cfg.Fields

			' ServiceContractID and ServiceItemID come from the fields that RefreshControls
			' filled, not from the controls.
			Dim result = APSV.DataLayer.ServiceItem.Save(.ServiceContractID, .ServiceItemID, .ServiceItemNameTextBox.Value, .ServiceItemTypeIDComboBox.SelectedValue, .HasSoftwareCodeCheckBox.IsChecked, .IsAutoDestructionApprovedOnCriticalFailCheckBox.IsChecked, .IsTestResultDiffCheckBox.IsChecked, .MaxTestResultDiffTextBox.Value, .MinTestResultDiffTextBox.Value, .IsActiveCheckBox.IsChecked, .InvoiceLineTypeIDComboBox.SelectedValue)

			If result.Success Then
				' After a new item is saved, it takes the id the data layer returned, so the next
				' refresh loads it as an existing row.
				.ServiceItemID = result.ReturnValue
				Me.IsDirty = False
			Else
				' Only errors that are not validation errors are logged; every failure is shown to
				' the user.
				If result.IsNotValidation Then
					MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItem\ServiceItem.Editor\DataBinder.vb", "Main_Save")
				End If
				MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
			End If

			' This is copied whether the save succeeded or failed, so the caller can tell whether
			' the failure was a row-version conflict.
			_cfg.HasRowVersionValidation = result.HasRowVersionValidation

			Return result.Success

		End With

	End Function

	Public Function Delete() As Boolean
		' Deletes the item by its current id; the method returns True only on success and shows
		' the error message otherwise.
		Dim result = APSV.DataLayer.ServiceItem.Delete(_cfg.Fields.ServiceItemID)

		If result.Success Then
			Return True
		Else
			If result.IsNotValidation Then
				MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItem\ServiceItem.Editor\DataBinder.vb", "Delete")
			End If
			MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
			Return False
		End If
	End Function

#End Region

End Class

End Namespace
