' Moves a handling unit to a new parent stock location by binding the screen's fields to cached
' list data and saving through a data-layer procedure. The binder and the Fields set reach each
' other only through the shared Configuration. RefreshControls fills the controls from the
' SCREENDATA cache item, or from a name passed when the screen was opened. Main_Save sends the
' edited parent name with the current id and stores the id it gets back. IsDirty is reset after
' each full refresh and after each successful save.
Option Explicit On
Option Strict On
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL.Framework
Imports BLL = GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers

Namespace StockLocation_MoveHandlingUnit.Editor
Public Class DataBinder

	Private ReadOnly _cfg As Configuration
	Public Property IsDirty As Boolean = False

	Public Sub New(configuration As Configuration)
		_cfg = configuration
		Me.IsDirty = False
	End Sub

	Private Sub LoadScreenData()

	End Sub

	Public Sub RefreshControls()

		With _cfg.Fields

		' Control events stay off while values are set in code, so handlers do not fire. Both exit
		' paths turn them back on.
		WFSV.IsSuppressEvents = True

		' On the first refresh, the id, type name and all four text boxes are cleared so that no
		' values remain from an earlier state.
		If Not _cfg.IsInitialised Then

			.StockLocationID = Nothing
			.StockLocationTypeName = Nothing

			.ParentStockLocationNameTextBox.Value = Nothing
			.StockLocationNameTextBox.Value = Nothing
			.CurrentLocationNameTextBox.Value = Nothing
			.CurrentParentStockLocationNameTextBox.Value = Nothing

		End If

		LoadScreenData()

		' An abort leaves the method early, but it restores event handling first so the form still
		' responds while it closes.
		If _cfg.IsAbortAndClose Then
			WFSV.IsSuppressEvents = False
			Exit Sub

		End If

		' These lookups run only when an id exists, and they read SCREENDATA.CacheItem without
		' checking it first, so the cache item must already be loaded.
		If .StockLocationID IsNot Nothing Then .StockLocationTypeName = SCREENDATA.CacheItem.GetSingleValue(Of String)(StockLocation_SimpleList.Fields.STOCKLOCATIONTYPENAME)

		If .StockLocationID IsNot Nothing Then
			.ParentStockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(StockLocation_SimpleList.Fields.PARENTSTOCKLOCATIONNAME)

		End If
		If .StockLocationID IsNot Nothing Then .StockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(StockLocation_SimpleList.Fields.STOCKLOCATIONNAME)
		' With no id on a first refresh, the handling unit name comes from the spawn parameters.
		' It stays Nothing if the caller passed no name.
		If .StockLocationID Is Nothing AndAlso Not _cfg.IsInitialised Then .StockLocationNameTextBox.Value = _cfg.SpawnParameters.StockLocationName ' set from spawn call

		' A name with no id goes through the same validation handler as user input, with Nothing
		' as the event args. Any message in the result is shown to the user.
		If .StockLocationID Is Nothing AndAlso (.StockLocationNameTextBox.Value IsNot Nothing) Then
			_cfg.CustomMethodResult = _cfg.CustomMethods.StockLocationNameTextBox_Validated(.StockLocationNameTextBox, Nothing) ' validate stock location name when refreshed -> e.g. on a new drilldown with a name filter
			If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
		End If

		WFSV.IsSuppressEvents = False
		Me.IsDirty = False
		End With
	End Sub

	Public Sub SetControlInitialValues()


	End Sub

	''' <summary>
	''' Returns True only when no messages were collected. Messages are joined with CR LF into one
	''' message box.
	''' </summary>
	Public Function Main_PreSave() As Boolean

		Dim errorMessage As New List(Of String)
		With _cfg.Fields
			' Add custom validation here, ensuring only one line is returned for each failure
			' returning the message for the first failure


			If errorMessage.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, errorMessage), False)
			Return errorMessage.Count = 0

		End With

	End Function

	''' <summary>
	''' Returns the procedure's success flag. On failure, only non-validation errors are logged, but
	''' the user always sees the message. The row-version flag is copied on both success and
	''' failure.
	''' </summary>
	Public Function Main_Save() As Boolean

		With _cfg.Fields

			Dim procResult = APSV.DataLayer.StockLocation_HandlingUnitParentStockLocationID.Execute(CStr(.ParentStockLocationNameTextBox.Value), .StockLocationID)
			If procResult.Success Then
				' Assign back any values given by the proc to the relevant controls
				.StockLocationID = procResult.ReturnValue
				Me.IsDirty = False
			Else
				If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
				MessageBoxHelper.ShowOK(procResult.UserErrorMessage(),False)
			End If
			_cfg.HasRowVersionValidation = procResult.HasRowVersionValidation

			Return procResult.Success

		End With

	End Function

End Class
End Namespace
