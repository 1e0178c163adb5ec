Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Logic
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security

Imports GALROREN.Common
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Constants
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.APSV
Imports GALROREN.Common.DAL.Framework

Imports GALROREN.Main.Screens.ServiceContract
Imports GALROREN.Main.Screens.ServiceContract.Details


Namespace SalesOrder.Details
    Partial Public Class BusinessLogic

#Region "Properties"

#End Region


#Region "Method overloads"
		''' <summary>
		''' Recomputes the order-line grid's permissions from the current State in three steps:
		''' reset, then set by condition, then apply. The reset comes first so a permission set
		''' under an earlier status is cleared before the new one is worked out. The apply list
		''' covers exactly the columns in the reset list, so a new column given a rule below should
		''' go in both.
		''' </summary>
		Public Sub RefreshState_SalesOrderLineGrid()
			Try
				With _cfg.Fields
					Dim s As State = GetState()
					
					'!Reset All StatePermissions!
					_cfg.Fields.SalesOrderLineGrid.ControlPermissions.ResetState
					_cfg.Fields.SalesOrderLineGrid_Columns.EditSalesOrderLineButton.ControlPermissions.ResetState
					_cfg.Fields.SalesOrderLineGrid_Columns.DeleteButton.ControlPermissions.ResetState
					_cfg.Fields.SalesOrderLineGrid_Columns.OriginalAssetTypeName.ControlPermissions.ResetState
					_cfg.Fields.SalesOrderLineGrid_Columns.OriginalAssetModelName.ControlPermissions.ResetState
					_cfg.Fields.SalesOrderLineGrid_Columns.OriginalManufacturerName.ControlPermissions.ResetState
					_cfg.Fields.SalesOrderLineGrid_Columns.OriginalManufactureYear.ControlPermissions.ResetState
					_cfg.Fields.SalesOrderLineGrid_Columns.OriginalServiceContractName.ControlPermissions.ResetState
					_cfg.Fields.SalesOrderLineGrid_Columns.ClientPalletRef.ControlPermissions.ResetState	
					
	
					'###CONTROL_PERMISSIONS_STATES_START###
					'!DO NOT REMOVE THIS LINE!

					If s.SalesOrderStatusID_Cancelled Then	'To add a condition browse to a part of GALROREN.State.vb file and add in the code line below the following comment line: '!Add extra conditions below this line (concerning what will happen to what Control/Column!
						' The grid goes read-only in seven statuses: Cancelled,
						' CheckInCompleteOrTransferred, CheckInPartial, CheckInPending, Confirmed,
						' OrderComplete and Processed. The Edit and Delete buttons further down
						' are disabled for exactly the same seven, so a status added to one list
						' needs adding to the others.
						.SalesOrderLineGrid.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If

					' Several of these conditions can be true at once. Each target is only ever
					' given one value in this method, so the order of the blocks does not change
					' the result.
					If s.SalesOrderStatusID_CheckInCompleteOrTransferred Then	'To add a condition browse to a part of GALROREN.State.vb file and add in the code line below the following comment line: '!Add extra conditions below this line (concerning what will happen to what Control/Column!
						.SalesOrderLineGrid.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If

					If s.SalesOrderStatusID_CheckInPartial Then	'To add a condition browse to a part of GALROREN.State.vb file and add in the code line below the following comment line: '!Add extra conditions below this line (concerning what will happen to what Control/Column!
						.SalesOrderLineGrid.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If

					If s.SalesOrderStatusID_CheckInPending Then	'To add a condition browse to a part of GALROREN.State.vb file and add in the code line below the following comment line: '!Add extra conditions below this line (concerning what will happen to what Control/Column!
						.SalesOrderLineGrid.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If

					If s.SalesOrderStatusID_Confirmed Then	'To add a condition browse to a part of GALROREN.State.vb file and add in the code line below the following comment line: '!Add extra conditions below this line (concerning what will happen to what Control/Column!
						.SalesOrderLineGrid.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If

					If s.SalesOrderStatusID_OrderComplete Then	'To add a condition browse to a part of GALROREN.State.vb file and add in the code line below the following comment line: '!Add extra conditions below this line (concerning what will happen to what Control/Column!
						.SalesOrderLineGrid.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If

					If s.SalesOrderStatusID_Processed Then	'To add a condition browse to a part of GALROREN.State.vb file and add in the code line below the following comment line: '!Add extra conditions below this line (concerning what will happen to what Control/Column!
						.SalesOrderLineGrid.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If

					' On a transfer, the five Original columns and ClientPalletRef are disabled
					' whatever the status. A transfer that is also Confirmed gets both these and
					' the read-only grid.
					If s.IsTransfer Then	'To add a condition browse to a part of GALROREN.State.vb file and add in the code line below the following comment line: '!Add extra conditions below this line (concerning what will happen to what Control/Column!
						Fields.SalesOrderLineGrid_Columns.OriginalAssetTypeName.ControlPermissions.StatePermissionType = PermissionType.Disabled 'Disables the control.
					End If

					If s.IsTransfer Then	'To add a condition browse to a part of GALROREN.State.vb file and add in the code line below the following comment line: '!Add extra conditions below this line (concerning what will happen to what Control/Column!
						Fields.SalesOrderLineGrid_Columns.OriginalAssetModelName.ControlPermissions.StatePermissionType = PermissionType.Disabled 'Disables the control.
					End If

					If s.IsTransfer Then	'To add a condition browse to a part of GALROREN.State.vb file and add in the code line below the following comment line: '!Add extra conditions below this line (concerning what will happen to what Control/Column!
						Fields.SalesOrderLineGrid_Columns.OriginalManufacturerName.ControlPermissions.StatePermissionType = PermissionType.Disabled 'Disables the control.
					End If

					If s.IsTransfer Then	'To add a condition browse to a part of GALROREN.State.vb file and add in the code line below the following comment line: '!Add extra conditions below this line (concerning what will happen to what Control/Column!
						Fields.SalesOrderLineGrid_Columns.OriginalManufactureYear.ControlPermissions.StatePermissionType = PermissionType.Disabled 'Disables the control.
					End If

					If s.IsTransfer Then	'To add a condition browse to a part of GALROREN.State.vb file and add in the code line below the following comment line: '!Add extra conditions below this line (concerning what will happen to what Control/Column!
						Fields.SalesOrderLineGrid_Columns.OriginalServiceContractName.ControlPermissions.StatePermissionType = PermissionType.Disabled 'Disables the control.
					End If

					If s.IsTransfer Then	'To add a condition browse to a part of GALROREN.State.vb file and add in the code line below the following comment line: '!Add extra conditions below this line (concerning what will happen to what Control/Column!
						Fields.SalesOrderLineGrid_Columns.ClientPalletRef.ControlPermissions.StatePermissionType = PermissionType.Disabled 'Disables the control.
					End If

					If s.SalesOrderStatusID_Cancelled Then	'To add a condition browse to a part of GALROREN.State.vb file and add in the code line below the following comment line: '!Add extra conditions below this line (concerning what will happen to what Control/Column!
						Fields.SalesOrderLineGrid_Columns.EditSalesOrderLineButton.ControlPermissions.StatePermissionType = PermissionType.Disabled 'Disables the control.
					End If

					If s.SalesOrderStatusID_CheckInCompleteOrTransferred Then	'To add a condition browse to a part of GALROREN.State.vb file and add in the code line below the following comment line: '!Add extra conditions below this line (concerning what will happen to what Control/Column!
						Fields.SalesOrderLineGrid_Columns.EditSalesOrderLineButton.ControlPermissions.StatePermissionType = PermissionType.Disabled 'Disables the control.
					End If

					If s.SalesOrderStatusID_CheckInPartial Then	'To add a condition browse to a part of GALROREN.State.vb file and add in the code line below the following comment line: '!Add extra conditions below this line (concerning what will happen to what Control/Column!
						Fields.SalesOrderLineGrid_Columns.EditSalesOrderLineButton.ControlPermissions.StatePermissionType = PermissionType.Disabled 'Disables the control.
					End If

					If s.SalesOrderStatusID_CheckInPending Then	'To add a condition browse to a part of GALROREN.State.vb file and add in the code line below the following comment line: '!Add extra conditions below this line (concerning what will happen to what Control/Column!
						Fields.SalesOrderLineGrid_Columns.EditSalesOrderLineButton.ControlPermissions.StatePermissionType = PermissionType.Disabled 'Disables the control.
					End If

					If s.SalesOrderStatusID_Confirmed Then	'To add a condition browse to a part of GALROREN.State.vb file and add in the code line below the following comment line: '!Add extra conditions below this line (concerning what will happen to what Control/Column!
						Fields.SalesOrderLineGrid_Columns.EditSalesOrderLineButton.ControlPermissions.StatePermissionType = PermissionType.Disabled 'Disables the control.
					End If

					If s.SalesOrderStatusID_OrderComplete Then	'To add a condition browse to a part of GALROREN.State.vb file and add in the code line below the following comment line: '!Add extra conditions below this line (concerning what will happen to what Control/Column!
						Fields.SalesOrderLineGrid_Columns.EditSalesOrderLineButton.ControlPermissions.StatePermissionType = PermissionType.Disabled 'Disables the control.
					End If

					If s.SalesOrderStatusID_Processed Then	'To add a condition browse to a part of GALROREN.State.vb file and add in the code line below the following comment line: '!Add extra conditions below this line (concerning what will happen to what Control/Column!
						Fields.SalesOrderLineGrid_Columns.EditSalesOrderLineButton.ControlPermissions.StatePermissionType = PermissionType.Disabled 'Disables the control.
					End If

					If s.SalesOrderStatusID_Cancelled Then	'To add a condition browse to a part of GALROREN.State.vb file and add in the code line below the following comment line: '!Add extra conditions below this line (concerning what will happen to what Control/Column!
						Fields.SalesOrderLineGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = PermissionType.Disabled 'Disables the control.
					End If

					If s.SalesOrderStatusID_CheckInCompleteOrTransferred Then	'To add a condition browse to a part of GALROREN.State.vb file and add in the code line below the following comment line: '!Add extra conditions below this line (concerning what will happen to what Control/Column!
						Fields.SalesOrderLineGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = PermissionType.Disabled 'Disables the control.
					End If

					If s.SalesOrderStatusID_CheckInPartial Then	'To add a condition browse to a part of GALROREN.State.vb file and add in the code line below the following comment line: '!Add extra conditions below this line (concerning what will happen to what Control/Column!
						Fields.SalesOrderLineGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = PermissionType.Disabled 'Disables the control.
					End If

					If s.SalesOrderStatusID_CheckInPending Then	'To add a condition browse to a part of GALROREN.State.vb file and add in the code line below the following comment line: '!Add extra conditions below this line (concerning what will happen to what Control/Column!
						Fields.SalesOrderLineGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = PermissionType.Disabled 'Disables the control.
					End If

					If s.SalesOrderStatusID_Confirmed Then	'To add a condition browse to a part of GALROREN.State.vb file and add in the code line below the following comment line: '!Add extra conditions below this line (concerning what will happen to what Control/Column!
						Fields.SalesOrderLineGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = PermissionType.Disabled 'Disables the control.
					End If

					If s.SalesOrderStatusID_OrderComplete Then	'To add a condition browse to a part of GALROREN.State.vb file and add in the code line below the following comment line: '!Add extra conditions below this line (concerning what will happen to what Control/Column!
						Fields.SalesOrderLineGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = PermissionType.Disabled 'Disables the control.
					End If

					If s.SalesOrderStatusID_Processed Then	'To add a condition browse to a part of GALROREN.State.vb file and add in the code line below the following comment line: '!Add extra conditions below this line (concerning what will happen to what Control/Column!
						Fields.SalesOrderLineGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = PermissionType.Disabled 'Disables the control.
					End If

					
					'!DO NOT REMOVE THIS LINE!
					'###CONTROL_PERMISSIONS_STATES_END###

					'Apply the Theme 	
					Fields.SalesOrderLineGrid_Columns.EditSalesOrderLineButton.ControlPermissions.ApplyPermissionType
					Fields.SalesOrderLineGrid_Columns.DeleteButton.ControlPermissions.ApplyPermissionType
					Fields.SalesOrderLineGrid_Columns.OriginalAssetTypeName.ControlPermissions.ApplyPermissionType
					Fields.SalesOrderLineGrid_Columns.OriginalAssetModelName.ControlPermissions.ApplyPermissionType
					Fields.SalesOrderLineGrid_Columns.OriginalManufacturerName.ControlPermissions.ApplyPermissionType
					Fields.SalesOrderLineGrid_Columns.OriginalManufactureYear.ControlPermissions.ApplyPermissionType
					Fields.SalesOrderLineGrid_Columns.OriginalServiceContractName.ControlPermissions.ApplyPermissionType
					Fields.SalesOrderLineGrid_Columns.ClientPalletRef.ControlPermissions.ApplyPermissionType

				End With
			Catch ex As Structures.ScreenDataException
				' A ScreenDataException carries a message, parameter text and a user message, and
				' all three are passed on. Any other exception passes only itself.
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				' This runs whether or not an exception was caught here. An abort flag already set
				' on _cfg by earlier code also ends in ScreenCriticalError.
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub
		''' <summary>
		''' Same reset, set and apply pattern for the transfer-line grid. The grid itself is reset,
		''' but only its DeleteButton and ServiceContractID columns get state rules.
		''' </summary>
		Public Sub RefreshState_SalesOrderTransferLineGrid()
			Try
				With _cfg.Fields
					Dim s As State = GetState()
					
					'!Reset All StatePermissions!
					_cfg.Fields.SalesOrderTransferLineGrid.ControlPermissions.ResetState
					_cfg.Fields.SalesOrderTransferLineGrid_Columns.DeleteButton.ControlPermissions.ResetState
					_cfg.Fields.SalesOrderTransferLineGrid_Columns.ServiceContractID.ControlPermissions.ResetState	
					
	
					'###CONTROL_PERMISSIONS_STATES_START###
					'!DO NOT REMOVE THIS LINE!

					If s.IsQuarantineTransferAdd Then	'To add a condition browse to a part of GALROREN.State.vb file and add in the code line below the following comment line: '!Add extra conditions below this line (concerning what will happen to what Control/Column!
						' While adding quarantine transfers, the contract is read-only and lines
						' cannot be deleted. While removing them, only deletion is blocked and the
						' contract stays editable.
						Fields.SalesOrderTransferLineGrid_Columns.ServiceContractID.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If

					If s.IsQuarantineTransferAdd Then	'To add a condition browse to a part of GALROREN.State.vb file and add in the code line below the following comment line: '!Add extra conditions below this line (concerning what will happen to what Control/Column!
						Fields.SalesOrderTransferLineGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = PermissionType.Disabled 'Disables the control.
					End If

					If s.IsQuarantineTransferRemove Then	'To add a condition browse to a part of GALROREN.State.vb file and add in the code line below the following comment line: '!Add extra conditions below this line (concerning what will happen to what Control/Column!
						Fields.SalesOrderTransferLineGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = PermissionType.Disabled 'Disables the control.
					End If

					
					'!DO NOT REMOVE THIS LINE!
					'###CONTROL_PERMISSIONS_STATES_END###

					'Apply the Theme 	
					Fields.SalesOrderTransferLineGrid_Columns.DeleteButton.ControlPermissions.ApplyPermissionType
					Fields.SalesOrderTransferLineGrid_Columns.ServiceContractID.ControlPermissions.ApplyPermissionType
				End With


			Catch ex As Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub
		''' <summary>
		''' Unlike the line grid, the asset-type grid locks only in OrderComplete and Processed. It
		''' stays editable in Confirmed and the check-in statuses.
		''' </summary>
		Public Sub RefreshState_SalesOrderAssetTypeGrid()
			Try
				With _cfg.Fields
					Dim s As State = GetState()
					
					'!Reset All StatePermissions!
					_cfg.Fields.SalesOrderAssetTypeGrid.ControlPermissions.ResetState
					_cfg.Fields.SalesOrderAssetTypeGrid_Columns.IsSelected.ControlPermissions.ResetState	
					
	
					'###CONTROL_PERMISSIONS_STATES_START###
					'!DO NOT REMOVE THIS LINE!

					If s.SalesOrderStatusID_OrderComplete Then	'To add a condition browse to a part of GALROREN.State.vb file and add in the code line below the following comment line: '!Add extra conditions below this line (concerning what will happen to what Control/Column!
						' The grid and its IsSelected column are locked under the same two
						' statuses.
						.SalesOrderAssetTypeGrid.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If

					If s.SalesOrderStatusID_Processed Then	'To add a condition browse to a part of GALROREN.State.vb file and add in the code line below the following comment line: '!Add extra conditions below this line (concerning what will happen to what Control/Column!
						.SalesOrderAssetTypeGrid.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If

					If s.SalesOrderStatusID_OrderComplete Then	'To add a condition browse to a part of GALROREN.State.vb file and add in the code line below the following comment line: '!Add extra conditions below this line (concerning what will happen to what Control/Column!
						Fields.SalesOrderAssetTypeGrid_Columns.IsSelected.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If

					If s.SalesOrderStatusID_Processed Then	'To add a condition browse to a part of GALROREN.State.vb file and add in the code line below the following comment line: '!Add extra conditions below this line (concerning what will happen to what Control/Column!
						Fields.SalesOrderAssetTypeGrid_Columns.IsSelected.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
					End If

					
					'!DO NOT REMOVE THIS LINE!
					'###CONTROL_PERMISSIONS_STATES_END###

					'Apply the Theme 	
					Fields.SalesOrderAssetTypeGrid_Columns.IsSelected.ControlPermissions.ApplyPermissionType
				End With


			Catch ex As Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		''' <summary>
		''' Called when the grid changes. The row's validity is stored in its COLUMN_ISVALID cell.
		''' With no row, that step is skipped, but the permission refresh runs either way.
		''' </summary>
		Public Sub SalesOrderLineGrid_GridChanged(sender As Object, row As GridRow)
    	If row IsNot Nothing Then
    		row.Value(Fields.SalesOrderLineGrid_Columns.COLUMN_ISVALID)	= SalesOrderLineGrid_RowIsValid(row)
    	End If
    
    	SalesOrderLine_RefreshControlPermissions(UserInteractionType.CascadeFromForeignControls, _cfg.Fields.SalesOrderLineGrid.Name)
    End Sub

		''' <summary>
		''' Same pattern as the order-line grid: store the row's validity if there is a row, then
		''' refresh permissions with this grid named as the source.
		''' </summary>
		Public Sub SalesOrderTransferLineGrid_GridChanged(sender As Object, row As GridRow)
    	If row IsNot Nothing Then
    		row.Value(Fields.SalesOrderTransferLineGrid_Columns.COLUMN_ISVALID)	= SalesOrderTransferLineGrid_RowIsValid(row)
    	End If
    
    	SalesOrderTransferLine_RefreshControlPermissions(UserInteractionType.CascadeFromForeignControls, _cfg.Fields.SalesOrderTransferLineGrid.Name)
    End Sub

		Public Sub SalesOrderAssetTypeGrid_GridChanged(sender As Object, row As GridRow)
    	If row IsNot Nothing Then
    		row.Value(Fields.SalesOrderAssetTypeGrid_Columns.COLUMN_ISVALID)	= SalesOrderAssetTypeGrid_RowIsValid(row)
    	End If
    
    	SalesOrderAssetType_RefreshControlPermissions(UserInteractionType.CascadeFromForeignControls, _cfg.Fields.SalesOrderAssetTypeGrid.Name)
    End Sub

		Public Sub SalesOrderFileGrid_GridChanged(sender As Object, row As GridRow)
    	If row IsNot Nothing Then
    		row.Value(Fields.SalesOrderFileGrid_Columns.COLUMN_ISVALID)	= SalesOrderFileGrid_RowIsValid(row)
    	End If
    
    	SalesOrderFile_RefreshControlPermissions(UserInteractionType.CascadeFromForeignControls, _cfg.Fields.SalesOrderFileGrid.Name)
    End Sub

#End Region

#Region "Events"
		''' <summary>
		''' Fills a combo just before its editor opens, using the values of the row being edited, so
		''' each row's list follows that row.
		''' </summary>
		Public Sub SalesOrderTransferLineGrid_CellEditorInitialised(sender As Object, column As Controls.Grids.GridColumn, row As Controls.Grids.GridRow)
			With _cfg.Fields
			Select Case column.ColumnName
				Case Fields.SalesOrderTransferLineGrid_Columns.ServiceContractID.ColumnName
					' The contract list needs the row's asset type and model plus this order's
					' SalesOrderID. If either ID is missing, the combo is bound to Nothing rather
					' than keeping the list from the last row edited.
					If row.Value(Fields.SalesOrderTransferLineGrid_Columns.AssetModelID) IsNot Nothing And row.Value(Fields.SalesOrderTransferLineGrid_Columns.AssetTypeID) IsNot Nothing Then
						Dim ci As CacheItem = APSV.DataLayer.ServiceContract_BySalesOrderID.Get(DirectCast(row.Value(Fields.SalesOrderTransferLineGrid_Columns.AssetTypeID), System.Nullable(Of Int32)), .SalesOrderID, DirectCast(row.Value(Fields.SalesOrderTransferLineGrid_Columns.AssetModelID), System.Nullable(Of Int32)))
						If ci.Success = False Then
							' A failed fetch is thrown as ScreenDataException. This method has no
							' handler, so the exception goes to whatever raised the event.
							Throw New Structures.ScreenDataException(ci, False)
						Else
							.SalesOrderTransferLineGrid.RebindCombo(ci.Data)
						End If
					Else
						.SalesOrderTransferLineGrid.RebindCombo(Nothing)
					End If
				Case Fields.SalesOrderTransferLineGrid_Columns.SuggestedOwnerClientID.ColumnName
					' The owner list is only loaded for lines that were not taken from another
					' order's line. For those lines, the combo is not rebound here.
					If row.Value(Fields.SalesOrderTransferLineGrid_Columns.TransferFromSalesOrderLineID) Is Nothing Then
						Dim ci As CacheItem = APSV.DataLayer.Client_OwnerList.Get(True, True, Nothing, Nothing)
						If ci.Success = False Then
							Throw New Structures.ScreenDataException(ci, False)
						Else
							.SalesOrderTransferLineGrid.RebindCombo(ci.Data)
						End If
					End If
				End Select
			End With
		End Sub

		''' <summary>
		''' Handles every button in the order-line grid. All the open buttons require a saved line
		''' (SalesOrderLineID set). The ID they pass on comes from a different column of the same
		''' row, and the guard does not check that column.
		''' </summary>
		Public Sub SalesOrderLineGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
			With _cfg.Fields
				Select Case buttonName
#Region "Open child screen"
						Case "SALESORDERLINEGRID_EDITSALESORDERLINEBUTTON"
							If row.Value(.SalesOrderLineGrid_Columns.SalesOrderLineID) IsNot Nothing then
								Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(SalesOrderLine.Editor.Configuration), New SalesOrderLine.Editor.SpawnParameters With {.SalesOrderLineID = DirectCast(row.Value(Fields.SalesOrderLineGrid_Columns.SalesOrderLineID), Integer?)})
								' Refresh on any result except Cancel, and also on Cancel when
								' row-version validation was flagged. This way a row-version
								' mismatch still leads to reloaded data.
								If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
									_cfg.Refresh
								End If

							End If

						Case "SALESORDERLINEGRID_DELETEBUTTON"
							' Delete acts on CurrentRow, not the row argument. A row that was not
							' added in this session but has no ID is refused with a message, and
							' nothing changes.
							If .SalesOrderLineGrid.CurrentRow(False).IsAdded = False AndAlso .SalesOrderLineGrid.CurrentRow(False).Value(.SalesOrderLineGrid_Columns.SalesOrderLineID) Is Nothing Then
								MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
								Return
							End If
	
							' A row with no ID (Nothing or DBNull) was never stored, so it is
							' removed from the grid outright. A stored row is only flagged in
							' COLUMN_ISDELETED, and pressing the button again flips the flag back.
							If .SalesOrderLineGrid.CurrentRow(False).Value(.SalesOrderLineGrid_Columns.SalesOrderLineID) Is Nothing OrElse .SalesOrderLineGrid.CurrentRow(False).Value(.SalesOrderLineGrid_Columns.SalesOrderLineID) Is DBNull.Value Then
								.SalesOrderLineGrid.DeleteCurrentRow()
							Else
								.SalesOrderLineGrid.CurrentRow(False).Value(.SalesOrderLineGrid_Columns.COLUMN_ISDELETED) = Not .SalesOrderLineGrid.CurrentRow(False).Value(.SalesOrderLineGrid_Columns.COLUMN_ISDELETED)
							End If
						
							' The repaint shows the changed flag, and IsDirty marks the grid as
							' changed. GridChanged then revalidates and refreshes permissions.
							' After DeleteCurrentRow the current row may be another row or none;
							' if CurrentRow gives Nothing, GridChanged only refreshes permissions.
							.SalesOrderLineGrid.RepaintCurrentRow()
							.SalesOrderLineGrid.IsDirty = True
							SalesOrderLineGrid_GridChanged(.SalesOrderLineGrid, .SalesOrderLineGrid.CurrentRow(False))
						

						Case "SALESORDERLINEGRID_EDITASSETBUTTON"
							If row.Value(.SalesOrderLineGrid_Columns.SalesOrderLineID) IsNot Nothing then
								App.MainForm.OpenScreen(GetType(Asset.Details.Configuration), New Asset.Details.SpawnParameters With {.AssetID = DirectCast(row.Value(Fields.SalesOrderLineGrid_Columns.AssetID), Integer?)})
							End If

						Case "SALESORDERLINEGRID_EDITORIGINALSERVICECONTRACTBUTTON"
							If row.Value(.SalesOrderLineGrid_Columns.SalesOrderLineID) IsNot Nothing then
								App.MainForm.OpenScreen(GetType(ServiceContract.Details.Configuration), New ServiceContract.Details.SpawnParameters With {.ServiceContractID = DirectCast(row.Value(Fields.SalesOrderLineGrid_Columns.OriginalServiceContractID), Integer?)})
							End If

						Case "SALESORDERLINEGRID_EDITSERVICECONTRACTBUTTON"
							If row.Value(.SalesOrderLineGrid_Columns.SalesOrderLineID) IsNot Nothing then
								App.MainForm.OpenScreen(GetType(ServiceContract.Details.Configuration), New ServiceContract.Details.SpawnParameters With {.ServiceContractID = DirectCast(row.Value(Fields.SalesOrderLineGrid_Columns.ServiceContractID), Integer?)})
							End If

						Case "SALESORDERLINEGRID_EDITDISPATCHORDERBUTTON"
							If row.Value(.SalesOrderLineGrid_Columns.SalesOrderLineID) IsNot Nothing then
								' The dispatch screen is told it was opened from a sales-order
								' line.
								App.MainForm.OpenScreen(GetType(DispatchOrder.Details.Configuration), New DispatchOrder.Details.SpawnParameters With {.DispatchOrderID = DirectCast(row.Value(Fields.SalesOrderLineGrid_Columns.DispatchOrderID), Integer?), .IsSalesOrderLineTab = True})
							End If

						Case "SALESORDERLINEGRID_EDITSALESORDER_TRANSFERTOBUTTON"
							If row.Value(.SalesOrderLineGrid_Columns.SalesOrderLineID) IsNot Nothing then
								' The transfer-to and transfer-from buttons open another instance
								' of this same sales-order screen, for the order linked on the
								' row.
								App.MainForm.OpenScreen(GetType(Configuration), New SpawnParameters With {.SalesOrderID = DirectCast(row.Value(Fields.SalesOrderLineGrid_Columns.TransferToSalesOrderID), Integer?)})
							End If

						Case "SALESORDERLINEGRID_EDITSALESORDER_TRANSFERFROMBUTTON"
							If row.Value(.SalesOrderLineGrid_Columns.SalesOrderLineID) IsNot Nothing then
								App.MainForm.OpenScreen(GetType(Configuration), New SpawnParameters With {.SalesOrderID = DirectCast(row.Value(Fields.SalesOrderLineGrid_Columns.TransferFromSalesOrderID), Integer?)})
							End If
#End Region  
				End Select
			End With
		End Sub

#End Region

    End Class
End Namespace
