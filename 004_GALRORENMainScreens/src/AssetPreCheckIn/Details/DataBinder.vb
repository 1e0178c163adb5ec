' Binds the asset pre-check-in screen to its data. It fills the client filter combo, and that
' combo's selected value drives both the parent and child grid loads. On refresh it reloads the
' grid and merges back any rows held in the grid's ErrorData. On save it deletes every row flagged
' as deleted and copies each failed row into ErrorData. A failed save followed by a refresh
' therefore shows the failures again; the refresh then clears ErrorData so they are applied once.
Imports System.Linq
Imports RalnoRo.WinForms.Helpers
Imports System.Collections.Generic
Imports GALROREN.Common
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Resources
Imports RalnoRo.WinForms.Controls.Base
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers.APSV
Imports RalnoRo.WinForms.Settings
Imports System.Data

Namespace AssetPreCheckIn.Details

   Public Class DataBinder

      ''' <summary>
      ''' Supplies the screen fields, the abort-and-close state and this screen's DataBinder
      ''' instance, which every method here reads through.
      ''' </summary>
      Private ReadOnly _cfg As Configuration

      Private _IsDirty As Boolean
      ''' <summary>
      ''' Within this class it is only set, in the constructor; the methods below read and write the
      ''' grid's own IsDirty instead.
      ''' </summary>
      Public Property IsDirty As Boolean
         Get
            Return Me._IsDirty
         End Get
         Set(ByVal Value As Boolean)
            Me._IsDirty = Value
         End Set
      End Property

      Public Sub New(ByVal configuration As Configuration)
         IsDirty = False
         _cfg = configuration
      End Sub

#Region "Data Functions"

      ''' <summary>
      ''' This is mostly a copy of the generated code with a few manual additions to handle errorText addition/removal and updating from errorTable with deletes on disk and updates/inserts from data table where they exist.
      ''' </summary>
      Public Sub Refresh_AssetPreCheckInGrid()
         Dim screenFields As Fields = _cfg.Fields
         Try
            'get all data from disk
            AssetPreCheckInGrid_DATA.CacheItem = DataLayer.AssetPreCheckIn_List.Get(screenFields.ConsignmentClientIDFilterComboBox.SelectedValue)
            ' A failed load throws; the ScreenDataException handler below marks the screen to
            ' abort, and the Finally block then reports it.
            If Not AssetPreCheckInGrid_DATA.CacheItem.Success Then
               Throw New ScreenDataException(AssetPreCheckInGrid_DATA.CacheItem, False, False)
            End If
            screenFields.AssetPreCheckInGrid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Full
            Dim gridDataTable As DataTable = AssetPreCheckInGrid_DATA.CacheItem.Data

            'get all child data from disk
            AssetPreCheckInGrid_DATA.ChildCacheItem = DataLayer.AssetPreCheckInItem_List.Get(screenFields.ConsignmentClientIDFilterComboBox.SelectedValue)
            If Not AssetPreCheckInGrid_DATA.ChildCacheItem.Success Then
               Throw New ScreenDataException(AssetPreCheckInGrid_DATA.ChildCacheItem, False, False)
            End If
            Dim childDataTable As DataTable = AssetPreCheckInGrid_DATA.ChildCacheItem.Data

            'add manual columns
            gridDataTable.Columns.Add(New DataColumn(Fields.AssetPreCheckInGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(System.Boolean)) With {.DefaultValue = True})
            gridDataTable.Columns.Add(New DataColumn(Fields.AssetPreCheckInGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
            gridDataTable.Columns.Add(New DataColumn(Fields.AssetPreCheckInGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
            gridDataTable.Columns.Add(New DataColumn(Fields.AssetPreCheckInGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
            gridDataTable.Columns.Add(New DataColumn(Fields.AssetPreCheckInGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(System.String)) With {.DefaultValue = ""})

            'RE/ADD ERRORS BACK IN
            If screenFields.AssetPreCheckInGrid.ErrorData IsNot Nothing Then
               Dim invalidAssetPreCheckInIDList As New List(Of String)
               For Each errorRow As DataRow In screenFields.AssetPreCheckInGrid.ErrorData.Rows
                  ' A row with an ID refers to a saved record; a null ID marks a row that never
                  ' reached disk, so it is inserted rather than matched.
                  Dim AssetPreCheckInID As Integer? = errorRow.Field(Of Integer?)(Fields.AssetPreCheckInGrid_Columns.AssetPreCheckInID.ColumnName)
                  If AssetPreCheckInID IsNot Nothing Then
                     ' Matches on the nullable ID; a grid row whose ID is null compares as Nothing
                     ' and is never selected.
                     Dim gridRow = gridDataTable.Rows.Cast(Of DataRow).Where(Function(row) row.Field(Of Integer?)(Fields.AssetPreCheckInGrid_Columns.AssetPreCheckInID.ColumnName) = AssetPreCheckInID).Select(Function(row) row)
                     If Not gridRow.Any Then
                        Dim errorText As String = errorRow.Field(Of String)(Fields.AssetPreCheckInGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                        ' Builds a message entry from the ID column's name, the ID, a line break,
                        ' then the error text from its first '*' onward. For example, ID 42 with
                        ' text "x *Locked" gives the ID line followed by "*Locked".
                        invalidAssetPreCheckInIDList.Add(String.Format("{0}: {1}{2}{3}", Fields.AssetPreCheckInGrid_Columns.AssetPreCheckInID.ColumnName, AssetPreCheckInID, vbCrLf, String.Concat(errorText.Substring(errorText.IndexOf("*"c)), vbCrLf) & Nothing))
                     Else
                        ' Overwrites the freshly loaded values with the whole error row, so the
                        ' user's pending edits and error flags replace what came from disk.
                        gridDataTable.Rows(gridDataTable.Rows.IndexOf(gridRow(0))).ItemArray = errorRow.ItemArray
                     End If
                  Else
                     Dim importRow As DataRow = gridDataTable.NewRow()
                     importRow.ItemArray = errorRow.ItemArray
                     ' Unsaved rows go to the top of the grid, ahead of the disk rows.
                     gridDataTable.Rows.InsertAt(importRow, 0)
                  End If
               Next

               If invalidAssetPreCheckInIDList.Count > 0 Then
                  MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, invalidAssetPreCheckInIDList.ToArray())}", False)
               End If

               ' The error button stays available only if at least one error row landed on the
               ' grid. For example, 3 error rows with 1 missing gives 3 > 1, enabled; 2 rows both
               ' missing gives 2 > 2, false, hidden.
               If screenFields.AssetPreCheckInGrid.ErrorData.Rows.Count > invalidAssetPreCheckInIDList.Count Then
                  Fields.AssetPreCheckInGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
               Else
                  Fields.AssetPreCheckInGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
               End If

               ' Restored rows still hold unsaved changes, so the grid stays dirty and the next
               ' save processes them again.
               screenFields.AssetPreCheckInGrid.IsDirty = True
            Else
               Fields.AssetPreCheckInGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
               screenFields.AssetPreCheckInGrid.IsDirty = False
            End If

            ' Cleared once merged so a later refresh does not reapply them; the next failed save
            ' rebuilds it.
            screenFields.AssetPreCheckInGrid.ErrorData = Nothing

            screenFields.AssetPreCheckInGrid.RefreshGrid(gridDataTable, childDataTable)

            screenFields.AssetPreCheckInGrid.ControlPermissions.ApplyPermissionType()

         Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
         Catch ex As Exception
            ' Screen exception handler
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
         Finally
            ' Runs after either handler as well as on success; the critical-error path is taken
            ' only when a handler set the abort flag.
            If _cfg.IsAbortAndClose Then
               MainForm.ScreenCriticalError(_cfg)
            End If

         End Try
      End Sub

#End Region

#Region "Filter Functions"

      Public Sub RefreshMainFilters()
         Dim screenFields As Fields = _cfg.Fields
         ' Suppresses events while the combo is reset and reinitialised, so those changes do not
         ' trigger screen events; suppression is lifted after Initialize.
         WFSV.IsSuppressEvents = True

         ' if the screen is not initialised, then set the default values.
         If Not _cfg.IsInitialised Then
            ' On first load no client is selected, so the filter starts invalid until the user
            ' picks one.
            screenFields.ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
         End If

         FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = DataLayer.Client_SimpleList.Get(Nothing, False, False, False, False, True, False, False, False, Nothing)
         If Not FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Success Then
            Throw New ScreenDataException(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM, False, False)
         End If
         screenFields.ConsignmentClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Data, Client_SimpleList.Fields.CLIENTID, Client_SimpleList.Fields.CLIENTNAME)
         WFSV.IsSuppressEvents = False

         ' The filter button is offered only when Filters_IsValid reports a selected client.
         If _cfg.DataBinder.Filters_IsValid Then
            screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Full
         Else
            screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
         End If
         screenFields = Nothing
      End Sub

      Public Function Filters_IsValid() As Boolean
         ' Any non-null selection counts as valid; the value itself is not checked.
         If Not _cfg.Fields.ConsignmentClientIDFilterComboBox.SelectedValue Is Nothing Then
            Return True
         Else
            Return False
         End If
      End Function

#End Region

#Region "Grid Save Changes"

      ''' <summary>
      ''' This is mostly a copy of the generated code but with a few manual additions
      ''' </summary>
      Public Function AssetPreCheckInGrid_Save() As Boolean
         Dim screenFields As Fields = _cfg.Fields
         ' When the grid is not dirty, nothing is deleted and the result comes from the counts as
         ' the grid last left them.
         If screenFields.AssetPreCheckInGrid.IsDirty Then
            ' Zeroes the success and error counts so that IsSuccess reflects only this save.
            screenFields.AssetPreCheckInGrid.ResetCounts()

            ' A null ISDELETED is read as False by GetValueOrDefault, so only rows explicitly
            ' flagged are deleted.
            For Each deletedRow As DataRow In screenFields.AssetPreCheckInGrid.Data _
                                       .AsEnumerable _
                                       .Where(Function(row) row.Field(Of Boolean?)(Fields.AssetPreCheckInGrid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault).Select(Function(row) row)

               Dim procResult As ProcResult = DataLayer.AssetPreCheckIn.Delete(deletedRow.Field(Of Integer?)(AssetPreCheckIn_List.Fields.ASSETPRECHECKINID))              'DELETE
               If Not procResult.Success Then
                  ' Validation failures are shown on the row but not logged; other failures are
                  ' also logged.
                  If procResult.IsNotValidation Then
                     MainForm.LogScreenProcResultError(procResult)
                  End If

                  ' Writing the message and the flag onto the row itself means the copied error
                  ' row carries them into the next refresh.
                  deletedRow.SetField(Of String)(Fields.AssetPreCheckInGrid_Columns.COLUMN_ERRORTEXT.ColumnName, procResult.UserErrorMessage(Nothing, Nothing))
                  deletedRow.SetField(Of Boolean)(Fields.AssetPreCheckInGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                  'update error table
                  If screenFields.AssetPreCheckInGrid.ErrorData Is Nothing Then
                     ' Clone copies the schema without rows, so ErrorData starts empty with the
                     ' grid's columns, and ImportRow then adds each failed row's values.
                     screenFields.AssetPreCheckInGrid.ErrorData = screenFields.AssetPreCheckInGrid.Data.Clone
                  End If
                  screenFields.AssetPreCheckInGrid.ErrorData.ImportRow(deletedRow)

                  screenFields.AssetPreCheckInGrid.ErrorCount += 1

               Else
                  'successful save
                  screenFields.AssetPreCheckInGrid.SuccessCount += 1
               End If
            Next
         End If

         ' Success is derived by the grid from the counts gathered above.
         Return screenFields.AssetPreCheckInGrid.IsSuccess
      End Function

#End Region

   End Class
End Namespace
