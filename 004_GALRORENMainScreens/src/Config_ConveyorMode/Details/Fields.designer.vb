Option Explicit On
Option Infer Off
Option Strict On

Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Base
Imports GALROREN.Common.DAL.Constants
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace Config_ConveyorMode.Details
    Public Class Fields
        Implements IFields

        Private ReadOnly _cfg As Configuration

        Public Property HeaderPanelTitleLabel As Label
        Public Property HeaderPanelSubTitleLabel As Label
        Public Property HeaderPanelUserInfoLabel As Label
        Public Property AppScreenID As Integer? = 6005


        Public Property Tabs As TabStrip
        Public Property MainTab As Tab
        Public Property ConveyorLaneTab As Tab
        Public Property ConveyorOutputTab As Tab
        Public Property ConveyorLaneOwnerClientTab As Tab
        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button
        Public Property ConveyorOutputSaveButton As Button
        Public Property ConveyorOutputCancelButton As Button
        Public Property ConveyorLaneOwnerClientSaveButton As Button
        Public Property ConveyorLaneOwnerClientCancelButton As Button
        Public Property ViewStocktakeButton As Button
        Public Property Main_ViewMovement_CheckedInButton As Button
        Public Property Main_EditStocktakeAssetButton As Button
        Public Property Main_EditDispatchOrder_ProcessingButton As Button
        Public Property Main_EditStocktakeAsset_PostCheckInButton As Button
        Public Property Main_EditStocktakeAsset_DispatchPalletReSortButton As Button
        Public Property ConveyorOutput_ConveyorOutput_RefreshButton As Button
        Public Property ConveyorOutput_ConveyorModeIDFilterComboBox As ComboBox
        Public Property ConveyorOutput_ConveyorModeIDFilterComboBox_Label As Label
        Public Property ConveyorOutput_StockCageStockLocationIDFilterComboBox As ComboBox
        Public Property ConveyorOutput_StockCageStockLocationIDFilterComboBox_Label As Label
        Public Property ConfigID As Integer? = Nothing
        Public Property DispatchPickStockCageStockLocationName As String = Nothing
        Public Property IsTHN As Boolean? = Nothing
        Public Property StocktakeReSortStockCageStockLocationName As String = Nothing
        Public Property IsCheckIn As Boolean? = Nothing
        Public Property IsDispatchPalletReSort As Boolean? = Nothing
        Public Property IsDispatchPick As Boolean? = Nothing
        Public Property IsPostCheckInReSort As Boolean? = Nothing
        Public Property IsStocktakeResort As Boolean? = Nothing
        Public Property PostCheckInReSortStocktakeID As Integer? = Nothing
        Public Property PostCheckInStockCageStockLocationName As String = Nothing
        Public Property DispatchPalletReSortDispatchPalletName As String = Nothing
        Public Property DispatchPalletReSortStocktakeID As Integer? = Nothing
        Public Property StocktakeReSortStocktakeID As Integer? = Nothing


        Public Property ConveyorModeIDComboBox_Label As Label
        Public Property ConveyorModeIDComboBox As ComboBox
        Public Property DeliveryPalletStockLocationNameTextBox_Label As Label
        Public Property DeliveryPalletStockLocationNameTextBox As NonMaskedTextBox
        Public Property PostCheckInStocktakeStockLocationIDComboBox_Label As Label
        Public Property PostCheckInStocktakeStockLocationIDComboBox As ComboBox
        Public Property DispatchPalletReSortStocktakeStockLocationIDComboBox_Label As Label
        Public Property DispatchPalletReSortStocktakeStockLocationIDComboBox As ComboBox
        Public Property DispatchPickStockCageStockLocationIDComboBox_Label As Label
        Public Property DispatchPickStockCageStockLocationIDComboBox As ComboBox
        Public Property StocktakeReSortStocktakeStockLocationIDComboBox_Label As Label
        Public Property StocktakeReSortStocktakeStockLocationIDComboBox As ComboBox

        Public Property DispatchPickDispatchOrderIDComboBox_Label As Label
        Public Property DispatchPickDispatchOrderIDComboBox As ComboBox

        Public Property PostCheckInReSortStocktakeRefTextBox_Label As Label
        Public Property PostCheckInReSortStocktakeRefTextBox As NonMaskedTextBox
        Public Property DispatchPalletReSortStocktakeRefTextBox_Label As Label
        Public Property DispatchPalletReSortStocktakeRefTextBox As NonMaskedTextBox
        Public Property StocktakeReSortStocktakeRefTextBox_Label As Label
        Public Property StocktakeReSortStocktakeRefTextBox As NonMaskedTextBox


        Public Property ConveyorLaneGrid As Grid
        Public Property ConveyorOutputGrid As Grid
        Public Property ConveyorLaneOwnerClientGrid As Grid

#Region "Constructors"

        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration

            HeaderPanelTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Conveyor Settings"
            }

            HeaderPanelSubTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }

            HeaderPanelUserInfoLabel = New Label With {
                .Caption = $"{WFSV.CurrentUser.DisplayName} - {WFSV.CurrentUser.UserRole}",
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25F, False, False),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }

            'Initialise the MainTab
            MainTab = New Tab With {
                .Name = "Main",
                .Caption = "Main Details"
            }
            MainTab.ControlPermissions.SecurityGroup = "Set Conveyor Mode"

            'Add the CancelButton to the MainTab
            MainCancelButton = New Button With {
                .Name = "CancelButton",
                .Caption = "&Cancel",
                .Height = 29,
                .DefaultTabStop = False
            }

            'Add the SaveButton to the MainTab
            MainSaveButton = New Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }
            MainSaveButton.ControlPermissions.SecurityGroup = "Set Conveyor Mode"

            'Initialise the ConveyorLaneTab
            ConveyorLaneTab = New Tab With {
                 .Name = "ConveyorLane",
                 .Caption = "Conveyor Lanes"
             }

            ConveyorLaneTab.ControlPermissions.SecurityGroup = "Set Conveyor Mode"

            'Initialise the ConveyorOutputTab
            ConveyorOutputTab = New Tab With {
                 .Name = "ConveyorOutput",
                 .Caption = "Stock Cage Lane Parameters"
             }
            ConveyorOutputTab.ControlPermissions.SecurityGroup = "Conveyor Parameters"

            'Add the ConveyorOutputCancelButton to the ConveyorOutputTab
            ConveyorOutputCancelButton = New Button With {
                .Name = "CancelButton",
                .Caption = "&Cancel",
                .Height = 29,
                .DefaultTabStop = False
            }

            'Add the ConveyorOutputSaveButton to the ConveyorOutputTab
            ConveyorOutputSaveButton = New Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }
            ConveyorOutputSaveButton.ControlPermissions.SecurityGroup = "Conveyor Parameters"

            'Initialise the ConveyorLaneOwnerClientTab
            ConveyorLaneOwnerClientTab = New Tab With {
                 .Name = "ConveyorLaneOwnerClient",
                 .Caption = "Owner Lanes"
             }

            ConveyorLaneOwnerClientTab.ControlPermissions.SecurityGroup = "Conveyor Lane Owners"

            'For the Live system, owners are not allowed to be edited
            If APSV.AppInstance = Enums.DBAppInstance.Live Then
                ConveyorLaneOwnerClientTab.ControlPermissions.AppInstancePermissionType = PermissionType.Hidden
            End If

            'Add the ConveyorLaneOwnerClientCancelButton to the ConveyorLaneOwnerClientTab
            ConveyorLaneOwnerClientCancelButton = New Button With {
                .Name = "CancelButton",
                .Caption = "&Cancel",
                .Height = 29,
                .DefaultTabStop = False
            }

            'Add the ConveyorLaneOwnerClientSaveButton to the ConveyorLaneOwnerClientTab
            ConveyorLaneOwnerClientSaveButton = New Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }
            ConveyorLaneOwnerClientSaveButton.ControlPermissions.SecurityGroup = "Conveyor Lane Owners"

            ViewStocktakeButton = New Button With {
                .Caption = "Stoc" & ChrW(38) + "ktakes >>",
                .Name = "ViewStocktake",
                .Height = 29,
                .IsDataAction = False
            }

            ViewStocktakeButton.ControlPermissions.SecurityGroup = "Stocktake"

            Main_ViewMovement_CheckedInButton = New Button With {
                .Caption = "Move " & ChrW(38) + "Assets >>",
                .Name = "ViewMovement_CheckedIn",
                .Height = 23,
                .IsDataAction = False
            }
            Main_ViewMovement_CheckedInButton.ControlPermissions.SecurityGroup = "Conveyor Movements"

            Main_EditStocktakeAssetButton = New Button With {
                .Caption = "Move " & ChrW(38) + "Assets >>",
                .Name = "EditStocktakeAsset",
                .Height = 23,
                .IsDataAction = False
            }
            Main_EditStocktakeAssetButton.ControlPermissions.SecurityGroup = "Stocktake"

            Main_EditDispatchOrder_ProcessingButton = New Button With {
                .Caption = "Mo" & ChrW(38) & "ve Assets >>",
                .Name = "EditDispatchOrder_Processing",
                .Height = 23,
                .IsDataAction = False
            }
            Main_EditDispatchOrder_ProcessingButton.ControlPermissions.SecurityGroup = "Dispatch Order Picking"

            Main_EditStocktakeAsset_PostCheckInButton = New Button With {
                .Caption = "Move " & ChrW(38) + "Assets >>",
                .Name = "EditStocktakeAsset_PostCheckIn",
                .Height = 23,
                .IsDataAction = False
            }
            Main_EditStocktakeAsset_PostCheckInButton.ControlPermissions.SecurityGroup = "Stocktake"

            Main_EditStocktakeAsset_DispatchPalletReSortButton = New Button With {
                .Caption = "&Move Assets >>",
                .Name = "EditStocktakeAsset_DispatchPalletReSort",
                .Height = 23,
                .IsDataAction = False
            }

            Main_EditStocktakeAsset_DispatchPalletReSortButton.ControlPermissions.SecurityGroup = "Stocktake"


            ConveyorOutput_ConveyorOutput_RefreshButton = New Button With {
            .Caption = "Re" & ChrW(38) & "fresh Lane Parameters",
            .Name = "ConveyorOutput_Refresh",
            .Height = 23,
            .IsDataAction = True
        }
            ConveyorOutput_ConveyorOutput_RefreshButton.ControlPermissions.SecurityGroup = "Conveyor Parameters"



            ConveyorOutput_ConveyorModeIDFilterComboBox = New ComboBox With {
           .Name = "ConveyorOutput_ConveyorModeIDFilterComboBox",
           .IsRequired = True,
           .IsFilter = True,
           .Height = 23
       }
            ConveyorOutput_ConveyorModeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
            ConveyorOutput_ConveyorModeIDFilterComboBox_Label = New Label With {
        .IsFilterLabel = True,
        .Caption = "Conveyor Mode: *"
    }
            ConveyorOutput_ConveyorModeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

            ConveyorOutput_StockCageStockLocationIDFilterComboBox = New ComboBox With {
          .Name = "ConveyorOutput_StockCageStockLocationIDFilterComboBox",
          .IsRequired = True,
          .IsFilter = True,
          .Height = 23
      }
            ConveyorOutput_StockCageStockLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

            ConveyorOutput_StockCageStockLocationIDFilterComboBox_Label = New Label With {
       .IsFilterLabel = True,
       .Caption = "Stock Cage: *"
   }
            ConveyorOutput_StockCageStockLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

            ConveyorModeIDComboBox = New ComboBox With {
                .Name = "ConveyorModeIDComboBox",
                .Height = 23
            }
            ConveyorModeIDComboBox.ControlPermissions.SecurityGroup = "Set Conveyor Mode"
            ConveyorModeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

            ConveyorModeIDComboBox_Label = New Label With {
                .Caption = "Conveyor Mode:"
            }
            ConveyorModeIDComboBox_Label.ControlPermissions.SecurityGroup = "Set Conveyor Mode"

            DeliveryPalletStockLocationNameTextBox = New NonMaskedTextBox With {
                .Name = "DeliveryPalletStockLocationNameTextBox",
                .MaxLength = 75,
                .Height = 23
            }
            DeliveryPalletStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Set Conveyor Mode"
            DeliveryPalletStockLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

            DeliveryPalletStockLocationNameTextBox_Label = New Label With {
                .Caption = "Check In Delivery Pallet:"
            }
            DeliveryPalletStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Set Conveyor Mode"

            PostCheckInStocktakeStockLocationIDComboBox = New ComboBox With {
                .Name = "PostCheckInStocktakeStockLocationIDComboBox",
                .Height = 23
            }
            PostCheckInStocktakeStockLocationIDComboBox.ControlPermissions.SecurityGroup = "Set Conveyor Mode"
            PostCheckInStocktakeStockLocationIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

            PostCheckInStocktakeStockLocationIDComboBox_Label = New Label With {
                .Caption = "Post Check In Stock Cage:"
            }
            PostCheckInStocktakeStockLocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Set Conveyor Mode"

            DispatchPalletReSortStocktakeStockLocationIDComboBox = New ComboBox With {
                .Name = "DispatchPalletReSortStocktakeStockLocationIDComboBox",
                .Height = 23
            }
            DispatchPalletReSortStocktakeStockLocationIDComboBox.ControlPermissions.SecurityGroup = "Set Conveyor Mode"
            DispatchPalletReSortStocktakeStockLocationIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

            DispatchPalletReSortStocktakeStockLocationIDComboBox_Label = New Label With {
                .Caption = "Re-Sort Dispatch Pallet:"
            }
            DispatchPalletReSortStocktakeStockLocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Set Conveyor Mode"

            DispatchPickStockCageStockLocationIDComboBox = New ComboBox With {
                .Name = "DispatchPickStockCageStockLocationIDComboBox",
                .Height = 23
            }
            DispatchPickStockCageStockLocationIDComboBox.ControlPermissions.SecurityGroup = "Set Conveyor Mode"
            DispatchPickStockCageStockLocationIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

            DispatchPickStockCageStockLocationIDComboBox_Label = New Label With {
                .Caption = "Dispatch Pick Stock Cage:"
            }
            DispatchPickStockCageStockLocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Set Conveyor Mode"

            StocktakeReSortStocktakeStockLocationIDComboBox = New ComboBox With {
                .Name = "StocktakeReSortStocktakeStockLocationIDComboBox",
                .Height = 23
            }
            StocktakeReSortStocktakeStockLocationIDComboBox.ControlPermissions.SecurityGroup = "Set Conveyor Mode"
            StocktakeReSortStocktakeStockLocationIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

            StocktakeReSortStocktakeStockLocationIDComboBox_Label = New Label With {
                .Caption = "Stocktake Re-Sort Stock Cage:"
            }
            StocktakeReSortStocktakeStockLocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Set Conveyor Mode"

            DispatchPickDispatchOrderIDComboBox = New ComboBox With {
                .Name = "DispatchPickDispatchOrderIDComboBox",
                .Height = 23
            }
            DispatchPickDispatchOrderIDComboBox.ControlPermissions.SecurityGroup = "Set Conveyor Mode"
            DispatchPickDispatchOrderIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite

            DispatchPickDispatchOrderIDComboBox_Label = New Label With {
                .Caption = "Dispatch Order:"
            }
            DispatchPickDispatchOrderIDComboBox_Label.ControlPermissions.SecurityGroup = "Set Conveyor Mode"

            PostCheckInReSortStocktakeRefTextBox = New NonMaskedTextBox With {
                .Name = "PostCheckInReSortStocktakeRefTextBox",
                .Height = 23
            }
            PostCheckInReSortStocktakeRefTextBox.ControlPermissions.SecurityGroup = "Set Conveyor Mode"
            PostCheckInReSortStocktakeRefTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            PostCheckInReSortStocktakeRefTextBox_Label = New Label With {
                .Caption = "Stocktake Ref:"
            }
            PostCheckInReSortStocktakeRefTextBox_Label.ControlPermissions.SecurityGroup = "Set Conveyor Mode"

            DispatchPalletReSortStocktakeRefTextBox = New NonMaskedTextBox With {
                .Name = "DispatchPalletReSortStocktakeRefTextBox",
                .Height = 23
            }
            DispatchPalletReSortStocktakeRefTextBox.ControlPermissions.SecurityGroup = "Set Conveyor Mode"
            DispatchPalletReSortStocktakeRefTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            DispatchPalletReSortStocktakeRefTextBox_Label = New Label With {
                .Caption = "Stocktake Ref:"
            }
            DispatchPalletReSortStocktakeRefTextBox_Label.ControlPermissions.SecurityGroup = "Set Conveyor Mode"

            StocktakeReSortStocktakeRefTextBox = New NonMaskedTextBox With {
                .Name = "StocktakeReSortStocktakeRefTextBox",
                .Height = 23
            }
            StocktakeReSortStocktakeRefTextBox.ControlPermissions.SecurityGroup = "Set Conveyor Mode"
            StocktakeReSortStocktakeRefTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            StocktakeReSortStocktakeRefTextBox_Label = New Label With {
                .Caption = "Stocktake Ref:"
            }
            StocktakeReSortStocktakeRefTextBox_Label.ControlPermissions.SecurityGroup = "Set Conveyor Mode"


            'ConveyorLaneGrid
            ConveyorLaneGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorLaneGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorLaneGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorLaneGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorLaneGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorLaneGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorLaneGrid_Columns.ConveyorLaneID = New GridColumn(ConveyorLane_List.Fields.CONVEYORLANEID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorLaneGrid_Columns.LaneNo = New GridColumn(ConveyorLane_List.Fields.LANENO, ColumnType.Number, "Lane" & vbCrLf & "No", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Set Conveyor Mode", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
            ConveyorLaneGrid_Columns.PreSeparator134184 = New GridColumn("PreSeparator134184", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorLaneGrid_Columns.IsError = New GridColumn(ConveyorLane_List.Fields.ISERROR, ColumnType.CheckBox, "Error?", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Set Conveyor Mode", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorLaneGrid_Columns.IsWorkReqAtCheckIn = New GridColumn(ConveyorLane_List.Fields.ISWORKREQATCHECKIN, ColumnType.CheckBox, "Needs Work" & vbCrLf & "At Check In?", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Set Conveyor Mode", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorLaneGrid_Columns.IsOtherOutput = New GridColumn(ConveyorLane_List.Fields.ISOTHEROUTPUT, ColumnType.CheckBox, "Other Stock" & vbCrLf & "Cage Parameters?", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Set Conveyor Mode", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorLaneGrid_Columns.IsOtherOwner = New GridColumn(ConveyorLane_List.Fields.ISOTHEROWNER, ColumnType.CheckBox, "All Other" & vbCrLf & "Owners?", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Set Conveyor Mode", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            If APSV.AppInstance = Enums.DBAppInstance.Live Then
                ConveyorLaneGrid_Columns.IsOtherOwner.ControlPermissions.AppInstancePermissionType = PermissionType.Hidden
            End If
            ConveyorLaneGrid_Columns.IsUnknownOwner = New GridColumn(ConveyorLane_List.Fields.ISUNKNOWNOWNER, ColumnType.CheckBox, "Unknown" & vbCrLf & "Owner?", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Set Conveyor Mode", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            If APSV.AppInstance = Enums.DBAppInstance.Live Then
                ConveyorLaneGrid_Columns.IsUnknownOwner.ControlPermissions.AppInstancePermissionType = PermissionType.Hidden
            End If
            ConveyorLaneGrid_Columns.PreSeparator134340 = New GridColumn("PreSeparator134340", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorLaneGrid_Columns.IsForeignAssetOrUnknown = New GridColumn(ConveyorLane_List.Fields.ISFOREIGNASSETORUNKNOWN, ColumnType.CheckBox, "Foreign Asset" & vbCrLf & "Or Unknown?", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Set Conveyor Mode", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorLaneGrid_Columns.IsQuarantineOrStorage = New GridColumn(ConveyorLane_List.Fields.ISQUARANTINEORSTORAGE, ColumnType.CheckBox, "Quarantine" & vbCrLf & "Or Storage?", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Set Conveyor Mode", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorLaneGrid_Columns.IsDisposal = New GridColumn(ConveyorLane_List.Fields.ISDISPOSAL, ColumnType.CheckBox, "Disposal?", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Set Conveyor Mode", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorLaneGrid_Columns.IsTriageRefubishment = New GridColumn(ConveyorLane_List.Fields.ISTRIAGEREFUBISHMENT, ColumnType.CheckBox, "Triage" & vbCrLf & "Refubishment?", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Set Conveyor Mode", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorLaneGrid_Columns.EditConveyorLaneButton = New GridColumn("CONVEYORLANEGRID_EDITCONVEYORLANEBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.ReadWrite, True, False, False, False, Nothing, Nothing, Nothing, "ConveyorLane", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorLaneGrid = New Grid("ConveyorLaneGrid", GetType(ConveyorLaneGrid_Columns), ConveyorLane_List.Fields.CONVEYORLANEID, PermissionType.ReadWrite, False, False, False, False, False, False, "Set Conveyor Mode", False, Nothing, Nothing, Nothing, False, False)

            'ConveyorOutputGrid
            ConveyorOutputGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorOutputGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorOutputGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorOutputGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorOutputGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorOutputGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorOutputGrid_Columns.ConveyorModeID = New GridColumn(ConveyorOutput.Fields.CONVEYORMODEID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorOutputGrid_Columns.ID = New GridColumn(ConveyorOutput.Fields.ID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorOutputGrid_Columns.StockCageStockLocationID = New GridColumn(ConveyorOutput.Fields.STOCKCAGESTOCKLOCATIONID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorOutputGrid_Columns.TrafficLightID = New GridColumn(ConveyorOutput.Fields.TRAFFICLIGHTID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorOutputGrid_Columns.StockCageStockLocationName = New GridColumn(ConveyorOutput.Fields.STOCKCAGESTOCKLOCATIONNAME, ColumnType.Text, "Stock Cage Ref", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 75, Nothing, Nothing, "Set Conveyor Mode", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorOutputGrid_Columns.PostSeparator134197 = New GridColumn("PostSeparator134197", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorOutputGrid_Columns.DispatchOrderNo = New GridColumn(ConveyorOutput.Fields.DISPATCHORDERNO, ColumnType.Number, "Dispatch" & vbCrLf & " Order No", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Set Conveyor Mode", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "################0", "d0", Nothing)
            ConveyorOutputGrid_Columns.WorkFlowTypeName = New GridColumn(ConveyorOutput.Fields.WORKFLOWTYPENAME, ColumnType.Text, "Workflow", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Set Conveyor Mode", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorOutputGrid_Columns.ConsignmentClientName = New GridColumn(ConveyorOutput.Fields.CONSIGNMENTCLIENTNAME, ColumnType.Text, "Consignment" & vbCrLf & "Client", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Set Conveyor Mode", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorOutputGrid_Columns.PostSeparator134202 = New GridColumn("PostSeparator134202", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorOutputGrid_Columns.OwnerClientName = New GridColumn(ConveyorOutput.Fields.OWNERCLIENTNAME, ColumnType.Text, "Owner", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Set Conveyor Mode", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorOutputGrid_Columns.ReturnReasonName = New GridColumn(ConveyorOutput.Fields.RETURNREASONNAME, ColumnType.Text, "Return" & vbCrLf & "Reason", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Set Conveyor Mode", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorOutputGrid_Columns.AssetTypeName = New GridColumn(ConveyorOutput.Fields.ASSETTYPENAME, ColumnType.Text, "Asset" & vbCrLf & "Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Set Conveyor Mode", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorOutputGrid_Columns.AssetStatusName = New GridColumn(ConveyorOutput.Fields.ASSETSTATUSNAME, ColumnType.Text, "Asset" & vbCrLf & "Status", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Set Conveyor Mode", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorOutputGrid_Columns.ServiceContractName = New GridColumn(ConveyorOutput.Fields.SERVICECONTRACTNAME, ColumnType.Text, "Service" & vbCrLf & "Contract", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Set Conveyor Mode", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorOutputGrid_Columns.AssetModelName = New GridColumn(ConveyorOutput.Fields.ASSETMODELNAME, ColumnType.Text, "Asset" & vbCrLf & "Model", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Set Conveyor Mode", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorOutputGrid_Columns.ModelGroupName = New GridColumn(ConveyorOutput.Fields.MODELGROUPNAME, ColumnType.Text, "Model" & vbCrLf & "Group", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Set Conveyor Mode", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorOutputGrid_Columns.FailureCategoryName = New GridColumn(ConveyorOutput.Fields.FAILURECATEGORYNAME, ColumnType.Text, "Critical" & vbCrLf & "Failure Category", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Set Conveyor Mode", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorOutputGrid_Columns.AssetCount = New GridColumn(ConveyorOutput.Fields.ASSETCOUNT, ColumnType.Number, "No of" & vbCrLf & "Assets", 60, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Set Conveyor Mode", ColumnSummaryType.Sum, "n0", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ConveyorOutputGrid_Columns.PreSeparator134203 = New GridColumn("PreSeparator134203", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorOutputGrid_Columns.ConveyorLaneID = New GridColumn(ConveyorOutput.Fields.CONVEYORLANEID, ColumnType.ComboBox, "Conveyor Lane", Nothing, PinnedColumnPosition.Right, PermissionType.ReadWrite, False, False, False, False, Nothing, Nothing, Nothing, "Set Conveyor Mode", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, ConveyorLane_List.Fields.CONVEYORLANEID, ConveyorLane_List.Fields.LANENO, Nothing, Nothing, Nothing, Nothing)
            ConveyorOutputGrid = New Grid("ConveyorOutputGrid", GetType(ConveyorOutputGrid_Columns), ConveyorOutput.Fields.ID, PermissionType.ReadWrite, False, False, True, False, False, False, "Conveyor Parameters", False, Nothing, Nothing, Nothing, False, False)

            'ConveyorLaneOwnerClientGrid
            ConveyorLaneOwnerClientGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorLaneOwnerClientGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorLaneOwnerClientGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorLaneOwnerClientGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorLaneOwnerClientGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorLaneOwnerClientGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorLaneOwnerClientGrid_Columns.ConveyorLaneOwnerClientID = New GridColumn(ConveyorLaneOwnerClient.Fields.CONVEYORLANEOWNERCLIENTID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorLaneOwnerClientGrid_Columns.OwnerClientID = New GridColumn(ConveyorLaneOwnerClient.Fields.OWNERCLIENTID, ColumnType.ComboBox, "Owner", Nothing, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, True, True, Nothing, Nothing, Nothing, "Set Conveyor Mode", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Client_OwnerList.Fields.CLIENTID, Client_OwnerList.Fields.CLIENTNAME, Nothing, Nothing, Nothing, Nothing)
            ConveyorLaneOwnerClientGrid_Columns.ConveyorLaneID = New GridColumn(ConveyorLaneOwnerClient.Fields.CONVEYORLANEID, ColumnType.ComboBox, "Conveyor Lane", Nothing, PinnedColumnPosition.None, PermissionType.ReadWrite, False, False, False, True, Nothing, Nothing, Nothing, "Set Conveyor Mode", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, ConveyorLane_List.Fields.CONVEYORLANEID, ConveyorLane_List.Fields.LANENO, Nothing, Nothing, Nothing, Nothing)
            ConveyorLaneOwnerClientGrid_Columns.AddedText = New GridColumn(ConveyorLaneOwnerClient.Fields.ADDEDTEXT, ColumnType.Text, "Added By", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Set Conveyor Mode", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorLaneOwnerClientGrid_Columns.DeleteButton = New GridColumn("CONVEYORLANEOWNERCLIENTGRID_DELETEBUTTON", ColumnType.Button, "X", 22, PinnedColumnPosition.Right, PermissionType.ReadWrite, False, True, False, False, Nothing, Nothing, Nothing, "Conveyor Lane Owners", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ConveyorLaneOwnerClientGrid = New Grid("ConveyorLaneOwnerClientGrid", GetType(ConveyorLaneOwnerClientGrid_Columns), ConveyorLaneOwnerClient.Fields.CONVEYORLANEOWNERCLIENTID, PermissionType.ReadWrite, False, False, False, False, False, False, "Conveyor Lane Owners", True, Nothing, Nothing, Nothing, False, False)

            Tabs = New TabStrip(New List(Of Tab)(New Tab() {MainTab, ConveyorLaneTab, ConveyorOutputTab, ConveyorLaneOwnerClientTab}), "Main")
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

#End Region

#Region "Grids"

        Friend Structure ConveyorLaneGrid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property ConveyorLaneID As GridColumn
            Public Shared Property LaneNo As GridColumn
            Public Shared Property PreSeparator134184 As GridColumn
            Public Shared Property IsError As GridColumn
            Public Shared Property IsWorkReqAtCheckIn As GridColumn
            Public Shared Property IsOtherOutput As GridColumn
            Public Shared Property IsOtherOwner As GridColumn
            Public Shared Property IsUnknownOwner As GridColumn
            Public Shared Property PreSeparator134340 As GridColumn
            Public Shared Property IsForeignAssetOrUnknown As GridColumn
            Public Shared Property IsQuarantineOrStorage As GridColumn
            Public Shared Property IsDisposal As GridColumn
            Public Shared Property IsTriageRefubishment As GridColumn
            Public Shared Property EditConveyorLaneButton As GridColumn
        End Structure

        Friend Structure ConveyorOutputGrid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property ConveyorModeID As GridColumn
            Public Shared Property ID As GridColumn
            Public Shared Property StockCageStockLocationID As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            Public Shared Property StockCageStockLocationName As GridColumn
            Public Shared Property PostSeparator134197 As GridColumn
            Public Shared Property DispatchOrderNo As GridColumn
            Public Shared Property WorkFlowTypeName As GridColumn
            Public Shared Property ConsignmentClientName As GridColumn
            Public Shared Property PostSeparator134202 As GridColumn
            Public Shared Property OwnerClientName As GridColumn
            Public Shared Property ReturnReasonName As GridColumn
            Public Shared Property AssetTypeName As GridColumn
            Public Shared Property AssetStatusName As GridColumn
            Public Shared Property ServiceContractName As GridColumn
            Public Shared Property AssetModelName As GridColumn
            Public Shared Property ModelGroupName As GridColumn
            Public Shared Property FailureCategoryName As GridColumn
            Public Shared Property AssetCount As GridColumn
            Public Shared Property PreSeparator134203 As GridColumn
            Public Shared Property ConveyorLaneID As GridColumn
        End Structure

        Friend Structure ConveyorLaneOwnerClientGrid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property ConveyorLaneOwnerClientID As GridColumn
            Public Shared Property OwnerClientID As GridColumn
            Public Shared Property ConveyorLaneID As GridColumn
            Public Shared Property AddedText As GridColumn
            Public Shared Property DeleteButton As GridColumn
        End Structure

#End Region

    End Class

End Namespace
