' Validates the editable grids of the service-contract details screen and builds the boolean State
' snapshot for it. Each grid has a pair of methods. The grid-level check scans the stored ISVALID
' column across all data rows and, only when no row is flagged invalid and the grid is dirty,
' defers to the row-level check on the current row. Row checks let deleted rows pass and reject
' rows that lack a value the grid requires. GetState reads the same configured fields to derive a
' fixed, ordered sequence of flags.
#Region " Option Statements "

Option Explicit On
Option Strict On
Option Infer Off

#End Region

#Region " Imports "

Imports System.Linq

Imports GALROREN.Common
Imports GALROREN.Common.Helpers

Imports GALROREN.Common.CorsairCustomEvents

#Region " RalnoRo "

Imports RalnoRo

Imports RalnoRo.MainBase
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Base.Interfaces
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security

#End Region

#End Region

Namespace ServiceContract.Details

    Partial Public Class BusinessLogic

#Region " Variables "

#End Region

#Region " Methods "


#Region " Methods - Validation - Grids "

        ''' <summary>
        ''' Returns True when no stored row is flagged invalid and, if the grid has pending edits,
        ''' the current row also passes ServiceContractModelGrid_RowIsValid; the other grid checks
        ''' below follow the same steps.
        ''' </summary>
        Public Function ServiceContractModelGrid_IsValid() As Boolean

            With Me._cfg.Fields

                ' A grid the user cannot access, or one with no data table yet, is not validated
                ' and counts as valid, so it never blocks the caller.
                If .ServiceContractModelGrid.ControlPermissions.CurrentPermissionType = PermissionType.NO_ACCESS OrElse Me._cfg.Fields.ServiceContractModelGrid.Data Is Nothing Then Return True

                ' A row counts as invalid only when its ISVALID cell is explicitly False; a null
                ' cell defaults to True. Example: cells True, Nothing, False give rowsNotValid =
                ' True, because only the third fails.
                Dim rowsNotValid As Boolean = Me._cfg.Fields.ServiceContractModelGrid.Data.AsEnumerable().Any(Function(row) Not row.Field(Of Boolean?)(Fields.ServiceContractModelGrid_Columns.COLUMN_ISVALID.ColumnName).GetValueOrDefault(True))

                ' When the stored flags all pass but the grid is dirty, the result comes only from
                ' the current row; other rows are not re-examined here.
                If Not rowsNotValid AndAlso .ServiceContractModelGrid.IsDirty Then Return Me.ServiceContractModelGrid_RowIsValid(.ServiceContractModelGrid.CurrentRow)

                ' Reached when some row is flagged invalid (result False) or the grid is not dirty
                ' (result True).
                Return Not rowsNotValid

            End With

        End Function

        ''' <summary>
        ''' Checks one row of the model grid. In a Boolean function, Return Nothing yields False, so
        ''' a missing row or a missing required value fails the check.
        ''' </summary>
        Public Function ServiceContractModelGrid_RowIsValid(ByVal row As GridRow) As Boolean

            With Me._cfg.Fields

                If row Is Nothing Then Return Nothing

                ' A row marked deleted passes before any required-column test, so deleting a
                ' half-filled row does not block validation.
                If CBool(row.ValidationValue(Fields.ServiceContractModelGrid_Columns.COLUMN_ISDELETED)) Then Return True

                ' AssetModelID is the only required value for this grid.
                If row.ValidationValue(Fields.ServiceContractModelGrid_Columns.AssetModelID) Is Nothing Then Return Nothing

                Return True

            End With

        End Function

        ''' <summary>
        ''' Same steps as ServiceContractModelGrid_IsValid, applied to the model group grid and its
        ''' ISVALID column.
        ''' </summary>
        Public Function ModelGroupGrid_IsValid() As Boolean

            With Me._cfg.Fields

                If .ModelGroupGrid.ControlPermissions.CurrentPermissionType = PermissionType.NO_ACCESS OrElse Me._cfg.Fields.ModelGroupGrid.Data Is Nothing Then Return True

                Dim rowsNotValid As Boolean = Me._cfg.Fields.ModelGroupGrid.Data.AsEnumerable().Any(Function(row) Not row.Field(Of Boolean?)(Fields.ModelGroupGrid_Columns.COLUMN_ISVALID.ColumnName).GetValueOrDefault(True))

                If Not rowsNotValid AndAlso .ModelGroupGrid.IsDirty Then Return Me.ModelGroupGrid_RowIsValid(.ModelGroupGrid.CurrentRow)

                Return Not rowsNotValid

            End With

        End Function

        Public Function ModelGroupGrid_RowIsValid(ByVal row As GridRow) As Boolean

            With Me._cfg.Fields

                If row Is Nothing Then Return Nothing

                If CBool(row.ValidationValue(Fields.ModelGroupGrid_Columns.COLUMN_ISDELETED)) Then Return True

                ' ModelGroupName is the only required value for a model group row; an empty value
                ' makes the check return False.
                If row.ValidationValue(Fields.ModelGroupGrid_Columns.ModelGroupName) Is Nothing Then Return Nothing

                Return True

            End With

        End Function


        ''' <summary>
        ''' Same steps as the other grid checks, applied to the model group item grid, whose current
        ''' row is checked by ModelGroupItemGrid_RowIsValid.
        ''' </summary>
        Public Function ModelGroupItemGrid_IsValid() As Boolean

            With Me._cfg.Fields

                If .ModelGroupItemGrid.ControlPermissions.CurrentPermissionType = PermissionType.NO_ACCESS OrElse Me._cfg.Fields.ModelGroupItemGrid.Data Is Nothing Then Return True

                Dim rowsNotValid As Boolean = Me._cfg.Fields.ModelGroupItemGrid.Data.AsEnumerable().Any(Function(row) Not row.Field(Of Boolean?)(Fields.ModelGroupItemGrid_Columns.COLUMN_ISVALID.ColumnName).GetValueOrDefault(True))

                If Not rowsNotValid AndAlso .ModelGroupItemGrid.IsDirty Then Return Me.ModelGroupItemGrid_RowIsValid(.ModelGroupItemGrid.CurrentRow)

                Return Not rowsNotValid

            End With

        End Function

        Public Function ModelGroupItemGrid_RowIsValid(ByVal row As GridRow) As Boolean

            With Me._cfg.Fields

                If row Is Nothing Then Return Nothing

                If CBool(row.ValidationValue(Fields.ModelGroupItemGrid_Columns.COLUMN_ISDELETED)) Then Return True

                ' Both ModelGroupID and AssetModelID must be present, and they are tested in this
                ' order. A row missing either one returns False.
                If row.ValidationValue(Fields.ModelGroupItemGrid_Columns.ModelGroupID) Is Nothing Then Return Nothing

                If row.ValidationValue(Fields.ModelGroupItemGrid_Columns.AssetModelID) Is Nothing Then Return Nothing

                Return True

            End With

        End Function

        ''' <summary>
        ''' Same steps as the other grid checks, applied to the service item grid.
        ''' </summary>
        Public Function ServiceItemGrid_IsValid() As Boolean

            With Me._cfg.Fields

                If .ServiceItemGrid.ControlPermissions.CurrentPermissionType = PermissionType.NO_ACCESS OrElse Me._cfg.Fields.ServiceItemGrid.Data Is Nothing Then Return True

                Dim rowsNotValid As Boolean = Me._cfg.Fields.ServiceItemGrid.Data.AsEnumerable().Any(Function(row) Not row.Field(Of Boolean?)(Fields.ServiceItemGrid_Columns.COLUMN_ISVALID.ColumnName).GetValueOrDefault(True))

                If Not rowsNotValid AndAlso .ServiceItemGrid.IsDirty Then Return Me.ServiceItemGrid_RowIsValid(.ServiceItemGrid.CurrentRow)

                Return Not rowsNotValid

            End With

        End Function

        ''' <summary>
        ''' No column is required for service item rows, so any row other than Nothing passes,
        ''' whether or not it is deleted.
        ''' </summary>
        Public Function ServiceItemGrid_RowIsValid(ByVal row As GridRow) As Boolean

            With Me._cfg.Fields

                If row Is Nothing Then Return Nothing

                If CBool(row.ValidationValue(Fields.ServiceItemGrid_Columns.COLUMN_ISDELETED)) Then Return True

                '/// ====== Is also allowed to be empty ======================================

                Return True

            End With

        End Function

        ''' <summary>
        ''' Same steps as the other grid checks, applied to the contract file grid.
        ''' </summary>
        Public Function ServiceContractFileGrid_IsValid() As Boolean

            With Me._cfg.Fields

                If .ServiceContractFileGrid.ControlPermissions.CurrentPermissionType = PermissionType.NO_ACCESS OrElse Me._cfg.Fields.ServiceContractFileGrid.Data Is Nothing Then Return True

                Dim rowsNotValid As Boolean = Me._cfg.Fields.ServiceContractFileGrid.Data.AsEnumerable().Any(Function(row) Not row.Field(Of Boolean?)(Fields.ServiceContractFileGrid_Columns.COLUMN_ISVALID.ColumnName).GetValueOrDefault(True))

                If Not rowsNotValid AndAlso .ServiceContractFileGrid.IsDirty Then Return Me.ServiceContractFileGrid_RowIsValid(.ServiceContractFileGrid.CurrentRow)

                Return Not rowsNotValid

            End With

        End Function

        Public Function ServiceContractFileGrid_RowIsValid(ByVal row As GridRow) As Boolean

            With Me._cfg.Fields

                If row Is Nothing Then Return Nothing

                If CBool(row.ValidationValue(Fields.ServiceContractFileGrid_Columns.COLUMN_ISDELETED)) Then Return True

                ' Like the service item grid, file rows have no required column, so the deleted
                ' check and this line both return True.
                Return True

            End With

        End Function


#End Region

#End Region

#Region " Methods - State "

#Region " GetState "

        ''' <summary>
        ''' Builds a State from 24 boolean flags derived from the current field values. The
        ''' arguments are positional, so their order must match the State constructor exactly.
        ''' </summary>
        Protected Function GetState() As State

            With Me._cfg.Fields

                ' The first two flags are complementary and mark a new contract (no
                ' ServiceContractID) versus an existing one. IsDisposal, IsQuarantine and
                ' IsTriageRefurbishment each feed two separate flags, one matched against True and
                ' one against False. The flag after the IsDisposal False test requires both
                ' IsDisposal and IsTriageRefurbishment to match False.
                Return New State(
                        If(.ServiceContractID Is Nothing, True, False),
                        If(.ServiceContractID IsNot Nothing, True, False),
                        If(ExactMatch(.HasModuleSerialNo, False), True, False),
                        If(ExactMatch(.HasSalesOrderLine, False), True, False),
                        If(ExactMatch(.HasServiceContractItem, False), True, False),
                        If(ExactMatch(.HasNoServiceContractItemImport, True), True, False),
                        If(ExactMatch(.HasSIM, False), True, False),
                        If(ExactMatch(.HasServiceContractItemImport, True), True, False),
                        If(IsNotEmpty(.ServiceItemGrid.Data), True, False),
                        If(ExactMatch(.IsAllAssetModelCheckBox.IsChecked, True), True, False),
                        If(ExactMatch(.IsConfirmed, True), True, False),
                        If(ExactMatch(.IsDisposal, True), True, False),
                        If(ExactMatch(.IsGasRegulator, True), True, False),
                        If(ExactMatch(.IsActiveCheckBox.IsChecked, False), True, False),
                        If(ExactMatch(.IsAssetTypeCheckInPhotoReq, False), True, False),
                        If(ExactMatch(.IsDisposal, False), True, False),
                        If((ExactMatch(.IsDisposal, False) AndAlso ExactMatch(.IsTriageRefurbishment, False)), True, False),
                        If(ExactMatch(.IsQuarantine, False), True, False),
                        If(ExactMatch(.IsRepatriation, False), True, False),
                        If(ExactMatch(.IsTriageRefurbishment, False), True, False),
                        If(ExactMatch(.IsQuarantine, True), True, False),
                        If(ExactMatch(.IsStorage, True), True, False),
                        If(ExactMatch(.IsTriageRefurbishment, True), True, False),
                        If(ExactMatch(.ServiceContractItem_IsActiveFilterCheckBox.IsChecked, True), True, False))
            End With

        End Function

#End Region

#End Region

    End Class

End Namespace
