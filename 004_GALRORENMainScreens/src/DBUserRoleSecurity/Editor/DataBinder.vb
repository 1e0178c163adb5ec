Imports RalnoRo.WinForms
Imports GALROREN.Common.Helpers

Namespace DBUserRoleSecurity.Editor
''' <summary>
''' Loads one role permission (its role, group and permission type) and saves the permission type
''' through DBUserRoleSecurity.Save. Written after RemoteServer.Editor's binder.
''' </summary>
Public Class DataBinder

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Set True by the permission type change handler and cleared after a load or a successful
    ''' save; while it is True, Configuration.Refresh reloads the controls and Save can be offered.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
        _cfg = configuration
    End Sub

    ''' <summary>
    ''' The permission type list is loaded first, so a new record still gets its combo items. An
    ''' existing record must come back as exactly one row, or a ScreenDataException is thrown; with
    ''' no ID the cache item is cleared.
    ''' </summary>
    Private Sub LoadScreenData()
        With _cfg.Fields
            SCREENDATA.PermissionTypeIDComboBox_CACHEITEM = APSV.DataLayer.PermissionType.Get()
            If Not SCREENDATA.PermissionTypeIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.PermissionTypeIDComboBox_CACHEITEM, False, False)
            If .UserRoleSecurityID.HasValue Then
                Dim result As Common.DAL.Framework.CacheItem = APSV.DataLayer.DBUserRoleSecurity.Get(.UserRoleSecurityID)
                If Not result.Success Then
                    Throw New Common.Structures.ScreenDataException(result, False, False)
                ElseIf Not result.IsSingleRow Then
                    Throw New Common.Structures.ScreenDataException(result, True, False)
                End If
                SCREENDATA.CacheItem = result
            Else
                SCREENDATA.CacheItem = Nothing
            End If
        End With
    End Sub

    Public Sub RefreshControls()
        With _cfg.Fields
            ' Events are suppressed while the controls are filled, and IsDirty is cleared at the
            ' end, so loading never counts as an edit.
            Settings.WFSV.IsSuppressEvents = True
            ' Only before initialisation is the ID taken from the spawn parameters and the fields
            ' emptied; the save flow sets IsInitialised False so that its reload comes through
            ' here.
            If _cfg.IsInitialised = False Then
                .UserRoleSecurityID = _cfg.SpawnParameters.UserRoleSecurityID
                .PermissionTypeIDComboBox.SelectedValue = Nothing
                .SecurityGroupNameTextBox.Value = Nothing
                .UserRoleNameTextBox.Value = Nothing
            End If
            LoadScreenData()
            ' Events are turned back on before leaving early.
            If _cfg.IsAbortAndClose Then
                Settings.WFSV.IsSuppressEvents = False
                Exit Sub
            End If
            .PermissionTypeIDComboBox.Initialize(SCREENDATA.PermissionTypeIDComboBox_CACHEITEM.Data, Common.DAL.Silos.PermissionType.Fields.PERMISSIONTYPEID, Common.DAL.Silos.PermissionType.Fields.PERMISSIONTYPENAME)
            ' usp_Permissions_GetDBUserRoleSecurity's columns; its Silo names no Fields of its own.
            If .UserRoleSecurityID IsNot Nothing Then
                ' Each value is read by column name from the single row that LoadScreenData
                ' checked.
                .PermissionTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)("PERMISSIONTYPEID", True)
                .SecurityGroupNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)("SECURITYGROUPNAME", True)
                .UserRoleNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)("USERROLENAME", True)
            End If
            Settings.WFSV.IsSuppressEvents = False
            IsDirty = False
        End With
    End Sub

    Public Sub SetControlInitialValues()
    End Sub

    ''' <summary>
    ''' Same rule as Main_IsValid, but the user is told; False stops MainSaveButton_Click before any
    ''' save call.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
        If _cfg.Fields.PermissionTypeIDComboBox.SelectedValue.HasValue Then Return True
        Helpers.MessageBoxHelper.ShowOK("'Permission Type' must be entered", False)
        Return False
    End Function

    ''' <summary>
    ''' Failures that are not validation failures are logged. Every failure shows the user message
    ''' and leaves IsDirty as it was.
    ''' </summary>
    Public Function Main_Save() As Boolean
        With _cfg.Fields
            Dim result As Common.DAL.Framework.ProcResult = APSV.DataLayer.DBUserRoleSecurity.Save(.PermissionTypeIDComboBox.SelectedValue, .UserRoleSecurityID)
            If result.Success Then
                IsDirty = False
            Else
                If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
            End If
            ' Copied whether or not the save succeeded.
            _cfg.HasRowVersionValidation = result.HasRowVersionValidation
            Return result.Success
        End With
    End Function

End Class
End Namespace
