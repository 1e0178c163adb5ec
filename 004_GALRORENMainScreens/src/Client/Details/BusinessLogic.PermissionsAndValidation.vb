' Locks and unlocks the client details screen while edits are pending, and checks whether its
' fields and grids hold data that can be saved. Each of the four ModelGroup and ModelGroupItem
' refresh methods combines the screen's binder dirty flag with its own grid's dirty flag. Only
' when that combined flag changes do they freeze or re-enable the main form's other windows, its
' left and top menus, the other screen tabs (through SetScreenTabModalPermissionType), their
' filter controls and the Delete button. On every call they then set their Save and Cancel buttons
' and reapply their grid's permissions. Each grid's IsValid function scans the stored per-row
' validity flags and, for a dirty grid with no flagged row, falls back to its RowIsValid check of
' the current row.
Imports Ralnoro.reporting.dataservice
Imports RalnoRo.reporting.model.FilterItems
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Library
Imports GALROREN.Common.Library.Classes
Imports GALROREN.Common.Library.Structures
Imports GALROREN.Common.Library.Types
Imports GALROREN.Common.WinForms.Utilities
Imports GALROREN.Common.WinForms.Utilities.Extensions
Imports GALROREN.Main.Controls
Imports GALROREN.Main.DataServices
Imports GALROREN.Main.DomainModels
Imports GALROREN.Main.Screens.Asset.Grid
Imports GALROREN.Main.WinForms.Controls.FilterGroup
Imports GALROREN.Reporting.BusinessActions
Imports GALROREN.Reporting.DataServices
Imports Newtonsoft.Json
Imports System.Drawing
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Screens
Imports RalnoRo.WinForms.Security

Namespace Client.Details

    Partial Public Class BusinessLogic

#Region "Validations"

#Region "ModelGroup_ForeignAsset"
        ''' <summary>
        ''' Last lock state applied by ModelGroup_ForeignAsset_RefreshControlPermissions. It starts
        ''' False, so a first call on a clean screen changes none of the window, menu or tab
        ''' settings.
        ''' </summary>
        Private _modelGroup_ForeignAsset_IsModal As Boolean
#End Region
#Region "ModelGroupItem_ForeignAsset"
        ''' <summary>
        ''' Last lock state applied by ModelGroupItem_ForeignAsset_RefreshControlPermissions. It is
        ''' compared with the newly computed dirty flag so that the screen-wide freeze is applied
        ''' only on a change.
        ''' </summary>
        Private _modelGroupItem_ForeignAsset_IsModal As Boolean
#End Region
#Region "ModelGroup_RepatAsset"
        ''' <summary>
        ''' Last lock state applied by ModelGroup_RepatAsset_RefreshControlPermissions. It is kept
        ''' separately from the other three sections' flags.
        ''' </summary>
        Private _modelGroup_RepatAsset_IsModal As Boolean
#End Region
#Region "ModelGroupItem_RepatAsset"
        ''' <summary>
        ''' Last lock state applied by ModelGroupItem_RepatAsset_RefreshControlPermissions. It
        ''' follows the same transition-only rule as the other three flags.
        ''' </summary>
        Private _modelGroupItem_RepatAsset_IsModal As Boolean
#End Region

#End Region
        ''' <summary>
        ''' Recomputes which controls the user may use for the ModelGroup_ForeignAsset section. The
        ''' work splits into a one-time lock or unlock when the dirty state flips, followed by Save,
        ''' Cancel and grid updates that run on every call.
        ''' </summary>
        Public Sub ModelGroup_ForeignAsset_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

            'NOTE: The control parameter (DIRECTLY BELOW) is used when cascade refreshing is done when refreshing from a control that is attached to a grid on another location ex. Asset Studio
            'PLEASE DO NOT DELETE THE PARAMETERS ON THIS METHOD
            Dim controls = _cfg.Fields
            ' Pending changes in bound fields anywhere on the screen count as dirty here, not only
            ' changes in this section's grid.
            Dim isDirty As Boolean = _cfg.DataBinder.IsDirty

            If _cfg.Fields.ModelGroup_ForeignAssetGrid.IsDirty Then
                isDirty = True
            End If
            ' The validity result gates only the Save button. It plays no part in the lock or
            ' unlock decision below.
            Dim gridIsValid = True

            If Not ModelGroup_ForeignAssetGrid_IsValid() Then
                gridIsValid = False
            End If

            Dim permissionType As PermissionType
            Dim deleteButtonPermissionType As PermissionType

            ' Runs only on a change of the dirty state. For example, the first edit turns False
            ' into True and freezes the screen, further edits leave the flag True and skip this
            ' block, and a save or cancel that clears both dirty flags turns it back to False and
            ' re-enables everything.
            If isDirty <> _modelGroup_ForeignAsset_IsModal Then
                _modelGroup_ForeignAsset_IsModal = isDirty

                ' The main form's modal flag is shared by all four refresh methods, so it holds
                ' whatever value the most recent transition in any section wrote.
                RalnoRo.WinForms.Base.App.MainForm.IsModal = isDirty
                ' While dirty, other windows, menus and tabs are frozen, but the Delete button is
                ' set to Disabled instead. Both return to Enabled when the edits are cleared.
                If isDirty Then
                    permissionType = PermissionType.Freeze
                    deleteButtonPermissionType = PermissionType.Disabled
                Else
                    permissionType = PermissionType.Enabled
                    deleteButtonPermissionType = PermissionType.Enabled
                End If

                RalnoRo.WinForms.Base.App.MainForm.SetNonActiveWindows(permissionType)
                RalnoRo.WinForms.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = permissionType
                RalnoRo.WinForms.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = permissionType

                ' Passing this section's own name keeps its tab usable while every other tab
                ' receives the freeze.
                SetScreenTabModalPermissionType("ModelGroup_ForeignAsset", permissionType)

                ' The active-only filter is locked with the rest so that the grid's rows cannot be
                ' refiltered while edits are pending.
                controls.ModelGroup_ForeignAsset_IsActiveFilterCheckBox.ControlPermissions.ModalPermissionType = permissionType
                controls.DeleteButton.ControlPermissions.ModalPermissionType = deleteButtonPermissionType

            End If

            ' Save is offered only when there is something to save and the grid passes validation.
            ' A dirty but invalid grid leaves Save disabled while Cancel stays enabled.
            If isDirty AndAlso gridIsValid Then
                controls.ModelGroup_ForeignAssetSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                controls.ModelGroup_ForeignAssetSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If


            ' Cancel is enabled while edits are pending, and also whenever ClientID has no value,
            ' even if nothing is dirty.
            If isDirty OrElse Not controls.ClientID.HasValue Then
                controls.ModelGroup_ForeignAssetCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                controls.ModelGroup_ForeignAssetCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            ' Called on every refresh, after the button states have been set, whether or not a
            ' lock transition happened.
            controls.ModelGroup_ForeignAssetGrid.ApplyPermissionType()

        End Sub
        ''' <summary>
        ''' Does the same as the ModelGroup_ForeignAsset refresh for the ModelGroupItem_ForeignAsset
        ''' section, using its own cached flag, grid, buttons and tab name.
        ''' </summary>
        Public Sub ModelGroupItem_ForeignAsset_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

            'NOTE: The control parameter (DIRECTLY BELOW) is used when cascade refreshing is done when refreshing from a control that is attached to a grid on another location ex. Asset Studio
            'PLEASE DO NOT DELETE THE PARAMETERS ON THIS METHOD
            Dim controls = _cfg.Fields
            ' Screen-wide binder changes are combined with this grid's own dirty flag.
            Dim isDirty As Boolean = _cfg.DataBinder.IsDirty

            If _cfg.Fields.ModelGroupItem_ForeignAssetGrid.IsDirty Then
                isDirty = True
            End If
            Dim gridIsValid = True

            ' Only the Save decision further down depends on this validity result.
            If Not ModelGroupItem_ForeignAssetGrid_IsValid() Then
                gridIsValid = False
            End If

            Dim permissionType As PermissionType
            Dim deleteButtonPermissionType As PermissionType

            ' Runs only on a change of this section's dirty state, so repeated edits do not
            ' re-freeze the screen.
            If isDirty <> _modelGroupItem_ForeignAsset_IsModal Then
                _modelGroupItem_ForeignAsset_IsModal = isDirty

                RalnoRo.WinForms.Base.App.MainForm.IsModal = isDirty
                If isDirty Then
                    permissionType = PermissionType.Freeze
                    deleteButtonPermissionType = PermissionType.Disabled
                Else
                    permissionType = PermissionType.Enabled
                    deleteButtonPermissionType = PermissionType.Enabled
                End If

                RalnoRo.WinForms.Base.App.MainForm.SetNonActiveWindows(permissionType)
                RalnoRo.WinForms.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = permissionType
                RalnoRo.WinForms.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = permissionType

                SetScreenTabModalPermissionType("ModelGroupItem_ForeignAsset", permissionType)

                ' This section has three filter controls (asset type, model group and the
                ' not-default checkbox), and all of them are frozen together during edits.
                controls.ModelGroupItem_ForeignAsset_AssetTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = permissionType
                controls.ModelGroupItem_ForeignAsset_ModelGroupIDFilterComboBox.ControlPermissions.ModalPermissionType = permissionType
                controls.ModelGroupItem_ForeignAsset_IsNotDefaultFilterCheckBox.ControlPermissions.ModalPermissionType = permissionType
                controls.DeleteButton.ControlPermissions.ModalPermissionType = deleteButtonPermissionType

            End If

            ' Save requires both pending changes and a valid grid.
            If isDirty AndAlso gridIsValid Then
                controls.ModelGroupItem_ForeignAssetSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                controls.ModelGroupItem_ForeignAssetSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If


            ' Cancel is enabled while dirty, or when ClientID has no value.
            If isDirty OrElse Not controls.ClientID.HasValue Then
                controls.ModelGroupItem_ForeignAssetCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                controls.ModelGroupItem_ForeignAssetCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            controls.ModelGroupItem_ForeignAssetGrid.ApplyPermissionType()

        End Sub
        ''' <summary>
        ''' Does the same as the ModelGroup_ForeignAsset refresh for the ModelGroup_RepatAsset
        ''' section, with its own cached flag, grid and controls.
        ''' </summary>
        Public Sub ModelGroup_RepatAsset_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

            'NOTE: The control parameter (DIRECTLY BELOW) is used when cascade refreshing is done when refreshing from a control that is attached to a grid on another location ex. Asset Studio
            'PLEASE DO NOT DELETE THE PARAMETERS ON THIS METHOD
            Dim controls = _cfg.Fields
            ' Starts from the screen-wide binder dirty flag, and the grid's own flag can raise it
            ' to True.
            Dim isDirty As Boolean = _cfg.DataBinder.IsDirty

            If _cfg.Fields.ModelGroup_RepatAssetGrid.IsDirty Then
                isDirty = True
            End If
            Dim gridIsValid = True

            If Not ModelGroup_RepatAssetGrid_IsValid() Then
                gridIsValid = False
            End If

            Dim permissionType As PermissionType
            Dim deleteButtonPermissionType As PermissionType

            ' Runs only on a change of this section's dirty state. It writes the shared main-form
            ' modal flag and the menu states.
            If isDirty <> _modelGroup_RepatAsset_IsModal Then
                _modelGroup_RepatAsset_IsModal = isDirty

                RalnoRo.WinForms.Base.App.MainForm.IsModal = isDirty
                If isDirty Then
                    permissionType = PermissionType.Freeze
                    deleteButtonPermissionType = PermissionType.Disabled
                Else
                    permissionType = PermissionType.Enabled
                    deleteButtonPermissionType = PermissionType.Enabled
                End If

                RalnoRo.WinForms.Base.App.MainForm.SetNonActiveWindows(permissionType)
                RalnoRo.WinForms.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = permissionType
                RalnoRo.WinForms.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = permissionType

                SetScreenTabModalPermissionType("ModelGroup_RepatAsset", permissionType)

                ' Only the active-only filter checkbox is locked for this section.
                controls.ModelGroup_RepatAsset_IsActiveFilterCheckBox.ControlPermissions.ModalPermissionType = permissionType
                controls.DeleteButton.ControlPermissions.ModalPermissionType = deleteButtonPermissionType

            End If

            ' Save requires both pending changes and a valid grid.
            If isDirty AndAlso gridIsValid Then
                controls.ModelGroup_RepatAssetSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                controls.ModelGroup_RepatAssetSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If


            ' Cancel is enabled while dirty, or when ClientID has no value.
            If isDirty OrElse Not controls.ClientID.HasValue Then
                controls.ModelGroup_RepatAssetCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                controls.ModelGroup_RepatAssetCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            controls.ModelGroup_RepatAssetGrid.ApplyPermissionType()

        End Sub
        ''' <summary>
        ''' Does the same as the ModelGroupItem_ForeignAsset refresh for the
        ''' ModelGroupItem_RepatAsset section, including its three filter controls.
        ''' </summary>
        Public Sub ModelGroupItem_RepatAsset_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

            'NOTE: The control parameter (DIRECTLY BELOW) is used when cascade refreshing is done when refreshing from a control that is attached to a grid on another location ex. Asset Studio
            'PLEASE DO NOT DELETE THE PARAMETERS ON THIS METHOD
            Dim controls = _cfg.Fields
            ' Starts from the screen-wide binder dirty flag, and the grid's own flag can raise it
            ' to True.
            Dim isDirty As Boolean = _cfg.DataBinder.IsDirty

            If _cfg.Fields.ModelGroupItem_RepatAssetGrid.IsDirty Then
                isDirty = True
            End If
            Dim gridIsValid = True

            If Not ModelGroupItem_RepatAssetGrid_IsValid() Then
                gridIsValid = False
            End If

            Dim permissionType As PermissionType
            Dim deleteButtonPermissionType As PermissionType

            ' Runs only on a change of this section's dirty state, driven by this method's own
            ' cached flag.
            If isDirty <> _modelGroupItem_RepatAsset_IsModal Then
                _modelGroupItem_RepatAsset_IsModal = isDirty

                RalnoRo.WinForms.Base.App.MainForm.IsModal = isDirty
                If isDirty Then
                    permissionType = PermissionType.Freeze
                    deleteButtonPermissionType = PermissionType.Disabled
                Else
                    permissionType = PermissionType.Enabled
                    deleteButtonPermissionType = PermissionType.Enabled
                End If

                RalnoRo.WinForms.Base.App.MainForm.SetNonActiveWindows(permissionType)
                RalnoRo.WinForms.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = permissionType
                RalnoRo.WinForms.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = permissionType

                SetScreenTabModalPermissionType("ModelGroupItem_RepatAsset", permissionType)

                ' These three filters are frozen with the rest, while the Delete button gets
                ' Disabled instead of Freeze.
                controls.ModelGroupItem_RepatAsset_AssetTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = permissionType
                controls.ModelGroupItem_RepatAsset_ModelGroupIDFilterComboBox.ControlPermissions.ModalPermissionType = permissionType
                controls.ModelGroupItem_RepatAsset_IsNotDefaultFilterCheckBox.ControlPermissions.ModalPermissionType = permissionType
                controls.DeleteButton.ControlPermissions.ModalPermissionType = deleteButtonPermissionType

            End If

            ' Save requires both pending changes and a valid grid.
            If isDirty AndAlso gridIsValid Then
                controls.ModelGroupItem_RepatAssetSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                controls.ModelGroupItem_RepatAssetSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If


            ' Cancel is enabled while dirty, or when ClientID has no value.
            If isDirty OrElse Not controls.ClientID.HasValue Then
                controls.ModelGroupItem_RepatAssetCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                controls.ModelGroupItem_RepatAssetCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            controls.ModelGroupItem_RepatAssetGrid.ApplyPermissionType()

        End Sub
#Region "Permissions"

#Region "ModelGroup_ForeignAsset"

#End Region
#Region "ModelGroupItem_ForeignAsset"

#End Region
#Region "ModelGroup_RepatAsset"

#End Region
#Region "ModelGroupItem_RepatAsset"

#End Region

        ''' <summary>
        ''' Applies one modal permission to each of the screen's twelve tabs except the one whose
        ''' name matches excludeScreenTab. A name that matches none of the twelve strings sets all
        ''' of them, so the caller's string must match the literals below exactly.
        ''' </summary>
        Friend Sub SetScreenTabModalPermissionType(excludeScreenTab As String, permissionType As PermissionType)
            Dim controls = _cfg.Fields

            ' Each tab has its own test rather than an Else chain, so exactly one tab at most is
            ' skipped and every other tab is written.
            If excludeScreenTab <> "Main" Then
                controls.MainTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "Contact" Then
                controls.ContactTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "InvoiceSettings" Then
                controls.InvoiceSettingsTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "ClientInvoiceLineType" Then
                controls.ClientInvoiceLineTypeTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "ClientInvoiceGroup" Then
                controls.ClientInvoiceGroupTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "ClientAssetModel" Then
                controls.ClientAssetModelTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "ClientBadgeLabel" Then
                controls.ClientBadgeLabelTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "ClientAssetType" Then
                controls.ClientAssetTypeTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "ModelGroup_ForeignAsset" Then
                controls.ModelGroup_ForeignAssetTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "ModelGroupItem_ForeignAsset" Then
                controls.ModelGroupItem_ForeignAssetTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "ModelGroup_RepatAsset" Then
                controls.ModelGroup_RepatAssetTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "ModelGroupItem_RepatAsset" Then
                controls.ModelGroupItem_RepatAssetTab.ControlPermissions.ModalPermissionType = permissionType
            End If
        End Sub

#End Region

#Region "Validations"

#Region "Main"
        ''' <summary>
        ''' Requires both the client name and the client reference fields to hold a value. Only
        ''' Nothing is rejected here; no check is made on the content of a non-Nothing value.
        ''' </summary>
        Public Function Main_IsValid() As Boolean
            Dim controls = _cfg.Fields

            If controls.ClientNameTextBox.Value Is Nothing Then
                Return False
            End If

            If controls.ClientRefTextBox.Value Is Nothing Then
                Return False
            End If

            Return True

        End Function
#End Region
#Region "ClientTypeItemGrid"
        Public Function ClientTypeItemGrid_IsValid() As Boolean
            Dim controls = _cfg.Fields

            ' A grid that is disabled, or that has no data table, is treated as valid. This means
            ' a hidden or unloaded grid never blocks a save.
            If controls.ClientTypeItemGrid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled OrElse controls.ClientTypeItemGrid.Data Is Nothing Then Return True

            Dim rows = controls.ClientTypeItemGrid.Data.AsEnumerable

            ' Looks at the stored ISVALID column of each row. Any row whose flag is False makes
            ' the grid invalid without any further checks.
            Dim invalidRow = rows.Any(Function(row) Not row.Field(Of Boolean?)(Fields.ClientTypeItemGrid_Columns.COLUMN_ISVALID.ColumnName))

            ' When no row is flagged but the grid has pending edits, the answer comes only from
            ' the row rules applied to the current row. For example, three rows flagged True plus
            ' a dirty grid still give False if the current row fails
            ' ClientTypeItemGrid_RowIsValid.
            If invalidRow = False AndAlso controls.ClientTypeItemGrid.IsDirty = True Then
                'Check If Current Row is invalid
                Dim row = controls.ClientTypeItemGrid.CurrentRow(False)
                Return Me.ClientTypeItemGrid_RowIsValid(row)
            Else
                Return Not invalidRow
            End If

        End Function
        ''' <summary>
        ''' The only rule for this grid is that a row exists. A missing current row counts as
        ''' invalid.
        ''' </summary>
        Public Function ClientTypeItemGrid_RowIsValid(row As GridRow) As Boolean
            Dim controls = _cfg.Fields


            If row Is Nothing Then Return False

            Return True

        End Function
#End Region
#Region "ContactGrid"
        Public Function ContactGrid_IsValid() As Boolean
            Dim controls = _cfg.Fields

            ' A grid that is disabled, or that has no data table, is treated as valid.
            If controls.ContactGrid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled OrElse controls.ContactGrid.Data Is Nothing Then Return True

            Dim rows = controls.ContactGrid.Data.AsEnumerable

            ' A row whose stored ISVALID flag is False makes the grid invalid.
            Dim invalidRow = rows.Any(Function(row) Not row.Field(Of Boolean?)(Fields.ContactGrid_Columns.COLUMN_ISVALID.ColumnName))

            ' With no flagged rows and pending edits, the current row decides the result through
            ' ContactGrid_RowIsValid.
            If invalidRow = False AndAlso controls.ContactGrid.IsDirty = True Then
                'Check If Current Row is invalid
                Dim row = controls.ContactGrid.CurrentRow(False)
                Return Me.ContactGrid_RowIsValid(row)
            Else
                Return Not invalidRow
            End If

        End Function
        ''' <summary>
        ''' The only rule for this grid is that a row exists. A missing row counts as invalid.
        ''' </summary>
        Public Function ContactGrid_RowIsValid(row As GridRow) As Boolean
            Dim controls = _cfg.Fields


            If row Is Nothing Then Return False

            Return True

        End Function
#End Region
#Region "ClientInvoiceLineTypeGrid"
        Public Function ClientInvoiceLineTypeGrid_IsValid() As Boolean
            Dim controls = _cfg.Fields

            ' A grid that is disabled, or that has no data table, is treated as valid.
            If controls.ClientInvoiceLineTypeGrid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled OrElse controls.ClientInvoiceLineTypeGrid.Data Is Nothing Then Return True

            Dim rows = controls.ClientInvoiceLineTypeGrid.Data.AsEnumerable

            ' A row whose stored ISVALID flag is False makes the grid invalid.
            Dim invalidRow = rows.Any(Function(row) Not row.Field(Of Boolean?)(Fields.ClientInvoiceLineTypeGrid_Columns.COLUMN_ISVALID.ColumnName))

            ' With no flagged rows and pending edits, the current row decides the result.
            If invalidRow = False AndAlso controls.ClientInvoiceLineTypeGrid.IsDirty = True Then
                'Check If Current Row is invalid
                Dim row = controls.ClientInvoiceLineTypeGrid.CurrentRow(False)
                Return Me.ClientInvoiceLineTypeGrid_RowIsValid(row)
            Else
                Return Not invalidRow
            End If

        End Function
        ''' <summary>
        ''' The only rule for this grid is that a row exists.
        ''' </summary>
        Public Function ClientInvoiceLineTypeGrid_RowIsValid(row As GridRow) As Boolean
            Dim controls = _cfg.Fields


            If row Is Nothing Then Return False

            Return True

        End Function
#End Region
#Region "ClientInvoiceGroupGrid"
        Public Function ClientInvoiceGroupGrid_IsValid() As Boolean
            Dim controls = _cfg.Fields

            ' A grid that is disabled, or that has no data table, is treated as valid.
            If controls.ClientInvoiceGroupGrid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled OrElse controls.ClientInvoiceGroupGrid.Data Is Nothing Then Return True

            Dim rows = controls.ClientInvoiceGroupGrid.Data.AsEnumerable

            ' A row whose stored ISVALID flag is False makes the grid invalid.
            Dim invalidRow = rows.Any(Function(row) Not row.Field(Of Boolean?)(Fields.ClientInvoiceGroupGrid_Columns.COLUMN_ISVALID.ColumnName))

            ' With no flagged rows and pending edits, the result comes from
            ' ClientInvoiceGroupGrid_RowIsValid on the current row. A current row with an empty
            ' group name therefore blocks the save even when every stored flag is True.
            If invalidRow = False AndAlso controls.ClientInvoiceGroupGrid.IsDirty = True Then
                'Check If Current Row is invalid
                Dim row = controls.ClientInvoiceGroupGrid.CurrentRow(False)
                Return Me.ClientInvoiceGroupGrid_RowIsValid(row)

            Else
                Return Not invalidRow
            End If

        End Function
        ''' <summary>
        ''' A row fails only when it is missing or, if it is not marked deleted, when it lacks a
        ''' group name.
        ''' </summary>
        Public Function ClientInvoiceGroupGrid_RowIsValid(row As GridRow) As Boolean
            Dim controls = _cfg.Fields

            If row Is Nothing Then Return False

            ' Rows marked deleted pass before the required-field test, so a deleted row with a
            ' blank name does not block a save.
            If row.ValidationValue(Fields.ClientInvoiceGroupGrid_Columns.COLUMN_ISDELETED) Then Return True

            If row.ValidationValue(Fields.ClientInvoiceGroupGrid_Columns.ClientInvoiceGroupName) Is Nothing Then Return False

            Return True

        End Function
#End Region
#Region "ClientAssetModelGrid"
        ''' <summary>
        ''' A grid that is disabled, or that has no data table, is treated as valid.
        ''' </summary>
        Public Function ClientAssetModelGrid_IsValid() As Boolean
            Dim controls = _cfg.Fields

            If controls.ClientAssetModelGrid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled OrElse controls.ClientAssetModelGrid.Data Is Nothing Then Return True

            Dim rows = controls.ClientAssetModelGrid.Data.AsEnumerable

            ' A row whose stored ISVALID flag is False makes the grid invalid.
            Dim invalidRow = rows.Any(Function(row) Not row.Field(Of Boolean?)(Fields.ClientAssetModelGrid_Columns.COLUMN_ISVALID.ColumnName))

            ' With no flagged rows and pending edits, the result comes from
            ' ClientAssetModelGrid_RowIsValid on the current row.
            If invalidRow = False AndAlso controls.ClientAssetModelGrid.IsDirty = True Then
                'Check If Current Row is invalid
                Dim row = controls.ClientAssetModelGrid.CurrentRow(False)
                Return Me.ClientAssetModelGrid_RowIsValid(row)

            Else
                Return Not invalidRow
            End If

        End Function
        ''' <summary>
        ''' A row that is not deleted needs both an asset model and a maximum assets per stock layer
        ''' value. The deleted check comes first, so deleted rows skip both requirements.
        ''' </summary>
        Public Function ClientAssetModelGrid_RowIsValid(row As GridRow) As Boolean
            Dim controls = _cfg.Fields

            If row Is Nothing Then Return False

            If row.ValidationValue(Fields.ClientAssetModelGrid_Columns.COLUMN_ISDELETED) Then Return True

            If row.ValidationValue(Fields.ClientAssetModelGrid_Columns.AssetModelID) Is Nothing Then Return False

            ' Only Nothing fails this test. A zero value counts as present.
            If row.ValidationValue(Fields.ClientAssetModelGrid_Columns.MaxAssetPerStockLayer) Is Nothing Then Return False

            Return True

        End Function
#End Region
#Region "ClientBadgeLabelGrid"
        Public Function ClientBadgeLabelGrid_IsValid() As Boolean
            Dim controls = _cfg.Fields

            ' A grid that is disabled, or that has no data table, is treated as valid.
            If controls.ClientBadgeLabelGrid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled OrElse controls.ClientBadgeLabelGrid.Data Is Nothing Then Return True

            Dim rows = controls.ClientBadgeLabelGrid.Data.AsEnumerable

            ' A row whose stored ISVALID flag is False makes the grid invalid.
            Dim invalidRow = rows.Any(Function(row) Not row.Field(Of Boolean?)(Fields.ClientBadgeLabelGrid_Columns.COLUMN_ISVALID.ColumnName))

            ' With no flagged rows and pending edits, the result comes from
            ' ClientBadgeLabelGrid_RowIsValid on the current row.
            If invalidRow = False AndAlso controls.ClientBadgeLabelGrid.IsDirty = True Then
                'Check If Current Row is invalid
                Dim row = controls.ClientBadgeLabelGrid.CurrentRow(False)
                Return Me.ClientBadgeLabelGrid_RowIsValid(row)

            Else
                Return Not invalidRow
            End If

        End Function
        ''' <summary>
        ''' A row that is not deleted must have a BadgeLabelClientID. Deleted rows pass before that
        ''' test.
        ''' </summary>
        Public Function ClientBadgeLabelGrid_RowIsValid(row As GridRow) As Boolean
            Dim controls = _cfg.Fields

            If row Is Nothing Then Return False

            If row.ValidationValue(Fields.ClientBadgeLabelGrid_Columns.COLUMN_ISDELETED) Then Return True

            If row.ValidationValue(Fields.ClientBadgeLabelGrid_Columns.BadgeLabelClientID) Is Nothing Then Return False

            Return True

        End Function
#End Region
#Region "ClientAssetTypeGrid"
        Public Function ClientAssetTypeGrid_IsValid() As Boolean
            Dim controls = _cfg.Fields

            ' A grid that is disabled, or that has no data table, is treated as valid.
            If controls.ClientAssetTypeGrid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled OrElse controls.ClientAssetTypeGrid.Data Is Nothing Then Return True

            Dim rows = controls.ClientAssetTypeGrid.Data.AsEnumerable

            ' A row whose stored ISVALID flag is False makes the grid invalid.
            Dim invalidRow = rows.Any(Function(row) Not row.Field(Of Boolean?)(Fields.ClientAssetTypeGrid_Columns.COLUMN_ISVALID.ColumnName))

            ' With no flagged rows and pending edits, the current row decides the result.
            If invalidRow = False AndAlso controls.ClientAssetTypeGrid.IsDirty = True Then
                'Check If Current Row is invalid
                Dim row = controls.ClientAssetTypeGrid.CurrentRow(False)
                Return Me.ClientAssetTypeGrid_RowIsValid(row)

            Else
                Return Not invalidRow
            End If

        End Function
        ''' <summary>
        ''' The only rule for this grid is that a row exists. No column values are checked.
        ''' </summary>
        Public Function ClientAssetTypeGrid_RowIsValid(row As GridRow) As Boolean
            Dim controls = _cfg.Fields


            If row Is Nothing Then Return False

            Return True

        End Function
#End Region
#End Region

    End Class

End Namespace
