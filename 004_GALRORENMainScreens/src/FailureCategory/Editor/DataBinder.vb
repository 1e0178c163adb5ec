' Moves one failure category record between the data layer and the editor's fields.
' RefreshControls, called from Configuration.Refresh, clears the fields on first load, takes the
' record ID from the spawn parameters, loads the row into SCREENDATA.CacheItem through
' LoadScreenData, and copies its columns into the controls or sets add-mode defaults.
' Main_PreSave, Main_Save and Delete send field values to the data layer's FailureCategory calls
' and show any error message. IsDirty is cleared after every completed refresh and after each
' successful save.
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers

Namespace FailureCategory.Editor
Public Class DataBinder
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Configuration.Refresh reloads the controls when this is True; within this class it is only
    ''' ever set to False.
    ''' </summary>
    Public Property IsDirty As Boolean = False
    Public Sub New(configuration As Configuration)
        _cfg = configuration
        IsDirty = False
    End Sub

    ''' <summary>
    ''' A failed fetch, or a result that is not exactly one row, throws ScreenDataException; the
    ''' exception reaches Configuration.Refresh's handler, which calls SetAbortAndClose. With no ID
    ''' the cache item is cleared, which puts the screen in add mode.
    ''' </summary>
    Private Sub LoadScreenData()
        With _cfg.Fields
            If .FailureCategoryID.HasValue Then
                Dim ci As GALROREN.Common.DAL.Framework.CacheItem
                ci = APSV.DataLayer.FailureCategory.Get(.FailureCategoryID)
                If Not ci.Success Then
                    Throw New GALROREN.Common.Structures.ScreenDataException(ci, False, False)
                ElseIf Not ci.IsSingleRow Then
                    Throw New GALROREN.Common.Structures.ScreenDataException(ci, True, False)
                End If
                SCREENDATA.CacheItem = ci
            Else
                ' filter is null clear screen data
                SCREENDATA.CacheItem = Nothing
            End If
        End With
    End Sub
    Public Sub RefreshControls()
        With _cfg.Fields
            ' Suppressed for the whole fill so control change handlers do not fire while values
            ' are set; both completing paths turn it back on.
            WFSV.IsSuppressEvents = True

            ' First load only: every field is cleared before the ID is taken from the spawn
            ' parameters, so a Nothing ID there means adding a new record.
            If Not _cfg.IsInitialised Then 'this part only happens once per screen (unless the screen is named and comes from the cache)
                .FailureCategoryID = Nothing
                .ServiceItemTypeID = Nothing

                .FailureCategoryDescTextBox.Value = Nothing
                .FailureCategoryNameTextBox.Value = Nothing
                .FailureCodeTextBox.Value = Nothing
                .IsActiveCheckBox.IsChecked = False
                .IsInvoiceAsMajorRepairCheckBox.IsChecked = False
                .IsInvoiceAsPaintRepairBossCheckBox.IsChecked = False
                .IsInvoiceAsPaintRepairCannisterCheckBox.IsChecked = False
                .IsCleaningCheck = False

                .FailureCategoryID = _cfg.SpawnParameters.FailureCategoryID
            End If

            LoadScreenData() 'load screendata from db or set to nothing if no filter

            ' Leaves early when the screen is already flagged to abort, restoring events first.
            If _cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
                Exit Sub
            End If

            ' With an ID every field comes from the cached row. Without one, the defaults (spawned
            ' ServiceItemTypeID, active, all invoice flags off) apply only on first load. For
            ' example, on a later refresh in add mode the name, code and check boxes keep whatever
            ' the user entered, and only IsCleaningCheck is recomputed below.
            If .FailureCategoryID.HasValue Then
                .ServiceItemTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.FailureCategory.Fields.SERVICEITEMTYPEID, True)
            End If
            If Not .FailureCategoryID.HasValue AndAlso Not _cfg.IsInitialised Then
                .ServiceItemTypeID = _cfg.SpawnParameters.ServiceItemTypeID
            End If
            If .FailureCategoryID.HasValue Then
                .FailureCategoryDescTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.FailureCategory.Fields.FAILURECATEGORYDESC, True)
            End If
            If .FailureCategoryID.HasValue Then
                .FailureCategoryNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.FailureCategory.Fields.FAILURECATEGORYNAME, True)
            End If
            If .FailureCategoryID.HasValue Then
                .FailureCodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.FailureCategory.Fields.FAILURECODE, True)
            End If
            If .FailureCategoryID.HasValue Then
                .IsActiveCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.FailureCategory.Fields.ISACTIVE, True)
            End If
            If Not .FailureCategoryID.HasValue AndAlso Not _cfg.IsInitialised Then
                .IsActiveCheckBox.IsChecked = True
            End If
            If .FailureCategoryID.HasValue Then
                .IsInvoiceAsMajorRepairCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.FailureCategory.Fields.ISINVOICEASMAJORREPAIR, True)
            End If
            If Not .FailureCategoryID.HasValue AndAlso Not _cfg.IsInitialised Then
                .IsInvoiceAsMajorRepairCheckBox.IsChecked = False
            End If
            If .FailureCategoryID.HasValue Then
                .IsInvoiceAsPaintRepairBossCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.FailureCategory.Fields.ISINVOICEASPAINTREPAIRBOSS, True)
            End If
            If Not .FailureCategoryID.HasValue AndAlso Not _cfg.IsInitialised Then
                .IsInvoiceAsPaintRepairBossCheckBox.IsChecked = False
            End If
            If .FailureCategoryID.HasValue Then
                .IsInvoiceAsPaintRepairCannisterCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.FailureCategory.Fields.ISINVOICEASPAINTREPAIRCANNISTER, True)
            End If
            If Not .FailureCategoryID.HasValue AndAlso Not _cfg.IsInitialised Then
                .IsInvoiceAsPaintRepairCannisterCheckBox.IsChecked = False
            End If
            If .FailureCategoryID.HasValue Then
                .IsCleaningCheck = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.FailureCategory.Fields.ISCLEANINGCHECK, True)
            End If
            ' In add mode the flag follows the service item type's own ISCLEANINGCHECK value,
            ' fetched again on each refresh.
            If Not .FailureCategoryID.HasValue AndAlso .ServiceItemTypeID.HasValue Then
                ' if add mode and serviceitemtype is loaded then set is cleaning check flag when serviceitemtype changes
                .IsCleaningCheck = APSV.DataLayer.ServiceItemType.Get(.ServiceItemTypeID).GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.ServiceItemType.Fields.ISCLEANINGCHECK, True)
            End If

            WFSV.IsSuppressEvents = False
            IsDirty = False
        End With
    End Sub


    Public Sub SetControlInitialValues()
    End Sub

    ''' <summary>
    ''' Returns True only when no messages were collected; any collected messages are shown
    ''' together, one per line, in a single box.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
        With _cfg.Fields
            Dim errors As New List(Of String)

            'veto save with warning message(s)

            If errors.Count Then
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbNewLine, errors), False)
            End If

            Return errors.Count = 0
        End With
    End Function

    Public Function Main_Save() As Boolean
        Dim s As Boolean
        With _cfg.Fields
            ' All fields are sent in one call; on success the ID is replaced with the returned
            ' value.
            Dim ret As GALROREN.Common.DAL.Framework.ProcResult = APSV.DataLayer.FailureCategory.Save(.FailureCategoryDescTextBox.Value, .FailureCategoryID, .FailureCategoryNameTextBox.Value, .FailureCodeTextBox.Value, .IsActiveCheckBox.IsChecked, .ServiceItemTypeID, .IsInvoiceAsMajorRepairCheckBox.IsChecked, .IsInvoiceAsPaintRepairBossCheckBox.IsChecked, .IsInvoiceAsPaintRepairCannisterCheckBox.IsChecked)
            If ret.Success Then
                .FailureCategoryID = ret.ReturnValue
                ' Always False here, because this branch runs only when Success is True.
                IsDirty = Not ret.Success
            Else
                ' Only non-validation failures are logged, but every failure shows the user
                ' message.
                If ret.IsNotValidation Then MainForm.LogScreenProcResultError(ret)
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(ret.UserErrorMessage(Nothing, Nothing), False)
            End If

            ' Copied whether or not the save succeeded.
            _cfg.HasRowVersionValidation = ret.HasRowVersionValidation

            s = ret.Success
        End With

        Return s
    End Function

    Public Function Delete() As Boolean
        ' Delete current failure category and return ProcResult.
        Dim ret As GALROREN.Common.DAL.Framework.ProcResult
        ' Uses the current ID. Non-validation failures are logged, every failure shows its
        ' message, and the method returns False.
        ret = APSV.DataLayer.FailureCategory.Delete(_cfg.Fields.FailureCategoryID)
        If ret.Success Then
            Return True
        Else
            If ret.IsNotValidation Then MainForm.LogScreenProcResultError(ret)
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(ret.UserErrorMessage(Nothing, Nothing), False)
            Return False
        End If
    End Function

End Class
End Namespace
