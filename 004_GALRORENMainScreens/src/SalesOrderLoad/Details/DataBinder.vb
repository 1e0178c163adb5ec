' Binds one sales order load record to screen fields held in a shared configuration object. It
' fetches the record, fills status flags and input controls from it, loads the load type and
' haulier lookup lists, refreshes a grid of linked sales orders with any pending row errors merged
' in, and saves the edited values back. RefreshControls must run before SetControlInitialValues,
' because the latter records the date pickers' current values as their initial values. Loading
' failures are raised as ScreenDataException; the grid refresh catches them and sends them to the
' configuration's abort-and-close path.
Imports RalnoRo.WinForms.Structures
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers
Imports GALROREN.Common

Namespace SalesOrderLoad.Details
Public Class DataBinder

    ''' <summary>
    ''' Shared configuration whose Fields hold every control and screen variable read and written
    ''' here; it also carries the initialisation flag, spawn parameters and abort state.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Cleared at construction, at the end of RefreshControls and after a successful save; nothing
    ''' in this class sets it to True.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
        _cfg = configuration
        IsDirty = False
    End Sub

#Region " Load Data - HERE FOR REFERENCE ONLY(doesn't work because this is a partial class) "
#Region " Load Screen Data "

    ''' <summary>
    ''' With an ID, fetches the load record and requires exactly one row: a failed fetch throws, and
    ''' a result other than a single row throws with the second argument True. With no ID the cache
    ''' item is cleared, so a new load starts from nothing.
    ''' </summary>
    Private Sub LoadScreenData()

        With _cfg.Fields

            If .SalesOrderLoadID.HasValue Then
                Dim cni As CacheItem = APSV.DataLayer.SalesOrderLoad.Get(.SalesOrderLoadID)
                If Not cni.Success Then Throw New ScreenDataException(cni)
                If Not cni.IsSingleRow Then Throw New ScreenDataException(cni, True)
                SCREENDATA.CacheItem = cni
            Else
                SCREENDATA.CacheItem = Nothing
            End If

        End With

    End Sub

#End Region
#Region " Main_RefreshControls "

    'call this from your main control refresh routine
    Public Sub RefreshControls()

        With _cfg.Fields
            ' Events are suppressed while controls are filled so that setting values in code does
            ' not fire change handlers; suppression is lifted on the abort exit and at the normal
            ' end.
            WFSV.IsSuppressEvents = True

            ' Only before initialisation are all fields and controls blanked and the ID taken from
            ' the spawn parameters. Later refreshes keep the current ID, such as one assigned by
            ' Main_Save, and reload from it.
            If Not _cfg.IsInitialised Then

                .IsCancelled = False
                .IsComplete = False
                .IsDelivered = False
                .IsDeliveredPartial = False

                .LoadFullName = Nothing

                .SalesOrderLoadID = Nothing
                .TrafficLightID = Nothing

                .AddedTextTextBox.Value = Nothing

                .CancelledTextTextBox.Value = Nothing

                .DriverNameTextBox.Value = Nothing

                .HaulierBookingRefTextBox.Value = Nothing

                .LoadNoTextTextBox.Value = Nothing

                .LoadTypeIDComboBox.SelectedValue = Nothing

                .NotesTextBox.Value = Nothing

                .OriginatorClientNameTextTextBox.Value = Nothing

                .SalesOrderLoadStatusNameTextBox.Value = Nothing

                .ScheduledCollectionDateDatePicker.Value = Nothing

                .ScheduledDeliveryDateDatePicker.Value = Nothing

                .VehicleRegTextBox.Value = Nothing

                .HaulierIDComboBox.SelectedValue = Nothing

                ' Set after the blanking above so the spawned ID is not overwritten; a spawned ID
                ' of Nothing leaves the screen on a new load.
                .SalesOrderLoadID = _cfg.SpawnParameters.SalesOrderLoadID

            End If

            ' Must run after the ID is settled, because every read below comes from the cache item
            ' this fills.
            LoadScreenData()

            ' When the configuration is already flagged to abort, the method leaves before reading
            ' any values and restores events first.
            If _cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
                Exit Sub
            End If

            REM load screen variables
            If .SalesOrderLoadID.HasValue Then
                ' Each read is guarded by HasValue because with no ID the cache item is Nothing;
                ' without the guard, a new load would fail on the first read.
                .IsCancelled = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.SalesOrderLoad.Fields.ISCANCELLED)
            End If

            If .SalesOrderLoadID.HasValue Then
                .IsComplete = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.SalesOrderLoad.Fields.ISCOMPLETE)
            End If

            If .SalesOrderLoadID.HasValue Then
                .IsDelivered = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.SalesOrderLoad.Fields.ISDELIVERED)
            End If

            If .SalesOrderLoadID.HasValue Then
                .IsDeliveredPartial = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.SalesOrderLoad.Fields.ISDELIVEREDPARTIAL)
            End If

            If .SalesOrderLoadID.HasValue Then
                .LoadFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.SalesOrderLoad.Fields.LOADFULLNAME)
            End If

            If .SalesOrderLoadID.HasValue Then
                ' IDs and dates are read as nullable types so these fields can hold no value.
                .TrafficLightID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.SalesOrderLoad.Fields.TRAFFICLIGHTID)
            End If

            REM load controls
            If .SalesOrderLoadID.HasValue Then
                REM singlevalue text
                .AddedTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.SalesOrderLoad.Fields.ADDEDTEXT)
            End If

            If .SalesOrderLoadID.HasValue Then
                REM singlevalue text
                .CancelledTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.SalesOrderLoad.Fields.CANCELLEDTEXT)
            End If

            If .SalesOrderLoadID.HasValue Then
                REM singlevalue text
                .DriverNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.SalesOrderLoad.Fields.DRIVERNAME)
            End If

            If .SalesOrderLoadID.HasValue Then
                REM singlevalue text
                .HaulierBookingRefTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.SalesOrderLoad.Fields.HAULIERBOOKINGREF)
            End If

            If .SalesOrderLoadID.HasValue Then
                REM singlevalue text
                .LoadNoTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.SalesOrderLoad.Fields.LOADNOTEXT)
            End If

            REM combo
            SCREENDATA.LoadTypeIDComboBox_CACHEITEM = APSV.DataLayer.LoadType.Get
            ' Load types are fetched for new and existing loads alike, so a type can be picked
            ' before the first save.
            If Not SCREENDATA.LoadTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.LoadTypeIDComboBox_CACHEITEM)
            ' Binds the list with LOADTYPEID as the value and LOADTYPENAME as the text; the stored
            ' type is selected only after the list is bound.
            .LoadTypeIDComboBox.Initialize(SCREENDATA.LoadTypeIDComboBox_CACHEITEM.Data, DAL.Silos.LoadType.Fields.LOADTYPEID, DAL.Silos.LoadType.Fields.LOADTYPENAME)
            If .SalesOrderLoadID.HasValue Then .LoadTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.SalesOrderLoad.Fields.LOADTYPEID)

            If .SalesOrderLoadID.HasValue Then
                REM singlevalue text
                .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.SalesOrderLoad.Fields.NOTES)
            End If

            If .SalesOrderLoadID.HasValue Then
                REM singlevalue text
                .OriginatorClientNameTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.SalesOrderLoad.Fields.ORIGINATORCLIENTNAMETEXT)
            End If

            If .SalesOrderLoadID.HasValue Then
                REM singlevalue text
                .SalesOrderLoadStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.SalesOrderLoad.Fields.SALESORDERLOADSTATUSNAME)
            End If

            If .SalesOrderLoadID.HasValue Then
                REM singlevalue datetime
                .ScheduledCollectionDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(DAL.Silos.SalesOrderLoad.Fields.SCHEDULEDCOLLECTIONDATE)
            End If

            If .SalesOrderLoadID.HasValue Then
                REM singlevalue datetime
                .ScheduledDeliveryDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(DAL.Silos.SalesOrderLoad.Fields.SCHEDULEDDELIVERYDATE)
            End If

            If .SalesOrderLoadID.HasValue Then
                REM singlevalue text
                .VehicleRegTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.SalesOrderLoad.Fields.VEHICLEREG)
            End If

            REM combo
            If .LoadTypeIDComboBox.SelectedValue.HasValue Then
                ' The haulier list depends on the selected load type. With a type, the combo is
                ' made editable and its list is fetched for that type. Without one, it is made
                ' read-only and its list is not reloaded.
                .HaulierIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable 'as we are making it visible
                ' Passes True as the first argument only when the load has no ID yet, together
                ' with the selected load type.
                SCREENDATA.HaulierIDComboBox_CACHEITEM = APSV.DataLayer.Haulier_BySalesOrderLoadTypeID.Get(Not .SalesOrderLoadID.HasValue, .LoadTypeIDComboBox.SelectedValue)
                If Not SCREENDATA.HaulierIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.HaulierIDComboBox_CACHEITEM)
                .HaulierIDComboBox.Initialize(SCREENDATA.HaulierIDComboBox_CACHEITEM.Data, DAL.Silos.Haulier_BySalesOrderLoadTypeID.Fields.HAULIERID, DAL.Silos.Haulier_BySalesOrderLoadTypeID.Fields.HAULIERNAME)
            Else
                .HaulierIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            End If
            ' For an existing load the stored haulier is selected whether or not a load type was
            ' selected above.
            If .SalesOrderLoadID.HasValue Then .HaulierIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.SalesOrderLoad.Fields.HAULIERID)

            ' Events are restored and the dirty flag is cleared only after every value is set, so
            ' the screen starts clean after loading.
            WFSV.IsSuppressEvents = False
            IsDirty = False

        End With

    End Sub

#End Region
#Region " SetControlInitialValues "

    'call this AFTER your main control refresh routine
    Public Sub SetControlInitialValues()

        With _cfg.Fields
            ' Records the loaded dates as initial values; called before RefreshControls, these
            ' would hold blanks instead of the record's dates.
            .ScheduledCollectionDateDatePicker.InitialValue = .ScheduledCollectionDateDatePicker.Value
            .ScheduledDeliveryDateDatePicker.InitialValue = .ScheduledDeliveryDateDatePicker.Value
        End With

    End Sub

#End Region
#End Region

#Region " Tabs - HERE FOR REFERENCE ONLY(doesn't work because this is a partial class) "
#End Region

#Region " Grids - HERE FOR REFERENCE ONLY(doesn't work because this is a partial class) "
#Region " Refresh_SalesOrderGrid "

    ''' <summary>
    ''' Rebuilds the sales order grid for the current load, merges any held error rows into the
    ''' fetched data, and sets the grid and error-button permissions. Any failure, or an abort flag
    ''' that is already set, ends with ScreenCriticalError.
    ''' </summary>
    Public Sub Refresh_SalesOrderGrid()

        With _cfg.Fields
            Try
                ' The grid is shown only for an existing load; with no ID it is hidden and nothing
                ' is fetched.
                If .SalesOrderLoadID.HasValue Then
                    SalesOrderGrid_DATA.CacheItem = APSV.DataLayer.SalesOrder_SalesOrderLoadList.Get(.SalesOrderLoadID)
                    If Not SalesOrderGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(SalesOrderGrid_DATA.CacheItem)
                    .SalesOrderGrid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
                    Dim dt As DataTable = SalesOrderGrid_DATA.CacheItem.Data
                    ' Five helper columns are added with defaults (valid True; deleted, changed
                    ' and error False; error text empty), so every fetched row starts clean.
                    dt.Columns.Add(New DataColumn(Fields.SalesOrderGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    dt.Columns.Add(New DataColumn(Fields.SalesOrderGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dt.Columns.Add(New DataColumn(Fields.SalesOrderGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dt.Columns.Add(New DataColumn(Fields.SalesOrderGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dt.Columns.Add(New DataColumn(Fields.SalesOrderGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
                    ' Error rows are matched to fetched rows by SalesOrderID. A matched row is
                    ' overwritten, an unmatched ID is listed for the user, and a row with no ID is
                    ' inserted as a new row.
                    If .SalesOrderGrid.ErrorData IsNot Nothing Then
                        Dim listofsoftwarepackage As New List(Of String)
                        For Each rowMainTable As DataRow In .SalesOrderGrid.ErrorData.Rows
                            Dim pkValue = rowMainTable.Field(Of Integer?)(Fields.SalesOrderGrid_Columns.SalesOrderID.ColumnName)
                            If pkValue.HasValue Then
                                Dim affectedRows = (From row As DataRow In dt.Rows Where row.Field(Of Integer?)(Fields.SalesOrderGrid_Columns.SalesOrderID.ColumnName) = pkValue Select row)
                                If Not affectedRows.Any Then
                                    Dim errorText As String = rowMainTable.Field(Of String)(Fields.SalesOrderGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    ' Keeps the error text from its first '*' onward. For example,
                                    ' "x*Qty missing" becomes "*Qty missing" under the ID line.
                                    listofsoftwarepackage.Add($"{Fields.SalesOrderGrid_Columns.SalesOrderID.ColumnName}: {pkValue}{vbCrLf}{errorText.Substring(errorText.IndexOf("*"c))}{vbCrLf}")
                                Else
                                    ' Copying ItemArray overwrites every column of the fetched
                                    ' row, helper columns included, so both tables must share the
                                    ' same column order.
                                    dt.Rows(dt.Rows.IndexOf(affectedRows(0))).ItemArray = rowMainTable.ItemArray
                                End If
                            Else
                                Dim dr As DataRow = dt.NewRow
                                dr.ItemArray = rowMainTable.ItemArray
                                ' Rows without an ID are inserted at position 0, so they appear at
                                ' the top of the grid.
                                dt.Rows.InsertAt(dr, 0)
                            End If
                        Next
                        If listofsoftwarepackage.Count > 0 Then
                            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, listofsoftwarepackage.ToArray)}")
                        End If
                        ' Compares total error rows with unmatched ones. For example, 3 error rows
                        ' with 1 unmatched leaves 2 shown, so the error button is read-only. With
                        ' 2 error rows and 2 unmatched, none are shown, so it is hidden.
                        If .SalesOrderGrid.ErrorData.Rows.Count > listofsoftwarepackage.Count Then
                            REM we are showing the errors, ant left over are request errors
                            Fields.SalesOrderGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                        Else
                            REM we have used all our errors - either we are showing them, and/or we are not showing the rows with errors
                            Fields.SalesOrderGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                        End If
                        ' Marked dirty whenever error data was present, because the merged values
                        ' differ from what was fetched.
                        .SalesOrderGrid.IsDirty = True
                    Else
                        REM no errors
                        Fields.SalesOrderGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                        .SalesOrderGrid.IsDirty = False
                    End If
                    ' Cleared before rebinding so a later refresh does not merge the same errors
                    ' again.
                    .SalesOrderGrid.ErrorData = Nothing
                    .SalesOrderGrid.RefreshGrid(dt)
                    .SalesOrderGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable
                Else
                    .SalesOrderGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                End If
                ' The permission types set in either branch take effect only here.
                .SalesOrderGrid.ControlPermissions.ApplyPermissionType()

            Catch ex As ScreenDataException
                ' Passes the ScreenDataException's message, parameter text and user message into
                ' the abort state; any other exception is passed whole.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Runs whenever the abort flag is set, including when it was set before this
                ' method ran.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End With

    End Sub

#End Region
#End Region

#Region " Screen Sub Stuff - HERE FOR REFERENCE ONLY(doesn't work because this is a partial class) "
    Public Function GetScreenSubTitle() As String
        ' Returns the name read by RefreshControls, which is Nothing for a new load.
        Return _cfg.Fields.LoadFullName
    End Function
#End Region

#Region " Main_ Read/Save/Validate "
    ''' <summary>
    ''' Collects validation messages, shows them together in one box joined by line breaks, and
    ''' returns True only when the list is empty.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

        With _cfg.Fields
            Dim vlist As New List(Of String)

            If vlist.Count > 0 Then
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, vlist))
            End If

            Return (vlist.Count = 0)
        End With

    End Function

#Region " Save "

    Public Function Main_Save() As Boolean

        With _cfg.Fields
            ' Sends the current control values together with the current ID; the returned value
            ' becomes the ID on success.
            Dim cip As ProcResult = APSV.DataLayer.SalesOrderLoad.Save(
                .DriverNameTextBox.Value, 'driverName
                .HaulierBookingRefTextBox.Value, 'haulierBookingRef
                .HaulierIDComboBox.SelectedValue, 'haulierID
                .LoadTypeIDComboBox.SelectedValue, 'loadTypeID
                .NotesTextBox.Value, 'notes
                .SalesOrderLoadID, 'pK
                .VehicleRegTextBox.Value, 'vehicleReg
                .ScheduledCollectionDateDatePicker.Value, 'scheduledCollectionDate
                .ScheduledDeliveryDateDatePicker.Value 'scheduledDeliveryDate
                )

            If cip.Success Then
                ' Storing the returned value gives a new load its ID, so later refreshes and the
                ' grid load the saved record.
                .SalesOrderLoadID = cip.ReturnValue
                IsDirty = False
            Else
                ' Only failures that are not validation failures are logged, but every failure
                ' shows its user message.
                If cip.IsNotValidation Then MainForm.LogScreenProcResultError(cip)
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(cip.UserErrorMessage())
            End If

            ' Copied whether or not the save succeeded, so the configuration always reflects the
            ' latest save attempt.
            _cfg.HasRowVersionValidation = cip.HasRowVersionValidation

            Return cip.Success

        End With

    End Function

#End Region
#End Region

End Class
End Namespace
