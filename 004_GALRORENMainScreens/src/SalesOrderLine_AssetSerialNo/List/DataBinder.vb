' Builds the asset serial number list screen's grid and filter state from the shared
' configuration. Refresh_Grid loads rows for the current serial number filter and adds per-row
' tracking columns. It then merges back any rows left in the grid's ErrorData so that unsaved,
' failed edits reappear, and it decides whether the error button shows. Any failure flags the
' screen to abort and close. RefreshMainFilters clears the filter before initialisation and shows
' the filter button only while Filters_IsValid holds.
Imports System.Collections.Generic
Imports System.Linq
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common

Namespace SalesOrderLine_AssetSerialNo.List
Public Class DataBinder
#Region "Variables"
	''' <summary>
	''' Supplies the screen's fields, the abort-and-close state and the DataBinder that
	''' RefreshMainFilters calls back into.
	''' </summary>
	Private ReadOnly _cfg As Configuration
#End Region
#Region "Public Properties"
	Public Property IsDirty As Boolean = False
#End Region
#Region "Contructor"
	Public Sub New(configuration As Configuration)
		_cfg = configuration
	End Sub
#End Region
#Region "Set Screen Methods"
	Public Sub Refresh_Grid()
		Dim f As Fields = _cfg.Fields
		Try
			Grid_DATA.CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetSerialNoList.Get(f.AssetSerialNoFilterTextBox.Value)
			' A failed fetch goes to the ScreenDataException handler, so none of the grid steps
			' below run.
			If Grid_DATA.CacheItem.Success = False Then Throw New Structures.ScreenDataException(Grid_DATA.CacheItem)
			f.Grid.ControlPermissions.RuntimePermissionType = Security.PermissionType.View '''temp turn off
			Dim dt As DataTable = Grid_DATA.CacheItem.Data
			' Every fetched row gets these defaults: valid, not deleted, unchanged, no error and
			' empty error text.
			dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
			dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
			dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
			dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
			dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
			' ErrorData holds rows kept from an earlier attempt; it is merged into the freshly
			' fetched table.
			If f.Grid.ErrorData IsNot Nothing Then
				Dim missingErrorDataRows As New List(Of String)
				For Each row As DataRow In f.Grid.ErrorData.Rows
					Dim rowSalesOrderLineID? As Integer
					rowSalesOrderLineID = row.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName)
					If rowSalesOrderLineID IsNot Nothing Then
						Dim matchingRows As IEnumerable(Of DataRow) = From row_ In dt
									Where row_.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName) = rowSalesOrderLineID
									Select row_
						If matchingRows.Any = False Then 'Cannot find the corresponding row in the grid so data cannot be updated
							Dim errorText As String = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
							missingErrorDataRows.Add($"{Fields.Grid_Columns.SalesOrderLineID.ColumnName}: {rowSalesOrderLineID}{vbNewLine}{errorText.Substring(errorText.IndexOf("*"c)) & vbNewLine}")
						Else
							' Copying ItemArray works position by position, so ErrorData must have
							' the same column layout as dt, tracking columns included.
							dt.Rows(dt.Rows.IndexOf(matchingRows(0))).ItemArray = row.ItemArray
						End If
					Else	'New row so just add it back in
						Dim newRow As DataRow = dt.NewRow
						newRow.ItemArray = row.ItemArray
						dt.Rows.InsertAt(newRow, 0)
					End If
				Next
				If missingErrorDataRows.Count > 0 Then
					MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine}{vbNewLine}Rows affected:{vbNewLine}{vbNewLine}{String.Join(vbNewLine,missingErrorDataRows.ToArray)}")
				End If
				' The error button shows if at least one error row was placed. With 3 error rows
				' and 1 missing, 3 > 1 gives Modal. With all 3 missing, it is Hidden.
				If f.Grid.ErrorData.Rows.Count > missingErrorDataRows.Count Then
					Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Modal
				Else
					Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
				End If
				f.Grid.IsDirty = True
			Else
				Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
				f.Grid.IsDirty = False
			End If
			' Cleared so the same error rows are not merged again on the next refresh.
			f.Grid.ErrorData = Nothing
			f.Grid.RefreshGrid(dt, Nothing)
			f.Grid.ControlPermissions.ApplyPermissionType() 'reset Allocated to runtime permissions
		Catch ex As Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex)
		Finally
			' Runs after either handler, so both failure paths reach ScreenCriticalError.
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub
#End Region
#Region "Filters"
	Public Sub RefreshMainFilters()
		Dim f As Fields = _cfg.Fields
		' Events are suppressed so that clearing the filter does not fire change handlers.
		WFSV.IsSuppressEvents = True
		If Not _cfg.IsInitialised Then
			f.AssetSerialNoFilterTextBox.Value = Nothing
		End If
		WFSV.IsSuppressEvents = False
		If _cfg.DataBinder.Filters_IsValid Then
			f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.View
		Else
			f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
		End If
	End Sub
	Public Function Filters_IsValid() As Boolean
		' Only a value of Nothing counts as invalid. Any other value, whatever its content,
		' passes.
		If _cfg.Fields.AssetSerialNoFilterTextBox.Value Is Nothing Then
			Return False
		Else
			Return True
		End If
	End Function
#End Region
End Class
End Namespace
