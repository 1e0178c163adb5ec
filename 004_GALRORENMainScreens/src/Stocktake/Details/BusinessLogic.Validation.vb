' Validates the stocktake details screen and switches it into and out of a modal editing state.
' Each grid's RefreshControlPermissions method treats the screen as modal while the bound form or
' that grid has unsaved edits. When that state changes, it locks or unlocks the main menus, the
' other windows, the other tabs (through SetScreenTabModalPermissionType) and the bottom buttons.
' On every call it then sets that grid's Save and Cancel buttons from the matching grid IsValid
' function, which checks row flags and then the current row through RowIsValid. GetState
' separately packs field, count and cache values into a State object.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Extensions
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common
Imports GALROREN.Common.Constants
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Extensions
Imports GALROREN.Common.Helpers

Namespace Stocktake.Details
    Partial Public Class BusinessLogic

        Public Sub StocktakeStockLocation_StockCage_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
            Dim screenFields = _cfg.Fields
            ' thisIsModal becomes True when either the form's data binder or the StockCage grid
            ' reports unsaved changes.
            Dim thisIsModal = _cfg.DataBinder.IsDirty
            If _cfg.Fields.StocktakeStockLocation_StockCageGrid.IsDirty Then
                thisIsModal = True
            End If

            Dim gridIsValid = True
            If StocktakeStockLocation_StockCageGrid_IsValid() = False Then
                gridIsValid = False
            End If

            ' A Static local keeps its value between calls, and each refresh method has its own
            ' copy. Because it starts False, the block below runs only on a transition. For
            ' example, an edit sets it to True and locks the screen, a second dirty call skips the
            ' block, and a clean call sets it back to False and unlocks.
            Static wasModal As Boolean
            If thisIsModal <> wasModal Then

                wasModal = thisIsModal

                ' EnableMajorMenus
                App.MainForm.IsModal = thisIsModal
                Dim permissionType As PermissionType
                Dim bottomButtonPermissionType As PermissionType
                ' While editing, everything outside this grid is Disabled and the bottom buttons
                ' drop to View. Leaving modal state puts both back to Active.
                If thisIsModal Then
                    permissionType = PermissionType.Disabled
                    bottomButtonPermissionType = PermissionType.View
                Else
                    permissionType = PermissionType.Active
                    bottomButtonPermissionType = PermissionType.Active
                End If
                App.MainForm.SetNonActiveWindows(permissionType)

                ' Enable Other Tabs
                App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = permissionType
                App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = permissionType

                ' Passing this grid's own tab name makes SetScreenTabModalPermissionType skip it,
                ' so the tab being edited stays usable while every other tab takes permissionType.
                SetScreenTabModalPermissionType("StocktakeStockLocation_StockCage", permissionType)

                ' Buttons
                screenFields.CompleteStocktakeButton.ControlPermissions.ModalPermissionType = bottomButtonPermissionType
                screenFields.Stocktake_CancelButton.ControlPermissions.ModalPermissionType = bottomButtonPermissionType
                screenFields.StocktakeStockLocation_StockCage_ViewStocktake_StocktakeStockLocationButton.ControlPermissions.ModalPermissionType = bottomButtonPermissionType

                ' The per-row column buttons follow permissionType, so they are Disabled while the
                ' grid holds unsaved edits and Active again once it is clean.
                Fields.StocktakeStockLocation_StockCageGrid_Columns.ViewStocktakeAssetButton.ControlPermissions.ModalPermissionType = permissionType
                Fields.StocktakeStockLocation_StockCageGrid_Columns.GridDropdownButton.ControlPermissions.ModalPermissionType = permissionType

            End If

            ' Grid Buttons
            If thisIsModal AndAlso gridIsValid Then
                screenFields.StocktakeStockLocation_StockCageSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Active
            Else
                screenFields.StocktakeStockLocation_StockCageSaveButton.ControlPermissions.ModalPermissionType = PermissionType.View
            End If

            ' Cancel stays Active while editing, or when StocktakeID has no value. A stocktake
            ' with an ID and no pending edits gets View.
            If thisIsModal OrElse screenFields.StocktakeID.HasValue = False Then
                screenFields.StocktakeStockLocation_StockCageCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Active
            Else
                screenFields.StocktakeStockLocation_StockCageCancelButton.ControlPermissions.ModalPermissionType = PermissionType.View
            End If
            ' Called after every ModalPermissionType above is set, so the grid applies the values
            ' from this call.
            screenFields.StocktakeStockLocation_StockCageGrid.ApplyPermissionType()

        End Sub

        ''' <summary>
        ''' Follows the same steps as the StockCage refresh, with its own Static wasModal, for the
        ''' DispatchPallet grid. The one difference is the set of buttons: there is no
        ''' ViewStocktake_StocktakeStockLocation bottom button, and the column buttons are
        ''' EditStockLocation_DispatchPallet and ViewStocktakeAsset.
        ''' </summary>
        Public Sub StocktakeStockLocation_DispatchPallet_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
            Dim screenFields = _cfg.Fields
            ' Modal when the data binder is dirty or the DispatchPallet grid is dirty.
            Dim thisIsModal = _cfg.DataBinder.IsDirty
            If _cfg.Fields.StocktakeStockLocation_DispatchPalletGrid.IsDirty Then
                thisIsModal = True
            End If

            Dim gridIsValid = True
            If StocktakeStockLocation_DispatchPalletGrid_IsValid() = False Then
                gridIsValid = False
            End If

            Static wasModal As Boolean
            If thisIsModal <> wasModal Then
                wasModal = thisIsModal

                ' EnableMajorMenus
                App.MainForm.IsModal = thisIsModal
                Dim permissionType As PermissionType
                Dim bottomButtonPermissionType As PermissionType
                If thisIsModal Then
                    permissionType = PermissionType.Disabled
                    bottomButtonPermissionType = PermissionType.View
                Else
                    permissionType = PermissionType.Active
                    bottomButtonPermissionType = PermissionType.Active
                End If
                App.MainForm.SetNonActiveWindows(permissionType)

                ' Enable Other Tabs
                App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = permissionType
                App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = permissionType

                SetScreenTabModalPermissionType("StocktakeStockLocation_DispatchPallet", permissionType)

                ' Buttons
                screenFields.CompleteStocktakeButton.ControlPermissions.ModalPermissionType = bottomButtonPermissionType
                screenFields.Stocktake_CancelButton.ControlPermissions.ModalPermissionType = bottomButtonPermissionType

                Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.EditStockLocation_DispatchPalletButton.ControlPermissions.ModalPermissionType = permissionType
                Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.ViewStocktakeAssetButton.ControlPermissions.ModalPermissionType = permissionType
            End If

            ' Grid Buttons
            If thisIsModal AndAlso gridIsValid Then
                screenFields.StocktakeStockLocation_DispatchPalletSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Active
            Else
                screenFields.StocktakeStockLocation_DispatchPalletSaveButton.ControlPermissions.ModalPermissionType = PermissionType.View
            End If

            ' Cancel is Active during edits or when StocktakeID has no value, and View otherwise.
            If thisIsModal OrElse screenFields.StocktakeID.HasValue = False Then
                screenFields.StocktakeStockLocation_DispatchPalletCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Active
            Else
                screenFields.StocktakeStockLocation_DispatchPalletCancelButton.ControlPermissions.ModalPermissionType = PermissionType.View
            End If

            screenFields.StocktakeStockLocation_DispatchPalletGrid.ApplyPermissionType()

        End Sub

        ''' <summary>
        ''' Applies permissionType to each of the nine screen tabs except the one whose name equals
        ''' excludeScreenTab. A name matching none of the nine literals updates all nine. A tab
        ''' added to the screen must also get a block here, or it will not be locked during modal
        ''' editing.
        ''' </summary>
        Friend Sub SetScreenTabModalPermissionType(ByVal excludeScreenTab As String, ByVal permissionType As PermissionType)
            Dim fields = _cfg.Fields

            If excludeScreenTab <> "Main" Then
                fields.MainTab.ControlPermissions.ModalPermissionType = permissionType
            End If

            If excludeScreenTab <> "StocktakeAssetAudit" Then
                fields.StocktakeAssetAuditTab.ControlPermissions.ModalPermissionType = permissionType
            End If

            If excludeScreenTab <> "StocktakeStockLocation" Then
                fields.StocktakeStockLocationTab.ControlPermissions.ModalPermissionType = permissionType
            End If

            If excludeScreenTab <> "StocktakeStockLocation_StockCage" Then
                fields.StocktakeStockLocation_StockCageTab.ControlPermissions.ModalPermissionType = permissionType
            End If

            If excludeScreenTab <> "StocktakeStockLocation_DispatchPallet" Then
                fields.StocktakeStockLocation_DispatchPalletTab.ControlPermissions.ModalPermissionType = permissionType
            End If

            If excludeScreenTab <> "StocktakeItem" Then
                fields.StocktakeItemTab.ControlPermissions.ModalPermissionType = permissionType
            End If

            If excludeScreenTab <> "StocktakeAsset" Then
                fields.StocktakeAssetTab.ControlPermissions.ModalPermissionType = permissionType
            End If

            If excludeScreenTab <> "Movement" Then
                fields.MovementTab.ControlPermissions.ModalPermissionType = permissionType
            End If

            If excludeScreenTab <> "StockLocationMovement" Then
                fields.StockLocationMovementTab.ControlPermissions.ModalPermissionType = permissionType
            End If

        End Sub
        ''' <summary>
        ''' A location is required only when IsNotAssetAudit is true, while a stocktake type is
        ''' always required. For example, an asset audit with no location but a chosen type returns
        ''' True, and a non-audit with no location returns False before the type is checked.
        ''' </summary>
        Public Function Main_IsValid() As Boolean

            Dim fields = _cfg.Fields

            If fields.IsNotAssetAudit AndAlso fields.LocationIDComboBox.SelectedValue.HasValue = False Then
                Return False

            ElseIf fields.StockTakeTypeIDComboBox.SelectedValue.HasValue = False Then
                Return False

            Else
                Return True
            End If

        End Function

        ''' <summary>
        ''' Returns True when the grid is in View permission or has no data, since nothing there can
        ''' be edited.
        ''' </summary>
        Public Function StocktakeStockLocationGrid_IsValid() As Boolean

            Dim screenFields = _cfg.Fields

            If screenFields.StocktakeStockLocationGrid.ControlPermissions.CurrentPermissionType = PermissionType.View OrElse screenFields.StocktakeStockLocationGrid.Data Is Nothing Then
                Return True
            End If

            Dim rows = screenFields.StocktakeStockLocationGrid.Data.AsEnumerable
            ' An error is any row whose ISVALID column equals False. In Visual Basic a Nothing
            ' Boolean? compared with False yields Nothing, which the Any predicate treats as
            ' False, so rows with no ISVALID value are not counted as errors.
            Dim hasErrors As Boolean = rows.Any(Function(row) row.Field(Of Boolean?)(Fields.StocktakeStockLocationGrid_Columns.COLUMN_ISVALID.ColumnName) = False)

            ' With no flagged rows, a clean grid returns True without checking the current row. A
            ' dirty grid must also pass StocktakeStockLocationGrid_RowIsValid on CurrentRow(True).
            If hasErrors = False AndAlso screenFields.StocktakeStockLocationGrid.IsDirty Then
                Return StocktakeStockLocationGrid_RowIsValid(screenFields.StocktakeStockLocationGrid.CurrentRow(True))
            Else
                Return hasErrors = False
            End If

        End Function

        ''' <summary>
        ''' A missing row fails. A row marked deleted passes whatever else it holds, so removed rows
        ''' never block a save. CBool of a Nothing deleted flag gives False, so such rows are
        ''' checked like live rows. Otherwise the row needs a StockLocationID.
        ''' </summary>
        Public Function StocktakeStockLocationGrid_RowIsValid(ByVal row As Grids.GridRow) As Boolean

            Dim screenFields = _cfg.Fields

            If row Is Nothing Then
                Return False

            ElseIf CBool(row.ValidationValue(Fields.StocktakeStockLocationGrid_Columns.COLUMN_ISDELETED)) Then
                Return True

            ElseIf row.ValidationValue(Fields.StocktakeStockLocationGrid_Columns.StockLocationID) Is Nothing Then
                Return False

            Else
                Return True

            End If
        End Function

        ''' <summary>
        ''' Uses the same steps as StocktakeStockLocationGrid_IsValid, applied to the StockCage
        ''' grid, and its result feeds the StockCage Save button above.
        ''' </summary>
        Public Function StocktakeStockLocation_StockCageGrid_IsValid() As Boolean

            Dim screenFields = _cfg.Fields

            If screenFields.StocktakeStockLocation_StockCageGrid.ControlPermissions.CurrentPermissionType = PermissionType.View OrElse screenFields.StocktakeStockLocation_StockCageGrid.Data Is Nothing Then
                Return True
            End If

            Dim rows = screenFields.StocktakeStockLocation_StockCageGrid.Data.AsEnumerable
            Dim hasErrors As Boolean = rows.Any(Function(row) row.Field(Of Boolean?)(Fields.StocktakeStockLocation_StockCageGrid_Columns.COLUMN_ISVALID.ColumnName) = False)

            If hasErrors = False AndAlso screenFields.StocktakeStockLocation_StockCageGrid.IsDirty Then
                Return StocktakeStockLocation_StockCageGrid_RowIsValid(screenFields.StocktakeStockLocation_StockCageGrid.CurrentRow(True))
            Else
                Return hasErrors = False
            End If

        End Function

        ''' <summary>
        ''' Same order of checks as the stock location row rule, except a live StockCage row needs a
        ''' StockLocationName rather than an ID.
        ''' </summary>
        Public Function StocktakeStockLocation_StockCageGrid_RowIsValid(ByVal row As Grids.GridRow) As Boolean

            Dim screenFields = _cfg.Fields

            If row Is Nothing Then
                Return False

            ElseIf CBool(row.ValidationValue(Fields.StocktakeStockLocation_StockCageGrid_Columns.COLUMN_ISDELETED)) Then
                Return True

            ElseIf row.ValidationValue(Fields.StocktakeStockLocation_StockCageGrid_Columns.StockLocationName) Is Nothing Then
                Return False

            Else
                Return True

            End If
        End Function

        ''' <summary>
        ''' Uses the same steps as the other grid IsValid functions, applied to the DispatchPallet
        ''' grid, and its result feeds the DispatchPallet Save button.
        ''' </summary>
        Public Function StocktakeStockLocation_DispatchPalletGrid_IsValid() As Boolean

            Dim screenFields = _cfg.Fields

            If screenFields.StocktakeStockLocation_DispatchPalletGrid.ControlPermissions.CurrentPermissionType = PermissionType.View OrElse screenFields.StocktakeStockLocation_DispatchPalletGrid.Data Is Nothing Then
                Return True
            End If

            Dim rows = screenFields.StocktakeStockLocation_DispatchPalletGrid.Data.AsEnumerable
            Dim hasErrors As Boolean = rows.Any(Function(row) row.Field(Of Boolean?)(Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.COLUMN_ISVALID.ColumnName) = False)

            If hasErrors = False AndAlso screenFields.StocktakeStockLocation_DispatchPalletGrid.IsDirty Then
                Return StocktakeStockLocation_DispatchPalletGrid_RowIsValid(screenFields.StocktakeStockLocation_DispatchPalletGrid.CurrentRow(True))
            Else
                Return hasErrors = False
            End If

        End Function

        ''' <summary>
        ''' A missing row fails, a deleted row passes, and any other DispatchPallet row passes only
        ''' if StockLocationName has a value.
        ''' </summary>
        Public Function StocktakeStockLocation_DispatchPalletGrid_RowIsValid(ByVal row As Grids.GridRow) As Boolean

            Dim screenFields = _cfg.Fields

            If row Is Nothing Then
                Return False

            ElseIf CBool(row.ValidationValue(Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.COLUMN_ISDELETED)) Then
                Return True

            ElseIf row.ValidationValue(Fields.StocktakeStockLocation_DispatchPalletGrid_Columns.StockLocationName) Is Nothing Then
                Return False

            Else
                Return True

            End If
        End Function


#Region "State"

        ''' <summary>
        ''' Builds a State from 27 positional arguments, so their order must match the State
        ''' constructor exactly. Moving or inserting one silently shifts the meaning of every
        ''' argument after it.
        ''' </summary>
        Protected Function GetState() As State

            Dim fields = _cfg.Fields
            ' The grid-cache arguments are True when there is no cache item or its Data is empty.
            ' Each filter-combo argument is True when no location is selected or the selected one
            ' has ISCOMPLETE true. The two stocktake-type arguments overlap: with no type selected
            ' both are True; with a stock-location type only the later one is True; with any other
            ' type only the earlier one is True. Flags such as IsAssetAudit are passed through
            ' both ExactMatch(..., True) and ExactMatch(..., False) as separate arguments, rather
            ' than one being derived from the other.
            Return New State(Not fields.StocktakeID.HasValue,
                             fields.StocktakeID.HasValue,
                             MovementGrid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(MovementGrid_DATA.CacheItem.Data),
                             StockLocationMovementGrid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(StockLocationMovementGrid_DATA.CacheItem.Data),
                             GeneralHelpers.ExactMatch(fields.HasNoStocktakeAssetAuditImport, True),
                             StocktakeAssetGrid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(StocktakeAssetGrid_DATA.CacheItem.Data),
                             StocktakeItemGrid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(StocktakeItemGrid_DATA.CacheItem.Data),
                             GeneralHelpers.ExactMatch(fields.HasStocktakeAssetAudit, True),
                             GeneralHelpers.ExactMatch(fields.HasStocktakeAssetAuditImport, True),
                             GeneralHelpers.ExactMatch(fields.IsAssetAudit, True),
                             GeneralHelpers.ExactMatch(fields.IsAssetAudit, True) AndAlso GeneralHelpers.ExactMatch(fields.HasNoStocktakeAssetAudit, True),
                             GeneralHelpers.ExactMatch(fields.IsCancelled, True),
                             GeneralHelpers.ExactMatch(fields.IsComplete, True),
                             GeneralHelpers.ExactMatch(fields.IsDispatchPalletAssetWithReSort, True),
                             GeneralHelpers.ExactMatch(fields.IsAssetAudit, False),
                             GeneralHelpers.ExactMatch(fields.IsDispatchPalletAssetWithReSort, False),
                             GeneralHelpers.ExactMatch(fields.IsStockCageAssetWithoutReSort, False),
                             (fields.StockTakeTypeIDComboBox.SelectedValue.HasValue AndAlso GeneralHelpers.ExactMatch(fields.StockTakeTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(StocktakeType.Fields.ISSTOCKLOCATION), True)) = False,
                             GeneralHelpers.ExactMatch(fields.IsStockCageAssetWithoutReSort, True),
                             fields.StocktakeAsset_StocktakeStockLocationIDFilterComboBox.SelectedValue.HasValue = False OrElse GeneralHelpers.ExactMatch(fields.StocktakeAsset_StocktakeStockLocationIDFilterComboBox.SelectedDataRow.Field(Of Boolean)(StocktakeStockLocation_SimpleList.Fields.ISCOMPLETE), True),
                             fields.StocktakeItem_StocktakeStockLocationIDFilterComboBox.SelectedValue.HasValue = False OrElse GeneralHelpers.ExactMatch(fields.StocktakeItem_StocktakeStockLocationIDFilterComboBox.SelectedDataRow.Field(Of Boolean)(StocktakeStockLocation_SimpleList.Fields.ISCOMPLETE), True),
                             (fields.StockTakeTypeIDComboBox.SelectedValue.HasValue = False OrElse GeneralHelpers.ExactMatch(fields.StockTakeTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(StocktakeType.Fields.ISSTOCKLOCATION), True)),
                             GeneralHelpers.GreaterThan(fields.TotalStocktakeAssetCount, 0),
                             GeneralHelpers.GreaterThan(fields.TotalStocktakeItemCount, 0),
                             GeneralHelpers.ExactMatch(fields.MovementCount, 0),
                             GeneralHelpers.ExactMatch(fields.StockLocationMovementCount, 0),
                             GeneralHelpers.ExactMatch(fields.StocktakeStockLocationCount, 0))

        End Function

#End Region

    End Class


End Namespace
