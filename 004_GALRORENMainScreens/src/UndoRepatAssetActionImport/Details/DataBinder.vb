Imports GALROREN.Common.Constants.Constants
Imports GALROREN.Common.DataExtensions
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers
Imports GALROREN.Common
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.Infrastructure.Extensions
Imports RalnoRo.Infrastructure.Helpers
Imports RalnoRo.Authentication.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base

Namespace UndoRepatAssetActionImport.Details
    ''' <summary>
    ''' Loads the client row and the two import grids for the screen and pushes the values into its
    ''' fields.
    ''' </summary>
    Public Class DataBinder

#Region "** Variables **"

        ''' <summary>
        ''' Holds the screen fields, spawn parameters and the abort state that every step here reads
        ''' or sets.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Property IsDirty As Boolean = False

#End Region

#Region "** Constructors **"

        Public Sub New(ByVal configuration As Configuration)

            _cfg = configuration

            ' Set IsDirty to False (ensure it stays that way :-) ) 
            Me.IsDirty = False
        End Sub

#End Region

#Region "** Load Screen Data **"

        ''' <summary>
        ''' Throws ScreenDataException when the call fails (False) or does not return exactly one
        ''' row (True). Nothing here catches it, so it leaves through RefreshControls to the caller.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields

                If .ClientID IsNot Nothing Then

                    ' Load CLIENT FIELDS
                    Dim response = APSV.DataLayer.Client_ImportCount.Get(.ClientID)

                    ' Success
                    If Not response.Success Then Throw New ScreenDataException(response, False)

                    ' Returns ONE Row
                    If Not response.IsSingleRow Then Throw New ScreenDataException(response, True)

                    ' Save Dataset
                    SCREENDATA.CacheItem = response

                Else
                    ' No SCREENDATA Record if ClientID is NULL
                    SCREENDATA.CacheItem = Nothing

                End If

            End With
        End Sub

#End Region


#Region "** Refresh Controls **"

        Public Sub RefreshControls()

            With _cfg.Fields

                ' Suppress events
                WFSV.IsSuppressEvents = True

                '**
                '* Setup Fields from Spawn Parameters for Locating a New Record 
                '**
                If Not _cfg.IsInitialised Then

                    ' Set Spawn Fields to New Record
                    .ClientID = Nothing
                    ' The reset and the spawn ClientID are applied only while the screen is not
                    ' initialised. Later refreshes keep the current ClientID and reload for it.
                    .ClientName = Nothing
                    .HasNoUndoRepatAssetActionImport = False
                    .HasUndoRepatAssetActionImport_InvalidImport = False
                    .HasUndoRepatAssetActionImport_ValidImport = False
                    .OwnerClientID = Nothing

                    ' Load Initial Values from Spawn Parameter Dictionary
                    .ClientID = _cfg.SpawnParameters.ClientID

                End If


                '**
                '* Load Screen Datasets Based on Control Values
                '**
                Try
                    LoadScreenData()
                Catch
                    ' Restore Events before the exception leaves this method
                    WFSV.IsSuppressEvents = False
                    Throw
                End Try

                ' Exit if a CRITICAL Error (we may have lost Connectivity)
                If _cfg.IsAbortAndClose Then

                    ' Restore Events
                    WFSV.IsSuppressEvents = False

                    ' Events are restored before leaving so the flag is not left set after an
                    ' abort.
                    Exit Sub
                End If


                '**
                '* Refresh CONTROL VALUES from Datasets
                '**

                ' Populate ONE-TO-ONE / MANY-TO-ONE Fields
                If .ClientID IsNot Nothing Then .ClientName = SCREENDATA.CacheItem.GetSingleValue(Of String)(Client_ImportCount.Fields.CLIENTNAME, True)
                ' Each read is guarded by ClientID because the cache is Nothing when ClientID is
                ' Nothing. After the first refresh the fields then keep their previous values.
                If .ClientID IsNot Nothing Then .HasNoUndoRepatAssetActionImport = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Client_ImportCount.Fields.HASNOUNDOREPATASSETACTIONIMPORT, True)
                If .ClientID IsNot Nothing Then .HasUndoRepatAssetActionImport_InvalidImport = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Client_ImportCount.Fields.HASUNDOREPATASSETACTIONIMPORT_INVALIDIMPORT, True)
                If .ClientID IsNot Nothing Then .HasUndoRepatAssetActionImport_ValidImport = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Client_ImportCount.Fields.HASUNDOREPATASSETACTIONIMPORT_VALIDIMPORT, True)
                ' OwnerClientID comes from the CLIENTID column of the loaded row, not from the
                ' ClientID field.
                If .ClientID IsNot Nothing Then .OwnerClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Client_ImportCount.Fields.CLIENTID, True)


                ' Restore Events
                WFSV.IsSuppressEvents = False

                ' Values just loaded come from the data, not the user, so the screen starts clean.
                Me.IsDirty = False
            End With
        End Sub

        ' set inital control values
        Public Sub SetControlInitialValues()
        End Sub

#End Region

#Region "** Setup Grids **"

        ''' <summary>
        ''' Loads the valid-import rows for ClientID, adds the control columns, merges leftover
        ''' posting errors and refreshes the grid. Nothing is rethrown. Any exception sets
        ''' abort-and-close, and the Finally block reports it through MainForm.ScreenCriticalError.
        ''' </summary>
        Public Sub Refresh_UndoRepatAssetAction_ValidImportGrid()
            With _cfg.Fields
                Try

                    ' Only continue if a related Parent Key value is present
                    If .ClientID IsNot Nothing Then

                        ' Get Grid Data
                        UndoRepatAssetAction_ValidImportGrid_DATA.CacheItem = APSV.DataLayer.UndoRepatAssetAction_ValidImport.Get(.ClientID)

                        ' Raise an Error for Critical System Errors such as Connection Issue or Read Error 
                        If Not UndoRepatAssetAction_ValidImportGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(UndoRepatAssetAction_ValidImportGrid_DATA.CacheItem, False)

                        ' Set Grid Runtime Access to READ/WRITE
                        .UndoRepatAssetAction_ValidImportGrid.ControlPermissions.RuntimePermissionType = PermissionType.ReadWrite

                        ' Grid Data Table
                        Dim gridData As DataTable = UndoRepatAssetAction_ValidImportGrid_DATA.CacheItem.Data

                        ' (OPTIONAL) Add Grid Control Columns Here ....
                        gridData.Columns.Add(New DataColumn(Fields.UndoRepatAssetAction_ValidImportGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                        ' Adding a column with a DefaultValue fills the rows already in the table.
                        ' Every loaded row therefore starts valid, not deleted, unchanged and
                        ' without error.
                        gridData.Columns.Add(New DataColumn(Fields.UndoRepatAssetAction_ValidImportGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        gridData.Columns.Add(New DataColumn(Fields.UndoRepatAssetAction_ValidImportGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        gridData.Columns.Add(New DataColumn(Fields.UndoRepatAssetAction_ValidImportGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        gridData.Columns.Add(New DataColumn(Fields.UndoRepatAssetAction_ValidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                        ' IF ERROR(s) PRESENT merge them back into the grid data
                        If .UndoRepatAssetAction_ValidImportGrid.ErrorData IsNot Nothing Then

                            ' ERROR(s) whose grid row no longer exists (altered or deleted by another user) are collected and reported
                            Dim errorText As String = Nothing
                            ' Counts only error rows whose PK is no longer in the grid. Rows
                            ' without a PK are never added here.
                            Dim errorList As New List(Of String)
                            ' Loop through all error text rows
                            For Each row As DataRow In .UndoRepatAssetAction_ValidImportGrid.ErrorData.Rows()

                                ' Check if the PK has a value
                                Dim DRGID = row.Field(Of Integer?)(Fields.UndoRepatAssetAction_ValidImportGrid_Columns.UndoRepatAssetActionImportID.ColumnName)

                                ' have a valid PK value for import
                                If DRGID IsNot Nothing Then
                                    ' The ItemArray copy below is positional, so ErrorData must
                                    ' have the same column layout as gridData, including the five
                                    ' control columns added above. That is why the columns are
                                    ' added before the merge. A row whose ID is NULL never
                                    ' matches, and if two grid rows share an ID only the first is
                                    ' overwritten. The query is deferred and runs again for
                                    ' ElementAtOrDefault.
                                    Dim foundRow = From row1 As DataRow In gridData.Rows
                                                   Where row1.Field(Of Integer?)(Fields.UndoRepatAssetAction_ValidImportGrid_Columns.UndoRepatAssetActionImportID.ColumnName) = DRGID
                                                   Select row1

                                    ' a Valid row from import
                                    If foundRow.Any Then

                                        ' Found it - copy the error row over the grid row
                                        gridData.Rows(gridData.Rows.IndexOf(foundRow.ElementAtOrDefault(0))).ItemArray() = row.ItemArray

                                    Else

                                        ' Can't find PK in grid data table (records are missing)
                                        errorText = row.Field(Of String)(Fields.UndoRepatAssetAction_ValidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                        ' Each entry is the ID line followed by the error text
                                        ' from its first "*" onward, e.g. ID 42 with "Failed
                                        ' *Asset gone" gives "UndoRepatAssetActionImportID: 42",
                                        ' then "*Asset gone".
                                        errorList.Add($"{Fields.UndoRepatAssetAction_ValidImportGrid_Columns.UndoRepatAssetActionImportID.ColumnName}: {DRGID}{vbCrLf}{If(errorText IsNot Nothing AndAlso errorText.IndexOf("*"c) >= 0, errorText.Substring(errorText.IndexOf("*"c)) & vbCrLf, "")}")

                                    End If

                                Else

                                    ' Error row without PK => insert it at the top of the grid data
                                    Dim data As DataRow = gridData.NewRow
                                    ' Every row without a PK is inserted at index 0, so these rows
                                    ' end up above the data in reverse order. For example, error
                                    ' rows A then B give B, A, then the loaded rows.
                                    data.ItemArray = row.ItemArray
                                    gridData.Rows.InsertAt(data, 0)

                                End If

                            Next

                            ' Display missing grid elements which caused Errors, but are no longer there (deleted)
                            If errorList.Count > 0 Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, errorList.ToArray())}")

                            ' Show the Error Button if Grid Data has corresponding Rows for remaining error Data
                            If .UndoRepatAssetAction_ValidImportGrid.ErrorData.Rows.Count > errorList.Count Then
                                ' The button is shown when at least one error row landed in the
                                ' grid. For example, 3 error rows with 1 unmatched gives 3 > 1, so
                                ' it is shown. If every row was unmatched, 2 > 2 is false and it
                                ' stays off.
                                Fields.UndoRepatAssetAction_ValidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

                            Else
                                ' NO DISPLAYED ERRORS - Turn off the Error Button
                                Fields.UndoRepatAssetAction_ValidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.NoAccess

                            End If

                            ' Errors present => grid is dirty
                            .UndoRepatAssetAction_ValidImportGrid.IsDirty = True
                        Else

                            ' No errors - Turn off the Error Button
                            Fields.UndoRepatAssetAction_ValidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.NoAccess

                            ' Set IsDirty False if no errors
                            .UndoRepatAssetAction_ValidImportGrid.IsDirty = False
                        End If

                        ' Refresh Grid
                        .UndoRepatAssetAction_ValidImportGrid.ErrorData = Nothing
                        ' ErrorData is cleared before the refresh so the next refresh does not
                        ' merge the same errors again.
                        .UndoRepatAssetAction_ValidImportGrid.RefreshGrid(gridData, Nothing)

                        ' Maintain the Default Permissions
                        .UndoRepatAssetAction_ValidImportGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite

                    Else
                        ' No Grid Records if ClientID is NULL

                        ' Reset the permissions
                        .UndoRepatAssetAction_ValidImportGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.NoAccess

                    End If

                    ' Apply Control Permissions to Grid
                    .UndoRepatAssetAction_ValidImportGrid.ControlPermissions.ApplyPermissionType()

                Catch ex As ScreenDataException

                    ' Raise a Critical Error against the Screen (this will blow away the SCREEN).
                    _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

                Catch ex As Exception

                    ' Raise a Critical Error against the Screen (this will blow away the SCREEN).
                    _cfg.SetAbortAndClose(ex)

                Finally

                    '**
                    '* Critical Error Handling 
                    '**
                    If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

                End Try
            End With
        End Sub

        ''' <summary>
        ''' Same steps as the valid-import refresh, applied to the invalid rows. Changes to one
        ''' usually belong in both.
        ''' </summary>
        Public Sub Refresh_UndoRepatAssetAction_InvalidImportGrid()
            With _cfg.Fields
                Try

                    ' Only continue if a related Parent Key value is present
                    If .ClientID IsNot Nothing Then

                        ' Get Grid Data
                        UndoRepatAssetAction_InvalidImportGrid_DATA.CacheItem = APSV.DataLayer.UndoRepatAssetAction_InvalidImport.Get(.ClientID)

                        ' Raise an Error for Critical System Errors such as Connection Issue or Read Error 
                        If Not UndoRepatAssetAction_InvalidImportGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(UndoRepatAssetAction_InvalidImportGrid_DATA.CacheItem, False)

                        ' Set Grid Runtime Access to READ/WRITE
                        .UndoRepatAssetAction_InvalidImportGrid.ControlPermissions.RuntimePermissionType = PermissionType.ReadWrite

                        ' Grid Data Table
                        Dim gridData As DataTable = UndoRepatAssetAction_InvalidImportGrid_DATA.CacheItem.Data

                        ' (OPTIONAL) Add Grid Control Columns Here ....
                        gridData.Columns.Add(New DataColumn(Fields.UndoRepatAssetAction_InvalidImportGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                        gridData.Columns.Add(New DataColumn(Fields.UndoRepatAssetAction_InvalidImportGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        gridData.Columns.Add(New DataColumn(Fields.UndoRepatAssetAction_InvalidImportGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        gridData.Columns.Add(New DataColumn(Fields.UndoRepatAssetAction_InvalidImportGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        gridData.Columns.Add(New DataColumn(Fields.UndoRepatAssetAction_InvalidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                        ' IF ERROR(s) PRESENT merge them back into the grid data
                        If .UndoRepatAssetAction_InvalidImportGrid.ErrorData IsNot Nothing Then

                            ' ERROR(s) whose grid row no longer exists (altered or deleted by another user) are collected and reported
                            Dim errorText As String = Nothing
                            ' Collects only error rows whose PK is missing from the grid.
                            Dim errorList As New List(Of String)
                            ' Loop through all error text rows
                            For Each row As DataRow In .UndoRepatAssetAction_InvalidImportGrid.ErrorData.Rows()

                                ' Check if the PK has a value
                                Dim DRGID = row.Field(Of Integer?)(Fields.UndoRepatAssetAction_InvalidImportGrid_Columns.UndoRepatAssetActionImportID.ColumnName)

                                ' have a valid PK value for import
                                If DRGID IsNot Nothing Then
                                    ' Positional copy below. ErrorData must carry the same columns
                                    ' as gridData, including the control columns added above.
                                    Dim foundRow = From row1 As DataRow In gridData.Rows
                                                   Where row1.Field(Of Integer?)(Fields.UndoRepatAssetAction_InvalidImportGrid_Columns.UndoRepatAssetActionImportID.ColumnName) = DRGID
                                                   Select row1

                                    ' a Valid row from import
                                    If foundRow.Any Then

                                        ' Found it - copy the error row over the grid row
                                        gridData.Rows(gridData.Rows.IndexOf(foundRow.ElementAtOrDefault(0))).ItemArray() = row.ItemArray

                                    Else

                                        ' Can't find PK in grid data table (records are missing)
                                        errorText = row.Field(Of String)(Fields.UndoRepatAssetAction_InvalidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                        ' Lists the ID line followed by the error text from its
                                        ' first "*" onward.
                                        errorList.Add($"{Fields.UndoRepatAssetAction_InvalidImportGrid_Columns.UndoRepatAssetActionImportID.ColumnName}: {DRGID}{vbCrLf}{If(errorText IsNot Nothing AndAlso errorText.IndexOf("*"c) >= 0, errorText.Substring(errorText.IndexOf("*"c)) & vbCrLf, "")}")

                                    End If

                                Else

                                    ' Error row without PK => insert it at the top of the grid data
                                    Dim data As DataRow = gridData.NewRow
                                    ' Rows without a PK are inserted at index 0, so they show
                                    ' above the data in reverse order.
                                    data.ItemArray = row.ItemArray
                                    gridData.Rows.InsertAt(data, 0)

                                End If

                            Next

                            ' Display missing grid elements which caused Errors, but are no longer there (deleted)
                            If errorList.Count > 0 Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, errorList.ToArray())}")

                            ' Show the Error Button if Grid Data has corresponding Rows for remaining error Data
                            If .UndoRepatAssetAction_InvalidImportGrid.ErrorData.Rows.Count > errorList.Count Then
                                ' Shown only when at least one error row is now in the grid,
                                ' either matched or inserted.
                                Fields.UndoRepatAssetAction_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

                            Else
                                ' NO DISPLAYED ERRORS - Turn off the Error Button
                                Fields.UndoRepatAssetAction_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.NoAccess
                            End If

                            ' Errors present => grid is dirty
                            .UndoRepatAssetAction_InvalidImportGrid.IsDirty = True
                        Else
                            ' No errors - Turn off the Error Button
                            Fields.UndoRepatAssetAction_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.NoAccess

                            ' Set IsDirty False if no errors
                            .UndoRepatAssetAction_InvalidImportGrid.IsDirty = False
                        End If


                        ' Refresh Grid
                        .UndoRepatAssetAction_InvalidImportGrid.ErrorData = Nothing
                        ' Cleared first so these errors are not merged again on the next refresh.
                        .UndoRepatAssetAction_InvalidImportGrid.RefreshGrid(gridData, Nothing)

                        ' Maintain the Default Permissions
                        .UndoRepatAssetAction_InvalidImportGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite

                    Else
                        ' No Grid Records if ClientID is NULL

                        ' Reset the permissions
                        .UndoRepatAssetAction_InvalidImportGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.NoAccess

                    End If

                    ' Apply Control Permissions to Grid
                    .UndoRepatAssetAction_InvalidImportGrid.ControlPermissions.ApplyPermissionType()

                Catch ex As ScreenDataException

                    ' Raise a Critical Error against the Screen (this will blow away the SCREEN).
                    _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

                Catch ex As Exception

                    ' Raise a Critical Error against the Screen (this will blow away the SCREEN).
                    _cfg.SetAbortAndClose(ex)

                Finally

                    '**
                    '* Critical Error Handling 
                    '**
                    If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

                End Try
            End With
        End Sub

#End Region

#Region " ** Screen SubTitle ** "

        ''' <summary>
        ''' Nothing until a client row has been loaded.
        ''' </summary>
        Public Function GetScreenSubTitle() As String
            Return _cfg.Fields.ClientName
        End Function

#End Region

    End Class

End Namespace
