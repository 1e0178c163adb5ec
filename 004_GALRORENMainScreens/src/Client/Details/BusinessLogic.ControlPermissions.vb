Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Controls_Update.Grids
Imports GALROREN.Common.Structures
Imports System.Configuration

Namespace Client.Details
Partial Public Class BusinessLogic

    ''' <summary>
    ''' Last dirty state each refresh method acted on, one flag per section. They start False, so a
    ''' refresh of a clean section leaves the modal block untouched. The first refresh that finds
    ''' the section dirty flips its flag and applies the lock, and the next refresh that finds it
    ''' clean again releases it.
    ''' </summary>
    Private _Main_IsDirty As Boolean
    Private _Contact_IsDirty As Boolean
    Private _InvoiceSettings_IsDirty As Boolean
    Private _ClientInvoiceLineType_IsDirty As Boolean
    Private _ClientInvoiceGroup_IsDirty As Boolean
    Private _ClientAssetModel_IsDirty As Boolean
    Private _ClientBadgeLabel_IsDirty As Boolean
    Private _ClientAssetType_IsDirty As Boolean

#Region "Change Events"

    ''' <summary>
    ''' Handles a text change in the statement approval final limit days box by treating any edit as
    ''' dirtying the shared binder, then refreshing the invoice settings section so the lock, Save
    ''' and Cancel follow at once. A ScreenDataException hands its parameter text and user message
    ''' on to SetAbortAndClose; any other exception is passed alone.
    ''' </summary>
    Public Sub StatementApprovalFinalLimitDaysTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
        Try
            Dim fields As Fields = _cfg.Fields
            ' Set before the refresh because the refresh reads DataBinder.IsDirty to decide the
            ' lock and Save state. In the reverse order, the first keystroke would be judged
            ' against a still-clean binder.
            _cfg.DataBinder.IsDirty = True
            InvoiceSettings_RefreshControlPermissions(UserInteractionType.ControlValueChange)
        Catch ex As GALROREN.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' Runs whether or not this handler threw, so an abort already flagged on _cfg is also
            ' escalated to the main form's critical error handling here.
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as the final limit days handler, for the warning days box: mark the binder dirty,
    ''' refresh invoice settings with ControlValueChange, and escalate failures through
    ''' SetAbortAndClose and ScreenCriticalError.
    ''' </summary>
    Public Sub StatementApprovalWarningDaysTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
        Try
            Dim fields As Fields = _cfg.Fields
            _cfg.DataBinder.IsDirty = True
            InvoiceSettings_RefreshControlPermissions(UserInteractionType.ControlValueChange)
        Catch ex As GALROREN.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

#End Region    'Change Events

#Region "ControlPermissions"

    ''' <summary>
    ''' Refreshes the main details section. It counts as dirty when the binder or the client type
    ''' item grid is dirty, and as valid only when both Main_IsValid and ClientTypeItemGrid_IsValid
    ''' pass. The userInteractionType decides which detail controls receive the new level when the
    ''' dirty state flips.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

        Dim fields As Fields = _cfg.Fields
        ' Starts from the binder flag that every section's refresh reads; only the grid check and
        ' validation below differ between sections.
        Dim isDirty As Boolean = _cfg.DataBinder.IsDirty

        ' Subscreen isDirty
        If _cfg.Fields.ClientTypeItemGrid.IsDirty Then isDirty = True

        ' Validation
        Dim isValid As Boolean = True
        ' A failure in either check only affects Save below. The modal lock depends on dirtiness
        ' alone.
        If Main_IsValid() = False Then isValid = False

        If ClientTypeItemGrid_IsValid() = False Then isValid = False

        ' Modal changes are applied only on a transition of the dirty state. For example, the
        ' first edit gives True against a cached False and runs the block, while later edits give
        ' True against True and skip it.
        If Not isDirty = _Main_IsDirty Then
            _Main_IsDirty = isDirty

            ' Modal state
            RalnoRo.WinForms.Base.App.MainForm.IsModal = isDirty
            ' While dirty, ordinary controls drop to ReadOnly and delete-class controls drop
            ' further to Deny. When clean again, both return to FullControl.
            Dim modalPermissionType As PermissionType
            Dim modalDeletePermissionType As PermissionType
            If isDirty = True Then
                modalPermissionType = PermissionType.ReadOnly
                modalDeletePermissionType = PermissionType.Deny
            Else
                modalPermissionType = PermissionType.FullControl
                modalDeletePermissionType = PermissionType.FullControl
            End If

            ' Applies the same level to the application's other windows and then to the left and
            ' top menus, so they follow the lock on this section.
            RalnoRo.WinForms.Base.App.MainForm.SetNonActiveWindows(modalPermissionType)

            RalnoRo.WinForms.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
            RalnoRo.WinForms.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType

            ' The section name selects which tab's modal level is set; each of the other refresh
            ' methods passes its own section name.
            SetScreenTabModalPermissionType("Main", modalPermissionType)

            ' Delete is denied outright, not just made read-only, while the section has unsaved
            ' edits.
            fields.DeleteButton.ControlPermissions.ModalPermissionType = modalDeletePermissionType

            ' Which detail controls receive the level depends on what triggered the refresh.
            ' Interaction types not listed here set none of them, although the cached flag has
            ' already been updated above.
            Select Case userInteractionType

                ' A value change in a text box or check box sets every detail text box and check
                ' box but leaves the client type item grid as it is.
                Case UserInteractionType.ControlValueChange

                    fields.ClientNameTextBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    fields.ClientRefTextBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    fields.ClientTextTextBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    fields.HasActiveConfirmedServiceContractCheckBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    fields.HasServiceContractCheckBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    fields.IsActiveCheckBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    fields.IsForeignAssetCheckInPhotoReqCheckBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    fields.IsMixedRepatStockCageCheckBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    fields.KeyContactEmailTextBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    fields.KeyContactNameTextBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    fields.KeyContactPhoneTextBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    fields.TrackingCodePrefixTextBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    fields.Address1TextBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    fields.Address2TextBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    fields.Address3TextBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    fields.CountyTextBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    fields.PostcodeTextBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    fields.TownTextBox.ControlPermissions.ModalPermissionType = modalPermissionType

                ' A grid row edit sets only the client type item grid.
                Case UserInteractionType.GridRowValueChange

                    fields.ClientTypeItemGrid.ControlPermissions.ModalPermissionType = modalPermissionType

                ' Losing focus sets the grid and every detail control, which is the union of the
                ' two cases above.
                Case UserInteractionType.ControlLostFocus

                    fields.ClientTypeItemGrid.ControlPermissions.ModalPermissionType = modalPermissionType
                    fields.ClientNameTextBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    fields.ClientRefTextBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    fields.ClientTextTextBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    fields.HasActiveConfirmedServiceContractCheckBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    fields.HasServiceContractCheckBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    fields.IsActiveCheckBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    fields.IsForeignAssetCheckInPhotoReqCheckBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    fields.IsMixedRepatStockCageCheckBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    fields.KeyContactEmailTextBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    fields.KeyContactNameTextBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    fields.KeyContactPhoneTextBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    fields.TrackingCodePrefixTextBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    fields.Address1TextBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    fields.Address2TextBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    fields.Address3TextBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    fields.CountyTextBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    fields.PostcodeTextBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    fields.TownTextBox.ControlPermissions.ModalPermissionType = modalPermissionType
            End Select

            ' Transactional Pricing
            fields.Main_ViewServiceContractButton.ControlPermissions.ModalPermissionType = modalDeletePermissionType

        End If   ' Modal State

        ' Save and Cancel

        If isDirty = True Then
            ' Save needs both unsaved edits and passing validation. For example, a dirty section
            ' with Main_IsValid False gives Deny, and a clean section always gives Deny.
            If isValid = True Then
                fields.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.FullControl
            Else
                fields.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
            End If
        Else
            fields.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
        End If

        ' Cancel stays available while edits exist, and also whenever ClientID has no value, even
        ' if nothing is dirty. It is denied only for a clean section whose client already has an
        ' ID.
        If isDirty = True OrElse fields.ClientID.HasValue = False Then
            fields.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.FullControl
        Else
            fields.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
        End If

        ' Runs on every refresh, after all levels above are set, so the grid picks up the latest
        ' modal level.
        fields.ClientTypeItemGrid.ApplyPermissionType()

        fields = Nothing    ' Release reference

    End Sub

    ''' <summary>
    ''' Refreshes the contacts section. It is dirty when the binder or ContactGrid is dirty, and
    ''' valid when ContactGrid_IsValid passes. The interaction type does not change which controls
    ''' are set.
    ''' </summary>
    Public Sub Contact_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

        Dim fields As Fields = _cfg.Fields
        Dim isDirty As Boolean = _cfg.DataBinder.IsDirty

        ' Subscreen isDirty
        If _cfg.Fields.ContactGrid.IsDirty Then isDirty = True

        ' Validation
        Dim isValid As Boolean = True
        If ContactGrid_IsValid() = False Then isValid = False

        ' Same transition check as the main section, made against this section's own cached flag,
        ' so each section's lock is entered and released on its own flips.
        If Not isDirty = _Contact_IsDirty Then
            _Contact_IsDirty = isDirty

            ' Modal state
            RalnoRo.WinForms.Base.App.MainForm.IsModal = isDirty
            Dim modalPermissionType As PermissionType
            Dim modalDeletePermissionType As PermissionType
            If isDirty = True Then
                modalPermissionType = PermissionType.ReadOnly
                modalDeletePermissionType = PermissionType.Deny
            Else
                modalPermissionType = PermissionType.FullControl
                modalDeletePermissionType = PermissionType.FullControl
            End If

            RalnoRo.WinForms.Base.App.MainForm.SetNonActiveWindows(modalPermissionType)

            RalnoRo.WinForms.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
            RalnoRo.WinForms.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType

            SetScreenTabModalPermissionType("Contact", modalPermissionType)

            fields.DeleteButton.ControlPermissions.ModalPermissionType = modalDeletePermissionType

            ' Add contact takes the delete-class level, so it is denied rather than made read-only
            ' while contacts have unsaved edits.
            fields.Contact_AddContactButton.ControlPermissions.ModalPermissionType = modalDeletePermissionType

            ' The contact grid's edit button column takes the ordinary level, so it becomes
            ' ReadOnly while the section is dirty.
            Fields.ContactGrid_Columns.EditContactButton.ControlPermissions.ModalPermissionType = modalPermissionType
        End If   ' Modal State

        ' Save and Cancel

        If isDirty = True Then
            If isValid = True Then
                fields.ContactSaveButton.ControlPermissions.ModalPermissionType = PermissionType.FullControl
            Else
                fields.ContactSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
            End If
        Else
            fields.ContactSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
        End If

        ' With no ClientID, Cancel stays at FullControl on this section even when the contact grid
        ' is clean.
        If isDirty = True OrElse fields.ClientID.HasValue = False Then
            fields.ContactCancelButton.ControlPermissions.ModalPermissionType = PermissionType.FullControl
        Else
            fields.ContactCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
        End If

        ' Runs after Save and Cancel are set, on every call, not only on a dirty transition.
        fields.ContactGrid.ApplyPermissionType()

        fields = Nothing    ' Release reference

    End Sub

    ''' <summary>
    ''' Refreshes the invoice settings section, which has no grid check: dirty is the binder flag
    ''' alone. No validation method is called, so isValid stays True. The statement approval
    ''' handlers above call this method with ControlValueChange.
    ''' </summary>
    Public Sub InvoiceSettings_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

        Dim fields As Fields = _cfg.Fields
        Dim isDirty As Boolean = _cfg.DataBinder.IsDirty

        ' Validation
        Dim isValid As Boolean = True

        ' For example, the first keystroke in a statement approval box makes the binder dirty,
        ' True differs from the cached False, and the lock is applied. Save and Cancel then both
        ' become FullControl.
        If Not isDirty = _InvoiceSettings_IsDirty Then
            _InvoiceSettings_IsDirty = isDirty

            ' Modal state
            RalnoRo.WinForms.Base.App.MainForm.IsModal = isDirty
            Dim modalPermissionType As PermissionType
            Dim modalDeletePermissionType As PermissionType
            If isDirty = True Then
                modalPermissionType = PermissionType.ReadOnly
                modalDeletePermissionType = PermissionType.Deny
            Else
                modalPermissionType = PermissionType.FullControl
                modalDeletePermissionType = PermissionType.FullControl
            End If

            RalnoRo.WinForms.Base.App.MainForm.SetNonActiveWindows(modalPermissionType)

            RalnoRo.WinForms.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
            RalnoRo.WinForms.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType

            SetScreenTabModalPermissionType("InvoiceSettings", modalPermissionType)

            fields.DeleteButton.ControlPermissions.ModalPermissionType = modalDeletePermissionType

        End If   ' Modal State

        ' Save and Cancel

        If isDirty = True Then
            ' With isValid fixed at True in this method, a dirty section always gives FullControl
            ' and a clean one always gives Deny.
            If isValid = True Then
                fields.InvoiceSettingsSaveButton.ControlPermissions.ModalPermissionType = PermissionType.FullControl
            Else
                fields.InvoiceSettingsSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
            End If
        Else
            fields.InvoiceSettingsSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
        End If

        If isDirty = True OrElse fields.ClientID.HasValue = False Then
            fields.InvoiceSettingsCancelButton.ControlPermissions.ModalPermissionType = PermissionType.FullControl
        Else
            fields.InvoiceSettingsCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
        End If

        fields = Nothing    ' Release reference

    End Sub

    ''' <summary>
    ''' Refreshes the client invoice line type section. It is dirty when the binder or its grid is
    ''' dirty, and valid when ClientInvoiceLineTypeGrid_IsValid passes.
    ''' </summary>
    Public Sub ClientInvoiceLineType_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

        Dim fields As Fields = _cfg.Fields
        Dim isDirty As Boolean = _cfg.DataBinder.IsDirty

        ' Subscreen isDirty
        If _cfg.Fields.ClientInvoiceLineTypeGrid.IsDirty Then isDirty = True

        ' Validation
        Dim isValid As Boolean = True
        ' If grid validation fails while the grid has edits, the section still counts as dirty, so
        ' Save is denied while Cancel stays available.
        If ClientInvoiceLineTypeGrid_IsValid() = False Then isValid = False

        If Not isDirty = _ClientInvoiceLineType_IsDirty Then
            _ClientInvoiceLineType_IsDirty = isDirty

            ' Modal state
            RalnoRo.WinForms.Base.App.MainForm.IsModal = isDirty
            Dim modalPermissionType As PermissionType
            Dim modalDeletePermissionType As PermissionType
            If isDirty = True Then
                modalPermissionType = PermissionType.ReadOnly
                modalDeletePermissionType = PermissionType.Deny
            Else
                modalPermissionType = PermissionType.FullControl
                modalDeletePermissionType = PermissionType.FullControl
            End If

            RalnoRo.WinForms.Base.App.MainForm.SetNonActiveWindows(modalPermissionType)

            RalnoRo.WinForms.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
            RalnoRo.WinForms.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType

            SetScreenTabModalPermissionType("ClientInvoiceLineType", modalPermissionType)

            ' The is-selected filter check box follows the ordinary level, becoming ReadOnly while
            ' the section is dirty, while Delete is denied.
            fields.ClientInvoiceLineType_IsSelectedFilterCheckBox.ControlPermissions.ModalPermissionType = modalPermissionType
            fields.DeleteButton.ControlPermissions.ModalPermissionType = modalDeletePermissionType

        End If   ' Modal State

        ' Save and Cancel

        If isDirty = True Then
            If isValid = True Then
                fields.ClientInvoiceLineTypeSaveButton.ControlPermissions.ModalPermissionType = PermissionType.FullControl
            Else
                fields.ClientInvoiceLineTypeSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
            End If
        Else
            fields.ClientInvoiceLineTypeSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
        End If

        If isDirty = True OrElse fields.ClientID.HasValue = False Then
            fields.ClientInvoiceLineTypeCancelButton.ControlPermissions.ModalPermissionType = PermissionType.FullControl
        Else
            fields.ClientInvoiceLineTypeCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
        End If

        ' Applied on every refresh, after the Save and Cancel levels are settled.
        fields.ClientInvoiceLineTypeGrid.ApplyPermissionType()

        fields = Nothing    ' Release reference

    End Sub

    ''' <summary>
    ''' Refreshes the client invoice group section in the same way, using ClientInvoiceGroupGrid for
    ''' dirtiness and ClientInvoiceGroupGrid_IsValid for validity.
    ''' </summary>
    Public Sub ClientInvoiceGroup_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

        Dim fields As Fields = _cfg.Fields
        Dim isDirty As Boolean = _cfg.DataBinder.IsDirty

        ' Subscreen isDirty
        If _cfg.Fields.ClientInvoiceGroupGrid.IsDirty Then isDirty = True

        ' Validation
        Dim isValid As Boolean = True
        If ClientInvoiceGroupGrid_IsValid() = False Then isValid = False

        If Not isDirty = _ClientInvoiceGroup_IsDirty Then
            _ClientInvoiceGroup_IsDirty = isDirty

            ' Modal state
            RalnoRo.WinForms.Base.App.MainForm.IsModal = isDirty
            Dim modalPermissionType As PermissionType
            Dim modalDeletePermissionType As PermissionType
            If isDirty = True Then
                modalPermissionType = PermissionType.ReadOnly
                modalDeletePermissionType = PermissionType.Deny
            Else
                modalPermissionType = PermissionType.FullControl
                modalDeletePermissionType = PermissionType.FullControl
            End If

            RalnoRo.WinForms.Base.App.MainForm.SetNonActiveWindows(modalPermissionType)

            RalnoRo.WinForms.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
            RalnoRo.WinForms.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType

            SetScreenTabModalPermissionType("ClientInvoiceGroup", modalPermissionType)

            ' The is-active filter check box becomes ReadOnly while the section is dirty and
            ' returns to FullControl on the clean transition.
            fields.ClientInvoiceGroup_IsActiveFilterCheckBox.ControlPermissions.ModalPermissionType = modalPermissionType
            fields.DeleteButton.ControlPermissions.ModalPermissionType = modalDeletePermissionType

            ' The grid's dropdown button column takes the ordinary level, so it is ReadOnly during
            ' unsaved edits rather than denied.
            Fields.ClientInvoiceGroupGrid_Columns.GridDropdownButton.ControlPermissions.ModalPermissionType = modalPermissionType
        End If   ' Modal State

        ' Save and Cancel

        If isDirty = True Then
            If isValid = True Then
                fields.ClientInvoiceGroupSaveButton.ControlPermissions.ModalPermissionType = PermissionType.FullControl
            Else
                fields.ClientInvoiceGroupSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
            End If
        Else
            fields.ClientInvoiceGroupSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
        End If

        ' For a clean section of a client with an ID, Cancel is denied because there is nothing to
        ' discard.
        If isDirty = True OrElse fields.ClientID.HasValue = False Then
            fields.ClientInvoiceGroupCancelButton.ControlPermissions.ModalPermissionType = PermissionType.FullControl
        Else
            fields.ClientInvoiceGroupCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
        End If

        fields.ClientInvoiceGroupGrid.ApplyPermissionType()

        fields = Nothing    ' Release reference

    End Sub

    ''' <summary>
    ''' Refreshes the client asset model section. It is dirty when the binder or
    ''' ClientAssetModelGrid is dirty, and valid when ClientAssetModelGrid_IsValid passes. Only
    ''' Delete, the menus, other windows and the section's tab change on a dirty flip.
    ''' </summary>
    Public Sub ClientAssetModel_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

        Dim fields As Fields = _cfg.Fields
        Dim isDirty As Boolean = _cfg.DataBinder.IsDirty

        ' Subscreen isDirty
        If _cfg.Fields.ClientAssetModelGrid.IsDirty Then isDirty = True

        ' Validation
        Dim isValid As Boolean = True
        ' Only Save reacts to this result. A dirty but invalid grid gives Save Deny and Cancel
        ' FullControl.
        If ClientAssetModelGrid_IsValid() = False Then isValid = False

        If Not isDirty = _ClientAssetModel_IsDirty Then
            _ClientAssetModel_IsDirty = isDirty

            ' Modal state
            RalnoRo.WinForms.Base.App.MainForm.IsModal = isDirty
            Dim modalPermissionType As PermissionType
            Dim modalDeletePermissionType As PermissionType
            If isDirty = True Then
                modalPermissionType = PermissionType.ReadOnly
                modalDeletePermissionType = PermissionType.Deny
            Else
                modalPermissionType = PermissionType.FullControl
                modalDeletePermissionType = PermissionType.FullControl
            End If

            RalnoRo.WinForms.Base.App.MainForm.SetNonActiveWindows(modalPermissionType)

            RalnoRo.WinForms.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
            RalnoRo.WinForms.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType

            SetScreenTabModalPermissionType("ClientAssetModel", modalPermissionType)

            fields.DeleteButton.ControlPermissions.ModalPermissionType = modalDeletePermissionType

        End If   ' Modal State

        ' Save and Cancel

        If isDirty = True Then
            If isValid = True Then
                fields.ClientAssetModelSaveButton.ControlPermissions.ModalPermissionType = PermissionType.FullControl
            Else
                fields.ClientAssetModelSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
            End If
        Else
            fields.ClientAssetModelSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
        End If

        If isDirty = True OrElse fields.ClientID.HasValue = False Then
            fields.ClientAssetModelCancelButton.ControlPermissions.ModalPermissionType = PermissionType.FullControl
        Else
            fields.ClientAssetModelCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
        End If

        ' Runs on every call, so grid permissions stay current even when the dirty state has not
        ' flipped.
        fields.ClientAssetModelGrid.ApplyPermissionType()

        fields = Nothing    ' Release reference

    End Sub

    ''' <summary>
    ''' Refreshes the client badge label section. It is dirty when the binder or
    ''' ClientBadgeLabelGrid is dirty, and valid when ClientBadgeLabelGrid_IsValid passes. It uses
    ''' the same transition check and Save and Cancel rules as the other grid sections.
    ''' </summary>
    Public Sub ClientBadgeLabel_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

        Dim fields As Fields = _cfg.Fields
        Dim isDirty As Boolean = _cfg.DataBinder.IsDirty

        ' Subscreen isDirty
        If _cfg.Fields.ClientBadgeLabelGrid.IsDirty Then isDirty = True

        ' Validation
        Dim isValid As Boolean = True
        If ClientBadgeLabelGrid_IsValid() = False Then isValid = False

        ' Compares against this section's own cached flag, so a flip here is independent of the
        ' flags for the other sections.
        If Not isDirty = _ClientBadgeLabel_IsDirty Then
            _ClientBadgeLabel_IsDirty = isDirty

            ' Modal state
            RalnoRo.WinForms.Base.App.MainForm.IsModal = isDirty
            Dim modalPermissionType As PermissionType
            Dim modalDeletePermissionType As PermissionType
            If isDirty = True Then
                modalPermissionType = PermissionType.ReadOnly
                modalDeletePermissionType = PermissionType.Deny
            Else
                modalPermissionType = PermissionType.FullControl
                modalDeletePermissionType = PermissionType.FullControl
            End If

            RalnoRo.WinForms.Base.App.MainForm.SetNonActiveWindows(modalPermissionType)

            RalnoRo.WinForms.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
            RalnoRo.WinForms.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType

            SetScreenTabModalPermissionType("ClientBadgeLabel", modalPermissionType)

            fields.DeleteButton.ControlPermissions.ModalPermissionType = modalDeletePermissionType

        End If   ' Modal State

        ' Save and Cancel

        If isDirty = True Then
            If isValid = True Then
                fields.ClientBadgeLabelSaveButton.ControlPermissions.ModalPermissionType = PermissionType.FullControl
            Else
                fields.ClientBadgeLabelSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
            End If
        Else
            fields.ClientBadgeLabelSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
        End If

        If isDirty = True OrElse fields.ClientID.HasValue = False Then
            fields.ClientBadgeLabelCancelButton.ControlPermissions.ModalPermissionType = PermissionType.FullControl
        Else
            fields.ClientBadgeLabelCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
        End If

        fields.ClientBadgeLabelGrid.ApplyPermissionType()

        fields = Nothing    ' Release reference

    End Sub

    ''' <summary>
    ''' Refreshes the client asset type section. It is dirty when the binder or ClientAssetTypeGrid
    ''' is dirty, and valid when ClientAssetTypeGrid_IsValid passes. The lock is applied and
    ''' released only on dirty flips.
    ''' </summary>
    Public Sub ClientAssetType_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

        Dim fields As Fields = _cfg.Fields
        Dim isDirty As Boolean = _cfg.DataBinder.IsDirty

        ' Subscreen isDirty
        If _cfg.Fields.ClientAssetTypeGrid.IsDirty Then isDirty = True

        ' Validation
        Dim isValid As Boolean = True
        ' For example, a dirty grid with this check False gives Save Deny, and once the check
        ' passes the next refresh gives FullControl.
        If ClientAssetTypeGrid_IsValid() = False Then isValid = False

        If Not isDirty = _ClientAssetType_IsDirty Then
            _ClientAssetType_IsDirty = isDirty

            ' Modal state
            RalnoRo.WinForms.Base.App.MainForm.IsModal = isDirty
            Dim modalPermissionType As PermissionType
            Dim modalDeletePermissionType As PermissionType
            If isDirty = True Then
                modalPermissionType = PermissionType.ReadOnly
                modalDeletePermissionType = PermissionType.Deny
            Else
                modalPermissionType = PermissionType.FullControl
                modalDeletePermissionType = PermissionType.FullControl
            End If

            RalnoRo.WinForms.Base.App.MainForm.SetNonActiveWindows(modalPermissionType)

            RalnoRo.WinForms.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
            RalnoRo.WinForms.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType

            SetScreenTabModalPermissionType("ClientAssetType", modalPermissionType)

            fields.DeleteButton.ControlPermissions.ModalPermissionType = modalDeletePermissionType

        End If   ' Modal State

        ' Save and Cancel

        If isDirty = True Then
            If isValid = True Then
                fields.ClientAssetTypeSaveButton.ControlPermissions.ModalPermissionType = PermissionType.FullControl
            Else
                fields.ClientAssetTypeSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
            End If
        Else
            fields.ClientAssetTypeSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
        End If

        If isDirty = True OrElse fields.ClientID.HasValue = False Then
            fields.ClientAssetTypeCancelButton.ControlPermissions.ModalPermissionType = PermissionType.FullControl
        Else
            fields.ClientAssetTypeCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
        End If

        ' The last step of the refresh, so the grid applies the levels settled above.
        fields.ClientAssetTypeGrid.ApplyPermissionType()

        fields = Nothing    ' Release reference

    End Sub

#End Region    'ControlPermissions
End Class
End Namespace
