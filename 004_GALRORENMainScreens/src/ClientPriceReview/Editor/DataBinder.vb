' Moves one ClientPriceReview record between the data layer and the editor controls.
' RefreshControls loads the record and both lookup lists into SCREENDATA, then fills Fields with
' events suppressed so the Controller's handlers do not fire. Main_Save and Delete send the
' current values or ID back through the data layer. IsDirty is cleared after every load and after
' a successful save.
Imports GALROREN.Common
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Imports DB = GALROREN.Common.DAL.Silos

Namespace ClientPriceReview.Editor

  Public Class DataBinder

    Private ReadOnly _cfg As Configuration

	Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
      _cfg = configuration
      IsDirty = False
    End Sub

#Region "Load Screen Data"

    ''' <summary>
    ''' When there is no ClientPriceReviewID, the record is treated as new and the cache is emptied.
    ''' Otherwise exactly one row must come back or a ScreenDataException is thrown.
    ''' </summary>
    Private Sub LoadScreenData()

      'single record Editor

			With _cfg.Fields
				If .ClientPriceReviewID IsNot Nothing Then

				Dim cacheItem = Helpers.APSV.DataLayer.ClientPriceReview.Get(.ClientPriceReviewID)

				' False marks a failed fetch; the True below marks a fetch that succeeded but was
				' not a single row.
				If Not cacheItem.Success Then
					Throw New Structures.ScreenDataException(cacheItem, False)
				End If

				If Not cacheItem.IsSingleRow Then
					Throw New Structures.ScreenDataException(cacheItem, True)
				End If

				SCREENDATA.CacheItem = cacheItem

			Else

			  SCREENDATA.CacheItem = Nothing

			End If
			End With

		End Sub

#End Region

#Region "Refresh Controls"

		Public Sub RefreshControls()

			With _cfg.Fields

				WFSV.IsSuppressEvents = True

				' On first load every control is blanked before the ID is taken from
				' SpawnParameters. Later refreshes keep the ID, which may have been set by a save.
				If Not _cfg.IsInitialised Then
				.ClientPriceReviewID = Nothing

					'Lookup or Checbox controls
					.ClientIDComboBox.SelectedValue = Nothing
					.NextPriceReviewDueDateDatePicker.Value = Nothing
					.NotesTextBox.Value = Nothing
					.PriceReviewCompletedByUIDComboBox.SelectedValue = Nothing
					.PriceReviewDateDatePicker.Value = Nothing

				  .ClientPriceReviewID = _cfg.SpawnParameters.ClientPriceReviewID

				End If

				LoadScreenData()

			' If the screen is already marked to abort, event suppression is lifted before leaving
			' so the shared WFSV flag is not left set.
			If _cfg.IsAbortAndClose Then
			WFSV.IsSuppressEvents = False
			Return
			End If

			' The second argument is True only when no record ID exists yet.
			SCREENDATA.ClientIDComboBox_CACHEITEM = Helpers.APSV.DataLayer.Client_SimpleList.Get(, .ClientPriceReviewID Is Nothing)
			If Not SCREENDATA.ClientIDComboBox_CACHEITEM.Success Then
				Throw New Structures.ScreenDataException(SCREENDATA.ClientIDComboBox_CACHEITEM, False)
			End If

			.ClientIDComboBox.Initialize(SCREENDATA.ClientIDComboBox_CACHEITEM.Data, DB.Client_SimpleList.Fields.CLIENTID, DB.Client_SimpleList.Fields.CLIENTNAME)

			' An existing record takes every value from the cached row. A new record on first load
			' takes its client from SpawnParameters, and later refreshes keep the user's choice.
			If .ClientPriceReviewID IsNot Nothing Then .ClientIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DB.ClientPriceReview.Fields.CLIENTID)
			If .ClientPriceReviewID Is Nothing AndAlso _cfg.IsInitialised = False Then .ClientIDComboBox.SelectedValue = _cfg.SpawnParameters.ClientID
			If .ClientPriceReviewID IsNot Nothing Then .NextPriceReviewDueDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(DB.ClientPriceReview.Fields.NEXTPRICEREVIEWDUEDATE)
			If .ClientPriceReviewID IsNot Nothing Then .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DB.ClientPriceReview.Fields.NOTES)
		  SCREENDATA.PriceReviewCompletedByUIDComboBox_CACHEITEM = Helpers.APSV.DataLayer.DBUser_SimpleList.Get(True)
		  If Not SCREENDATA.PriceReviewCompletedByUIDComboBox_CACHEITEM.Success Then
			Throw New Structures.ScreenDataException(SCREENDATA.PriceReviewCompletedByUIDComboBox_CACHEITEM, False)
		  End If

		  .PriceReviewCompletedByUIDComboBox.Initialize(SCREENDATA.PriceReviewCompletedByUIDComboBox_CACHEITEM.Data, DB.DBUser_SimpleList.Fields.DBUSERID, DB.DBUser_SimpleList.Fields.USERDISPLAYNAME)
		  If .ClientPriceReviewID IsNot Nothing Then .PriceReviewCompletedByUIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DB.ClientPriceReview.Fields.PRICEREVIEWCOMPLETEDBYUID)
		  If .ClientPriceReviewID IsNot Nothing Then .PriceReviewDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(DB.ClientPriceReview.Fields.PRICEREVIEWDATE)
		  ' A new record's review date defaults to the system date on first load only.
		  If .ClientPriceReviewID Is Nothing AndAlso _cfg.IsInitialised = False Then .PriceReviewDateDatePicker.Value = Helpers.APSV.SysDate


		  WFSV.IsSuppressEvents = False

		  IsDirty = False

		End With

    End Sub

		''' <summary>
		''' Store the current value of all controls Changed via Code (not Business Logic or Validation) 
		''' </summary>
		Public Sub SetControlInitialValues()
			With _cfg.Fields
				' Only the two date pickers record an initial value.
				.NextPriceReviewDueDateDatePicker.InitialValue = .NextPriceReviewDueDateDatePicker.Value
				.PriceReviewDateDatePicker.InitialValue = .PriceReviewDateDatePicker.Value
			End With
    End Sub

#End Region

#Region "Process Save"

    ''' <summary>
    ''' Any collected messages are shown together, one per line. The method returns True only when
    ''' there are none.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

      With _cfg.Fields

        Dim errList As New List(Of String)


        If errList.Count > 0 Then
			Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, errList))
		End If

        Return errList.Count = 0

      End With

    End Function

    Public Function Main_Save() As Boolean

      With _cfg.Fields

				Dim procResult = Helpers.APSV.DataLayer.ClientPriceReview.Save(.ClientIDComboBox.SelectedValue, .ClientPriceReviewID, .NextPriceReviewDueDateDatePicker.Value, .NotesTextBox.Value, .PriceReviewCompletedByUIDComboBox.SelectedValue, .PriceReviewDateDatePicker.Value)

				If procResult.Success Then
					' The returned value becomes the record ID, so a later save or delete targets
					' the same row.
					.ClientPriceReviewID = procResult.ReturnValue
					IsDirty = False
				Else
					' Only non-validation failures are logged, while the user message is shown for
					' every failure.
					If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
					Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
			End If

			' Copied whether or not the save succeeded.
			_cfg.HasRowVersionValidation = procResult.HasRowVersionValidation

			Return procResult.Success

		End With


    End Function


		Public Function Delete() As Boolean

			' Deletes by the current ID, with the same logging and message handling as Main_Save.
			Dim procResult = Helpers.APSV.DataLayer.ClientPriceReview.Delete(_cfg.Fields.ClientPriceReviewID)
			If procResult.Success Then
				Return True
			Else
				If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
				Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
				Return False
			End If

		End Function

#End Region

  End Class

End Namespace
