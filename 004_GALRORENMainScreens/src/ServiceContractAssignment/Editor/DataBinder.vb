' Binds the service contract assignment editor's controls to the data layer. RefreshControls calls
' LoadScreenData to put the assignment row into SCREENDATA, fills the combo boxes from lookup
' queries, and copies the row's stored values into the controls. For a record with no assignment
' ID, the values come from the spawn parameters, but only on the first, uninitialised pass.
' Main_Save writes the control values back and adopts the returned ID, and Delete removes the
' record by that ID. IsDirty is cleared after a refresh and after a successful save.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos

Namespace ServiceContractAssignment.Editor

    Public Class DataBinder

        ''' <summary>
        ''' Shared configuration: Fields holds the IDs and controls, SpawnParameters supplies the
        ''' opening values, and the flags (IsInitialised, IsAbortAndClose, HasRowVersionValidation)
        ''' are read or written here.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Reset to False at the end of RefreshControls and after a successful Main_Save.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

        ''' <summary>
        ''' Fetches the assignment row when an ID is set and stores it in SCREENDATA.CacheItem. It
        ''' throws ScreenDataException if the fetch fails, or if the result is not exactly one row;
        ''' that case passes True as the second argument. With no ID it stores Nothing, so every
        ''' later read of CacheItem in RefreshControls is guarded by
        ''' ServiceContractAssignmentID.HasValue.
        ''' </summary>
        Private Sub LoadScreenData()

            With _cfg.Fields

                If .ServiceContractAssignmentID.HasValue Then
                    Dim ci As CacheItem = APSV.DataLayer.ServiceContractAssignment.Get(.ServiceContractAssignmentID)
                    If Not ci.Success Then Throw New Structures.ScreenDataException(ci, False, False)
                    If Not ci.IsSingleRow Then Throw New Structures.ScreenDataException(ci, True, False)
                    SCREENDATA.CacheItem = ci
                Else
                    SCREENDATA.CacheItem = Nothing
                End If
            End With
        End Sub

        ''' <summary>
        ''' Order matters here: the assignment ID must be settled before LoadScreenData.
        ''' ServiceContractID must be resolved before the asset model and model group combos are
        ''' built. Those two selections must be set before the manufacturer query uses them.
        ''' </summary>
        Public Sub RefreshControls()
            With _cfg.Fields

                ' Suppression stays on for the whole load and is switched off again on both exit
                ' paths.
                Settings.WFSV.IsSuppressEvents = True

                ' On the first pass every field is cleared, and only the assignment ID is taken
                ' from the spawn parameters. On later passes the current field values, such as an
                ' ID set by Main_Save, are kept.
                If (_cfg.IsInitialised = False) Then
                    .AssetTypeID = Nothing
                    .ClientID = Nothing
                    .ServiceContractAssignmentID = Nothing
                    .ServiceContractID = Nothing
                    .IsInclUnknownManufactureYearCheckBox.IsChecked = False
                    .ManufactureYearFromComboBox.SelectedValue = Nothing
                    .ManufactureYearToComboBox.SelectedValue = Nothing
                    .AssetModelIDComboBox.SelectedValue = Nothing
                    .ModelGroupIDComboBox.SelectedValue = Nothing
                    .ServiceContractNameTextBox.Value = Nothing
                    .ManufacturerIDComboBox.SelectedValue = Nothing
                    .ServiceContractAssignmentID = _cfg.SpawnParameters.ServiceContractAssignmentID
                End If

                LoadScreenData()
                ' If IsAbortAndClose is set, suppression is turned off before leaving, so no
                ' controls are filled.
                If _cfg.IsAbortAndClose Then Settings.WFSV.IsSuppressEvents = False : Exit Sub

                ' Each field follows one pattern: an existing record supplies the stored value,
                ' and a new record takes the spawn parameter only when not yet initialised.
                ' Example: with no assignment ID and a spawn ClientID of 5, the first refresh sets
                ' ClientID to 5 and a later refresh leaves whatever value is current.
                If .ServiceContractAssignmentID.HasValue Then .AssetTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.ServiceContractAssignment.Fields.ASSETTYPEID, True)
                If .ServiceContractAssignmentID Is Nothing AndAlso _cfg.IsInitialised = False Then
                    .AssetTypeID = _cfg.SpawnParameters.AssetTypeID
                End If

                If .ServiceContractAssignmentID.HasValue Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.ServiceContractAssignment.Fields.CLIENTID, True)
                If .ServiceContractAssignmentID Is Nothing AndAlso _cfg.IsInitialised = False Then
                    .ClientID = _cfg.SpawnParameters.ClientID
                End If

                If .ServiceContractAssignmentID.HasValue Then .ServiceContractID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.ServiceContractAssignment.Fields.SERVICECONTRACTID, True)
                If .ServiceContractAssignmentID Is Nothing AndAlso _cfg.IsInitialised = False Then
                    .ServiceContractID = _cfg.SpawnParameters.ServiceContractID
                End If

                ' For a new record the checkbox is forced to False on the first pass, giving
                ' Main_Save a non-null IsChecked value.
                If .ServiceContractAssignmentID.HasValue Then .IsInclUnknownManufactureYearCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.ServiceContractAssignment.Fields.ISINCLUNKNOWNMANUFACTUREYEAR, True)
                If .ServiceContractAssignmentID Is Nothing AndAlso _cfg.IsInitialised = False Then
                    .IsInclUnknownManufactureYearCheckBox.IsChecked = False
                End If

                ' The two year combos each fetch their own list and bind the same value and text
                ' columns.
                SCREENDATA.ManufactureYearFromComboBox_CACHEITEM = APSV.DataLayer.ManufactureYear.Get(True)
                If Not SCREENDATA.ManufactureYearFromComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.ManufactureYearFromComboBox_CACHEITEM, False, False)
                .ManufactureYearFromComboBox.Initialize(SCREENDATA.ManufactureYearFromComboBox_CACHEITEM.Data, GALROREN.Common.DAL.Silos.ManufactureYear.Fields.MANUFACTUREYEAR, GALROREN.Common.DAL.Silos.ManufactureYear.Fields.MANUFACTUREYEARTEXT)
                If .ServiceContractAssignmentID.HasValue Then .ManufactureYearFromComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.ServiceContractAssignment.Fields.MANUFACTUREYEARFROM, True)

                SCREENDATA.ManufactureYearToComboBox_CACHEITEM = APSV.DataLayer.ManufactureYear.Get(True)
                If Not SCREENDATA.ManufactureYearToComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.ManufactureYearToComboBox_CACHEITEM, False, False)
                .ManufactureYearToComboBox.Initialize(SCREENDATA.ManufactureYearToComboBox_CACHEITEM.Data, GALROREN.Common.DAL.Silos.ManufactureYear.Fields.MANUFACTUREYEAR, GALROREN.Common.DAL.Silos.ManufactureYear.Fields.MANUFACTUREYEARTEXT)
                If .ServiceContractAssignmentID.HasValue Then .ManufactureYearToComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.ServiceContractAssignment.Fields.MANUFACTUREYEARTO, True)

                ' The asset model combo is filled and made Active only when a service contract is
                ' known. Otherwise it is set to NoAccess and left uninitialised, though a stored
                ' selection is still applied below for an existing record.
                If .ServiceContractID.HasValue Then
                    .AssetModelIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Active
                    SCREENDATA.AssetModelIDComboBox_CACHEITEM = APSV.DataLayer.AssetModel_ByServiceContract.Get(.ServiceContractID)
                    If Not SCREENDATA.AssetModelIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.AssetModelIDComboBox_CACHEITEM, False, False)
                    .AssetModelIDComboBox.Initialize(SCREENDATA.AssetModelIDComboBox_CACHEITEM.Data, GALROREN.Common.DAL.Silos.AssetModel_ByServiceContract.Fields.ASSETMODELID, GALROREN.Common.DAL.Silos.AssetModel_ByServiceContract.Fields.ASSETMODELNAME)
                Else
                    .AssetModelIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.NoAccess
                End If
                If .ServiceContractAssignmentID.HasValue Then .AssetModelIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.ServiceContractAssignment.Fields.ASSETMODELID, True)

                If .ServiceContractID.HasValue Then
                    .ModelGroupIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Active
                    ' The last argument is True only when there is no assignment ID, so new and
                    ' existing records query the model groups differently; the other arguments are
                    ' fixed for this screen.
                    SCREENDATA.ModelGroupIDComboBox_CACHEITEM = APSV.DataLayer.ModelGroup.Get(Nothing, .ServiceContractID, Nothing, Nothing, False, True, False, .ServiceContractAssignmentID Is Nothing)
                    If Not SCREENDATA.ModelGroupIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.ModelGroupIDComboBox_CACHEITEM, False, False)
                    .ModelGroupIDComboBox.Initialize(SCREENDATA.ModelGroupIDComboBox_CACHEITEM.Data, GALROREN.Common.DAL.Silos.ModelGroup.Fields.MODELGROUPID, GALROREN.Common.DAL.Silos.ModelGroup.Fields.MODELGROUPNAME)
                Else
                    .ModelGroupIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.NoAccess
                End If
                If .ServiceContractAssignmentID.HasValue Then .ModelGroupIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.ServiceContractAssignment.Fields.MODELGROUPID, True)

                ' An existing record takes the name stored on the assignment row. A new record
                ' with a contract ID looks the name up from the service contract itself.
                ' GetScreenSubTitle reads whichever value results.
                If .ServiceContractAssignmentID.HasValue Then .ServiceContractNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.ServiceContractAssignment.Fields.SERVICECONTRACTNAME, True)
                If .ServiceContractAssignmentID Is Nothing AndAlso .ServiceContractID.HasValue Then
                    .ServiceContractNameTextBox.Value = APSV.DataLayer.ServiceContract.Get(.ServiceContractID).GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.ServiceContract.Fields.SERVICECONTRACTNAME, True)
                End If

                ' Always Active. Its list is filtered by the asset model and model group
                ' selections made above, so this block must stay after both of them.
                .ManufacturerIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Active
                SCREENDATA.ManufacturerIDComboBox_CACHEITEM = APSV.DataLayer.Manufacturer_ByModelGroupOrAssetModel.Get(.AssetModelIDComboBox.SelectedValue, .ModelGroupIDComboBox.SelectedValue)
                If Not SCREENDATA.ManufacturerIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.ManufacturerIDComboBox_CACHEITEM, False, False)
                .ManufacturerIDComboBox.Initialize(SCREENDATA.ManufacturerIDComboBox_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Manufacturer_ByModelGroupOrAssetModel.Fields.MANUFACTURERID, GALROREN.Common.DAL.Silos.Manufacturer_ByModelGroupOrAssetModel.Fields.MANUFACTURERNAME)
                If .ServiceContractAssignmentID.HasValue Then .ManufacturerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.ServiceContractAssignment.Fields.MANUFACTURERID, True)

                Settings.WFSV.IsSuppressEvents = False

                ' Cleared last, so the values just loaded count as unchanged.
                IsDirty = False

            End With
        End Sub

        Public Sub SetControlInitialValues()
        End Sub

        Public Function GetScreenSubTitle() As String
            Return _cfg.Fields.ServiceContractNameTextBox.Value
        End Function


        ''' <summary>
        ''' Returns True when the message list is empty and otherwise shows the messages joined by
        ''' line breaks.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            With _cfg.Fields
                Dim ValidationErrorMsgList As New List(Of String)
                If ValidationErrorMsgList.Count > 0 Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, ValidationErrorMsgList), False)
                Return ValidationErrorMsgList.Count = 0
            End With
        End Function

        Public Function Main_Save() As Boolean
            With _cfg.Fields
                ' IsChecked.Value needs a non-null check state; RefreshControls sets it either to
                ' False or to the stored flag. The final argument is passed as Nothing.
                Dim pr As ProcResult = APSV.DataLayer.ServiceContractAssignment.Save(.ManufacturerIDComboBox.SelectedValue, .ServiceContractAssignmentID, .ManufactureYearFromComboBox.SelectedValue, .ManufactureYearToComboBox.SelectedValue, .ModelGroupIDComboBox.SelectedValue, .ServiceContractID, .IsInclUnknownManufactureYearCheckBox.IsChecked.Value, .AssetModelIDComboBox.SelectedValue, Nothing)
                If pr.Success Then
                    ' The returned value becomes the assignment ID, so a newly created record is
                    ' treated as existing by the next RefreshControls, which then reloads it from
                    ' the data layer.
                    .ServiceContractAssignmentID = pr.ReturnValue
                    IsDirty = False
                Else
                    ' Only failures that are not validation failures are logged; every failure
                    ' shows the user error message.
                    If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceContractAssignment\ServiceContractAssignment.Editor\DataBinder.vb", "Main_Save")
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(pr.UserErrorMessage(Nothing, Nothing), False)
                End If
                ' Copied whether or not the save succeeded, so the caller can inspect it after a
                ' failure too.
                _cfg.HasRowVersionValidation = pr.HasRowVersionValidation
                Return pr.Success
            End With
        End Function

        Public Function Delete() As Boolean
            ' Deletes by the current assignment ID. On success the function name is assigned True;
            ' on failure it logs like Main_Save, shows the message and returns False.
            Dim pr As ProcResult = APSV.DataLayer.ServiceContractAssignment.Delete(_cfg.Fields.ServiceContractAssignmentID, Nothing)
            If pr.Success Then
                Delete = True
            Else
                If pr.IsNotValidation Then MainForm.LogScreenProcResultError(pr, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceContractAssignment\ServiceContractAssignment.Editor\DataBinder.vb", "Delete")
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(pr.UserErrorMessage(Nothing, Nothing), False)
                Return False
            End If
        End Function


    End Class


End Namespace
