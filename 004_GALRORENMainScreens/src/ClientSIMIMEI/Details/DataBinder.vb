' Loads one client's import counts and its two SIM IMEI import grids from the data layer, keyed on
' a client ID taken from the spawn parameters on the first RefreshControls. RefreshControls calls
' LoadScreenData, which stores the single Client_ImportCount row in SCREENDATA. It then copies the
' client name and three import flags out of that row. Each grid refresh method fetches its own
' rows, adds five helper columns and merges any ErrorData rows left from a save before handing the
' table to its grid. The grid methods catch their own failures, record them with
' _cfg.SetAbortAndClose and report them through MainForm.ScreenCriticalError, while
' RefreshControls checks IsAbortAndClose before reading the loaded row.
Imports System.Data.Common
Imports GALROREN.Common.Constants
Imports GALROREN.Common.DAL.Types
Imports GALROREN.Common.DAL.Structures
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Utility
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace ClientSIMIMEI.Details
	''' <summary>
	''' Loads one client's import counts and the valid and invalid SIM IMEI import grids. Save
	''' errors are merged back into the matching grid rows. Written after ForeignAssetActionImport.Details'
	''' DataBinder (the same Client_ImportCount screen with two import grids).
	''' </summary>
	Public Class DataBinder
		''' <summary>
		''' Supplies Fields, the spawn parameters and the abort state that every method here reads
		''' or writes.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' Reset to False by the constructor and by each RefreshControls that ends without an
		''' abort; no code in this class sets it to True.
		''' </summary>
		Public Property IsDirty As Boolean = False

		#Region "Constructor"

		Public Sub New(configuration As Configuration)
			_cfg = configuration

			Me.IsDirty = False
		End Sub

		#End Region

		#Region "Load Screen Data"

		''' <summary>
		''' Stores the client's Client_ImportCount row in SCREENDATA.CacheItem, or clears it when
		''' there is no client, so RefreshControls never reads a row belonging to another client. A
		''' failed fetch or a result that is not a single row raises ScreenDataException. That
		''' exception is not caught here and leaves before SCREENDATA is updated.
		''' </summary>
		Private Sub LoadScreenData()
			With _cfg.Fields

				' CLIENTID
				If .ClientID.HasValue Then
					Dim cacheItemLoad1 As GALROREN.Common.DAL.Framework.CacheItem = APSV.DataLayer.Client_ImportCount.Get(.ClientID)
					If Not cacheItemLoad1.Success Then Throw New ScreenDataException(cacheItemLoad1, false, false)
					If Not cacheItemLoad1.IsSingleRow Then Throw New ScreenDataException(cacheItemLoad1, true, false)
					SCREENDATA.CacheItem = cacheItemLoad1
				Else
					SCREENDATA.CacheItem = Nothing
				End If
			End With
		End Sub

		#End Region

		#Region "RefreshControls"

		Public Sub RefreshControls()
			With _cfg.Fields
				' Suppression is raised before any field is assigned and lowered only after all
				' are set, so the whole refresh, including the data load, runs under it.
				WFSV.IsSuppressEvents = true
				' Only loads first time
				If Not _cfg.IsInitialised
					' On the first call every shown field is reset before ClientID is taken from
					' the spawn parameters. Later calls keep the current ClientID, so a refresh
					' reloads the same client.
					.ClientID = Nothing
					.ClientName = Nothing
					.HasClientSIMIMEIImport_InvalidImport = false
					.HasClientSIMIMEIImport_ValidImport = false
					.HasNoClientSIMIMEIImport = false
					.ClientID = _cfg.SpawnParameters.ClientID
				End If

				' Load Screen Data
				LoadScreenData()

				' Reading is skipped once the screen is set to abort. Each value is read only when
				' ClientID has a value, because LoadScreenData leaves CacheItem as Nothing
				' otherwise and the fields then keep their reset values.
				If Not _cfg.IsAbortAndClose Then
					'  CLIENTID
					If .ClientID.HasValue Then .ClientName = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Client_ImportCount.Fields.CLIENTNAME, True)

					' HASCLIENTSIMIMEIIMPORT_INVALIDIMPORT
					If .ClientID.HasValue Then .HasClientSIMIMEIImport_InvalidImport = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.Client_ImportCount.Fields.HASCLIENTSIMIMEIIMPORT_INVALIDIMPORT, True)

					' HASCLIENTSIMIMEIIMPORT_VALIDIMPORT
					If .ClientID.HasValue Then .HasClientSIMIMEIImport_ValidImport = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.Client_ImportCount.Fields.HASCLIENTSIMIMEIIMPORT_VALIDIMPORT, True)

					' HASNOCLIENTSIMIMEIIMPORT
					If .ClientID.HasValue Then .HasNoClientSIMIMEIImport = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.Client_ImportCount.Fields.HASNOCLIENTSIMIMEIIMPORT, True)

				End If
				WFSV.IsSuppressEvents = false
				' IsDirty is cleared only by a refresh that did not abort, so an aborting screen
				' keeps its earlier dirty state.
				If Not _cfg.IsAbortAndClose Then Me.IsDirty = false
			End With
		End Sub

		#End Region

		#Region "SetControlInitialValues"

		Public Sub SetControlInitialValues()
		End Sub

		#End Region


		''' <summary>
		''' Loads the valid-import rows for the current client into its grid, or hides the grid when
		''' there is no client. The order of steps matters. Helper columns are added before errors
		''' are merged, because error rows are copied into dt position by position and need the same
		''' column layout. ErrorData is cleared before RefreshGrid, so the same errors are not
		''' merged again on the next refresh.
		''' </summary>
		Public Sub Refresh_ClientSIMIMEI_ValidImportGrid()
			With _cfg.Fields
				Try
					If .ClientID Is Nothing Then
						.ClientSIMIMEI_ValidImportGrid.ControlPermissions.DesignPermissionType = PermissionType.Hidden
					Else
						ClientSIMIMEI_ValidImportGrid_DATA.CacheItem = APSV.DataLayer.ClientSIMIMEI_ValidImport.Get(.ClientID)
						If Not ClientSIMIMEI_ValidImportGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(ClientSIMIMEI_ValidImportGrid_DATA.CacheItem, False, False)
						.ClientSIMIMEI_ValidImportGrid.ControlPermissions.RuntimePermissionType = PermissionType.Shown

						'populate hidden grid column for business logic.
						Dim dt As DataTable = ClientSIMIMEI_ValidImportGrid_DATA.CacheItem.Data
						' Five helper columns are appended to the fetched table, so each loaded
						' row starts with ISVALID True, ISDELETED, HASCHANGED and ERRORFLAG False,
						' and an empty ERRORTEXT.
						dt.Columns.Add(New DataColumn(Fields.ClientSIMIMEI_ValidImportGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
						dt.Columns.Add(New DataColumn(Fields.ClientSIMIMEI_ValidImportGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
						dt.Columns.Add(New DataColumn(Fields.ClientSIMIMEI_ValidImportGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
						dt.Columns.Add(New DataColumn(Fields.ClientSIMIMEI_ValidImportGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
						dt.Columns.Add(New DataColumn(Fields.ClientSIMIMEI_ValidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

						If .ClientSIMIMEI_ValidImportGrid.ErrorData IsNot Nothing Then
							'when error data is returned then append to existing grid row...
							Dim invalidKeys As New List(Of String)
							' Each error row is matched on ClientSIMIMEIImportID. Worked case: an
							' error row with ID 42 that is still in dt overwrites that row's
							' values. If no row has ID 42, the error row is listed for the message
							' box instead. An error row with no ID is treated as a new insert and
							' added to dt.
							For Each errorRow As DataRow In .ClientSIMIMEI_ValidImportGrid.ErrorData.Rows
								Dim clientSIMIMEIImportID As Integer? = errorRow.Field(Of Integer?)(Fields.ClientSIMIMEI_ValidImportGrid_Columns.ClientSIMIMEIImportID.ColumnName)
								If clientSIMIMEIImportID IsNot Nothing Then
									'find grid rows where the ClientSIMIMEIImportID matches...
									Dim gridRows = From row As DataRow In dt.Rows
													Where row.Field(Of Integer?)(Fields.ClientSIMIMEI_ValidImportGrid_Columns.ClientSIMIMEIImportID.ColumnName) = clientSIMIMEIImportID
													Select row
									' Only the first matching grid row is overwritten; ItemArray
									' copies every value of the error row in column order.
									If Not gridRows.Any Then
										Dim errorText As String = errorRow.Field(Of String)(Fields.ClientSIMIMEI_ValidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
										' One entry per lost row: the ID column name, ": 42" for
										' ID 42, then the error text from its first '*' onward.
										invalidKeys.Add(Fields.ClientSIMIMEI_ValidImportGrid_Columns.ClientSIMIMEIImportID.ColumnName & ": " & clientSIMIMEIImportID & vbNewLine & errorText.Substring(errorText.IndexOf("*"c)) & vbNewLine & "")
									Else
										'if grid row still exists then copy row error data...
										dt.Rows(dt.Rows.IndexOf(gridRows(0))).ItemArray = errorRow.ItemArray
									End If
								Else
									'potentially a newly inserted row so add a new row with the error data...
									Dim newrow As DataRow = dt.NewRow()
									newrow.ItemArray = errorRow.ItemArray
									' Index 0 puts the unsaved row above all loaded rows in the
									' table.
									dt.Rows.InsertAt(newrow, 0)
								End If
							Next
							' The message box appears only when at least one error could not be
							' placed, and it lists every lost entry.
							If invalidKeys.Count > 0 Then
								MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}",
																		vbNewLine & vbNewLine,
																		vbNewLine & vbNewLine,
																		String.Join(vbNewLine, invalidKeys.ToArray)
																		), False)
							End If
							'count display button validations
							If .ClientSIMIMEI_ValidImportGrid.ErrorData.Rows.Count > invalidKeys.Count Then
								' The error button column is shown read-only when at least one
								' error row landed in the grid, counting rows with no ID. For
								' example, 3 error rows with 1 lost gives 3 > 1, so the column is
								' shown; 2 error rows both lost gives 2 > 2 false, so it is
								' hidden.
								Fields.ClientSIMIMEI_ValidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
							Else
								Fields.ClientSIMIMEI_ValidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
							End If
							' The grid is marked dirty whenever error data was merged; the branch
							' below leaves it clean when there was none.
							.ClientSIMIMEI_ValidImportGrid.IsDirty = True
						Else
							Fields.ClientSIMIMEI_ValidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
							.ClientSIMIMEI_ValidImportGrid.IsDirty = False
						End If
						' Cleared before RefreshGrid so a later refresh starts without these
						' errors.
						.ClientSIMIMEI_ValidImportGrid.ErrorData = Nothing
						.ClientSIMIMEI_ValidImportGrid.RefreshGrid(dt)
						.ClientSIMIMEI_ValidImportGrid.ControlPermissions.DesignPermissionType = PermissionType.Shown
					End If
					' Runs in both branches, so the Hidden state set for a missing client also
					' takes effect.
					.ClientSIMIMEI_ValidImportGrid.ControlPermissions.ApplyPermissionType
				Catch ex As ScreenDataException
					' Screen data failures pass their message, parameter text and user message on;
					' any other exception is recorded as it is.
					_cfg.SetAbortAndClose(ex,
											ex.Message,
											ex.ParameterText,
											ex.UserErrorMessage)
				Catch ex As Exception
					_cfg.SetAbortAndClose(ex)
				Finally
					' Checks the flag rather than whether this call threw, so an abort already
					' recorded before this call is also reported here.
					If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
				End Try
			End With
		End Sub

		''' <summary>
		''' Loads the invalid-import rows in the same steps as the valid-import refresh: fetch,
		''' helper columns, error merge, message, error button and dirty state. The two methods are
		''' parallel and differ only in data source, grid and column constants.
		''' </summary>
		Public Sub Refresh_ClientSIMIMEI_InvalidImportGrid()
			With _cfg.Fields
				Try
					If .ClientID Is Nothing Then
						.ClientSIMIMEI_InvalidImportGrid.ControlPermissions.DesignPermissionType = PermissionType.Hidden
					Else
						ClientSIMIMEI_InvalidImportGrid_DATA.CacheItem = APSV.DataLayer.ClientSIMIMEI_InvalidImport.Get(.ClientID)
						If Not ClientSIMIMEI_InvalidImportGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(ClientSIMIMEI_InvalidImportGrid_DATA.CacheItem, False, False)
						.ClientSIMIMEI_InvalidImportGrid.ControlPermissions.RuntimePermissionType = PermissionType.Shown

						'populate hidden grid column for business logic.
						Dim dt As DataTable = ClientSIMIMEI_InvalidImportGrid_DATA.CacheItem.Data
						dt.Columns.Add(New DataColumn(Fields.ClientSIMIMEI_InvalidImportGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
						dt.Columns.Add(New DataColumn(Fields.ClientSIMIMEI_InvalidImportGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
						dt.Columns.Add(New DataColumn(Fields.ClientSIMIMEI_InvalidImportGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
						dt.Columns.Add(New DataColumn(Fields.ClientSIMIMEI_InvalidImportGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
						dt.Columns.Add(New DataColumn(Fields.ClientSIMIMEI_InvalidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

						If .ClientSIMIMEI_InvalidImportGrid.ErrorData IsNot Nothing Then
							'when error data is returned then append to existing grid row...
							Dim invalidKeys As New List(Of String)
							' Error rows are matched, listed or inserted exactly as in the
							' valid-import grid.
							For Each errorRow As DataRow In .ClientSIMIMEI_InvalidImportGrid.ErrorData.Rows
								Dim clientSIMIMEIImportID As Integer? = errorRow.Field(Of Integer?)(Fields.ClientSIMIMEI_InvalidImportGrid_Columns.ClientSIMIMEIImportID.ColumnName)
								If clientSIMIMEIImportID IsNot Nothing Then
									'find grid rows where the ClientSIMIMEIImportID matches...
									Dim gridRows = From row As DataRow In dt.Rows
													Where row.Field(Of Integer?)(Fields.ClientSIMIMEI_InvalidImportGrid_Columns.ClientSIMIMEIImportID.ColumnName) = clientSIMIMEIImportID
													Select row
									If Not gridRows.Any Then
										Dim errorText As String = errorRow.Field(Of String)(Fields.ClientSIMIMEI_InvalidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
										invalidKeys.Add(Fields.ClientSIMIMEI_InvalidImportGrid_Columns.ClientSIMIMEIImportID.ColumnName & ": " & clientSIMIMEIImportID & vbNewLine & errorText.Substring(errorText.IndexOf("*"c)) & vbNewLine & "")
									Else
										'if grid row still exists then copy row error data...
										dt.Rows(dt.Rows.IndexOf(gridRows(0))).ItemArray = errorRow.ItemArray
									End If
								Else
									'potentially a newly inserted row so add a new row with the error data...
									Dim newrow As DataRow = dt.NewRow()
									newrow.ItemArray = errorRow.ItemArray
									dt.Rows.InsertAt(newrow, 0)
								End If
							Next
							If invalidKeys.Count > 0 Then
								MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}",
																		vbNewLine & vbNewLine,
																		vbNewLine & vbNewLine,
																		String.Join(vbNewLine, invalidKeys.ToArray)
																		), False)
							End If
							'count display button validations
							If .ClientSIMIMEI_InvalidImportGrid.ErrorData.Rows.Count > invalidKeys.Count Then
								' The same count rule applies: read-only when more error rows
								' exist than were lost, otherwise hidden.
								Fields.ClientSIMIMEI_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
							Else
								Fields.ClientSIMIMEI_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
							End If
							.ClientSIMIMEI_InvalidImportGrid.IsDirty = True
						Else
							Fields.ClientSIMIMEI_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
							.ClientSIMIMEI_InvalidImportGrid.IsDirty = False
						End If
						.ClientSIMIMEI_InvalidImportGrid.ErrorData = Nothing
						.ClientSIMIMEI_InvalidImportGrid.RefreshGrid(dt)
						.ClientSIMIMEI_InvalidImportGrid.ControlPermissions.DesignPermissionType = PermissionType.Shown
					End If
					.ClientSIMIMEI_InvalidImportGrid.ControlPermissions.ApplyPermissionType
				Catch ex As ScreenDataException
					_cfg.SetAbortAndClose(ex,
											ex.Message,
											ex.ParameterText,
											ex.UserErrorMessage)
				Catch ex As Exception
					_cfg.SetAbortAndClose(ex)
				Finally
					If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
				End Try
			End With
		End Sub

		#Region "Helper Functions"

		''' <summary>
		''' Returns the client name that RefreshControls read from the loaded row; it is Nothing
		''' after a first refresh with no client.
		''' </summary>
		Public Function GetScreenSubTitle() As String
			Return _cfg.Fields.ClientName
		End Function

		#End Region

	End Class

End Namespace
