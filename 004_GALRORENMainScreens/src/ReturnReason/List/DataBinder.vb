Option Explicit On
Option Strict On
Option Infer Off


Imports GALROREN.Main
Imports GALROREN.Common
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Screens.ReturnReason.List.Fields
Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Extensions
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Base


Namespace ReturnReason.List
  Public Class DataBinder

#Region "Properties"

    Private ReadOnly _cfg As Configuration
    Public Property IsDirty As Boolean = False

#End Region

#Region "Constructors"

    Public Sub New(configuration As Configuration)
      _cfg = configuration
    End Sub

#End Region

#Region "Methods"

    Public Sub Refresh_Grid()
      Dim screenFields As Fields = _cfg.Fields

      Try
        'Get the data for the grid
        Grid_DATA.CacheItem = Common.Helpers.APSV.DataLayer.ReturnReason.Get(screenFields.IsActiveFilterCheckBox.IsChecked.Value)
        ' A failed load is thrown as ScreenDataException so that its parameter text and user
        ' message reach SetAbortAndClose.
        If Grid_DATA.CacheItem.Success = False Then Throw New ScreenDataException(Grid_DATA.CacheItem)

        'Configure the screen as necessary based on the data
        screenFields.Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

        'Fix up the columns before putting the data on the grid. We do it here so that the grid column configuration in the database is redundant.
        Dim dt As DataTable = Grid_DATA.CacheItem.Data

        ' These flag columns are not in the loaded data. Rows made by NewRow take these defaults,
        ' while restored error rows bring their own values through ItemArray.
        For Each col As DataColumn In New DataColumn() {
          New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True},
          New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False},
          New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False},
          New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False},
          New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""}
        }
          dt.Columns.Add(col)
        Next

        'After a save all error rows are shown for convenience to the user. If there were errors show them first.
        If screenFields.Grid.ErrorData IsNot Nothing Then

          'Put the errors back onto the grid as they may be manually deleted by the user, this will ensure they stay in synch.
          Dim errors As New List(Of String)
          For Each errRow As DataRow In screenFields.Grid.ErrorData.Rows
            'Get the values for each column in the current row
            'Need this for a deleted record with null id
            Dim __ReturnReasonID As Integer? = errRow.Field(Of Integer?)(Fields.Grid_Columns.ReturnReasonID.ColumnName)

            'If id column has a value then this is any update operation , if not then it is an insert operation
            If __ReturnReasonID.HasValue Then
              ' Grid rows with no ID (pending inserts) compare as Nothing and never match here.
              Dim rows As IEnumerable(Of DataRow) = (From row In dt.Rows.Cast(Of DataRow)() Where row.Field(Of Integer?)(Fields.Grid_Columns.ReturnReasonID.ColumnName) = __ReturnReasonID Select row)
              If Not rows.Any Then
                'This data row no longer exists on the source grid, meaning that the grid must have been updated by another user, report it (should never really happen)
                Dim s As String = errRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                errors.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.ReturnReasonID.ColumnName, __ReturnReasonID, vbCrLf, If(s IsNot Nothing AndAlso s.IndexOf("*"c) >= 0, String.Concat(s.Substring(s.IndexOf("*"c)), vbCrLf), "")))
                Continue For
              End If

              'Update the grid with the error row
              dt.Rows(dt.Rows.IndexOf(rows(0))).ItemArray = errRow.ItemArray
            Else
              'If the grid has the possibility of inserts then we can simple add our row on the table, the grid logic will 
              'handle the "isinserting" routine. Here, no data has been entered.
              Dim newRow As DataRow = dt.NewRow()
              newRow.ItemArray = errRow.ItemArray
              ' Unsaved inserts go to the top so they appear before the loaded rows.
              dt.Rows.InsertAt(newRow, 0)
            End If
          Next

          'Report the errors
          If errors.Count > 0 Then
            MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}{0}Rows affected:{0}{0}{1}", vbCrLf, String.Join(vbCrLf, errors.ToArray)), False)
          End If

          ' If at least one error row made it back onto the grid, show the error button read-only.
          ' If every error row was reported in the message box instead, hide it.
          If screenFields.Grid.ErrorData.Rows.Count > errors.Count Then
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
          Else
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Invisible
          End If

          ' The restored rows are unsaved changes, so mark the grid dirty and the next Grid_Save
          ' sends them again. Inserting is blocked while errors are displayed.
          screenFields.Grid.IsInsertable = False
          screenFields.Grid.IsDirty = True

        Else

          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Invisible
          screenFields.Grid.IsInsertable = True
          screenFields.Grid.IsDirty = False

        End If

        'Reload the grid
        screenFields.Grid.ErrorData = Nothing
        screenFields.Grid.RefreshGrid(dt, Nothing)
        screenFields.Grid.ControlPermissions.ApplyPermissionType()

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        ' This runs in Finally so that any abort recorded in either catch closes the screen.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    Public Sub RefreshMainFilters()
      Dim screenFields As Fields = _cfg.Fields

      ' The filter defaults are set with events suppressed, and suppression is turned off again
      ' before the filter button is updated.
      WFSV.IsSuppressEvents = True

      'If this screen is opened for the first time then default the filters
      If Not _cfg.IsInitialised Then
        'Always set IsActive to false on initial entry
        screenFields.IsActiveFilterCheckBox.IsChecked = False
      End If

      ' On first entry the active filter ends up True, unless the screen was opened with a spawn
      ' value. In that case it stays False.
      If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
        screenFields.IsActiveFilterCheckBox.IsChecked = True
      End If

      WFSV.IsSuppressEvents = False

      If _cfg.DataBinder.Filters_IsValid Then
        screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
      Else
        screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
      End If
    End Sub

    Public Function Filters_IsValid() As Boolean
      'If required then do other filter validation here
      Dim screenFields As Fields = _cfg.Fields

      Return True
    End Function

    Public Function Grid_Save() As Boolean
      Dim screenFields As Fields = _cfg.Fields
      Dim rowResult As GALROREN.Common.DAL.Framework.ProcResult

      If screenFields.Grid.IsDirty Then

        ' Counts start from zero on each save, so the result reflects only this save.
        screenFields.Grid.ResetCounts()

        'Delete the rows
        For Each deletedRow As DataRow In (From row In screenFields.Grid.Data Where row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) = True Select row)
          rowResult = Common.Helpers.APSV.DataLayer.ReturnReason.Delete(deletedRow.Field(Of Integer?)(Silos.ReturnReason.Fields.RETURNREASONID))
          If Not rowResult.Success Then
            'Log errors
            If rowResult.IsNotValidation Then MainForm.LogScreenProcResultError(rowResult)

            deletedRow.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, rowResult.UserErrorMessage())
            deletedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

            ' Clone copies only the structure, so ErrorData gets the grid's columns. ImportRow
            ' then adds the failed row with its error text and flag.
            If screenFields.Grid.ErrorData Is Nothing Then screenFields.Grid.ErrorData = screenFields.Grid.Data.Clone()
            screenFields.Grid.ErrorData.ImportRow(deletedRow)

            screenFields.Grid.ErrorCount += 1
          Else
            screenFields.Grid.SuccessCount += 1
          End If
        Next

        'Now update all updateble rows
        For Each updatedRow As DataRow In (From row In screenFields.Grid.Data Where row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) Select row)

          rowResult = Common.Helpers.APSV.DataLayer.ReturnReason.Save(
            updatedRow.Field(Of Boolean?)(Silos.ReturnReason.Fields.ISACTIVE).GetValueOrDefault(),
            updatedRow.Field(Of Integer?)(Silos.ReturnReason.Fields.RETURNREASONID),
            updatedRow.Field(Of String)(Silos.ReturnReason.Fields.RETURNREASONNAME)
          )

          If Not rowResult.Success Then
            'Log errors
            If rowResult.IsNotValidation Then MainForm.LogScreenProcResultError(rowResult)

            updatedRow.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, rowResult.UserErrorMessage())
            updatedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

            If screenFields.Grid.ErrorData Is Nothing Then screenFields.Grid.ErrorData = screenFields.Grid.Data.Clone()
            screenFields.Grid.ErrorData.ImportRow(updatedRow)

            screenFields.Grid.ErrorCount += 1
          Else
            screenFields.Grid.SuccessCount += 1
          End If

        Next
      End If

      Return screenFields.Grid.IsSuccess
    End Function

#End Region

  End Class
End Namespace
