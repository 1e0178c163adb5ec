' Validation rules for four editable grids of model groups and their items, in foreign and repat
' variants, plus a builder for the screen's State flags. Each grid has a pair of methods. IsValid
' checks the whole grid and calls RowIsValid only for the current row, and only when the grid is
' dirty. RowIsValid checks a single row's required columns. Every method reads its controls from
' _cfg.Fields, so that object must be populated before any of them is called.
Imports GALROREN.Common.Extensions
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Commands
Imports RalnoRo.WinForms.Controls.Calendar
Imports GALROREN.Common.Controls.ExtendedCommands
Imports GALROREN.Common.Controls
Imports RalnoRo.WinForms.Common
Imports System.Configuration
Imports GALROREN.Common.Security
Imports System.ComponentModel
Imports GALROREN.Common.Web
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Infrastructure.Process
Imports RalnoRo.WinForms.Helpers

Imports Telerik.WinControls.Primitives
Imports GALROREN.Common.Events
Imports GALROREN.Common.Screens.Client
Imports Telerik.WinControls.Commands
Imports Telerik.WinControls
Imports GALROREN.Common.Controls.Combos
Imports System.Data.SqlClient
Imports RalnoRo.DataTypes
Imports Telerik.WinControls.Data
Imports GALROREN.Common.Controls.Grids.Forms
Imports GALROREN.Common.Helpers

Namespace Client.Details
    Partial Public Class BusinessLogic

        Public Function ModelGroup_ForeignAssetGrid_IsValid() As Boolean
            Dim f As Fields = _cfg.Fields
            ' A grid the user may not see never blocks validation. The same applies when the grid
            ' has no data table.
            If f.ModelGroup_ForeignAssetGrid.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Denied Then Return True
            If f.ModelGroup_ForeignAssetGrid.Data Is Nothing Then Return True

            ' Collects rows whose validity column is explicitly False. A null flag makes the
            ' nullable comparison yield Nothing, which the Where clause treats as not matching, so
            ' such rows are not counted.
            Dim q = From row As DataRow In f.ModelGroup_ForeignAssetGrid.Data Where row.Field(Of Boolean?)(Fields.ModelGroup_ForeignAssetGrid_Columns.COLUMN_ISVALID.ColumnName) = False
            ' Example: no rows are flagged and IsDirty is False, so the result is True without
            ' checking any row. If the grid is dirty, the current row must also pass RowIsValid.
            ' If CurrentRow returns Nothing, that check fails, and so does the grid.
            Return (q.Any = False AndAlso (f.ModelGroup_ForeignAssetGrid.IsDirty = False OrElse ModelGroup_ForeignAssetGrid_RowIsValid(f.ModelGroup_ForeignAssetGrid.CurrentRow(True)) = True))
        End Function

        Public Function ModelGroup_ForeignAssetGrid_RowIsValid(row As GridRow) As Boolean
            Dim f As Fields = _cfg.Fields

            ' Returning False here means a dirty grid with no current row is reported as invalid.
            If row Is Nothing Then Return False

            ' A row marked deleted passes before any required-column check, so blank values in it
            ' cannot block saving. CBool of a Nothing flag gives False, so such a row is still
            ' checked.
            If CBool(row.ValidationValue(Fields.ModelGroup_ForeignAssetGrid_Columns.COLUMN_ISDELETED)) = True Then Return True
            ' Only a Nothing value fails these required-column checks. Any non-Nothing value
            ' passes.
            If row.ValidationValue(Fields.ModelGroup_ForeignAssetGrid_Columns.AssetTypeID) Is Nothing Then Return False
            If row.ValidationValue(Fields.ModelGroup_ForeignAssetGrid_Columns.ModelGroupName) Is Nothing Then Return False
            Return True
        End Function


        ''' <summary>
        ''' Follows the same grid-level rules as ModelGroup_ForeignAssetGrid_IsValid, applied to the
        ''' item grid.
        ''' </summary>
        Public Function ModelGroupItem_ForeignAssetGrid_IsValid() As Boolean
            Dim f As Fields = _cfg.Fields
            If f.ModelGroupItem_ForeignAssetGrid.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Denied Then Return True
            If f.ModelGroupItem_ForeignAssetGrid.Data Is Nothing Then Return True

            Dim q = From row As DataRow In f.ModelGroupItem_ForeignAssetGrid.Data Where row.Field(Of Boolean?)(Fields.ModelGroupItem_ForeignAssetGrid_Columns.COLUMN_ISVALID.ColumnName) = False
            Return (q.Any = False AndAlso (f.ModelGroupItem_ForeignAssetGrid.IsDirty = False OrElse ModelGroupItem_ForeignAssetGrid_RowIsValid(f.ModelGroupItem_ForeignAssetGrid.CurrentRow(True)) = True))
        End Function

        Public Function ModelGroupItem_ForeignAssetGrid_RowIsValid(row As GridRow) As Boolean
            Dim f As Fields = _cfg.Fields

            If row Is Nothing Then Return False

            ' Item rows must reference an asset type, a model group and an asset model unless they
            ' are deleted.
            If CBool(row.ValidationValue(Fields.ModelGroupItem_ForeignAssetGrid_Columns.COLUMN_ISDELETED)) = True Then Return True
            If row.ValidationValue(Fields.ModelGroupItem_ForeignAssetGrid_Columns.AssetTypeID) Is Nothing Then Return False
            If row.ValidationValue(Fields.ModelGroupItem_ForeignAssetGrid_Columns.ModelGroupID) Is Nothing Then Return False
            If row.ValidationValue(Fields.ModelGroupItem_ForeignAssetGrid_Columns.AssetModelID) Is Nothing Then Return False

            Return True
        End Function



        ''' <summary>
        ''' Uses the same grid-level flow as the foreign model group grid. The repat grid is checked
        ''' independently of it.
        ''' </summary>
        Public Function ModelGroup_RepatAssetGrid_IsValid() As Boolean
            Dim f As Fields = _cfg.Fields
            If f.ModelGroup_RepatAssetGrid.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Denied Then Return True
            If f.ModelGroup_RepatAssetGrid.Data Is Nothing Then Return True

            Dim q = From row As DataRow In f.ModelGroup_RepatAssetGrid.Data Where row.Field(Of Boolean?)(Fields.ModelGroup_RepatAssetGrid_Columns.COLUMN_ISVALID.ColumnName) = False
            Return (q.Any = False AndAlso (f.ModelGroup_RepatAssetGrid.IsDirty = False OrElse ModelGroup_RepatAssetGrid_RowIsValid(f.ModelGroup_RepatAssetGrid.CurrentRow(True)) = True))
        End Function

        Public Function ModelGroup_RepatAssetGrid_RowIsValid(row As GridRow) As Boolean
            Dim f As Fields = _cfg.Fields

            If row Is Nothing Then Return False

            ' Required columns match the foreign model group row: AssetTypeID and ModelGroupName.
            If CBool(row.ValidationValue(Fields.ModelGroup_RepatAssetGrid_Columns.COLUMN_ISDELETED)) = True Then Return True
            If row.ValidationValue(Fields.ModelGroup_RepatAssetGrid_Columns.AssetTypeID) Is Nothing Then Return False
            If row.ValidationValue(Fields.ModelGroup_RepatAssetGrid_Columns.ModelGroupName) Is Nothing Then Return False
            Return True
        End Function

        Public Function ModelGroupItem_RepatAssetGrid_IsValid() As Boolean
            Dim f As Fields = _cfg.Fields
            If f.ModelGroupItem_RepatAssetGrid.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Denied Then Return True
            If f.ModelGroupItem_RepatAssetGrid.Data Is Nothing Then Return True

            Dim q = From row As DataRow In f.ModelGroupItem_RepatAssetGrid.Data Where row.Field(Of Boolean?)(Fields.ModelGroupItem_RepatAssetGrid_Columns.COLUMN_ISVALID.ColumnName) = False
            Return (q.Any = False AndAlso (f.ModelGroupItem_RepatAssetGrid.IsDirty = False OrElse ModelGroupItem_RepatAssetGrid_RowIsValid(f.ModelGroupItem_RepatAssetGrid.CurrentRow(True)) = True))
        End Function

        ''' <summary>
        ''' Unlike the foreign item row, AssetTypeID is not required here. Only ModelGroupID and
        ''' AssetModelID must be present.
        ''' </summary>
        Public Function ModelGroupItem_RepatAssetGrid_RowIsValid(row As GridRow) As Boolean
            Dim f As Fields = _cfg.Fields

            If row Is Nothing Then Return False

            If CBool(row.ValidationValue(Fields.ModelGroupItem_RepatAssetGrid_Columns.COLUMN_ISDELETED)) = True Then Return True
            If row.ValidationValue(Fields.ModelGroupItem_RepatAssetGrid_Columns.ModelGroupID) Is Nothing Then Return False
            If row.ValidationValue(Fields.ModelGroupItem_RepatAssetGrid_Columns.AssetModelID) Is Nothing Then Return False

            Return True
        End Function

        ''' <summary>
        ''' Builds State from positional arguments, so their order must match the State constructor.
        ''' The first two flags are always opposites, both derived from whether ClientID is Nothing.
        ''' The fourth flag is the third flag further restricted by IsManufacturer matching False.
        ''' The remaining flags come from IsNotOwner, IsNotOwnerOrInstaller and IsUnknown each
        ''' matching True.
        ''' </summary>
        Protected Function GetState() As State
            Dim f As Fields = _cfg.Fields
            Return New State(
                f.ClientID Is Nothing,
                f.ClientID IsNot Nothing,
                GeneralHelpers.ExactMatch(f.HasServiceContractCheckBox.IsChecked, False),
                (GeneralHelpers.ExactMatch(f.HasServiceContractCheckBox.IsChecked, False) AndAlso GeneralHelpers.ExactMatch(f.IsManufacturer, False)),
                GeneralHelpers.ExactMatch(f.IsNotOwner, True),
                GeneralHelpers.ExactMatch(f.IsNotOwnerOrInstaller, True),
                GeneralHelpers.ExactMatch(f.IsUnknown, True))
        End Function

    End Class


End Namespace
