' Belongs to the client details DataBinder. It prepares the filter controls on the repat asset
' model group tabs, checks tab filters and invoice settings before saving, and writes the client
' record plus its client-type and contact grids through APSV.DataLayer. Every method reads and
' writes controls through _cfg.Fields. The filter refreshers apply default values only while the
' tab's IsInitialised flag is false, and send any failure into _cfg's abort state so that
' MainForm.ScreenCriticalError can close the screen. Save failures are shown with MessageBoxHelper
' and, when not validation failures, logged through MainForm. The grid saves also collect failed
' rows into the grid's ErrorData table and count successes and errors.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.RalnoRoControls
Imports RalnoRo.WinForms.Controls.Editors
Imports RalnoRo.WinForms.Extensions
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Enums
Imports GALROREN.Common.DAL.Silos
Imports System.Linq
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Utility
Imports RalnoRo.WinForms.Controls.Grids

Imports RalnoRo.WinForms.Common
Imports RalnoRo.WinForms.DAL.Framework
Imports GALROREN.Common
Imports Telerik.WinControls.UI

Namespace Client.Details

    Partial Public Class DataBinder

#Region "Initialise Tabs"

		''' <summary>
		''' Sets first-time defaults for the model group repat asset tab filters. The IsInitialised
		''' checks mean a later refresh leaves whatever the user has since chosen.
		''' </summary>
		Public Sub RefreshTabFilters_ModelGroup_RepatAssetTab()

			Dim f = _cfg.Fields

			Try
                '
                ' Initialise UI Filters 
                '
                If Not _cfg.ModelGroup_RepatAssetTab_IsInitialised Then
                    f.ModelGroup_RepatAsset_IsRepatAssetModelGroupFilter = True
                End If

                '
                ' Is Active 
                '
                If Not _cfg.ModelGroup_RepatAssetTab_IsInitialised Then
                    f.ModelGroup_RepatAsset_IsActiveFilterCheckBox.IsChecked = True
                End If

            Catch ex As ScreenDataException
				' A ScreenDataException carries the message, parameter text and user-facing text,
				' so all three are passed to the abort state. Any other exception passes only
				' itself.
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
				' Runs whether or not an exception occurred, so an abort flag set by either catch,
				' or already set on _cfg, ends in ScreenCriticalError.
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try

        End Sub

		''' <summary>
		''' Unlike the model group tab, this refresh reloads both combo lists on every call. The
		''' default filter values are still applied only before the tab is initialised.
		''' </summary>
		Public Sub RefreshTabFilters_ModelGroupItem_RepatAssetTab()

			Dim f = _cfg.Fields

			Try

				'
				' Initialise UI Filters 
				'
				If Not _cfg.ModelGroupItem_RepatAssetTab_IsInitialised Then
					f.ModelGroupItem_RepatAsset_IsRepatAssetModelGroupFilter = True
				End If

				' A failed lookup is wrapped in a ScreenDataException so the catch below turns it
				' into a screen abort before anything is bound to the combo.
				TAB_MODELGROUPITEM_REPATASSET_FILTER_DATA.AssetTypeID_CACHEITEM = APSV.DataLayer.AssetType_SimpleList.Get()
				If Not TAB_MODELGROUPITEM_REPATASSET_FILTER_DATA.AssetTypeID_CACHEITEM.Success Then
					Throw New ScreenDataException(TAB_MODELGROUPITEM_REPATASSET_FILTER_DATA.AssetTypeID_CACHEITEM)
				End If

				' IsSuppressEvents is held True only for the duration of the Initialize call and
				' cleared straight after. The same pairing wraps the model group combo below.
				WFSV.IsSuppressEvents = True
				' Must be filled before the model group query below, which reads this combo's
				' SelectedValue as its asset type argument. Reordering the two would query with
				' whatever the combo held before.
				f.ModelGroupItem_RepatAsset_AssetTypeIDFilterComboBox.Initialize(TAB_MODELGROUPITEM_REPATASSET_FILTER_DATA.AssetTypeID_CACHEITEM.Data,
			   GALROREN.Common.DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPEID,
			   GALROREN.Common.DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPENAME
			   )
				WFSV.IsSuppressEvents = False

				'
				' Is Not Default 
				'
				If Not _cfg.ModelGroupItem_RepatAssetTab_IsInitialised Then
					' On first load the not-default filter starts unchecked, whereas the model
					' group tab's active filter starts checked.
					f.ModelGroupItem_RepatAsset_IsNotDefaultFilterCheckBox.IsChecked = False
				End If

				'
				' Model Group ID 
				'
				TAB_MODELGROUPITEM_REPATASSET_FILTER_DATA.ModelGroupID_CACHEITEM = APSV.DataLayer.ModelGroup.Get(,,
					f.ModelGroupItem_RepatAsset_AssetTypeIDFilterComboBox.SelectedValue,
					f.ClientID, False, False, True, False
				 )
				' Same failure rule as the asset type lookup: an unsuccessful result aborts the
				' screen.
				If Not TAB_MODELGROUPITEM_REPATASSET_FILTER_DATA.ModelGroupID_CACHEITEM.Success Then
					Throw New ScreenDataException(TAB_MODELGROUPITEM_REPATASSET_FILTER_DATA.ModelGroupID_CACHEITEM)
				End If

				WFSV.IsSuppressEvents = True
				f.ModelGroupItem_RepatAsset_ModelGroupIDFilterComboBox.Initialize(TAB_MODELGROUPITEM_REPATASSET_FILTER_DATA.ModelGroupID_CACHEITEM.Data,
				GALROREN.Common.DAL.Silos.ModelGroup.Fields.MODELGROUPID,
				GALROREN.Common.DAL.Silos.ModelGroup.Fields.MODELGROUPNAME
				)
				WFSV.IsSuppressEvents = False

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub
#End Region

#Region "Validate Tabbed Pages"

		''' <summary>
		''' Each tab filter check here returns True unconditionally, so none of these tabs blocks on
		''' its filters.
		''' </summary>
		Public Function ClientInvoiceLineTypeTabFilters_IsValid() As Boolean

			Dim f = _cfg.Fields

			Return True

		End Function

		Public Function ClientInvoiceGroupTabFilters_IsValid() As Boolean

			Dim f = _cfg.Fields

			Return True

		End Function

		Public Function ModelGroup_ForeignAssetTabFilters_IsValid() As Boolean

			Dim f = _cfg.Fields

			Return True

		End Function

		Public Function ModelGroupItem_ForeignAssetTabFilters_IsValid() As Boolean

			Dim f = _cfg.Fields

			Return True

		End Function

		Public Function ModelGroup_RepatAssetTabFilters_IsValid() As Boolean

			Dim f = _cfg.Fields

			Return True

		End Function

		Public Function ModelGroupItem_RepatAssetTabFilters_IsValid() As Boolean

			Dim f = _cfg.Fields

			Return True

		End Function

#End Region

		''' <summary>
		''' Uses the current text of the client name box, so an unsaved edit shows in the sub-title.
		''' </summary>
		Public Function GetScreenSubTitle() As String
			Dim f = _cfg.Fields

			' Return the Screen Sub-Title
			Return f.ClientNameTextBox.Value

		End Function

#Region "Save"

		''' <summary>
		''' Messages collected in sb are joined one per line into a single OK box. The return is
		''' True only when the list is empty.
		''' </summary>
		Public Function Main_PreSave() As Boolean

			Dim f = _cfg.Fields

			' Save Validation
			Dim sb As New List(Of String)

			If sb.Count > 0 Then
				MessageBoxHelper.ShowOK(String.Join(vbNewLine, sb))
			End If

			Return (sb.Count = 0)

		End Function

		Public Function InvoiceSettings_PreSave() As Boolean

			Dim f = _cfg.Fields

			' Save Validation
			Dim sb As New List(Of String)

			' Value is checked for Nothing first, and AndAlso short-circuits, so an empty box
			' passes and only a value below MinValue is reported. For example, Value 2 with
			' MinValue 5 adds a line ending "(5)".
			If f.CreditDaysTextBox.Value IsNot Nothing AndAlso f.CreditDaysTextBox.Value < f.CreditDaysTextBox.MinValue Then
				sb.Add($"* Credit Days is less than the minimum value ({f.CreditDaysTextBox.MinValue})")
			End If

			If f.StatementApprovalFinalLimitDaysTextBox.Value IsNot Nothing AndAlso f.StatementApprovalFinalLimitDaysTextBox.Value < f.StatementApprovalFinalLimitDaysTextBox.MinValue Then
				sb.Add($"* Statement Approval Final Limit Days is less than the minimum value ({f.StatementApprovalFinalLimitDaysTextBox.MinValue})")
			End If

			If f.StatementApprovalWarningDaysTextBox.Value IsNot Nothing AndAlso f.StatementApprovalWarningDaysTextBox.Value < f.StatementApprovalWarningDaysTextBox.MinValue Then
				sb.Add($"* Statement Approval Warning Days is less than the minimum value ({f.StatementApprovalWarningDaysTextBox.MinValue})")
			End If

			' With two failures, such as Credit Days and Warning Days, both lines appear in one
			' box and the method returns False.
			If sb.Count > 0 Then
				MessageBoxHelper.ShowOK(String.Join(vbNewLine, sb))
			End If

			Return (sb.Count = 0)

		End Function

		''' <summary>
		''' Sends every client field to Client.Save in one call, the invoice settings fields
		''' included, so it writes the whole record rather than only the main tab's fields.
		''' </summary>
		Public Function Main_Save() As Boolean

			Dim f = _cfg.Fields

			Dim procResult As ProcResult

			' The numeric text box values are converted to Integer? so an empty box is passed as
			' Nothing. IsChecked.Value throws if a checkbox holds no state.
			procResult = APSV.DataLayer.Client.Save(f.ClientID,
					f.ClientNameTextBox.Value,
					f.IsActiveCheckBox.IsChecked.Value,
					f.MainAddressID,
					f.ClientRefTextBox.Value,
					f.IsForeignAssetCheckInPhotoReqCheckBox.IsChecked.Value,
					f.ClientTextTextBox.Value,
					f.AccountManagerUIDComboBox.SelectedValue,
					CType(f.CreditDaysTextBox.Value, System.Nullable(Of Global.System.Int32)),
					f.InvoiceFooterTextTextBox.Value,
					f.InvoiceFrequencyIDComboBox.SelectedValue,
					CType(f.StatementApprovalFinalLimitDaysTextBox.Value, System.Nullable(Of Global.System.Int32)),
					CType(f.StatementApprovalWarningDaysTextBox.Value, System.Nullable(Of Global.System.Int32)),
					f.IsInvoiceByInvoiceTypeCheckBox.IsChecked.Value,
					f.IsMixedRepatStockCageCheckBox.IsChecked.Value,
					f.TrackingCodePrefixTextBox.Value,
					f.IsPORefReqCheckBox.IsChecked.Value,
					f.DefaultClientInvoiceGroupTypeIDComboBox.SelectedValue
			   )

			If procResult.Success Then
				' The returned value becomes ClientID, so a later save from this screen passes
				' that ID.
				f.ClientID = procResult.ReturnValue
				IsDirty = False
			Else
				' Validation failures are only shown to the user; other failures are also logged
				' before the message.
				If procResult.IsNotValidation Then
					MainForm.LogScreenProcResultError(procResult)
				End If

				MessageBoxHelper.ShowOK(procResult.UserErrorMessage())
			End If

			' Copied on success and failure alike, so _cfg always reflects the latest result's
			' row-version flag.
			_cfg.HasRowVersionValidation = procResult.HasRowVersionValidation

			Return procResult.Success

		End Function

		''' <summary>
		''' Makes the same Client.Save call as Main_Save with the full field set, but leaves
		''' f.ClientID unchanged on success.
		''' </summary>
		Public Function InvoiceSettings_Save() As Boolean

			Dim f = _cfg.Fields

			Dim procResult As ProcResult

			procResult = APSV.DataLayer.Client.Save(f.ClientID,
					f.ClientNameTextBox.Value,
					f.IsActiveCheckBox.IsChecked.Value,
					f.MainAddressID,
					f.ClientRefTextBox.Value,
					f.IsForeignAssetCheckInPhotoReqCheckBox.IsChecked.Value,
					f.ClientTextTextBox.Value,
					f.AccountManagerUIDComboBox.SelectedValue,
					CType(f.CreditDaysTextBox.Value, System.Nullable(Of Global.System.Int32)),
					f.InvoiceFooterTextTextBox.Value,
					f.InvoiceFrequencyIDComboBox.SelectedValue,
					CType(f.StatementApprovalFinalLimitDaysTextBox.Value, System.Nullable(Of Global.System.Int32)),
					CType(f.StatementApprovalWarningDaysTextBox.Value, System.Nullable(Of Global.System.Int32)),
					f.IsInvoiceByInvoiceTypeCheckBox.IsChecked.Value,
					f.IsMixedRepatStockCageCheckBox.IsChecked.Value,
					f.TrackingCodePrefixTextBox.Value,
					f.IsPORefReqCheckBox.IsChecked.Value,
					f.DefaultClientInvoiceGroupTypeIDComboBox.SelectedValue
			   )

			If procResult.Success Then
				IsDirty = False
			Else
				If procResult.IsNotValidation Then
					MainForm.LogScreenProcResultError(procResult)
				End If

				MessageBoxHelper.ShowOK(procResult.UserErrorMessage())
			End If

			_cfg.HasRowVersionValidation = procResult.HasRowVersionValidation

			Return procResult.Success

		End Function

		''' <summary>
		''' Saves each changed, undeleted client type row in turn. A failing row does not stop the
		''' loop, so every eligible row is attempted.
		''' </summary>
		Public Function ClientTypeItemGrid_Save() As Boolean

			Dim f = _cfg.Fields

			If f.ClientTypeItemGrid.IsDirty Then
				' Reset Grid Counts
				f.ClientTypeItemGrid.ResetCounts()

				' Both columns are Boolean?. A null HasChanged or IsDeleted makes the condition
				' Nothing, which the Where treats as false, so only rows with HasChanged True and
				' IsDeleted False are saved.
				For Each changedRow In (From row In f.ClientTypeItemGrid.Data Where row.Field(Of Boolean?)(Fields.ClientTypeItemGrid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso Not row.Field(Of Boolean?)(Fields.ClientTypeItemGrid_Columns.COLUMN_ISDELETED.ColumnName) Select row)
					' A null IsSelected is sent as False through GetValueOrDefault.
					Dim procResult = APSV.DataLayer.ClientTypeItem_IsSelected.Execute(changedRow.Field(Of Global.System.Int32?)(ClientTypeItem_GridList.Fields.CLIENTID),
						changedRow.Field(Of Global.System.Int32?)(ClientTypeItem_GridList.Fields.CLIENTTYPEID),
						changedRow.Field(Of Global.System.Boolean?)(ClientTypeItem_GridList.Fields.ISSELECTED).GetValueOrDefault()
						)

					If Not procResult.Success() Then
						If procResult.IsNotValidation Then
							MainForm.LogScreenProcResultError(procResult)
						End If

						' The error text and flag are set before ImportRow so that the copy in
						' ErrorData carries them.
						changedRow.SetField(Fields.ClientTypeItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName, procResult.UserErrorMessage())
						changedRow.SetField(Fields.ClientTypeItemGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
						' ErrorData is created lazily with DataTable.Clone, which copies the
						' schema without rows, so it holds only the failed rows.
						If (f.ClientTypeItemGrid.ErrorData Is Nothing) Then
							f.ClientTypeItemGrid.ErrorData = f.ClientTypeItemGrid.Data.Clone()
						End If
						f.ClientTypeItemGrid.ErrorData.ImportRow(changedRow)

						f.ClientTypeItemGrid.ErrorCount += 1
					Else
						f.ClientTypeItemGrid.SuccessCount += 1
					End If
				Next
			End If

			' The result comes from the grid's IsSuccess. When the grid is not dirty, nothing is
			' saved and the counts are not reset here.
			Return f.ClientTypeItemGrid.IsSuccess

		End Function


		''' <summary>
		''' Same row-by-row pattern as ClientTypeItemGrid_Save, calling Contact.Save with the
		''' contact's address, client and contact IDs plus its text and flag columns.
		''' </summary>
		Public Function ContactGrid_Save() As Boolean

			Dim f = _cfg.Fields

			If f.ContactGrid.IsDirty Then
				' Reset Grid Counts
				f.ContactGrid.ResetCounts()

				For Each changedRow In (From row In f.ContactGrid.Data Where row.Field(Of Boolean?)(Fields.ContactGrid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso Not row.Field(Of Boolean?)(Fields.ContactGrid_Columns.COLUMN_ISDELETED.ColumnName) Select row)

                    ' Text and ID columns pass through as read, nulls included. Each Boolean? flag
                    ' column sends False when null.
                    Dim procResult = APSV.DataLayer.Contact.Save(changedRow.Field(Of Global.System.Int32?)(GALROREN.Common.DAL.Silos.Contact_List.Fields.ADDRESSID),
                        changedRow.Field(Of Global.System.Int32?)(GALROREN.Common.DAL.Silos.Contact_List.Fields.CLIENTID),
                        changedRow.Field(Of Global.System.Int32?)(GALROREN.Common.DAL.Silos.Contact_List.Fields.CONTACTID),
                        changedRow.Field(Of Global.System.String)(GALROREN.Common.DAL.Silos.Contact_List.Fields.DEPARTMENT),
                        changedRow.Field(Of Global.System.String)(GALROREN.Common.DAL.Silos.Contact_List.Fields.EMAILADDRESS),
                        changedRow.Field(Of Global.System.String)(GALROREN.Common.DAL.Silos.Contact_List.Fields.FAXNO),
                        changedRow.Field(Of Global.System.String)(GALROREN.Common.DAL.Silos.Contact_List.Fields.FIRSTNAME),
                        changedRow.Field(Of Global.System.Boolean?)(GALROREN.Common.DAL.Silos.Contact_List.Fields.ISACTIVE).GetValueOrDefault(),
                        changedRow.Field(Of Global.System.Boolean?)(GALROREN.Common.DAL.Silos.Contact_List.Fields.ISKEYCONTACT).GetValueOrDefault(),
                        changedRow.Field(Of Global.System.String)(GALROREN.Common.DAL.Silos.Contact_List.Fields.LASTNAME),
                        changedRow.Field(Of Global.System.String)(GALROREN.Common.DAL.Silos.Contact_List.Fields.MOBILEPHONE),
                        changedRow.Field(Of Global.System.String)(GALROREN.Common.DAL.Silos.Contact_List.Fields.NOTES),
                        changedRow.Field(Of Global.System.String)(GALROREN.Common.DAL.Silos.Contact_List.Fields.OFFICEPHONE),
                        changedRow.Field(Of Global.System.String)(GALROREN.Common.DAL.Silos.Contact_List.Fields.POSITION),
                        changedRow.Field(Of Global.System.Int32?)(GALROREN.Common.DAL.Silos.Contact_List.Fields.TITLEID),
                        changedRow.Field(Of Global.System.Boolean?)(GALROREN.Common.DAL.Silos.Contact_List.Fields.ISWEEE).GetValueOrDefault(),
                        changedRow.Field(Of Global.System.Boolean?)(GALROREN.Common.DAL.Silos.Contact_List.Fields.ISREPATASSETALLOWNERRECIPIENT).GetValueOrDefault(),
                        changedRow.Field(Of Global.System.Boolean?)(GALROREN.Common.DAL.Silos.Contact_List.Fields.ISCONSIGNMENTSUMMARYRECIPIENT).GetValueOrDefault(),
                        changedRow.Field(Of Global.System.Boolean?)(GALROREN.Common.DAL.Silos.Contact_List.Fields.ISFOREIGNASSETRECIPIENT).GetValueOrDefault(),
                        changedRow.Field(Of Global.System.Boolean?)(GALROREN.Common.DAL.Silos.Contact_List.Fields.ISREPATASSETSUGGESTEDOWNERRECIPIENT).GetValueOrDefault(),
                        changedRow.Field(Of Global.System.Boolean?)(GALROREN.Common.DAL.Silos.Contact_List.Fields.ISINVOICERECIPIENT).GetValueOrDefault(),
                        changedRow.Field(Of Global.System.Boolean?)(GALROREN.Common.DAL.Silos.Contact_List.Fields.ISSTATEMENTAPPROVALRECIPIENT).GetValueOrDefault()
                        )

                    If Not procResult.Success() Then
                        If procResult.IsNotValidation Then
                            MainForm.LogScreenProcResultError(procResult)
                        End If
                        ' On failure the row is marked and copied into ErrorData in the same order
                        ' as the client type grid, so the copy keeps the error text and flag.
                        changedRow.SetField(Fields.ContactGrid_Columns.COLUMN_ERRORTEXT.ColumnName, procResult.UserErrorMessage())
                        changedRow.SetField(Fields.ContactGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                        If (f.ContactGrid.ErrorData Is Nothing) Then
                            f.ContactGrid.ErrorData = f.ContactGrid.Data.Clone()
                        End If
                        f.ContactGrid.ErrorData.ImportRow(changedRow)
                        f.ContactGrid.ErrorCount += 1
                    Else
                        f.ContactGrid.SuccessCount += 1
                    End If
                Next
			End If

			' As with the client type grid, the outcome is read from the grid's own IsSuccess
			' rather than from the loop.
			Return f.ContactGrid.IsSuccess

		End Function

#End Region


	End Class

End Namespace
