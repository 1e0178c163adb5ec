#Region " Option Statements "

Option Explicit On
Option Strict On
Option Infer Off

#End Region

#Region " Imports "

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security
Imports SiloFields = GALROREN.Common.DAL.Silos.SalesOrderLine_MoreWorkReq.Fields

Imports RalnoRo.WinForms.Helpers

#End Region

Namespace SalesOrderLine_MoreWorkReq.List

  Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields


#Region " Fields "

    Private ReadOnly _cfg As Configuration

#End Region

#Region " Properties "

    Public Property HeaderPanelTitleLabel As Label

    Public Property HeaderPanelSubTitleLabel As Label

    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label

    Public Property FilterPanelClearButton As Controls.Buttons.Button

    Public Property FilterPanelFilterButton As Controls.Buttons.Button

    Public Property FilterPanelExpandedFilterLabel As Label

    Public Property FilterPanelCollapsedFilterLabel As Label

    Public Property FilterPanelCollapseButton As Controls.Buttons.Button

    Public Property FilterPanelExpandButton As Controls.Buttons.Button

    Public Property Filter_ValidationLabel As Controls.Labels.Label

    Public Property AppScreenID As Integer? = 6038

    Public Property Tabs As TabStrip

    Public Property GridTab As Tab

    Public Property AddSalesOrderLine_WorkReqButton As Controls.Buttons.Button


    Public Property ExportToExcelButton As Controls.Buttons.Button


    Public Property AssetSerialNoFilterTextBox As NonMaskedTextBox

    Public Property AssetSerialNoFilterTextBox_Label As Controls.Labels.Label

    Public Property LocationIDFilterComboBox As ComboBox

    Public Property LocationIDFilterComboBox_Label As Controls.Labels.Label

    Public Property InStockStockLocationStockLocationIDFilterComboBox As ComboBox

    Public Property InStockStockLocationStockLocationIDFilterComboBox_Label As Controls.Labels.Label

    Public Property InStockHandlingUnitStockLocationNameFilterTextBox As NonMaskedTextBox

    Public Property InStockHandlingUnitStockLocationNameFilterTextBox_Label As Controls.Labels.Label

    Public Property InStockStockLocationNameFilterTextBox As NonMaskedTextBox

    Public Property InStockStockLocationNameFilterTextBox_Label As Controls.Labels.Label

    Public Property InStockStockLocationNoFilterTextBox As Controls.TextBoxes.MaskedNumericTextBox(Of Integer)

    Public Property InStockStockLocationNoFilterTextBox_Label As Controls.Labels.Label

    Public Property AssetTypeIDFilterComboBox As ComboBox

    Public Property AssetTypeIDFilterComboBox_Label As Controls.Labels.Label

    Public Property AssetModelIDFilterComboBox As ComboBox

    Public Property AssetModelIDFilterComboBox_Label As Controls.Labels.Label

    Public Property ConsignmentClientIDFilterComboBox As ComboBox

    Public Property ConsignmentClientIDFilterComboBox_Label As Controls.Labels.Label

    Public Property CompositeOwnerClientIDFilterComboBox As ComboBox

    Public Property CompositeOwnerClientIDFilterComboBox_Label As Controls.Labels.Label

    Public Property ServiceContractIDFilterComboBox As ComboBox

    Public Property ServiceContractIDFilterComboBox_Label As Controls.Labels.Label

    Public Property WorkflowTypeIDFilterComboBox As ComboBox

    Public Property WorkflowTypeIDFilterComboBox_Label As Controls.Labels.Label


    Public Property ModelGroupIDFilterComboBox As ComboBox

    Public Property ModelGroupIDFilterComboBox_Label As Controls.Labels.Label


    Public Property FilterAssetMatchTypeIDFilterComboBox As ComboBox

    Public Property FilterAssetMatchTypeIDFilterComboBox_Label As Controls.Labels.Label


    Public Property FilterAssetStatusIDFilterComboBox As ComboBox

    Public Property FilterAssetStatusIDFilterComboBox_Label As Controls.Labels.Label


    Public Property ReturnReasonIDFilterComboBox As ComboBox

    Public Property ReturnReasonIDFilterComboBox_Label As Controls.Labels.Label


    Public Property ManufacturerIDFilterComboBox As ComboBox

    Public Property ManufacturerIDFilterComboBox_Label As Controls.Labels.Label


    Public Property CheckedInDateFilterDatePicker As DatePicker

    Public Property CheckedInDateFilterDatePicker_Label As Controls.Labels.Label


    Friend Structure Grid_Columns

    Public Shared Property COLUMN_ISVALID As GridColumn

    Public Shared Property COLUMN_HASCHANGED As GridColumn

    Public Shared Property COLUMN_ISDELETED As GridColumn

    Public Shared Property COLUMN_ERRORFLAG As GridColumn

    Public Shared Property COLUMN_ERRORBUTTON As GridColumn

    Public Shared Property COLUMN_ERRORTEXT As GridColumn

    Public Shared Property AssetID As GridColumn

    Public Shared Property AssetModelID As GridColumn

    Public Shared Property AssetTypeID As GridColumn

    Public Shared Property CompositeOwnerClientID As GridColumn

    Public Shared Property ConsignmentClientID As GridColumn

    Public Shared Property FilterAssetMatchTypeID As GridColumn

    Public Shared Property FilterAssetStatusID As GridColumn

    Public Shared Property InStockStockLocationStockLocationID As GridColumn

    Public Shared Property LocationID As GridColumn

    Public Shared Property ManufacturerID As GridColumn

    Public Shared Property ModelGroupID As GridColumn

    Public Shared Property ReturnReasonID As GridColumn

    Public Shared Property SalesOrderLineID As GridColumn

    Public Shared Property ServiceContractID As GridColumn

    Public Shared Property TrafficLightID As GridColumn

    Public Shared Property WorkflowTypeID As GridColumn


    Public Shared Property AssetSerialNo As GridColumn

    Public Shared Property LocationName As GridColumn

    Public Shared Property InStockStockLocationStockLocationName As GridColumn

    Public Shared Property InStockHandlingUnitStockLocationName As GridColumn

    Public Shared Property InStockStockLocationName As GridColumn

    Public Shared Property InStockStockLocationNo As GridColumn

    Public Shared Property PostSeparator134908 As GridColumn

    Public Shared Property ConsignmentClientName As GridColumn

    Public Shared Property CompositeOwnerClientName As GridColumn

    Public Shared Property AssetMatchTypeName As GridColumn

    Public Shared Property AssetStatusName As GridColumn

    Public Shared Property PostSeparator134899 As GridColumn

    Public Shared Property WorkflowTypeName As GridColumn

    Public Shared Property ServiceContractName As GridColumn

    Public Shared Property ReturnReasonName As GridColumn

    Public Shared Property AssetTypeName As GridColumn

    Public Shared Property AssetModelName As GridColumn

    Public Shared Property ModelGroupName As GridColumn

    Public Shared Property ManufacturerName As GridColumn

    Public Shared Property CheckedInDate As GridColumn

    Public Shared Property EditSalesOrderLine_WorkReqButton As GridColumn

    Public Shared Property EditAssetButton As GridColumn

  End Structure

    Public Property Grid As Grid


#End Region

#Region " Constructor "

    Public Sub New(configuration As Configuration)

      _cfg = configuration

      HeaderPanelTitleLabel = New Label With
                              {
                                .Font = StyleHelper.GetFont(14, False, False),
                                .ForeColor = Color.White,
                                .Caption = "Needs More Work"
                              }

      HeaderPanelSubTitleLabel = New Label With
                                 {
                                   .Font = StyleHelper.GetFont(12, False, False),
                                   .ForeColor = Color.Yellow
                                 }

      HeaderPanelUserInfoLabel = New RalnoRo.WinForms.Controls.Labels.Label With
                                 {
                                   .Caption = Settings.WFSV.CurrentUser.DisplayName & " - " & Settings.WFSV.CurrentUser.UserRole,
                                   .AutoSize = False,
                                   .Font = StyleHelper.GetFont(8.25!, False, False),
                                   .ForeColor = Color.White,
                                   .TextAlignment = ContentAlignment.TopRight
                                 }

      FilterPanelExpandedFilterLabel = New Label With
                                       {
                                         .Caption = "Filters",
                                         .Font = StyleHelper.GetFont(14, False, False),
                                         .ForeColor = Color.White
                                       }

      FilterPanelCollapsedFilterLabel = New Label With
                                        {
                                          .Caption = "Filters",
                                          .Font = StyleHelper.GetFont(14, False, False),
                                          .ForeColor = Color.White,
                                          .TextOrientation = Orientation.Vertical
                                        }

      FilterPanelCollapseButton = New Controls.Buttons.Button With
                                  {
                                    .Caption = "<<",
                                    .Height = 29
                                  }

      FilterPanelExpandButton = New Controls.Buttons.Button With
                                {
                                  .Caption = ">>",
                                  .Height = 29
                                }

      FilterPanelFilterButton = New Controls.Buttons.Button With
                                {
                                  .Caption = "&Filter",
                                  .Height = 29
                                }

      FilterPanelClearButton = New Controls.Buttons.Button With
                               {
                                 .Caption = "C&lear",
                                 .Height = 29
                               }

      Filter_ValidationLabel = New Controls.Labels.Label With {.Caption = "", .Font = StyleHelper.GetFont(8.0!, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

      FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Read
      FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Read
      Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Read

      GridTab = New Tab With
                {
                  .Name = "Grid",
                  .Caption = "Needs More Work"
                }
      GridTab.ControlPermissions.SecurityGroup = "Assets"

      AddSalesOrderLine_WorkReqButton = New Controls.Buttons.Button With
                                        {
                                          .Caption = "Record Work &and Move Asset (F1)",
                                          .Name = "AddSalesOrderLine_WorkReq",
                                          .Height = 29,
                                          .IsDataAction = True
                                        }
      AddSalesOrderLine_WorkReqButton.ControlPermissions.SecurityGroup = "Assets"

      ExportToExcelButton = New Controls.Buttons.Button With
                            {
                              .Caption = "Ex&port to Excel",
                              .Name = "ExportToExcel",
                              .Height = 29,
                              .IsDataAction = False
                            }
      ExportToExcelButton.ControlPermissions.SecurityGroup = "Assets"

      AssetSerialNoFilterTextBox = New NonMaskedTextBox With
                                   {
                                     .Name = "AssetSerialNoFilterTextBox",
                                     .IsFilter = True,
                                     .Height = 23
                                   }
      AssetSerialNoFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read

      AssetSerialNoFilterTextBox_Label = New Controls.Labels.Label With
                                         {
                                           .IsFilterLabel = True,
                                           .ForeColor = Color.White,
                                           .Caption = "Serial No:"
                                         }
      AssetSerialNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Read

      LocationIDFilterComboBox = New ComboBox With
                                 {
                                   .Name = "LocationIDFilterComboBox",
                                   .IsFilter = True,
                                   .Height = 23
                                 }
      LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Read

      LocationIDFilterComboBox_Label = New Controls.Labels.Label With
                                       {
                                         .IsFilterLabel = True,
                                         .ForeColor = Color.White,
                                         .Caption = "Location:"
                                       }
      LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Read

      InStockStockLocationStockLocationIDFilterComboBox = New ComboBox With
                                                          {
                                                            .Name = "InStockStockLocationStockLocationIDFilterComboBox",
                                                            .IsFilter = True,
                                                            .Height = 23
                                                          }
      InStockStockLocationStockLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Read

      InStockStockLocationStockLocationIDFilterComboBox_Label = New Controls.Labels.Label With
                                                                {
                                                                  .IsFilterLabel = True,
                                                                  .ForeColor = Color.White,
                                                                  .Caption = "Stock Location:"
                                                                }
      InStockStockLocationStockLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Read

      InStockHandlingUnitStockLocationNameFilterTextBox = New NonMaskedTextBox With
                                                          {
                                                            .Name = "InStockHandlingUnitStockLocationNameFilterTextBox",
                                                            .IsFilter = True,
                                                            .Height = 23
                                                          }
      InStockHandlingUnitStockLocationNameFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read

      InStockHandlingUnitStockLocationNameFilterTextBox_Label = New Controls.Labels.Label With
                                                                {
                                                                  .IsFilterLabel = True,
                                                                  .ForeColor = Color.White,
                                                                  .Caption = "Handling Unit:"
                                                                }
      InStockHandlingUnitStockLocationNameFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Read

      InStockStockLocationNameFilterTextBox = New NonMaskedTextBox With
                                              {
                                                .Name = "InStockStockLocationNameFilterTextBox",
                                                .IsFilter = True,
                                                .Height = 23
                                              }
      InStockStockLocationNameFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read

      InStockStockLocationNameFilterTextBox_Label = New Controls.Labels.Label With
                                                    {
                                                      .IsFilterLabel = True,
                                                      .ForeColor = Color.White,
                                                      .Caption = "Stock Item Ref:"
                                                    }
      InStockStockLocationNameFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Read

      InStockStockLocationNoFilterTextBox = New Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With
                                            {
                                              .Name = "InStockStockLocationNoFilterTextBox",
                                              .FormatString = "n0",
                                              .MinValue = -2000000000,
                                              .MaxValue = 2000000000,
                                              .IsFilter = True,
                                              .Height = 23
                                            }
      InStockStockLocationNoFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Read

      InStockStockLocationNoFilterTextBox_Label = New Controls.Labels.Label With
                                                  {
                                                    .IsFilterLabel = True,
                                                    .ForeColor = Color.White,
                                                    .Caption = "Layer:"
                                                  }
      InStockStockLocationNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Read

      AssetTypeIDFilterComboBox = New ComboBox With
                                  {
                                    .Name = "AssetTypeIDFilterComboBox",
                                    .IsFilter = True,
                                    .Height = 23
                                  }
      AssetTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Read

      AssetTypeIDFilterComboBox_Label = New Controls.Labels.Label With
                                        {
                                          .IsFilterLabel = True,
                                          .ForeColor = Color.White,
                                          .Caption = "Asset Type:"
                                        }
      AssetTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Read

      AssetModelIDFilterComboBox = New ComboBox With
                                   {
                                     .Name = "AssetModelIDFilterComboBox",
                                     .IsFilter = True,
                                     .Height = 23
                                   }
      AssetModelIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Read

      AssetModelIDFilterComboBox_Label = New Controls.Labels.Label With
                                         {
                                           .IsFilterLabel = True,
                                           .ForeColor = Color.White,
                                           .Caption = "Model:"
                                         }
      AssetModelIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Read

      ConsignmentClientIDFilterComboBox = New ComboBox With
                                          {
                                            .Name = "ConsignmentClientIDFilterComboBox",
                                            .IsFilter = True,
                                            .Height = 23
                                          }
      ConsignmentClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Read

      ConsignmentClientIDFilterComboBox_Label = New Controls.Labels.Label With
                                                {
                                                  .IsFilterLabel = True,
                                                  .ForeColor = Color.White,
                                                  .Caption = "Consignment Client:"
                                                }
      ConsignmentClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Read

      CompositeOwnerClientIDFilterComboBox = New ComboBox With
                                             {
                                               .Name = "CompositeOwnerClientIDFilterComboBox",
                                               .IsFilter = True,
                                               .Height = 23
                                             }
      CompositeOwnerClientIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Read

      CompositeOwnerClientIDFilterComboBox_Label = New Controls.Labels.Label With
                                                   {
                                                     .IsFilterLabel = True,
                                                     .ForeColor = Color.White,
                                                     .Caption = "Owner (or Suggested):"
                                                   }
      CompositeOwnerClientIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Read

      ServiceContractIDFilterComboBox = New ComboBox With
                                        {
                                          .Name = "ServiceContractIDFilterComboBox",
                                          .IsFilter = True,
                                          .Height = 23
                                        }
      ServiceContractIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Read

      ServiceContractIDFilterComboBox_Label = New Controls.Labels.Label With
                                              {
                                                .IsFilterLabel = True,
                                                .ForeColor = Color.White,
                                                .Caption = "Service Contract:"
                                              }
      ServiceContractIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Read

      WorkflowTypeIDFilterComboBox = New ComboBox With
                                     {
                                       .Name = "WorkflowTypeIDFilterComboBox",
                                       .IsFilter = True,
                                       .Height = 23
                                     }
      WorkflowTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Read

      WorkflowTypeIDFilterComboBox_Label = New Controls.Labels.Label With
                                           {
                                             .IsFilterLabel = True,
                                             .ForeColor = Color.White,
                                             .Caption = "Workflow:"
                                           }
      WorkflowTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Read

      ModelGroupIDFilterComboBox = New ComboBox With
                                   {
                                     .Name = "ModelGroupIDFilterComboBox",
                                     .IsFilter = True,
                                     .Height = 23
                                   }
      ModelGroupIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Read

      ModelGroupIDFilterComboBox_Label = New Controls.Labels.Label With
                                         {
                                           .IsFilterLabel = True,
                                           .ForeColor = Color.White,
                                           .Caption = "Model Group:"
                                         }
      ModelGroupIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Read

      FilterAssetMatchTypeIDFilterComboBox = New ComboBox With
                                             {
                                               .Name = "FilterAssetMatchTypeIDFilterComboBox",
                                               .IsFilter = True,
                                               .Height = 23
                                             }
      FilterAssetMatchTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Read

      FilterAssetMatchTypeIDFilterComboBox_Label = New Controls.Labels.Label With
                                                   {
                                                     .IsFilterLabel = True,
                                                     .ForeColor = Color.White,
                                                     .Caption = "Check In Status:"
                                                   }
      FilterAssetMatchTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Read

      FilterAssetStatusIDFilterComboBox = New ComboBox With
                                          {
                                            .Name = "FilterAssetStatusIDFilterComboBox",
                                            .IsFilter = True,
                                            .Height = 23
                                          }
      FilterAssetStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Read

      FilterAssetStatusIDFilterComboBox_Label = New Controls.Labels.Label With
                                                {
                                                  .IsFilterLabel = True,
                                                  .ForeColor = Color.White,
                                                  .Caption = "Asset Status:"
                                                }
      FilterAssetStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Read

      ReturnReasonIDFilterComboBox = New ComboBox With
                                     {
                                       .Name = "ReturnReasonIDFilterComboBox",
                                       .IsFilter = True,
                                       .Height = 23
                                     }
      ReturnReasonIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Read

      ReturnReasonIDFilterComboBox_Label = New Controls.Labels.Label With
                                           {
                                             .IsFilterLabel = True,
                                             .ForeColor = Color.White,
                                             .Caption = "Return Reason:"
                                           }
      ReturnReasonIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Read

      ManufacturerIDFilterComboBox = New ComboBox With
                                     {
                                       .Name = "ManufacturerIDFilterComboBox",
                                       .IsFilter = True,
                                       .Height = 23
                                     }
      ManufacturerIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Read

      ManufacturerIDFilterComboBox_Label = New Controls.Labels.Label With
                                           {
                                             .IsFilterLabel = True,
                                             .ForeColor = Color.White,
                                             .Caption = "Manufacturer:"
                                           }
      ManufacturerIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Read

      CheckedInDateFilterDatePicker = New DatePicker With
                                      {
                                        .Name = "CheckedInDateFilterDatePicker",
                                        .FormatString = "dd/MM/yyyy",
                                        .MinValue = CDate("01/01/1900"),
                                        .MaxValue = CDate("01/01/2050"),
                                        .IsFilter = True,
                                        .Height = 23
                                      }
      CheckedInDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Read

      CheckedInDateFilterDatePicker_Label = New Controls.Labels.Label With
                                            {
                                              .IsFilterLabel = True,
                                              .ForeColor = Color.White,
                                              .Caption = "Checked In Date:"
                                            }
      CheckedInDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Read

      Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                   PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                   ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                   Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                      PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                      ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                      Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                     PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                     ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                     Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                     PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                     ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                     Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left,
                                                       PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                       ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                       Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                     PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                     ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                     Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.AssetID = New GridColumn(SiloFields.ASSETID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                            PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                            ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.AssetModelID = New GridColumn(SiloFields.ASSETMODELID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                 PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                 ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                 Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.AssetTypeID = New GridColumn(SiloFields.ASSETTYPEID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.CompositeOwnerClientID = New GridColumn(SiloFields.COMPOSITEOWNERCLIENTID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                           PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                           ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                           Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.ConsignmentClientID = New GridColumn(SiloFields.CONSIGNMENTCLIENTID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                        PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                        ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                        Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.FilterAssetMatchTypeID = New GridColumn(SiloFields.FILTERASSETMATCHTYPEID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                           PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                           ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                           Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.FilterAssetStatusID = New GridColumn(SiloFields.FILTERASSETSTATUSID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                        PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                        ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                        Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.InStockStockLocationStockLocationID = New GridColumn(SiloFields.INSTOCKSTOCKLOCATIONSTOCKLOCATIONID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                                        PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                                        ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                                        Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.LocationID = New GridColumn(SiloFields.LOCATIONID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                               PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                               ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                               Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.ManufacturerID = New GridColumn(SiloFields.MANUFACTURERID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                   PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                   ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                   Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.ModelGroupID = New GridColumn(SiloFields.MODELGROUPID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                 PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                 ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                 Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.ReturnReasonID = New GridColumn(SiloFields.RETURNREASONID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                   PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                   ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                   Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.SalesOrderLineID = New GridColumn(SiloFields.SALESORDERLINEID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                     PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                     ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                     Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.ServiceContractID = New GridColumn(SiloFields.SERVICECONTRACTID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                      PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                      ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                      Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.TrafficLightID = New GridColumn(SiloFields.TRAFFICLIGHTID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                   PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                   ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                   Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.WorkflowTypeID = New GridColumn(SiloFields.WORKFLOWTYPEID, ColumnType.Number, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                   PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                   ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                   Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.AssetSerialNo = New GridColumn(SiloFields.ASSETSERIALNO, ColumnType.Text, "Serial No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                  PermissionType.Write, False, False, False, False, 25, Nothing, Nothing, "Assets",
                                                  ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                  Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.LocationName = New GridColumn(SiloFields.LOCATIONNAME, ColumnType.Text, "Location", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                 PermissionType.Write, False, False, False, False, 50, Nothing, Nothing, "Assets",
                                                 ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                 Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.InStockStockLocationStockLocationName = New GridColumn(SiloFields.INSTOCKSTOCKLOCATIONSTOCKLOCATIONNAME, ColumnType.Text, "Stock" & vbCrLf & "Location", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                                          PermissionType.Write, False, False, False, False, 75, Nothing, Nothing, "Assets",
                                                                          ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                                          Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.InStockHandlingUnitStockLocationName = New GridColumn(SiloFields.INSTOCKHANDLINGUNITSTOCKLOCATIONNAME, ColumnType.Text, "Handling" & vbCrLf & "Unit", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                                         PermissionType.Write, False, False, False, False, 75, Nothing, Nothing, "Assets",
                                                                         ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                                         Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.InStockStockLocationName = New GridColumn(SiloFields.INSTOCKSTOCKLOCATIONNAME, ColumnType.Text, "Stock Item" & vbCrLf & "Ref", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                             PermissionType.Write, False, False, False, False, 75, Nothing, Nothing, "Assets",
                                                             ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                             Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.InStockStockLocationNo = New GridColumn(SiloFields.INSTOCKSTOCKLOCATIONNO, ColumnType.Number, "Layer", 60, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                           PermissionType.Write, False, False, False, False, Nothing, Nothing, Nothing, "Assets",
                                                           ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight,
                                                           Nothing, Nothing, Nothing, "################0", "d0", Nothing)

      Grid_Columns.PostSeparator134908 = New GridColumn("PostSeparator134908", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                        PermissionType.Write, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                        ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                        Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.ConsignmentClientName = New GridColumn(SiloFields.CONSIGNMENTCLIENTNAME, ColumnType.Text, "Consignment" & vbCrLf & "Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                          PermissionType.Write, False, False, False, False, 50, Nothing, Nothing, "Assets",
                                                          ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                          Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.CompositeOwnerClientName = New GridColumn(SiloFields.COMPOSITEOWNERCLIENTNAME, ColumnType.Text, "Owner" & vbCrLf & "(or Suggested)", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                             PermissionType.Write, False, False, False, False, 50, Nothing, Nothing, "Assets",
                                                             ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                             Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.AssetMatchTypeName = New GridColumn(SiloFields.ASSETMATCHTYPENAME, ColumnType.Text, "Check In" & vbCrLf & "Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                       PermissionType.Write, False, False, False, False, 40, Nothing, Nothing, "Assets",
                                                       ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                       Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.AssetStatusName = New GridColumn(SiloFields.ASSETSTATUSNAME, ColumnType.Text, "Asset" & vbCrLf & "Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                    PermissionType.Write, False, False, False, False, 50, Nothing, Nothing, "Assets",
                                                    ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                    Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.PostSeparator134899 = New GridColumn("PostSeparator134899", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                        PermissionType.Write, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                                        ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                        Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.WorkflowTypeName = New GridColumn(SiloFields.WORKFLOWTYPENAME, ColumnType.Text, "Workflow", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                     PermissionType.Write, False, False, False, False, 25, Nothing, Nothing, "Assets",
                                                     ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                     Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.ServiceContractName = New GridColumn(SiloFields.SERVICECONTRACTNAME, ColumnType.Text, "Service Contract", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                        PermissionType.Write, False, False, False, False, 50, Nothing, Nothing, "Assets",
                                                        ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                        Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.ReturnReasonName = New GridColumn(SiloFields.RETURNREASONNAME, ColumnType.Text, "Return" & vbCrLf & "Reason", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                     PermissionType.Write, False, False, False, False, 25, Nothing, Nothing, "Assets",
                                                     ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                     Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.AssetTypeName = New GridColumn(SiloFields.ASSETTYPENAME, ColumnType.Text, "Asset" & vbCrLf & "Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                  PermissionType.Write, False, False, False, False, 25, Nothing, Nothing, "Assets",
                                                  ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                  Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.AssetModelName = New GridColumn(SiloFields.ASSETMODELNAME, ColumnType.Text, "Model", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                   PermissionType.Write, False, False, False, False, 50, Nothing, Nothing, "Assets",
                                                   ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                   Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.ModelGroupName = New GridColumn(SiloFields.MODELGROUPNAME, ColumnType.Text, "Model" & vbCrLf & "Group", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                   PermissionType.Write, False, False, False, False, 50, Nothing, Nothing, "Assets",
                                                   ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                   Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.ManufacturerName = New GridColumn(SiloFields.MANUFACTURERNAME, ColumnType.Text, "Manufacturer", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                     PermissionType.Write, False, False, False, False, 50, Nothing, Nothing, "Assets",
                                                     ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                     Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.CheckedInDate = New GridColumn(SiloFields.CHECKEDINDATE, ColumnType.Text, "Checked In" & vbCrLf & "Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                  PermissionType.Write, False, False, False, False, Nothing, Nothing, Nothing, "Assets",
                                                  ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter,
                                                  Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)

      Grid_Columns.EditSalesOrderLine_WorkReqButton = New GridColumn("GRID_EDITSALESORDERLINE_WORKREQBUTTON", ColumnType.Button, "Record Work and Move Asset >>", 207, Telerik.WinControls.UI.PinnedColumnPosition.Right,
                                                                     PermissionType.Read, False, True, False, False, Nothing, Nothing, Nothing, "Assets",
                                                                     ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                                     Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid_Columns.EditAssetButton = New GridColumn("GRID_EDITASSETBUTTON", ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right,
                                                    PermissionType.Read, True, False, False, False, Nothing, Nothing, Nothing, "Assets",
                                                    ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft,
                                                    Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      Grid = New Grid("Grid", GetType(Grid_Columns), SiloFields.SALESORDERLINEID, PermissionType.Read,
                      False, False, True, False, False, False, "Assets", False, Nothing, Nothing, Nothing, False, False)

      Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
      Tabs.UseCustomKeyHandlers(_cfg)

    End Sub

#End Region

  End Class

End Namespace
