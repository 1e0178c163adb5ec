Imports System.Text
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Enums
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Extensions
Imports System.Data.Common
Imports System.Linq.Expressions
Imports GALROREN.Common.Classes
Imports Azure.Core
Imports Microsoft.Data.SqlClient
Imports System.Security.Cryptography.X509Certificates
Imports GALROREN.Common.Helpers
Imports Azure.Storage.Blobs.Models
Imports System.Data
Imports System.Text.RegularExpressions
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Security
Imports GALROREN.Common.Util
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Config
Imports GALROREN.Common.DAL.Generic.AppDb
Imports GALROREN.Common.DAL.DBTools
Imports RalnoRo.Reporting
Imports Newtonsoft.Json
Imports GALROREN.Common.CacheHelper
Imports GALROREN.Common.Domain.Utility
Imports GALROREN.Common.Domain.Entities
Imports GALROREN.Common.Domain.Enums
Imports GALROREN.Common.Interface
Imports GALROREN.Common.Domain.Wrapper
Imports GALROREN.Common.Domain.Interface
Imports GALROREN.Common.Domain.Services
Imports System.Web
Imports GALROREN.Common.DataContracts
Imports CoreFramework.Common
Imports GALROREN.Common.Policy
Imports GALROREN.Common.Telerik
Imports GALROREN.Common.CustomEventArgs
Imports GALROREN.Common.StaticDbFuncs
Imports GALROREN.Common.EntityFunctions
Imports System.Transactions
Imports GALROREN.Common.DAL.Constants

Partial Public Class AppDBService
    Inherits AppDBServiceBase

#Region " Contructor(s) "

#Region "Private Fields"
    ''' <summary>
    ''' Holds the DataTable for proc data. It is Nothing until another part of this partial
    ''' class assigns it, so any read of its rows must come after that assignment.
    ''' </summary>
    Private _dbProcDataData As DataTable
    ''' <summary>
    ''' A new instance reads as not initialised, because a Boolean field with no initialiser
    ''' starts as False. It stays False until other code sets it.
    ''' </summary>
    Private _isInitialised As Boolean
    ''' <summary>
    ''' The builder is Nothing until created. An Append before creation throws
    ''' NullReferenceException, so creation must come before the first message is added.
    ''' </summary>
    Private _InfoMessage As StringBuilder
#End Region

#End Region

#Region "Properties"
    Private _address As Silos.Address.API
    Private _address_ByDispatchOrderID As Silos.Address_ByDispatchOrderID.API
    Private _address_BySalesOrderID As Silos.Address_BySalesOrderID.API
    Private _address_Copy As Silos.Address_Copy.API
    Private _address_DeleteOrphans As Silos.Address_DeleteOrphans.API
    Private _approvalMethod As Silos.ApprovalMethod.API
    Private _asset As Silos.Asset.API
    Private _asset_AssetSerialNoSearch As Silos.Asset_AssetSerialNoSearch.API
    Private _asset_ChangeFailureCategory As Silos.Asset_ChangeFailureCategory.API
    Private _asset_Destroy As Silos.Asset_Destroy.API
    Private _asset_DestroyAll As Silos.Asset_DestroyAll.API
    Private _asset_DispatchOrderProcessing As Silos.Asset_DispatchOrderProcessing.API
    Private _asset_DispatchPalletList As Silos.Asset_DispatchPalletList.API
    Private _asset_Editor As Silos.Asset_Editor.API
    Private _asset_Export As Silos.Asset_Export.API
    Private _asset_FindAndReplace As Silos.Asset_FindAndReplace.API
    Private _asset_List As Silos.Asset_List.API
    Private _asset_MergeDuplicate As Silos.Asset_MergeDuplicate.API
    Private _asset_MergeDuplicateAll As Silos.Asset_MergeDuplicateAll.API
    Private _asset_MissingStockLocationID As Silos.Asset_MissingStockLocationID.API
    Private _asset_OverviewList As Silos.Asset_OverviewList.API
    Private _asset_Query As Silos.Asset_Query.API
    Private _asset_Refresh As Silos.Asset_Refresh.API
    Private _asset_Search As Silos.Asset_Search.API
    Private _asset_SimpleSearch As Silos.Asset_SimpleSearch.API
    Private _asset_StockCageList As Silos.Asset_StockCageList.API
    Private _asset_StockTakeSearch As Silos.Asset_StockTakeSearch.API
    Private _asset_StocktakeSimpleSearch As Silos.Asset_StocktakeSimpleSearch.API
    Private _asset_UpdateAssetType As Silos.Asset_UpdateAssetType.API
    Private _asset_Web As Silos.Asset_Web.API
    Private _asset_WebList As Silos.Asset_WebList.API
    Private _assetCheckIn As Silos.AssetCheckIn.API
    Private _assetCheckIn_ByUniqueIdentifier As Silos.AssetCheckIn_ByUniqueIdentifier.API
    Private _assetCheckIn_Complete As Silos.AssetCheckIn_Complete.API
    Private _assetCheckIn_List As Silos.AssetCheckIn_List.API
    Private _assetCheckInFile As Silos.AssetCheckInFile.API
    Private _assetEvent As Silos.AssetEvent.API
    Private _assetEvent_Refresh As Silos.AssetEvent_Refresh.API
    Private _assetInstance As Silos.AssetInstance.API
    Private _assetInstance_UpdateReverseRepairYNAnswerID As Silos.AssetInstance_UpdateReverseRepairYNAnswerID.API
    Private _assetMatchType As Silos.AssetMatchType.API
    Private _assetModel As Silos.AssetModel.API
    Private _assetModel_ByServiceContract As Silos.AssetModel_ByServiceContract.API
    Private _assetModel_ForeignAssetDecisionInProgress As Silos.AssetModel_ForeignAssetDecisionInProgress.API
    Private _assetModel_InclAllModels As Silos.AssetModel_InclAllModels.API
    Private _assetModel_InclUnknown As Silos.AssetModel_InclUnknown.API
    Private _assetModel_MergeDuplicate As Silos.AssetModel_MergeDuplicate.API
    Private _assetModel_RepatAssetDecisionInProgress As Silos.AssetModel_RepatAssetDecisionInProgress.API
    Private _assetModel_SimpleList As Silos.AssetModel_SimpleList.API
    Private _assetPreCheckIn As Silos.AssetPreCheckIn.API
    Private _assetPreCheckIn_List As Silos.AssetPreCheckIn_List.API
    Private _assetPreCheckInItem As Silos.AssetPreCheckInItem.API
    Private _assetPreCheckInItem_ExportList As Silos.AssetPreCheckInItem_ExportList.API
    Private _assetPreCheckInItem_FullList As Silos.AssetPreCheckInItem_FullList.API
    Private _assetPreCheckInItem_List As Silos.AssetPreCheckInItem_List.API
    Private _assetPreCheckInItem_Search As Silos.AssetPreCheckInItem_Search.API
    Private _assetPreCheckInItem_SummaryList As Silos.AssetPreCheckInItem_SummaryList.API
    Private _assetPreCheckInStatus As Silos.AssetPreCheckInStatus.API
    Private _assetServiceFile As Silos.AssetServiceFile.API
    Private _assetServiceItem As Silos.AssetServiceItem.API
    Private _assetServiceItem_CodeAndFailureExport As Silos.AssetServiceItem_CodeAndFailureExport.API
    Private _assetServiceItem_CodeAndFailureList As Silos.AssetServiceItem_CodeAndFailureList.API
    Private _assetServiceItem_CodeAndFailureRefresh As Silos.AssetServiceItem_CodeAndFailureRefresh.API
    Private _assetServiceItem_List As Silos.AssetServiceItem_List.API
    Private _assetServiceItem_Refresh As Silos.AssetServiceItem_Refresh.API
    Private _assetServiceItemStatus As Silos.AssetServiceItemStatus.API
    Private _assetStatus As Silos.AssetStatus.API
    Private _assetStatus_CurrentList As Silos.AssetStatus_CurrentList.API
    Private _assetStatusHistory_Refresh As Silos.AssetStatusHistory_Refresh.API
    Private _assetStorage As Silos.AssetStorage.API
    Private _assetStorage_Add As Silos.AssetStorage_Add.API
    Private _assetStorage_Auto As Silos.AssetStorage_Auto.API
    Private _assetStorage_End As Silos.AssetStorage_End.API
    Private _assetStorage_List As Silos.AssetStorage_List.API
    Private _assetStorage_Overnight As Silos.AssetStorage_Overnight.API
    Private _assetStorage_ReportList As Silos.AssetStorage_ReportList.API
    Private _assetStorage_Summary_ReportList As Silos.AssetStorage_Summary_ReportList.API
    Private _assetStorage_SummaryList As Silos.AssetStorage_SummaryList.API
    Private _assetType As Silos.AssetType.API
    Private _assetType_ForeignAssetDecisionInProgress As Silos.AssetType_ForeignAssetDecisionInProgress.API
    Private _assetType_MergeDuplicate As Silos.AssetType_MergeDuplicate.API
    Private _assetType_RepatAssetDecisionInProgress As Silos.AssetType_RepatAssetDecisionInProgress.API
    Private _assetType_SimpleList As Silos.AssetType_SimpleList.API
    Private _calcInStockAsset As Silos.CalcInStockAsset.API
    Private _calcInStockAsset_Refresh As Silos.CalcInStockAsset_Refresh.API
    Private _calcStockLocation_StockAnalysis As Silos.CalcStockLocation_StockAnalysis.API
    Private _calcStockLocation_StockAnalysisRefresh As Silos.CalcStockLocation_StockAnalysisRefresh.API
    Private _client As Silos.Client.API
    Private _client_DispatchToClientByDispatchLoadID As Silos.Client_DispatchToClientByDispatchLoadID.API
    Private _client_ImportCount As Silos.Client_ImportCount.API
    Private _client_List As Silos.Client_List.API
    Private _client_MergeDuplicate As Silos.Client_MergeDuplicate.API
    Private _client_OwnerInclIndustryList As Silos.Client_OwnerInclIndustryList.API
    Private _client_OwnerList As Silos.Client_OwnerList.API
    Private _client_Simple As Silos.Client_Simple.API
    Private _client_SimpleList As Silos.Client_SimpleList.API
    Private _clientAsset As Silos.ClientAsset.API
    Private _clientAsset_TorviNo_ImportCount As Silos.ClientAsset_TorviNo_ImportCount.API
    Private _clientAsset_ValbeTro_ImportCount As Silos.ClientAsset_ValbeTro_ImportCount.API
    Private _clientAsset_SummaryList As Silos.ClientAsset_SummaryList.API
    Private _clientAssetImport_TorviNo_Commit As Silos.ClientAssetImport_TorviNo_Commit.API
    Private _clientAssetImport_TorviNo_Delete As Silos.ClientAssetImport_TorviNo_Delete.API
    Private _clientAssetImport_TorviNo_DeleteInvalid As Silos.ClientAssetImport_TorviNo_DeleteInvalid.API
    Private _clientAssetImport_TorviNo_InvalidImport As Silos.ClientAssetImport_TorviNo_InvalidImport.API
    Private _clientAssetImport_TorviNo_Validate As Silos.ClientAssetImport_TorviNo_Validate.API
    Private _clientAssetImport_TorviNo_ValidImport As Silos.ClientAssetImport_TorviNo_ValidImport.API
    Private _clientAssetImport_ValbeTro_Commit As Silos.ClientAssetImport_ValbeTro_Commit.API
    Private _clientAssetImport_ValbeTro_Delete As Silos.ClientAssetImport_ValbeTro_Delete.API
    Private _clientAssetImport_ValbeTro_Validate As Silos.ClientAssetImport_ValbeTro_Validate.API
    Private _clientAssetModel As Silos.ClientAssetModel.API
    Private _clientAssetType As Silos.ClientAssetType.API
    Private _clientAssetType_List As Silos.ClientAssetType_List.API
    Private _clientBadgeLabel As Silos.ClientBadgeLabel.API
    Private _clientInvoice As Silos.ClientInvoice.API
    Private _clientInvoice_AddInvoiceGroup As Silos.ClientInvoice_AddInvoiceGroup.API
    Private _clientInvoice_AddManual As Silos.ClientInvoice_AddManual.API
    Private _clientInvoice_AddSeparate As Silos.ClientInvoice_AddSeparate.API
    Private _clientInvoice_CalcTotals As Silos.ClientInvoice_CalcTotals.API
    Private _clientInvoice_EmailList As Silos.ClientInvoice_EmailList.API
    Private _clientInvoice_InvoiceSent As Silos.ClientInvoice_InvoiceSent.API
    Private _clientInvoice_InvoiceWebList As Silos.ClientInvoice_InvoiceWebList.API
    Private _clientInvoice_List As Silos.ClientInvoice_List.API
    Private _clientInvoice_Refresh As Silos.ClientInvoice_Refresh.API
    Private _clientInvoice_Search As Silos.ClientInvoice_Search.API
    Private _clientInvoice_StatementApproved As Silos.ClientInvoice_StatementApproved.API
    Private _clientInvoice_StatementCancelled As Silos.ClientInvoice_StatementCancelled.API
    Private _clientInvoice_StatementConfirmed As Silos.ClientInvoice_StatementConfirmed.API
    Private _clientInvoice_StatementWebList As Silos.ClientInvoice_StatementWebList.API
    Private _clientInvoice_Web As Silos.ClientInvoice_Web.API
    Private _clientInvoiceCreditLine As Silos.ClientInvoiceCreditLine.API
    Private _clientInvoiceCreditLine_List As Silos.ClientInvoiceCreditLine_List.API
    Private _clientInvoiceDebitLine As Silos.ClientInvoiceDebitLine.API
    Private _clientInvoiceDebitLine_List As Silos.ClientInvoiceDebitLine_List.API
    Private _clientInvoiceEmail As Silos.ClientInvoiceEmail.API
    Private _clientInvoiceFile As Silos.ClientInvoiceFile.API
    Private _clientInvoiceFile_WebList As Silos.ClientInvoiceFile_WebList.API
    Private _clientInvoiceGroup As Silos.ClientInvoiceGroup.API
    Private _clientInvoiceGroupType As Silos.ClientInvoiceGroupType.API
    Private _clientInvoiceJournal As Silos.ClientInvoiceJournal.API
    Private _clientInvoiceLine As Silos.ClientInvoiceLine.API
    Private _clientInvoiceLine_AssetActivity As Silos.ClientInvoiceLine_AssetActivity.API
    Private _clientInvoiceLine_AssetStorage As Silos.ClientInvoiceLine_AssetStorage.API
    Private _clientInvoiceLine_CalcAssetStorageRefresh As Silos.ClientInvoiceLine_CalcAssetStorageRefresh.API
    Private _clientInvoiceLine_ClientPriceRefresh As Silos.ClientInvoiceLine_ClientPriceRefresh.API
    Private _clientInvoiceLine_CostPlusTransport As Silos.ClientInvoiceLine_CostPlusTransport.API
    Private _clientInvoiceLine_ExportList As Silos.ClientInvoiceLine_ExportList.API
    Private _clientInvoiceLine_MonthlyFee As Silos.ClientInvoiceLine_MonthlyFee.API
    Private _clientInvoiceLine_PalletStorage As Silos.ClientInvoiceLine_PalletStorage.API
    Private _clientInvoiceLine_Refresh As Silos.ClientInvoiceLine_Refresh.API
    Private _clientInvoiceLine_ReportList As Silos.ClientInvoiceLine_ReportList.API
    Private _clientInvoiceLine_Summary As Silos.ClientInvoiceLine_Summary.API
    Private _clientInvoiceLine_TonneDestroyed As Silos.ClientInvoiceLine_TonneDestroyed.API
    Private _clientInvoiceLineType_GridList As Silos.ClientInvoiceLineType_GridList.API
    Private _clientInvoiceLineType_IsSelected As Silos.ClientInvoiceLineType_IsSelected.API
    Private _clientInvoiceNominalBreakdown As Silos.ClientInvoiceNominalBreakdown.API
    Private _clientInvoiceNominalBreakdown_Refresh As Silos.ClientInvoiceNominalBreakdown_Refresh.API
    Private _clientInvoiceQuery As Silos.ClientInvoiceQuery.API
    Private _clientInvoiceQuery_List As Silos.ClientInvoiceQuery_List.API
    Private _clientInvoiceQueryFile As Silos.ClientInvoiceQueryFile.API
    Private _clientInvoiceStatus As Silos.ClientInvoiceStatus.API
    Private _clientInvoiceSummaryLine As Silos.ClientInvoiceSummaryLine.API
    Private _clientInvoiceSummaryLine_FullList As Silos.ClientInvoiceSummaryLine_FullList.API
    Private _clientInvoiceSummaryLine_PendingList As Silos.ClientInvoiceSummaryLine_PendingList.API
    Private _clientInvoiceSummaryLine_SimpleList As Silos.ClientInvoiceSummaryLine_SimpleList.API
    Private _clientPrice As Silos.ClientPrice.API
    Private _clientPrice_List As Silos.ClientPrice_List.API
    Private _clientPrice_SimpleList As Silos.ClientPrice_SimpleList.API
    Private _clientPriceItem As Silos.ClientPriceItem.API
    Private _clientPriceItem_FuturePriceCount As Silos.ClientPriceItem_FuturePriceCount.API
    Private _clientPriceItem_Increment As Silos.ClientPriceItem_Increment.API
    Private _clientPriceReview As Silos.ClientPriceReview.API
    Private _clientPriceReview_FullList As Silos.ClientPriceReview_FullList.API
    Private _clientPriceReview_List As Silos.ClientPriceReview_List.API
    Private _clientPriceReviewStatus As Silos.ClientPriceReviewStatus.API
    Private _clientSIMIMEI As Silos.ClientSIMIMEI.API
    Private _clientSIMIMEI_Commit As Silos.ClientSIMIMEI_Commit.API
    Private _clientSIMIMEI_InvalidImport As Silos.ClientSIMIMEI_InvalidImport.API
    Private _clientSIMIMEI_ValidImport As Silos.ClientSIMIMEI_ValidImport.API
    Private _clientSIMIMEIImport_Delete As Silos.ClientSIMIMEIImport_Delete.API
    Private _clientSIMIMEIImport_DeleteInvalid As Silos.ClientSIMIMEIImport_DeleteInvalid.API
    Private _clientSIMIMEIImport_Validate As Silos.ClientSIMIMEIImport_Validate.API
    Private _clientType As Silos.ClientType.API
    Private _clientTypeItem_GridList As Silos.ClientTypeItem_GridList.API
    Private _clientTypeItem_IsSelected As Silos.ClientTypeItem_IsSelected.API
    Private _config As Silos.Config.API
    Private _config_AssetEventFromDateTime As Silos.Config_AssetEventFromDateTime.API
    Private _config_AssetEventToDateTime As Silos.Config_AssetEventToDateTime.API
    Private _config_AzureLevelElevatedDateTime As Silos.Config_AzureLevelElevatedDateTime.API
    Private _config_ClearSecurityRefresh As Silos.Config_ClearSecurityRefresh.API
    Private _config_ConveyorMode As Silos.Config_ConveyorMode.API
    Private _config_ConveyorModeID As Silos.Config_ConveyorModeID.API
    Private _config_ConveyorWebDetails As Silos.Config_ConveyorWebDetails.API
    Private _config_Deployment As Silos.Config_Deployment.API
    Private _config_IsSecurityRefresh As Silos.Config_IsSecurityRefresh.API
    Private _config_IsWebsiteActionNotification As Silos.Config_IsWebsiteActionNotification.API
    Private _config_MainStatus As Silos.Config_MainStatus.API
    Private _config_ReportText As Silos.Config_ReportText.API
    Private _config_ReSetIsDeploymentInProgress As Silos.Config_ReSetIsDeploymentInProgress.API
    Private _config_ReSetIsFullValbeTroClientAssetImport As Silos.Config_ReSetIsFullValbeTroClientAssetImport.API
    Private _config_SetIsDeploymentInProgress As Silos.Config_SetIsDeploymentInProgress.API
    Private _config_SetIsFullValbeTroClientAssetImport As Silos.Config_SetIsFullValbeTroClientAssetImport.API
    Private _config_SMSAlertRecipientList As Silos.Config_SMSAlertRecipientList.API
    Private _config_UpdateScript As Silos.Config_UpdateScript.API
    Private _config_WebStatus As Silos.Config_WebStatus.API
    Private _consignmentClient_RepatAssetDecisionInProgress As Silos.ConsignmentClient_RepatAssetDecisionInProgress.API
    Private _contact As Silos.Contact.API
    Private _contact_InvoiceRecipientList As Silos.Contact_InvoiceRecipientList.API
    Private _contact_List As Silos.Contact_List.API
    Private _contact_RepatAssetAllOwnerRecipientList As Silos.Contact_RepatAssetAllOwnerRecipientList.API
    Private _contact_SimpleList As Silos.Contact_SimpleList.API
    Private _contact_StatementApprovalContactList As Silos.Contact_StatementApprovalContactList.API
    Private _conveyorAsset As Silos.ConveyorAsset.API
    Private _conveyorAsset_List As Silos.ConveyorAsset_List.API
    Private _conveyorLane As Silos.ConveyorLane.API
    Private _conveyorLane_ByAssetSerialNo As Silos.ConveyorLane_ByAssetSerialNo.API
    Private _conveyorLane_List As Silos.ConveyorLane_List.API
    Private _conveyorLaneOwnerClient As Silos.ConveyorLaneOwnerClient.API
    Private _conveyorMode As Silos.ConveyorMode.API
    Private _conveyorOutput As Silos.ConveyorOutput.API
    Private _conveyorOutput_ByStockCageStockLocationID As Silos.ConveyorOutput_ByStockCageStockLocationID.API
    Private _conveyorOutput_Refresh As Silos.ConveyorOutput_Refresh.API
    Private _conveyorOutput_StockCageStockLocationName As Silos.ConveyorOutput_StockCageStockLocationName.API
    Private _conveyorStatus As Silos.ConveyorStatus.API
    Private _currentVersion As Silos.CurrentVersion.API
    Private _databaseBackup As Silos.DatabaseBackup.API
    Private _dayOfWeek As Silos.DayOfWeek.API
    Private _dBMenuSection As Silos.DBMenuSection.API
    Private _dBProcData As Silos.DBProcData.API
    Private _dBSchedule As Silos.DBSchedule.API
    Private _dBSchedule_Cancel As Silos.DBSchedule_Cancel.API
    Private _dBSchedule_Immediate As Silos.DBSchedule_Immediate.API
    Private _dBScheduleJob As Silos.DBScheduleJob.API
    Private _dBScheduleJob_ClearBlockedUntilDateTime As Silos.DBScheduleJob_ClearBlockedUntilDateTime.API
    Private _dBScheduleJob_IsBlackOutTime As Silos.DBScheduleJob_IsBlackOutTime.API
    Private _dBScheduleJob_Reset As Silos.DBScheduleJob_Reset.API
    Private _dBScheduleJob_TaskList As Silos.DBScheduleJob_TaskList.API
    Private _dBScheduleJobTable As Silos.DBScheduleJobTable.API
    Private _dBScheduler As Silos.DBScheduler.API
    Private _dBScheduler_List As Silos.DBScheduler_List.API
    Private _dBSecurityGroup As Silos.DBSecurityGroup.API
    Private _dBUser As Silos.DBUser.API
    Private _dBUser_AdminPasswordResetRequest As Silos.DBUser_AdminPasswordResetRequest.API
    Private _dBUser_ByUserName As Silos.DBUser_ByUserName.API
    Private _dBUser_CheckPassword As Silos.DBUser_CheckPassword.API
    Private _dBUser_ClearPasswordReset As Silos.DBUser_ClearPasswordReset.API
    Private _dBUser_DALSecurity As Silos.DBUser_DALSecurity.API
    Private _dBUser_DeleteIsNotVerified As Silos.DBUser_DeleteIsNotVerified.API
    Private _dBUser_ForcedLogOut As Silos.DBUser_ForcedLogOut.API
    Private _dBUser_ForcedLogOutDateTime As Silos.DBUser_ForcedLogOutDateTime.API
    Private _dBUser_IsAllPasswordResetEmailPending As Silos.DBUser_IsAllPasswordResetEmailPending.API
    Private _dBUser_IsTwoFactorAuthenticatorEmailPending As Silos.DBUser_IsTwoFactorAuthenticatorEmailPending.API
    Private _dBUser_IsVerifyEmailPending As Silos.DBUser_IsVerifyEmailPending.API
    Private _dBUser_List As Silos.DBUser_List.API
    Private _dBUser_Options As Silos.DBUser_Options.API
    Private _dBUser_PasswordResetEmailSent As Silos.DBUser_PasswordResetEmailSent.API
    Private _dBUser_PasswordResetRequest As Silos.DBUser_PasswordResetRequest.API
    Private _dBUser_PasswordResetRequestAll As Silos.DBUser_PasswordResetRequestAll.API
    Private _dBUser_SimpleList As Silos.DBUser_SimpleList.API
    Private _dBUser_SqlLoginAgentPassword As Silos.DBUser_SqlLoginAgentPassword.API
    Private _dBUser_SQLServerList As Silos.DBUser_SQLServerList.API
    Private _dBUser_TwoFactorAccessCode As Silos.DBUser_TwoFactorAccessCode.API
    Private _dBUser_TwoFactorAccessCodeRequest As Silos.DBUser_TwoFactorAccessCodeRequest.API
    Private _dBUser_TwoFactorAuthenticatorEmailSent As Silos.DBUser_TwoFactorAuthenticatorEmailSent.API
    Private _dBUser_TwoFactorAuthenticatorRequest As Silos.DBUser_TwoFactorAuthenticatorRequest.API
    Private _dBUser_Unauthorised As Silos.DBUser_Unauthorised.API
    Private _dBUser_ValidateCode As Silos.DBUser_ValidateCode.API
    Private _dBUser_Verified As Silos.DBUser_Verified.API
    Private _dBUser_VerifyEmailSent As Silos.DBUser_VerifyEmailSent.API
    Private _dBUser_VerifyRequest As Silos.DBUser_VerifyRequest.API
    Private _dBUserPassword As Silos.DBUserPassword.API
    Private _dBUserPassword_IsCurrent As Silos.DBUserPassword_IsCurrent.API
    Private _dBUserPermission As Silos.DBUserPermission.API
    Private _dBUserRole As Silos.DBUserRole.API
    Private _dBUserRole_InvalidSQLRole As Silos.DBUserRole_InvalidSQLRole.API
    Private _dBUserRole_MissingSQLRole As Silos.DBUserRole_MissingSQLRole.API
    Private _dBUserRole_SimpleList As Silos.DBUserRole_SimpleList.API
    Private _dBUserRoleSecurity As Silos.DBUserRoleSecurity.API
    Private _dBUserRoleSecurity_IsFullAccess As Silos.DBUserRoleSecurity_IsFullAccess.API
    Private _dBUserRoleSecurity_List As Silos.DBUserRoleSecurity_List.API
    Private _dBUserRoleSecurity_Refresh As Silos.DBUserRoleSecurity_Refresh.API
    Private _dBWebCacheExpiry As Silos.DBWebCacheExpiry.API
    Private _debitCreditInvoiceLineType As Silos.DebitCreditInvoiceLineType.API
    Private _debitCreditInvoiceLineType_List As Silos.DebitCreditInvoiceLineType_List.API
    Private _debitCreditInvoiceLineType_SimpleList As Silos.DebitCreditInvoiceLineType_SimpleList.API
    Private _debitCreditInvoiceLineType_SortOrder As Silos.DebitCreditInvoiceLineType_SortOrder.API
    Private _destructionApproval_Commit As Silos.DestructionApproval_Commit.API
    Private _destructionApproval_InvalidImport As Silos.DestructionApproval_InvalidImport.API
    Private _destructionApproval_ValidImport As Silos.DestructionApproval_ValidImport.API
    Private _destructionApprovalImport_Delete As Silos.DestructionApprovalImport_Delete.API
    Private _destructionApprovalImport_DeleteInvalid As Silos.DestructionApprovalImport_DeleteInvalid.API
    Private _destructionApprovalImport_Validate As Silos.DestructionApprovalImport_Validate.API
    Private _destructionCertificate As Silos.DestructionCertificate.API
    Private _destructionCertificate_AssetList As Silos.DestructionCertificate_AssetList.API
    Private _destructionCertificate_FileRef As Silos.DestructionCertificate_FileRef.API
    Private _destructionCertificate_Generate As Silos.DestructionCertificate_Generate.API
    Private _destructionCertificate_List As Silos.DestructionCertificate_List.API
    Private _destructionCertificate_Sign As Silos.DestructionCertificate_Sign.API
    Private _destructionCertificate_WebList As Silos.DestructionCertificate_WebList.API
    Private _destructionCertificateStatus As Silos.DestructionCertificateStatus.API
    Private _destructionPermit As Silos.DestructionPermit.API
    Private _dispatchApprovedStatus As Silos.DispatchApprovedStatus.API
    Private _dispatchLoad As Silos.DispatchLoad.API
    Private _dispatchLoad_Cancel As Silos.DispatchLoad_Cancel.API
    Private _dispatchLoad_Dispatch As Silos.DispatchLoad_Dispatch.API
    Private _dispatchLoad_List As Silos.DispatchLoad_List.API
    Private _dispatchLoad_SimpleList As Silos.DispatchLoad_SimpleList.API
    Private _dispatchLoadOrder As Silos.DispatchLoadOrder.API
    Private _dispatchLoadStatus As Silos.DispatchLoadStatus.API
    Private _dispatchOrder As Silos.DispatchOrder.API
    Private _dispatchOrder_AvailableToProcess As Silos.DispatchOrder_AvailableToProcess.API
    Private _dispatchOrder_ByDispatchLoadID As Silos.DispatchOrder_ByDispatchLoadID.API
    Private _dispatchOrder_CalcTotals As Silos.DispatchOrder_CalcTotals.API
    Private _dispatchOrder_Cancel As Silos.DispatchOrder_Cancel.API
    Private _dispatchOrder_Complete As Silos.DispatchOrder_Complete.API
    Private _dispatchOrder_DispatchList As Silos.DispatchOrder_DispatchList.API
    Private _dispatchOrder_InvalidImport As Silos.DispatchOrder_InvalidImport.API
    Private _dispatchOrder_IsUpdated As Silos.DispatchOrder_IsUpdated.API
    Private _dispatchOrder_List As Silos.DispatchOrder_List.API
    Private _dispatchOrder_SimpleList As Silos.DispatchOrder_SimpleList.API
    Private _dispatchOrder_StockCageValidate As Silos.DispatchOrder_StockCageValidate.API
    Private _dispatchOrder_ValidImport As Silos.DispatchOrder_ValidImport.API
    Private _dispatchOrderAssetType As Silos.DispatchOrderAssetType.API
    Private _dispatchOrderAssetType_List As Silos.DispatchOrderAssetType_List.API
    Private _dispatchOrderFile As Silos.DispatchOrderFile.API
    Private _dispatchOrderImport_Commit As Silos.DispatchOrderImport_Commit.API
    Private _dispatchOrderImport_Delete As Silos.DispatchOrderImport_Delete.API
    Private _dispatchOrderImport_DeleteInvalid As Silos.DispatchOrderImport_DeleteInvalid.API
    Private _dispatchOrderImport_Validate As Silos.DispatchOrderImport_Validate.API
    Private _dispatchOrderPriority As Silos.DispatchOrderPriority.API
    Private _dispatchOrderStatus As Silos.DispatchOrderStatus.API
    Private _dispatchOrderStockLocation_LayerList As Silos.DispatchOrderStockLocation_LayerList.API
    Private _dispatchOrderStockLocation_List As Silos.DispatchOrderStockLocation_List.API
    Private _dispatchOrderStockLocation_StockCageFullList As Silos.DispatchOrderStockLocation_StockCageFullList.API
    Private _dispatchOrderStockLocation_StockCageList As Silos.DispatchOrderStockLocation_StockCageList.API
    Private _dispatchOrderType As Silos.DispatchOrderType.API
    Private _dropAllFunctions As Silos.DropAllFunctions.API
    Private _errorLog As Silos.ErrorLog.API
    Private _errorLog_Overnight As Silos.ErrorLog_Overnight.API
    Private _errorLog_Retry As Silos.ErrorLog_Retry.API
    Private _errorLog_SQLTimeoutAlertText As Silos.ErrorLog_SQLTimeoutAlertText.API
    Private _errorLog_SQLTimeoutList As Silos.ErrorLog_SQLTimeoutList.API
    Private _errorLog_Summary As Silos.ErrorLog_Summary.API
    Private _errorType As Silos.ErrorType.API
    Private _eventLog As Silos.EventLog.API
    Private _eventLog_AutoComplete As Silos.EventLog_AutoComplete.API
    Private _eventLog_Complete As Silos.EventLog_Complete.API
    Private _eventLog_DeploymentList As Silos.EventLog_DeploymentList.API
    Private _eventLog_InProgressList As Silos.EventLog_InProgressList.API
    Private _eventLog_List As Silos.EventLog_List.API
    Private _eventLog_Notes As Silos.EventLog_Notes.API
    Private _eventLog_Overnight As Silos.EventLog_Overnight.API
    Private _eventStatus As Silos.EventStatus.API
    Private _failureCategory As Silos.FailureCategory.API
    Private _failureCategory_ByServiceItem As Silos.FailureCategory_ByServiceItem.API
    Private _failureCategory_List As Silos.FailureCategory_List.API
    Private _failureType As Silos.FailureType.API
    Private _fileRef As Silos.FileRef.API
    Private _fileRef_FileStorageList As Silos.FileRef_FileStorageList.API
    Private _fileRef_OrphanList As Silos.FileRef_OrphanList.API
    Private _foreignAsset_ConsignmentRecipientList As Silos.ForeignAsset_ConsignmentRecipientList.API
    Private _foreignAsset_OriginatorRecipientList As Silos.ForeignAsset_OriginatorRecipientList.API
    Private _foreignAssetAction_Commit As Silos.ForeignAssetAction_Commit.API
    Private _foreignAssetAction_InvalidImport As Silos.ForeignAssetAction_InvalidImport.API
    Private _foreignAssetAction_ValidImport As Silos.ForeignAssetAction_ValidImport.API
    Private _foreignAssetActionImport_Delete As Silos.ForeignAssetActionImport_Delete.API
    Private _foreignAssetActionImport_DeleteInvalid As Silos.ForeignAssetActionImport_DeleteInvalid.API
    Private _foreignAssetActionImport_Validate As Silos.ForeignAssetActionImport_Validate.API
    Private _foreignAssetDecision As Silos.ForeignAssetDecision.API
    Private _foreignAssetStatus As Silos.ForeignAssetStatus.API
    Private _haulier As Silos.Haulier.API
    Private _haulier_ByDispatchLoadTypeID As Silos.Haulier_ByDispatchLoadTypeID.API
    Private _haulier_BySalesOrderLoadTypeID As Silos.Haulier_BySalesOrderLoadTypeID.API
    Private _haulierType As Silos.HaulierType.API
    Private _hazardGroup As Silos.HazardGroup.API
    Private _hourOfDay As Silos.HourOfDay.API
    Private _importStatus As Silos.ImportStatus.API
    Private _invoiceFrequency As Silos.InvoiceFrequency.API
    Private _invoiceLineType As Silos.InvoiceLineType.API
    Private _invoiceLineType_List As Silos.InvoiceLineType_List.API
    Private _invoiceLineType_SimpleList As Silos.InvoiceLineType_SimpleList.API
    Private _invoiceType As Silos.InvoiceType.API
    Private _loadType As Silos.LoadType.API
    Private _localDateTime As Silos.LocalDateTime.API
    Private _location As Silos.Location.API
    Private _login As Silos.Login.API
    Private _loginSession As Silos.LoginSession.API
    Private _loginSession_Overnight As Silos.LoginSession_Overnight.API
    Private _manufacturer As Silos.Manufacturer.API
    Private _manufacturer_ByAssetModel As Silos.Manufacturer_ByAssetModel.API
    Private _manufacturer_ByModelGroupOrAssetModel As Silos.Manufacturer_ByModelGroupOrAssetModel.API
    Private _manufacturer_InclUnknown As Silos.Manufacturer_InclUnknown.API
    Private _manufacturerModel As Silos.ManufacturerModel.API
    Private _manufactureYear As Silos.ManufactureYear.API
    Private _modelGroup As Silos.ModelGroup.API
    Private _modelGroup_SimpleList As Silos.ModelGroup_SimpleList.API
    Private _modelGroupItem As Silos.ModelGroupItem.API
    Private _movement_AssetList As Silos.Movement_AssetList.API
    Private _movement_CheckInMovedFromConveyorList As Silos.Movement_CheckInMovedFromConveyorList.API
    Private _movement_CheckInMovedFromConveyorWebList As Silos.Movement_CheckInMovedFromConveyorWebList.API
    Private _movement_DispatchOrderProcessedList As Silos.Movement_DispatchOrderProcessedList.API
    Private _movement_DispatchOrderProcessedWebList As Silos.Movement_DispatchOrderProcessedWebList.API
    Private _movement_DispatchPalletList As Silos.Movement_DispatchPalletList.API
    Private _movement_List As Silos.Movement_List.API
    Private _movement_ReportList As Silos.Movement_ReportList.API
    Private _movement_StockCageAssetList As Silos.Movement_StockCageAssetList.API
    Private _movement_StocktakeList As Silos.Movement_StocktakeList.API
    Private _movementType_SimpleList As Silos.MovementType_SimpleList.API
    Private _nominalCode As Silos.NominalCode.API
    Private _overnight As Silos.Overnight.API
    Private _permissions As Silos.Permissions.API
    Private _permissions_Web As Silos.Permissions_Web.API
    Private _permissionType As Silos.PermissionType.API
    Private _pickList As Silos.PickList.API
    Private _pickList_Abort As Silos.PickList_Abort.API
    Private _pickList_Cancel As Silos.PickList_Cancel.API
    Private _pickList_Complete As Silos.PickList_Complete.API
    Private _pickList_Confirm As Silos.PickList_Confirm.API
    Private _pickList_List As Silos.PickList_List.API
    Private _pickListItem As Silos.PickListItem.API
    Private _pickListItem_Abort As Silos.PickListItem_Abort.API
    Private _pickListItem_DispatchOrderStockLocation As Silos.PickListItem_DispatchOrderStockLocation.API
    Private _pickListItem_List As Silos.PickListItem_List.API
    Private _pickListItem_Missing As Silos.PickListItem_Missing.API
    Private _pickListItem_Received As Silos.PickListItem_Received.API
    Private _pickListItemStatus As Silos.PickListItemStatus.API
    Private _pickListStatus As Silos.PickListStatus.API
    Private _refreshIndexes As Silos.RefreshIndexes.API
    Private _refreshViews As Silos.RefreshViews.API
    Private _remoteServer As Silos.RemoteServer.API
    Private _remoteServer_UpdateScript As Silos.RemoteServer_UpdateScript.API
    Private _remoteServerType As Silos.RemoteServerType.API
    Private _repatAsset_SuggestedOwnerRecipientList As Silos.RepatAsset_SuggestedOwnerRecipientList.API
    Private _repatAssetAction As Silos.RepatAssetAction.API
    Private _repatAssetAction_Commit As Silos.RepatAssetAction_Commit.API
    Private _repatAssetAction_InvalidImport As Silos.RepatAssetAction_InvalidImport.API
    Private _repatAssetAction_List As Silos.RepatAssetAction_List.API
    Private _repatAssetAction_ValidImport As Silos.RepatAssetAction_ValidImport.API
    Private _repatAssetActionFile As Silos.RepatAssetActionFile.API
    Private _repatAssetActionImport_Delete As Silos.RepatAssetActionImport_Delete.API
    Private _repatAssetActionImport_DeleteInvalid As Silos.RepatAssetActionImport_DeleteInvalid.API
    Private _repatAssetActionImport_Validate As Silos.RepatAssetActionImport_Validate.API
    Private _repatAssetAllOwner_RecipientList As Silos.RepatAssetAllOwner_RecipientList.API
    Private _repatAssetDecision As Silos.RepatAssetDecision.API
    Private _repatAssetStatus As Silos.RepatAssetStatus.API
    Private _reportFile As Silos.ReportFile.API
    Private _reportFile_FileRefID As Silos.ReportFile_FileRefID.API
    Private _reportFile_IsActive As Silos.ReportFile_IsActive.API
    Private _reportFile_Pending As Silos.ReportFile_Pending.API
    Private _reportFile_Refresh As Silos.ReportFile_Refresh.API
    Private _reportType As Silos.ReportType.API
    Private _returnReason As Silos.ReturnReason.API
    Private _revokeAndGrant As Silos.RevokeAndGrant.API
    Private _rowSecurity As Silos.RowSecurity.API
    Private _salesOrder As Silos.SalesOrder.API
    Private _salesOrder_Add As Silos.SalesOrder_Add.API
    Private _salesOrder_CalcTotals As Silos.SalesOrder_CalcTotals.API
    Private _salesOrder_Cancel As Silos.SalesOrder_Cancel.API
    Private _salesOrder_CheckIn As Silos.SalesOrder_CheckIn.API
    Private _salesOrder_Confirm As Silos.SalesOrder_Confirm.API
    Private _salesOrder_ConsignmentRecipientList As Silos.SalesOrder_ConsignmentRecipientList.API
    Private _salesOrder_Delivery As Silos.SalesOrder_Delivery.API
    Private _salesOrder_DisposalReportSent As Silos.SalesOrder_DisposalReportSent.API
    Private _salesOrder_List As Silos.SalesOrder_List.API
    Private _salesOrder_OriginatorRecipientList As Silos.SalesOrder_OriginatorRecipientList.API
    Private _salesOrder_Overnight As Silos.SalesOrder_Overnight.API
    Private _salesOrder_Refresh As Silos.SalesOrder_Refresh.API
    Private _salesOrder_RepatriationReportSent As Silos.SalesOrder_RepatriationReportSent.API
    Private _salesOrder_Report As Silos.SalesOrder_Report.API
    Private _salesOrder_SalesOrderLoadID As Silos.SalesOrder_SalesOrderLoadID.API
    Private _salesOrder_SalesOrderLoadList As Silos.SalesOrder_SalesOrderLoadList.API
    Private _salesOrder_Search As Silos.SalesOrder_Search.API
    Private _salesOrder_TriageConsignmentReportSent As Silos.SalesOrder_TriageConsignmentReportSent.API
    Private _salesOrder_TriageOriginatorReportSent As Silos.SalesOrder_TriageOriginatorReportSent.API
    Private _salesOrderAssetType As Silos.SalesOrderAssetType.API
    Private _salesOrderAssetType_List As Silos.SalesOrderAssetType_List.API
    Private _salesOrderFile As Silos.SalesOrderFile.API
    Private _salesOrderLine As Silos.SalesOrderLine.API
    Private _salesOrderLine_AdditionalAsset_ReportList As Silos.SalesOrderLine_AdditionalAsset_ReportList.API
    Private _salesOrderLine_ApproveAllForDestruction As Silos.SalesOrderLine_ApproveAllForDestruction.API
    Private _salesOrderLine_ApproveAllForDispatch As Silos.SalesOrderLine_ApproveAllForDispatch.API
    Private _salesOrderLine_ApproveDispatch As Silos.SalesOrderLine_ApproveDispatch.API
    Private _salesOrderLine_AssetMatchTypeID As Silos.SalesOrderLine_AssetMatchTypeID.API
    Private _salesOrderLine_AssetReportStatusID As Silos.SalesOrderLine_AssetReportStatusID.API
    Private _salesOrderLine_AssetSerialNo As Silos.SalesOrderLine_AssetSerialNo.API
    Private _salesOrderLine_AssetSerialNoList As Silos.SalesOrderLine_AssetSerialNoList.API
    Private _salesOrderLine_AssetServiceItem As Silos.SalesOrderLine_AssetServiceItem.API
    Private _salesOrderLine_AssetServiceItemCalcTotals As Silos.SalesOrderLine_AssetServiceItemCalcTotals.API
    Private _salesOrderLine_AuditTrail As Silos.SalesOrderLine_AuditTrail.API
    Private _salesOrderLine_ByAssetID As Silos.SalesOrderLine_ByAssetID.API
    Private _salesOrderLine_ByDispatchLoadID As Silos.SalesOrderLine_ByDispatchLoadID.API
    Private _salesOrderLine_ByDispatchOrderID As Silos.SalesOrderLine_ByDispatchOrderID.API
    Private _salesOrderLine_CalcSuggestedServiceContractID As Silos.SalesOrderLine_CalcSuggestedServiceContractID.API
    Private _salesOrderLine_CalcTotals As Silos.SalesOrderLine_CalcTotals.API
    Private _salesOrderLine_CheckedInList As Silos.SalesOrderLine_CheckedInList.API
    Private _salesOrderLine_CheckedInRefresh As Silos.SalesOrderLine_CheckedInRefresh.API
    Private _salesOrderLine_CheckedInWebList As Silos.SalesOrderLine_CheckedInWebList.API
    Private _salesOrderLine_CheckIn As Silos.SalesOrderLine_CheckIn.API
    Private _salesOrderLine_CheckInChangeList As Silos.SalesOrderLine_CheckInChangeList.API
    Private _salesOrderLine_CheckInEditor As Silos.SalesOrderLine_CheckInEditor.API
    Private _salesOrderLine_CheckInPhoto As Silos.SalesOrderLine_CheckInPhoto.API
    Private _salesOrderLine_ClearConveyor As Silos.SalesOrderLine_ClearConveyor.API
    Private _salesOrderLine_ClearLastForeignAssetDecisionByUID As Silos.SalesOrderLine_ClearLastForeignAssetDecisionByUID.API
    Private _salesOrderLine_ClearLastRepatAssetDecisionByUID As Silos.SalesOrderLine_ClearLastRepatAssetDecisionByUID.API
    Private _salesOrderLine_Commit As Silos.SalesOrderLine_Commit.API
    Private _salesOrderLine_ConveyorList As Silos.SalesOrderLine_ConveyorList.API
    Private _salesOrderLine_DeleteIncorrectCheckIn As Silos.SalesOrderLine_DeleteIncorrectCheckIn.API
    Private _salesOrderLine_Destroy As Silos.SalesOrderLine_Destroy.API
    Private _salesOrderLine_DestroyAll As Silos.SalesOrderLine_DestroyAll.API
    Private _salesOrderLine_Destroyed_ReportList As Silos.SalesOrderLine_Destroyed_ReportList.API
    Private _salesOrderLine_DestructionApprovalList As Silos.SalesOrderLine_DestructionApprovalList.API
    Private _salesOrderLine_DestructionApproved_ReportList As Silos.SalesOrderLine_DestructionApproved_ReportList.API
    Private _salesOrderLine_DestructionList As Silos.SalesOrderLine_DestructionList.API
    Private _salesOrderLine_DispatchApprovalList As Silos.SalesOrderLine_DispatchApprovalList.API
    Private _salesOrderLine_DispatchApproved_ReportList As Silos.SalesOrderLine_DispatchApproved_ReportList.API
    Private _salesOrderLine_Dispatched_ReportList As Silos.SalesOrderLine_Dispatched_ReportList.API
    Private _salesOrderLine_DispatchLayerStockLocationID As Silos.SalesOrderLine_DispatchLayerStockLocationID.API
    Private _salesOrderLine_DispatchPalletStockLocationID As Silos.SalesOrderLine_DispatchPalletStockLocationID.API
    Private _salesOrderLine_ExpectedAsset_ReportList As Silos.SalesOrderLine_ExpectedAsset_ReportList.API
    Private _salesOrderLine_FailedInWarranty_ReportList As Silos.SalesOrderLine_FailedInWarranty_ReportList.API
    Private _salesOrderLine_FailedNonWarranty_ReportList As Silos.SalesOrderLine_FailedNonWarranty_ReportList.API
    Private _salesOrderLine_FailedOutWarranty_ReportList As Silos.SalesOrderLine_FailedOutWarranty_ReportList.API
    Private _salesOrderLine_FailedUnknownWarranty_ReportList As Silos.SalesOrderLine_FailedUnknownWarranty_ReportList.API
    Private _salesOrderLine_ForeignAssetActionText As Silos.SalesOrderLine_ForeignAssetActionText.API
    Private _salesOrderLine_ForeignAssetConfirmedList As Silos.SalesOrderLine_ForeignAssetConfirmedList.API
    Private _salesOrderLine_ForeignAssetConfirmedSummaryList As Silos.SalesOrderLine_ForeignAssetConfirmedSummaryList.API
    Private _salesOrderLine_ForeignAssetConsignmentClientEmailSent As Silos.SalesOrderLine_ForeignAssetConsignmentClientEmailSent.API
    Private _salesOrderLine_ForeignAssetDecision As Silos.SalesOrderLine_ForeignAssetDecision.API
    Private _salesOrderLine_ForeignAssetDecisionInProgressList As Silos.SalesOrderLine_ForeignAssetDecisionInProgressList.API
    Private _salesOrderLine_ForeignAssetDecisionReviewList As Silos.SalesOrderLine_ForeignAssetDecisionReviewList.API
    Private _salesOrderLine_ForeignAssetDispatchDestructionList As Silos.SalesOrderLine_ForeignAssetDispatchDestructionList.API
    Private _salesOrderLine_ForeignAssetOriginatorClientEmailSent As Silos.SalesOrderLine_ForeignAssetOriginatorClientEmailSent.API
    Private _salesOrderLine_ForeignAssetPendingList As Silos.SalesOrderLine_ForeignAssetPendingList.API
    Private _salesOrderLine_ForeignAssetPendingSummaryList As Silos.SalesOrderLine_ForeignAssetPendingSummaryList.API
    Private _salesOrderLine_InvalidImport As Silos.SalesOrderLine_InvalidImport.API
    Private _salesOrderLine_InvalidServiceContractList As Silos.SalesOrderLine_InvalidServiceContractList.API
    Private _salesOrderLine_IsCheckedInServiceContractReq As Silos.SalesOrderLine_IsCheckedInServiceContractReq.API
    Private _salesOrderLine_IsCheckedInServiceContractReqSummary As Silos.SalesOrderLine_IsCheckedInServiceContractReqSummary.API
    Private _salesOrderLine_LastCheckedIn As Silos.SalesOrderLine_LastCheckedIn.API
    Private _salesOrderLine_List As Silos.SalesOrderLine_List.API
    Private _salesOrderLine_MissingFileRefID As Silos.SalesOrderLine_MissingFileRefID.API
    Private _salesOrderLine_MoreWorkReq As Silos.SalesOrderLine_MoreWorkReq.API
    Private _salesOrderLine_OperativeDestructionList As Silos.SalesOrderLine_OperativeDestructionList.API
    Private _salesOrderLine_OperativeProcessingCalc As Silos.SalesOrderLine_OperativeProcessingCalc.API
    Private _salesOrderLine_OperativeProcessingList As Silos.SalesOrderLine_OperativeProcessingList.API
    Private _salesOrderLine_OperativeProcessingRefresh As Silos.SalesOrderLine_OperativeProcessingRefresh.API
    Private _salesOrderLine_OperativeSummarySubTotalList As Silos.SalesOrderLine_OperativeSummarySubTotalList.API
    Private _salesOrderLine_OperativeSummaryTotalList As Silos.SalesOrderLine_OperativeSummaryTotalList.API
    Private _salesOrderLine_OriginalServiceContractID As Silos.SalesOrderLine_OriginalServiceContractID.API
    Private _salesOrderLine_OriginalServiceContractList As Silos.SalesOrderLine_OriginalServiceContractList.API
    Private _salesOrderLine_Overnight As Silos.SalesOrderLine_Overnight.API
    Private _salesOrderLine_ProcessingCheckedInList As Silos.SalesOrderLine_ProcessingCheckedInList.API
    Private _salesOrderLine_ProcessingCheckInPhotoList As Silos.SalesOrderLine_ProcessingCheckInPhotoList.API
    Private _salesOrderLine_ProcessingComplete_ReportList As Silos.SalesOrderLine_ProcessingComplete_ReportList.API
    Private _salesOrderLine_ProcessingDestructionList As Silos.SalesOrderLine_ProcessingDestructionList.API
    Private _salesOrderLine_ProcessingForeignAssetDecisionList As Silos.SalesOrderLine_ProcessingForeignAssetDecisionList.API
    Private _salesOrderLine_ProcessingList As Silos.SalesOrderLine_ProcessingList.API
    Private _salesOrderLine_ProcessingRefresh As Silos.SalesOrderLine_ProcessingRefresh.API
    Private _salesOrderLine_ProcessingSearch As Silos.SalesOrderLine_ProcessingSearch.API
    Private _salesOrderLine_ProcessingStocktakeAssetList As Silos.SalesOrderLine_ProcessingStocktakeAssetList.API
    Private _salesOrderLine_ProcessingSummaryList As Silos.SalesOrderLine_ProcessingSummaryList.API
    Private _salesOrderLine_QuarantineList As Silos.SalesOrderLine_QuarantineList.API
    Private _salesOrderLine_ReceivedAsset_ReportList As Silos.SalesOrderLine_ReceivedAsset_ReportList.API
    Private _salesOrderLine_RepatAllOwnerEmailList As Silos.SalesOrderLine_RepatAllOwnerEmailList.API
    Private _salesOrderLine_RepatAllOwnerEmailSent As Silos.SalesOrderLine_RepatAllOwnerEmailSent.API
    Private _salesOrderLine_RepatAssetActionList As Silos.SalesOrderLine_RepatAssetActionList.API
    Private _salesOrderLine_RepatAssetActionText As Silos.SalesOrderLine_RepatAssetActionText.API
    Private _salesOrderLine_RepatAssetDecision As Silos.SalesOrderLine_RepatAssetDecision.API
    Private _salesOrderLine_RepatAssetDecisionInProgressList As Silos.SalesOrderLine_RepatAssetDecisionInProgressList.API
    Private _salesOrderLine_RepatAssetDecisionReviewList As Silos.SalesOrderLine_RepatAssetDecisionReviewList.API
    Private _salesOrderLine_RepatAssetDispatchDestructionList As Silos.SalesOrderLine_RepatAssetDispatchDestructionList.API
    Private _salesOrderLine_RepatList As Silos.SalesOrderLine_RepatList.API
    Private _salesOrderLine_Repatriated_ReportList As Silos.SalesOrderLine_Repatriated_ReportList.API
    Private _salesOrderLine_RepatriationTransferList As Silos.SalesOrderLine_RepatriationTransferList.API
    Private _salesOrderLine_RepatSuggestedOwnerEmailSent As Silos.SalesOrderLine_RepatSuggestedOwnerEmailSent.API
    Private _salesOrderLine_RepatSummaryList As Silos.SalesOrderLine_RepatSummaryList.API
    Private _salesOrderLine_ReportList As Silos.SalesOrderLine_ReportList.API
    Private _salesOrderLine_SalesOrderLineInvoiceStatusID As Silos.SalesOrderLine_SalesOrderLineInvoiceStatusID.API
    Private _salesOrderLine_ServiceContractID As Silos.SalesOrderLine_ServiceContractID.API
    Private _salesOrderLine_ServiceContractTransferList As Silos.SalesOrderLine_ServiceContractTransferList.API
    Private _salesOrderLine_SimpleList As Silos.SalesOrderLine_SimpleList.API
    Private _salesOrderLine_StockLayerStockLocationEditor As Silos.SalesOrderLine_StockLayerStockLocationEditor.API
    Private _salesOrderLine_StockLayerStockLocationID As Silos.SalesOrderLine_StockLayerStockLocationID.API
    Private _salesOrderLine_Stored_ReportList As Silos.SalesOrderLine_Stored_ReportList.API
    Private _salesOrderLine_Summary_ReportList As Silos.SalesOrderLine_Summary_ReportList.API
    Private _salesOrderLine_TriageAsset_ReportList As Silos.SalesOrderLine_TriageAsset_ReportList.API
    Private _salesOrderLine_UndoApproveAllForDispatch As Silos.SalesOrderLine_UndoApproveAllForDispatch.API
    Private _salesOrderLine_UndoDestructionApproval As Silos.SalesOrderLine_UndoDestructionApproval.API
    Private _salesOrderLine_UndoDispatchApprovalList As Silos.SalesOrderLine_UndoDispatchApprovalList.API
    Private _salesOrderLine_UndoForeignAssetDecision As Silos.SalesOrderLine_UndoForeignAssetDecision.API
    Private _salesOrderLine_UndoIncorrectlyDestroyedAsset As Silos.SalesOrderLine_UndoIncorrectlyDestroyedAsset.API
    Private _salesOrderLine_UndoRepatAssetDecision As Silos.SalesOrderLine_UndoRepatAssetDecision.API
    Private _salesOrderLine_UpdateOwnerClient As Silos.SalesOrderLine_UpdateOwnerClient.API
    Private _salesOrderLine_UpdateServiceContract As Silos.SalesOrderLine_UpdateServiceContract.API
    Private _salesOrderLine_Validate As Silos.SalesOrderLine_Validate.API
    Private _salesOrderLine_ValidImport As Silos.SalesOrderLine_ValidImport.API
    Private _salesOrderLine_WebAuditTrail As Silos.SalesOrderLine_WebAuditTrail.API
    Private _salesOrderLineFile As Silos.SalesOrderLineFile.API
    Private _salesOrderLineFile_Import As Silos.SalesOrderLineFile_Import.API
    Private _salesOrderLineImport_Delete As Silos.SalesOrderLineImport_Delete.API
    Private _salesOrderLineImport_DeleteInvalid As Silos.SalesOrderLineImport_DeleteInvalid.API
    Private _salesOrderLineImport_Validate As Silos.SalesOrderLineImport_Validate.API
    Private _salesOrderLoad As Silos.SalesOrderLoad.API
    Private _salesOrderLoad_Cancel As Silos.SalesOrderLoad_Cancel.API
    Private _salesOrderLoad_List As Silos.SalesOrderLoad_List.API
    Private _salesOrderLoad_Search As Silos.SalesOrderLoad_Search.API
    Private _salesOrderLoadStatus As Silos.SalesOrderLoadStatus.API
    Private _salesOrderMode_Overnight As Silos.SalesOrderMode_Overnight.API
    Private _salesOrderMode_Update As Silos.SalesOrderMode_Update.API
    Private _salesOrderStatus As Silos.SalesOrderStatus.API
    Private _salesOrderTransferLine As Silos.SalesOrderTransferLine.API
    Private _salesOrderTransferLine_Add As Silos.SalesOrderTransferLine_Add.API
    Private _salesOrderTransferLine_AddAllRepatriation As Silos.SalesOrderTransferLine_AddAllRepatriation.API
    Private _salesOrderTransferLine_AddAllServiceContract As Silos.SalesOrderTransferLine_AddAllServiceContract.API
    Private _salesOrderTransferLine_Commit As Silos.SalesOrderTransferLine_Commit.API
    Private _salesOrderTransferLine_Delete As Silos.SalesOrderTransferLine_Delete.API
    Private _salesOrderTransferLine_InvalidImport As Silos.SalesOrderTransferLine_InvalidImport.API
    Private _salesOrderTransferLine_List As Silos.SalesOrderTransferLine_List.API
    Private _salesOrderTransferLine_ServiceContractID As Silos.SalesOrderTransferLine_ServiceContractID.API
    Private _salesOrderTransferLine_ValidImport As Silos.SalesOrderTransferLine_ValidImport.API
    Private _salesOrderTransferLineImport_Delete As Silos.SalesOrderTransferLineImport_Delete.API
    Private _salesOrderTransferLineImport_DeleteInvalid As Silos.SalesOrderTransferLineImport_DeleteInvalid.API
    Private _salesOrderTransferLineImport_Validate As Silos.SalesOrderTransferLineImport_Validate.API
    Private _salesOrderType As Silos.SalesOrderType.API
    Private _serverEdition As Silos.ServerEdition.API
    Private _serviceContract As Silos.ServiceContract.API
    Private _serviceContract_BySalesOrderID As Silos.ServiceContract_BySalesOrderID.API
    Private _serviceContract_CheckIn As Silos.ServiceContract_CheckIn.API
    Private _serviceContract_Confirm As Silos.ServiceContract_Confirm.API
    Private _serviceContract_List As Silos.ServiceContract_List.API
    Private _serviceContract_SimpleList As Silos.ServiceContract_SimpleList.API
    Private _serviceContract_UpdateAssetType As Silos.ServiceContract_UpdateAssetType.API
    Private _serviceContractAssignment As Silos.ServiceContractAssignment.API
    Private _serviceContractAssignment_List As Silos.ServiceContractAssignment_List.API
    Private _serviceContractFile As Silos.ServiceContractFile.API
    Private _serviceContractItem_Commit As Silos.ServiceContractItem_Commit.API
    Private _serviceContractItem_InvalidImport As Silos.ServiceContractItem_InvalidImport.API
    Private _serviceContractItem_List As Silos.ServiceContractItem_List.API
    Private _serviceContractItem_ValidImport As Silos.ServiceContractItem_ValidImport.API
    Private _serviceContractItemImport_Delete As Silos.ServiceContractItemImport_Delete.API
    Private _serviceContractItemImport_DeleteInvalid As Silos.ServiceContractItemImport_DeleteInvalid.API
    Private _serviceContractItemImport_Validate As Silos.ServiceContractItemImport_Validate.API
    Private _serviceContractModel As Silos.ServiceContractModel.API
    Private _serviceItem As Silos.ServiceItem.API
    Private _serviceItem_Copy As Silos.ServiceItem_Copy.API
    Private _serviceItem_List As Silos.ServiceItem_List.API
    Private _serviceItem_SortOrder As Silos.ServiceItem_SortOrder.API
    Private _serviceItemFailureCategory As Silos.ServiceItemFailureCategory.API
    Private _serviceItemFailureCategory_List As Silos.ServiceItemFailureCategory_List.API
    Private _serviceItemType As Silos.ServiceItemType.API
    Private _serviceType As Silos.ServiceType.API
    Private _serviceType_All As Silos.ServiceType_All.API
    Private _sIMIMEI_RecoveryList As Silos.SIMIMEI_RecoveryList.API
    Private _smartMeterGroup As Silos.SmartMeterGroup.API
    Private _sQLRoleMember_AddAll As Silos.SQLRoleMember_AddAll.API
    Private _sQLRoleMember_DropAll As Silos.SQLRoleMember_DropAll.API
    Private _sQLUser_Invalid As Silos.SQLUser_Invalid.API
    Private _sQLUser_Missing As Silos.SQLUser_Missing.API
    Private _stockLocation As Silos.StockLocation.API
    Private _stockLocation_AddDispatchPallet As Silos.StockLocation_AddDispatchPallet.API
    Private _stockLocation_AddStockCage As Silos.StockLocation_AddStockCage.API
    Private _stockLocation_AssignAllDispatchPalletDispatchLoadID As Silos.StockLocation_AssignAllDispatchPalletDispatchLoadID.API
    Private _stockLocation_AssignDispatchPalletDispatchLoadID As Silos.StockLocation_AssignDispatchPalletDispatchLoadID.API
    Private _stockLocation_BatchAddHandlingUnit As Silos.StockLocation_BatchAddHandlingUnit.API
    Private _stockLocation_CheckInArea As Silos.StockLocation_CheckInArea.API
    Private _stockLocation_CloseDispatchPallet As Silos.StockLocation_CloseDispatchPallet.API
    Private _stockLocation_CloseStockCage As Silos.StockLocation_CloseStockCage.API
    Private _stockLocation_CompleteDispatchLayer As Silos.StockLocation_CompleteDispatchLayer.API
    Private _stockLocation_CompleteDispatchPallet As Silos.StockLocation_CompleteDispatchPallet.API
    Private _stockLocation_CompleteStockCage As Silos.StockLocation_CompleteStockCage.API
    Private _stockLocation_CompleteStockLayer As Silos.StockLocation_CompleteStockLayer.API
    Private _stockLocation_DeliveryPalletCheckIn As Silos.StockLocation_DeliveryPalletCheckIn.API
    Private _stockLocation_DeliveryPalletLabel As Silos.StockLocation_DeliveryPalletLabel.API
    Private _stockLocation_DeliveryPalletList As Silos.StockLocation_DeliveryPalletList.API
    Private _stockLocation_DeliveryPalletParentStockLocationID As Silos.StockLocation_DeliveryPalletParentStockLocationID.API
    Private _stockLocation_DispatchLayerList As Silos.StockLocation_DispatchLayerList.API
    Private _stockLocation_DispatchLayerSimpleList As Silos.StockLocation_DispatchLayerSimpleList.API
    Private _stockLocation_DispatchPallet As Silos.StockLocation_DispatchPallet.API
    Private _stockLocation_DispatchPalletIsCompleteOrClosedList As Silos.StockLocation_DispatchPalletIsCompleteOrClosedList.API
    Private _stockLocation_DispatchPalletLabel As Silos.StockLocation_DispatchPalletLabel.API
    Private _stockLocation_DispatchPalletList As Silos.StockLocation_DispatchPalletList.API
    Private _stockLocation_DispatchPalletParentStockLocationID As Silos.StockLocation_DispatchPalletParentStockLocationID.API
    Private _stockLocation_EmptyStockCage As Silos.StockLocation_EmptyStockCage.API
    Private _stockLocation_GenerateStockCage As Silos.StockLocation_GenerateStockCage.API
    Private _stockLocation_HandlingUnit As Silos.StockLocation_HandlingUnit.API
    Private _stockLocation_HandlingUnitLabel As Silos.StockLocation_HandlingUnitLabel.API
    Private _stockLocation_HandlingUnitList As Silos.StockLocation_HandlingUnitList.API
    Private _stockLocation_HandlingUnitParentStockLocationID As Silos.StockLocation_HandlingUnitParentStockLocationID.API
    Private _stockLocation_ItemList As Silos.StockLocation_ItemList.API
    Private _stockLocation_ItemReportList As Silos.StockLocation_ItemReportList.API
    Private _stockLocation_Overnight As Silos.StockLocation_Overnight.API
    Private _stockLocation_SimpleList As Silos.StockLocation_SimpleList.API
    Private _stockLocation_StockCage As Silos.StockLocation_StockCage.API
    Private _stockLocation_StockCageByHandlingUnitList As Silos.StockLocation_StockCageByHandlingUnitList.API
    Private _stockLocation_StockCageCount As Silos.StockLocation_StockCageCount.API
    Private _stockLocation_StockCageLabel As Silos.StockLocation_StockCageLabel.API
    Private _stockLocation_StockCageList As Silos.StockLocation_StockCageList.API
    Private _stockLocation_StockCageMixedAsset As Silos.StockLocation_StockCageMixedAsset.API
    Private _stockLocation_StockCageMixedAssetList As Silos.StockLocation_StockCageMixedAssetList.API
    Private _stockLocation_StockCageParentStockLocationID As Silos.StockLocation_StockCageParentStockLocationID.API
    Private _stockLocation_StockCageSearch As Silos.StockLocation_StockCageSearch.API
    Private _stockLocation_StockCageSimpleList As Silos.StockLocation_StockCageSimpleList.API
    Private _stockLocation_StockLayerList As Silos.StockLocation_StockLayerList.API
    Private _stockLocation_StockLayerSimpleList As Silos.StockLocation_StockLayerSimpleList.API
    Private _stockLocation_StockLocation As Silos.StockLocation_StockLocation.API
    Private _stockLocation_StockLocationList As Silos.StockLocation_StockLocationList.API
    Private _stockLocation_StockTakeSearch As Silos.StockLocation_StockTakeSearch.API
    Private _stockLocation_SuggestedDispatchPallet As Silos.StockLocation_SuggestedDispatchPallet.API
    Private _stockLocation_SuggestedStockCageByAssetID As Silos.StockLocation_SuggestedStockCageByAssetID.API
    Private _stockLocation_SuggestedStockCageCheckIn As Silos.StockLocation_SuggestedStockCageCheckIn.API
    Private _stockLocation_Summary As Silos.StockLocation_Summary.API
    Private _stockLocation_Validate As Silos.StockLocation_Validate.API
    Private _stockLocationMovement_HandlingUnitStockCageList As Silos.StockLocationMovement_HandlingUnitStockCageList.API
    Private _stockLocationMovement_ItemStockLocationList As Silos.StockLocationMovement_ItemStockLocationList.API
    Private _stockLocationMovement_List As Silos.StockLocationMovement_List.API
    Private _stockLocationMovement_PickListList As Silos.StockLocationMovement_PickListList.API
    Private _stockLocationMovement_ReportList As Silos.StockLocationMovement_ReportList.API
    Private _stockLocationMovement_StocktakeList As Silos.StockLocationMovement_StocktakeList.API
    Private _stockLocationStatus As Silos.StockLocationStatus.API
    Private _stockLocationType_SimpleList As Silos.StockLocationType_SimpleList.API
    Private _stockTake As Silos.StockTake.API
    Private _stocktake_CalcTotals As Silos.Stocktake_CalcTotals.API
    Private _stocktake_Cancel As Silos.Stocktake_Cancel.API
    Private _stocktake_Complete As Silos.Stocktake_Complete.API
    Private _stocktake_List As Silos.Stocktake_List.API
    Private _stockTake_Simple As Silos.StockTake_Simple.API
    Private _stocktake_SimpleList As Silos.Stocktake_SimpleList.API
    Private _stocktakeAsset As Silos.StocktakeAsset.API
    Private _stocktakeAsset_FullList As Silos.StocktakeAsset_FullList.API
    Private _stocktakeAsset_WebList As Silos.StocktakeAsset_WebList.API
    Private _stocktakeAssetAudit As Silos.StocktakeAssetAudit.API
    Private _stocktakeAssetAudit_Commit As Silos.StocktakeAssetAudit_Commit.API
    Private _stocktakeAssetAudit_InvalidImport As Silos.StocktakeAssetAudit_InvalidImport.API
    Private _stocktakeAssetAudit_ValidImport As Silos.StocktakeAssetAudit_ValidImport.API
    Private _stocktakeAssetAuditImport_Delete As Silos.StocktakeAssetAuditImport_Delete.API
    Private _stocktakeAssetAuditImport_DeleteInvalid As Silos.StocktakeAssetAuditImport_DeleteInvalid.API
    Private _stocktakeAssetAuditImport_Validate As Silos.StocktakeAssetAuditImport_Validate.API
    Private _stocktakeItem As Silos.StocktakeItem.API
    Private _stocktakeItem_FullList As Silos.StocktakeItem_FullList.API
    Private _stocktakeItemStatus As Silos.StocktakeItemStatus.API
    Private _stocktakeStatus As Silos.StocktakeStatus.API
    Private _stocktakeStockLocation As Silos.StocktakeStockLocation.API
    Private _stocktakeStockLocation_Complete As Silos.StocktakeStockLocation_Complete.API
    Private _stocktakeStockLocation_DispatchPallet As Silos.StocktakeStockLocation_DispatchPallet.API
    Private _stocktakeStockLocation_DispatchPalletList As Silos.StocktakeStockLocation_DispatchPalletList.API
    Private _stocktakeStockLocation_HandlingUnit As Silos.StocktakeStockLocation_HandlingUnit.API
    Private _stocktakeStockLocation_SimpleList As Silos.StocktakeStockLocation_SimpleList.API
    Private _stocktakeStockLocation_StockCage As Silos.StocktakeStockLocation_StockCage.API
    Private _stocktakeStockLocation_StockCageList As Silos.StocktakeStockLocation_StockCageList.API
    Private _stocktakeStockLocation_StockLocation As Silos.StocktakeStockLocation_StockLocation.API
    Private _stocktakeStockLocation_StockLocationList As Silos.StocktakeStockLocation_StockLocationList.API
    Private _stocktakeStockLocation_StocktakeAssetCount As Silos.StocktakeStockLocation_StocktakeAssetCount.API
    Private _stocktakeStockLocation_StocktakeItemCount As Silos.StocktakeStockLocation_StocktakeItemCount.API
    Private _stocktakeStockLocation_TempStockCageStockLocationID As Silos.StocktakeStockLocation_TempStockCageStockLocationID.API
    Private _stocktakeType As Silos.StocktakeType.API
    Private _sysDate As Silos.SysDate.API
    Private _sysDateTime As Silos.SysDateTime.API
    Private _templateFile As Silos.TemplateFile.API
    Private _title As Silos.Title.API
    Private _trafficLight As Silos.TrafficLight.API
    Private _twoFactorDevice As Silos.TwoFactorDevice.API
    Private _twoFactorDevice_Overnight As Silos.TwoFactorDevice_Overnight.API
    Private _twoFactorType As Silos.TwoFactorType.API
    Private _unauthorisedSession As Silos.UnauthorisedSession.API
    Private _undoDispatchApproval_Commit As Silos.UndoDispatchApproval_Commit.API
    Private _undoDispatchApproval_InvalidImport As Silos.UndoDispatchApproval_InvalidImport.API
    Private _undoDispatchApproval_ValidImport As Silos.UndoDispatchApproval_ValidImport.API
    Private _undoDispatchApprovalImport_Delete As Silos.UndoDispatchApprovalImport_Delete.API
    Private _undoDispatchApprovalImport_DeleteInvalid As Silos.UndoDispatchApprovalImport_DeleteInvalid.API
    Private _undoDispatchApprovalImport_Validate As Silos.UndoDispatchApprovalImport_Validate.API
    Private _undoRepatAssetAction_Commit As Silos.UndoRepatAssetAction_Commit.API
    Private _undoRepatAssetAction_InvalidImport As Silos.UndoRepatAssetAction_InvalidImport.API
    Private _undoRepatAssetAction_ValidImport As Silos.UndoRepatAssetAction_ValidImport.API
    Private _undoRepatAssetActionImport_Delete As Silos.UndoRepatAssetActionImport_Delete.API
    Private _undoRepatAssetActionImport_DeleteInvalid As Silos.UndoRepatAssetActionImport_DeleteInvalid.API
    Private _undoRepatAssetActionImport_Validate As Silos.UndoRepatAssetActionImport_Validate.API
    Private _vATRate As Silos.VATRate.API
    Private _vATType As Silos.VATType.API
    Private _websiteAction As Silos.WebsiteAction.API
    Private _workflowType As Silos.WorkflowType.API
    Private _yNAnswer_PassFail As Silos.YNAnswer_PassFail.API
    Private _yNAnswer_YesNo As Silos.YNAnswer_YesNo.API
#End Region



#Region " Properties "


    ''' <summary>
    ''' Gets a value indicating if the current database is a live backup database.
    ''' </summary>
    Public ReadOnly Property IsLiveBackupDatabase As Boolean
        Get
            ' Upper-casing first makes the suffix match any case, so "Shop_Live_Backup" gives
            ' True; DBConnection, its credentials and Database must be set or this throws.
            Return DBConnection.AppDbCredentials.Database.ToUpper.EndsWith("_LIVE_BACKUP")
        End Get
    End Property

#End Region



    ''' <summary>
    ''' Visual Basic runs MyBase.New() first, then every field initializer below, then this
    ''' body. Any work done in the AppDBServiceBase constructor therefore sees DBConnection and
    ''' InfoMessage as Nothing and every flag as False.
    ''' </summary>
    Public Sub New()
        ' This is assigned on every construction, after the fields exist. Code that reads
        ' APPNAMESPACE from inside the base constructor gets whatever value it held before
        ' this line runs.
        APPNAMESPACE = GALROREN.Common.Helpers.APSV.AppNamespace()

    End Sub



  ''' <summary>
  ''' Data-access service; each instance keeps its own connection, settings and per-operation flags.
  ''' The credentials argument must not be Nothing: the constructor reads APPNAMESPACE and IsAzure
  ''' from it, so a null argument ends in a NullReferenceException before construction finishes.
  ''' </summary>
  Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
    ' DBConnection already holds a new Framework.Connection at this point, because field
    ' initializers run before the body of Sub New. The credentials therefore reach the connection
    ' before any other member of this instance can use it.
    DBConnection.AppDbCredentials = appDbCredentials
    ' APPNAMESPACE and IsAzure are read once, here. A String and a Boolean are copied as they
    ' stand, so later changes to the credentials object do not show up in this service. Build a
    ' new AppDBService to pick up changed settings.
    APPNAMESPACE = appDbCredentials.APPNAMESPACE
    IsAzure = appDbCredentials.IsAzure
  End Sub

  ''' <summary>
  ''' This is a public, writable field, not ReadOnly. Replacing it after construction drops the
  ''' credentials assigned in Sub New, so whoever assigns a new connection must also give it
  ''' AppDbCredentials.
  ''' </summary>
  Public DBConnection As New Framework.Connection
  ''' <summary>
  ''' Starts empty for every new instance and is never cleared in this class. StringBuilder members
  ''' are not safe for concurrent writes, so appending from several threads through one service
  ''' instance needs outside coordination.
  ''' </summary>
  Public InfoMessage As StringBuilder = New StringBuilder("")
  ''' <summary>
  ''' APPNAMESPACE and IsAzure are public and writable. Reassigning either after construction does
  ''' not touch DBConnection.AppDbCredentials, so the field and the connection's credentials can
  ''' then disagree.
  ''' </summary>
  Public APPNAMESPACE As String

  ''' <summary>
  ''' There is one flag per data operation, and the name is the operation name between a leading
  ''' underscore and the _IsInstantiated suffix. These are instance fields, not Shared, so every new
  ''' AppDBService starts with all of them False and keeps its own set. The "= False" matches the
  ''' Boolean default and only makes the start state explicit. Private still lets every Partial part
  ''' of AppDBService read and set them. A plain Boolean has no locking: if two threads test the
  ''' same flag before either sets it, both see False.
  ''' </summary>
  Private _address_IsInstantiated As Boolean = False
  Private _address_ByDispatchOrderID_IsInstantiated As Boolean = False
  Private _address_BySalesOrderID_IsInstantiated As Boolean = False
  Private _address_Copy_IsInstantiated As Boolean = False
  Private _address_DeleteOrphans_IsInstantiated As Boolean = False
  Private _approvalMethod_IsInstantiated As Boolean = False
  Private _asset_IsInstantiated As Boolean = False
  Private _asset_AssetSerialNoSearch_IsInstantiated As Boolean = False
  Private _asset_ChangeFailureCategory_IsInstantiated As Boolean = False
  Private _asset_Destroy_IsInstantiated As Boolean = False
  Private _asset_DestroyAll_IsInstantiated As Boolean = False
  Private _asset_DispatchOrderProcessing_IsInstantiated As Boolean = False
  Private _asset_DispatchPalletList_IsInstantiated As Boolean = False
  Private _asset_Editor_IsInstantiated As Boolean = False
  Private _asset_Export_IsInstantiated As Boolean = False
  Private _asset_FindAndReplace_IsInstantiated As Boolean = False
  Private _asset_List_IsInstantiated As Boolean = False
  Private _asset_MergeDuplicate_IsInstantiated As Boolean = False
  Private _asset_MergeDuplicateAll_IsInstantiated As Boolean = False
  Private _asset_MissingStockLocationID_IsInstantiated As Boolean = False
  Private _asset_OverviewList_IsInstantiated As Boolean = False
  Private _asset_Query_IsInstantiated As Boolean = False
  Private _asset_Refresh_IsInstantiated As Boolean = False
  Private _asset_Search_IsInstantiated As Boolean = False
  Private _asset_SimpleSearch_IsInstantiated As Boolean = False
  Private _asset_StockCageList_IsInstantiated As Boolean = False
  Private _asset_StockTakeSearch_IsInstantiated As Boolean = False
  Private _asset_StocktakeSimpleSearch_IsInstantiated As Boolean = False
  Private _asset_UpdateAssetType_IsInstantiated As Boolean = False
  Private _asset_Web_IsInstantiated As Boolean = False
  Private _asset_WebList_IsInstantiated As Boolean = False
  Private _assetCheckIn_IsInstantiated As Boolean = False
  Private _assetCheckIn_ByUniqueIdentifier_IsInstantiated As Boolean = False
  Private _assetCheckIn_Complete_IsInstantiated As Boolean = False
  Private _assetCheckIn_List_IsInstantiated As Boolean = False
  Private _assetCheckInFile_IsInstantiated As Boolean = False
  Private _assetEvent_IsInstantiated As Boolean = False
  Private _assetEvent_Refresh_IsInstantiated As Boolean = False
  Private _assetInstance_IsInstantiated As Boolean = False
  Private _assetInstance_UpdateReverseRepairYNAnswerID_IsInstantiated As Boolean = False
  Private _assetMatchType_IsInstantiated As Boolean = False
  Private _assetModel_IsInstantiated As Boolean = False
  Private _assetModel_ByServiceContract_IsInstantiated As Boolean = False
  Private _assetModel_ForeignAssetDecisionInProgress_IsInstantiated As Boolean = False
  Private _assetModel_InclAllModels_IsInstantiated As Boolean = False
  Private _assetModel_InclUnknown_IsInstantiated As Boolean = False
  Private _assetModel_MergeDuplicate_IsInstantiated As Boolean = False
  Private _assetModel_RepatAssetDecisionInProgress_IsInstantiated As Boolean = False
  Private _assetModel_SimpleList_IsInstantiated As Boolean = False
  Private _assetPreCheckIn_IsInstantiated As Boolean = False
  Private _assetPreCheckIn_List_IsInstantiated As Boolean = False
  Private _assetPreCheckInItem_IsInstantiated As Boolean = False
  Private _assetPreCheckInItem_ExportList_IsInstantiated As Boolean = False
  Private _assetPreCheckInItem_FullList_IsInstantiated As Boolean = False
  Private _assetPreCheckInItem_List_IsInstantiated As Boolean = False
  Private _assetPreCheckInItem_Search_IsInstantiated As Boolean = False
  Private _assetPreCheckInItem_SummaryList_IsInstantiated As Boolean = False
  Private _assetPreCheckInStatus_IsInstantiated As Boolean = False
  Private _assetServiceFile_IsInstantiated As Boolean = False
  Private _assetServiceItem_IsInstantiated As Boolean = False
  Private _assetServiceItem_CodeAndFailureExport_IsInstantiated As Boolean = False
  Private _assetServiceItem_CodeAndFailureList_IsInstantiated As Boolean = False
  Private _assetServiceItem_CodeAndFailureRefresh_IsInstantiated As Boolean = False
  Private _assetServiceItem_List_IsInstantiated As Boolean = False
  Private _assetServiceItem_Refresh_IsInstantiated As Boolean = False
  Private _assetServiceItemStatus_IsInstantiated As Boolean = False
  Private _assetStatus_IsInstantiated As Boolean = False
  Private _assetStatus_CurrentList_IsInstantiated As Boolean = False
  Private _assetStatusHistory_Refresh_IsInstantiated As Boolean = False
  Private _assetStorage_IsInstantiated As Boolean = False
  Private _assetStorage_Add_IsInstantiated As Boolean = False
  Private _assetStorage_Auto_IsInstantiated As Boolean = False
  Private _assetStorage_End_IsInstantiated As Boolean = False
  Private _assetStorage_List_IsInstantiated As Boolean = False
  Private _assetStorage_Overnight_IsInstantiated As Boolean = False
  Private _assetStorage_ReportList_IsInstantiated As Boolean = False
  Private _assetStorage_Summary_ReportList_IsInstantiated As Boolean = False
  Private _assetStorage_SummaryList_IsInstantiated As Boolean = False
  Private _assetType_IsInstantiated As Boolean = False
  Private _assetType_ForeignAssetDecisionInProgress_IsInstantiated As Boolean = False
  Private _assetType_MergeDuplicate_IsInstantiated As Boolean = False
  Private _assetType_RepatAssetDecisionInProgress_IsInstantiated As Boolean = False
  Private _assetType_SimpleList_IsInstantiated As Boolean = False
  Private _calcInStockAsset_IsInstantiated As Boolean = False
  Private _calcInStockAsset_Refresh_IsInstantiated As Boolean = False
  Private _calcStockLocation_StockAnalysis_IsInstantiated As Boolean = False
  Private _calcStockLocation_StockAnalysisRefresh_IsInstantiated As Boolean = False
  Private _client_IsInstantiated As Boolean = False
  Private _client_DispatchToClientByDispatchLoadID_IsInstantiated As Boolean = False
  Private _client_ImportCount_IsInstantiated As Boolean = False
  Private _client_List_IsInstantiated As Boolean = False
  Private _client_MergeDuplicate_IsInstantiated As Boolean = False
  Private _client_OwnerInclIndustryList_IsInstantiated As Boolean = False
  Private _client_OwnerList_IsInstantiated As Boolean = False
  Private _client_Simple_IsInstantiated As Boolean = False
  Private _client_SimpleList_IsInstantiated As Boolean = False
  Private _clientAsset_IsInstantiated As Boolean = False
  Private _clientAsset_TorviNo_ImportCount_IsInstantiated As Boolean = False
  Private _clientAsset_ValbeTro_ImportCount_IsInstantiated As Boolean = False
  Private _clientAsset_SummaryList_IsInstantiated As Boolean = False
  Private _clientAssetImport_TorviNo_Commit_IsInstantiated As Boolean = False
  Private _clientAssetImport_TorviNo_Delete_IsInstantiated As Boolean = False
  Private _clientAssetImport_TorviNo_DeleteInvalid_IsInstantiated As Boolean = False
  Private _clientAssetImport_TorviNo_InvalidImport_IsInstantiated As Boolean = False
  Private _clientAssetImport_TorviNo_Validate_IsInstantiated As Boolean = False
  Private _clientAssetImport_TorviNo_ValidImport_IsInstantiated As Boolean = False
  Private _clientAssetImport_ValbeTro_Commit_IsInstantiated As Boolean = False
  Private _clientAssetImport_ValbeTro_Delete_IsInstantiated As Boolean = False
  Private _clientAssetImport_ValbeTro_Validate_IsInstantiated As Boolean = False
  Private _clientAssetModel_IsInstantiated As Boolean = False
  Private _clientAssetType_IsInstantiated As Boolean = False
  Private _clientAssetType_List_IsInstantiated As Boolean = False
  Private _clientBadgeLabel_IsInstantiated As Boolean = False
  Private _clientInvoice_IsInstantiated As Boolean = False
  Private _clientInvoice_AddInvoiceGroup_IsInstantiated As Boolean = False
  Private _clientInvoice_AddManual_IsInstantiated As Boolean = False
  Private _clientInvoice_AddSeparate_IsInstantiated As Boolean = False
  Private _clientInvoice_CalcTotals_IsInstantiated As Boolean = False
  Private _clientInvoice_EmailList_IsInstantiated As Boolean = False
  Private _clientInvoice_InvoiceSent_IsInstantiated As Boolean = False
  Private _clientInvoice_InvoiceWebList_IsInstantiated As Boolean = False
  Private _clientInvoice_List_IsInstantiated As Boolean = False
  Private _clientInvoice_Refresh_IsInstantiated As Boolean = False
  Private _clientInvoice_Search_IsInstantiated As Boolean = False
  Private _clientInvoice_StatementApproved_IsInstantiated As Boolean = False
  Private _clientInvoice_StatementCancelled_IsInstantiated As Boolean = False
  Private _clientInvoice_StatementConfirmed_IsInstantiated As Boolean = False
  Private _clientInvoice_StatementWebList_IsInstantiated As Boolean = False
  Private _clientInvoice_Web_IsInstantiated As Boolean = False
  Private _clientInvoiceCreditLine_IsInstantiated As Boolean = False
  Private _clientInvoiceCreditLine_List_IsInstantiated As Boolean = False
  Private _clientInvoiceDebitLine_IsInstantiated As Boolean = False
  Private _clientInvoiceDebitLine_List_IsInstantiated As Boolean = False
  Private _clientInvoiceEmail_IsInstantiated As Boolean = False
  Private _clientInvoiceFile_IsInstantiated As Boolean = False
  Private _clientInvoiceFile_WebList_IsInstantiated As Boolean = False
  Private _clientInvoiceGroup_IsInstantiated As Boolean = False
  Private _clientInvoiceGroupType_IsInstantiated As Boolean = False
  Private _clientInvoiceJournal_IsInstantiated As Boolean = False
  Private _clientInvoiceLine_IsInstantiated As Boolean = False
  Private _clientInvoiceLine_AssetActivity_IsInstantiated As Boolean = False
  Private _clientInvoiceLine_AssetStorage_IsInstantiated As Boolean = False
  Private _clientInvoiceLine_CalcAssetStorageRefresh_IsInstantiated As Boolean = False
  Private _clientInvoiceLine_ClientPriceRefresh_IsInstantiated As Boolean = False
  Private _clientInvoiceLine_CostPlusTransport_IsInstantiated As Boolean = False
  Private _clientInvoiceLine_ExportList_IsInstantiated As Boolean = False
  Private _clientInvoiceLine_MonthlyFee_IsInstantiated As Boolean = False
  Private _clientInvoiceLine_PalletStorage_IsInstantiated As Boolean = False
  Private _clientInvoiceLine_Refresh_IsInstantiated As Boolean = False
  Private _clientInvoiceLine_ReportList_IsInstantiated As Boolean = False
  Private _clientInvoiceLine_Summary_IsInstantiated As Boolean = False
  Private _clientInvoiceLine_TonneDestroyed_IsInstantiated As Boolean = False
  Private _clientInvoiceLineType_GridList_IsInstantiated As Boolean = False
  Private _clientInvoiceLineType_IsSelected_IsInstantiated As Boolean = False
  Private _clientInvoiceNominalBreakdown_IsInstantiated As Boolean = False
  Private _clientInvoiceNominalBreakdown_Refresh_IsInstantiated As Boolean = False
  Private _clientInvoiceQuery_IsInstantiated As Boolean = False
  Private _clientInvoiceQuery_List_IsInstantiated As Boolean = False
  Private _clientInvoiceQueryFile_IsInstantiated As Boolean = False
  Private _clientInvoiceStatus_IsInstantiated As Boolean = False
  Private _clientInvoiceSummaryLine_IsInstantiated As Boolean = False
  Private _clientInvoiceSummaryLine_FullList_IsInstantiated As Boolean = False
  Private _clientInvoiceSummaryLine_PendingList_IsInstantiated As Boolean = False
  Private _clientInvoiceSummaryLine_SimpleList_IsInstantiated As Boolean = False
  Private _clientPrice_IsInstantiated As Boolean = False
  Private _clientPrice_List_IsInstantiated As Boolean = False
  Private _clientPrice_SimpleList_IsInstantiated As Boolean = False
  Private _clientPriceItem_IsInstantiated As Boolean = False
  Private _clientPriceItem_FuturePriceCount_IsInstantiated As Boolean = False
  Private _clientPriceItem_Increment_IsInstantiated As Boolean = False
  Private _clientPriceReview_IsInstantiated As Boolean = False
  Private _clientPriceReview_FullList_IsInstantiated As Boolean = False
  Private _clientPriceReview_List_IsInstantiated As Boolean = False
  Private _clientPriceReviewStatus_IsInstantiated As Boolean = False
  Private _clientSIMIMEI_IsInstantiated As Boolean = False
  Private _clientSIMIMEI_Commit_IsInstantiated As Boolean = False
  Private _clientSIMIMEI_InvalidImport_IsInstantiated As Boolean = False
  Private _clientSIMIMEI_ValidImport_IsInstantiated As Boolean = False
  Private _clientSIMIMEIImport_Delete_IsInstantiated As Boolean = False
  Private _clientSIMIMEIImport_DeleteInvalid_IsInstantiated As Boolean = False
  Private _clientSIMIMEIImport_Validate_IsInstantiated As Boolean = False
  Private _clientType_IsInstantiated As Boolean = False
  Private _clientTypeItem_GridList_IsInstantiated As Boolean = False
  Private _clientTypeItem_IsSelected_IsInstantiated As Boolean = False
  Private _config_IsInstantiated As Boolean = False
  Private _config_AssetEventFromDateTime_IsInstantiated As Boolean = False
  Private _config_AssetEventToDateTime_IsInstantiated As Boolean = False
  Private _config_AzureLevelElevatedDateTime_IsInstantiated As Boolean = False
  Private _config_ClearSecurityRefresh_IsInstantiated As Boolean = False
  Private _config_ConveyorMode_IsInstantiated As Boolean = False
  Private _config_ConveyorModeID_IsInstantiated As Boolean = False
  Private _config_ConveyorWebDetails_IsInstantiated As Boolean = False
  Private _config_Deployment_IsInstantiated As Boolean = False
  Private _config_IsSecurityRefresh_IsInstantiated As Boolean = False
  Private _config_IsWebsiteActionNotification_IsInstantiated As Boolean = False
  Private _config_MainStatus_IsInstantiated As Boolean = False
  Private _config_ReportText_IsInstantiated As Boolean = False
  Private _config_ReSetIsDeploymentInProgress_IsInstantiated As Boolean = False
  Private _config_ReSetIsFullValbeTroClientAssetImport_IsInstantiated As Boolean = False
  Private _config_SetIsDeploymentInProgress_IsInstantiated As Boolean = False
  Private _config_SetIsFullValbeTroClientAssetImport_IsInstantiated As Boolean = False
  Private _config_SMSAlertRecipientList_IsInstantiated As Boolean = False
  Private _config_UpdateScript_IsInstantiated As Boolean = False
  Private _config_WebStatus_IsInstantiated As Boolean = False
  Private _consignmentClient_RepatAssetDecisionInProgress_IsInstantiated As Boolean = False
  Private _contact_IsInstantiated As Boolean = False
  Private _contact_InvoiceRecipientList_IsInstantiated As Boolean = False
  Private _contact_List_IsInstantiated As Boolean = False
  Private _contact_RepatAssetAllOwnerRecipientList_IsInstantiated As Boolean = False
  Private _contact_SimpleList_IsInstantiated As Boolean = False
  Private _contact_StatementApprovalContactList_IsInstantiated As Boolean = False
  Private _conveyorAsset_IsInstantiated As Boolean = False
  Private _conveyorAsset_List_IsInstantiated As Boolean = False
  Private _conveyorLane_IsInstantiated As Boolean = False
  Private _conveyorLane_ByAssetSerialNo_IsInstantiated As Boolean = False
  Private _conveyorLane_List_IsInstantiated As Boolean = False
  Private _conveyorLaneOwnerClient_IsInstantiated As Boolean = False
  Private _conveyorMode_IsInstantiated As Boolean = False
  Private _conveyorOutput_IsInstantiated As Boolean = False
  Private _conveyorOutput_ByStockCageStockLocationID_IsInstantiated As Boolean = False
  Private _conveyorOutput_Refresh_IsInstantiated As Boolean = False
  Private _conveyorOutput_StockCageStockLocationName_IsInstantiated As Boolean = False
  Private _conveyorStatus_IsInstantiated As Boolean = False
  Private _currentVersion_IsInstantiated As Boolean = False
  Private _databaseBackup_IsInstantiated As Boolean = False
  Private _dayOfWeek_IsInstantiated As Boolean = False
  Private _dBMenuSection_IsInstantiated As Boolean = False
  Private _dBProcData_IsInstantiated As Boolean = False
  Private _dBSchedule_IsInstantiated As Boolean = False
  Private _dBSchedule_Cancel_IsInstantiated As Boolean = False
  Private _dBSchedule_Immediate_IsInstantiated As Boolean = False
  Private _dBScheduleJob_IsInstantiated As Boolean = False
  Private _dBScheduleJob_ClearBlockedUntilDateTime_IsInstantiated As Boolean = False
  Private _dBScheduleJob_IsBlackOutTime_IsInstantiated As Boolean = False
  Private _dBScheduleJob_Reset_IsInstantiated As Boolean = False
  Private _dBScheduleJob_TaskList_IsInstantiated As Boolean = False
  Private _dBScheduleJobTable_IsInstantiated As Boolean = False
  Private _dBScheduler_IsInstantiated As Boolean = False
  Private _dBScheduler_List_IsInstantiated As Boolean = False
  Private _dBSecurityGroup_IsInstantiated As Boolean = False
  Private _dBUser_IsInstantiated As Boolean = False
  Private _dBUser_AdminPasswordResetRequest_IsInstantiated As Boolean = False
  Private _dBUser_ByUserName_IsInstantiated As Boolean = False
  Private _dBUser_CheckPassword_IsInstantiated As Boolean = False
  Private _dBUser_ClearPasswordReset_IsInstantiated As Boolean = False
  Private _dBUser_DALSecurity_IsInstantiated As Boolean = False
  Private _dBUser_DeleteIsNotVerified_IsInstantiated As Boolean = False
  Private _dBUser_ForcedLogOut_IsInstantiated As Boolean = False
  Private _dBUser_ForcedLogOutDateTime_IsInstantiated As Boolean = False
  Private _dBUser_IsAllPasswordResetEmailPending_IsInstantiated As Boolean = False
  Private _dBUser_IsTwoFactorAuthenticatorEmailPending_IsInstantiated As Boolean = False
  Private _dBUser_IsVerifyEmailPending_IsInstantiated As Boolean = False
  Private _dBUser_List_IsInstantiated As Boolean = False
  Private _dBUser_Options_IsInstantiated As Boolean = False
  Private _dBUser_PasswordResetEmailSent_IsInstantiated As Boolean = False
  Private _dBUser_PasswordResetRequest_IsInstantiated As Boolean = False
  Private _dBUser_PasswordResetRequestAll_IsInstantiated As Boolean = False
  Private _dBUser_SimpleList_IsInstantiated As Boolean = False
  Private _dBUser_SqlLoginAgentPassword_IsInstantiated As Boolean = False
  Private _dBUser_SQLServerList_IsInstantiated As Boolean = False
  Private _dBUser_TwoFactorAccessCode_IsInstantiated As Boolean = False
  Private _dBUser_TwoFactorAccessCodeRequest_IsInstantiated As Boolean = False
  Private _dBUser_TwoFactorAuthenticatorEmailSent_IsInstantiated As Boolean = False
  Private _dBUser_TwoFactorAuthenticatorRequest_IsInstantiated As Boolean = False
  Private _dBUser_Unauthorised_IsInstantiated As Boolean = False
  Private _dBUser_ValidateCode_IsInstantiated As Boolean = False
  Private _dBUser_Verified_IsInstantiated As Boolean = False
  Private _dBUser_VerifyEmailSent_IsInstantiated As Boolean = False
  Private _dBUser_VerifyRequest_IsInstantiated As Boolean = False
  Private _dBUserPassword_IsInstantiated As Boolean = False
  Private _dBUserPassword_IsCurrent_IsInstantiated As Boolean = False
  Private _dBUserPermission_IsInstantiated As Boolean = False
  Private _dBUserRole_IsInstantiated As Boolean = False
  Private _dBUserRole_InvalidSQLRole_IsInstantiated As Boolean = False
  Private _dBUserRole_MissingSQLRole_IsInstantiated As Boolean = False
  Private _dBUserRole_SimpleList_IsInstantiated As Boolean = False
  Private _dBUserRoleSecurity_IsInstantiated As Boolean = False
  Private _dBUserRoleSecurity_IsFullAccess_IsInstantiated As Boolean = False
  Private _dBUserRoleSecurity_List_IsInstantiated As Boolean = False
  Private _dBUserRoleSecurity_Refresh_IsInstantiated As Boolean = False
  Private _dBWebCacheExpiry_IsInstantiated As Boolean = False
  Private _debitCreditInvoiceLineType_IsInstantiated As Boolean = False
  Private _debitCreditInvoiceLineType_List_IsInstantiated As Boolean = False
  Private _debitCreditInvoiceLineType_SimpleList_IsInstantiated As Boolean = False
  Private _debitCreditInvoiceLineType_SortOrder_IsInstantiated As Boolean = False
  Private _destructionApproval_Commit_IsInstantiated As Boolean = False
  Private _destructionApproval_InvalidImport_IsInstantiated As Boolean = False
  Private _destructionApproval_ValidImport_IsInstantiated As Boolean = False
  Private _destructionApprovalImport_Delete_IsInstantiated As Boolean = False
  Private _destructionApprovalImport_DeleteInvalid_IsInstantiated As Boolean = False
  Private _destructionApprovalImport_Validate_IsInstantiated As Boolean = False
  Private _destructionCertificate_IsInstantiated As Boolean = False
  Private _destructionCertificate_AssetList_IsInstantiated As Boolean = False
  Private _destructionCertificate_FileRef_IsInstantiated As Boolean = False
  Private _destructionCertificate_Generate_IsInstantiated As Boolean = False
  Private _destructionCertificate_List_IsInstantiated As Boolean = False
  Private _destructionCertificate_Sign_IsInstantiated As Boolean = False
  Private _destructionCertificate_WebList_IsInstantiated As Boolean = False
  Private _destructionCertificateStatus_IsInstantiated As Boolean = False
  Private _destructionPermit_IsInstantiated As Boolean = False
  Private _dispatchApprovedStatus_IsInstantiated As Boolean = False
  Private _dispatchLoad_IsInstantiated As Boolean = False
  Private _dispatchLoad_Cancel_IsInstantiated As Boolean = False
  Private _dispatchLoad_Dispatch_IsInstantiated As Boolean = False
  Private _dispatchLoad_List_IsInstantiated As Boolean = False
  Private _dispatchLoad_SimpleList_IsInstantiated As Boolean = False
  Private _dispatchLoadOrder_IsInstantiated As Boolean = False
  Private _dispatchLoadStatus_IsInstantiated As Boolean = False
  Private _dispatchOrder_IsInstantiated As Boolean = False
  Private _dispatchOrder_AvailableToProcess_IsInstantiated As Boolean = False
  Private _dispatchOrder_ByDispatchLoadID_IsInstantiated As Boolean = False
  Private _dispatchOrder_CalcTotals_IsInstantiated As Boolean = False
  Private _dispatchOrder_Cancel_IsInstantiated As Boolean = False
  Private _dispatchOrder_Complete_IsInstantiated As Boolean = False
  Private _dispatchOrder_DispatchList_IsInstantiated As Boolean = False
  Private _dispatchOrder_InvalidImport_IsInstantiated As Boolean = False
  Private _dispatchOrder_IsUpdated_IsInstantiated As Boolean = False
  Private _dispatchOrder_List_IsInstantiated As Boolean = False
  Private _dispatchOrder_SimpleList_IsInstantiated As Boolean = False
  Private _dispatchOrder_StockCageValidate_IsInstantiated As Boolean = False
  Private _dispatchOrder_ValidImport_IsInstantiated As Boolean = False
  Private _dispatchOrderAssetType_IsInstantiated As Boolean = False
  Private _dispatchOrderAssetType_List_IsInstantiated As Boolean = False
  Private _dispatchOrderFile_IsInstantiated As Boolean = False
  Private _dispatchOrderImport_Commit_IsInstantiated As Boolean = False
  Private _dispatchOrderImport_Delete_IsInstantiated As Boolean = False
  Private _dispatchOrderImport_DeleteInvalid_IsInstantiated As Boolean = False
  Private _dispatchOrderImport_Validate_IsInstantiated As Boolean = False
  Private _dispatchOrderPriority_IsInstantiated As Boolean = False
  Private _dispatchOrderStatus_IsInstantiated As Boolean = False
  Private _dispatchOrderStockLocation_LayerList_IsInstantiated As Boolean = False
  Private _dispatchOrderStockLocation_List_IsInstantiated As Boolean = False
  Private _dispatchOrderStockLocation_StockCageFullList_IsInstantiated As Boolean = False
  Private _dispatchOrderStockLocation_StockCageList_IsInstantiated As Boolean = False
  Private _dispatchOrderType_IsInstantiated As Boolean = False
  Private _dropAllFunctions_IsInstantiated As Boolean = False
  Private _errorLog_IsInstantiated As Boolean = False
  Private _errorLog_Overnight_IsInstantiated As Boolean = False
  Private _errorLog_Retry_IsInstantiated As Boolean = False
  Private _errorLog_SQLTimeoutAlertText_IsInstantiated As Boolean = False
  Private _errorLog_SQLTimeoutList_IsInstantiated As Boolean = False
  Private _errorLog_Summary_IsInstantiated As Boolean = False
  Private _errorType_IsInstantiated As Boolean = False
  Private _eventLog_IsInstantiated As Boolean = False
  Private _eventLog_AutoComplete_IsInstantiated As Boolean = False
  Private _eventLog_Complete_IsInstantiated As Boolean = False
  Private _eventLog_DeploymentList_IsInstantiated As Boolean = False
  Private _eventLog_InProgressList_IsInstantiated As Boolean = False
  Private _eventLog_List_IsInstantiated As Boolean = False
  Private _eventLog_Notes_IsInstantiated As Boolean = False
  Private _eventLog_Overnight_IsInstantiated As Boolean = False
  Private _eventStatus_IsInstantiated As Boolean = False
  Private _failureCategory_IsInstantiated As Boolean = False
  Private _failureCategory_ByServiceItem_IsInstantiated As Boolean = False
  Private _failureCategory_List_IsInstantiated As Boolean = False
  Private _failureType_IsInstantiated As Boolean = False
  Private _fileRef_IsInstantiated As Boolean = False
  Private _fileRef_FileStorageList_IsInstantiated As Boolean = False
  Private _fileRef_OrphanList_IsInstantiated As Boolean = False
  Private _foreignAsset_ConsignmentRecipientList_IsInstantiated As Boolean = False
  Private _foreignAsset_OriginatorRecipientList_IsInstantiated As Boolean = False
  Private _foreignAssetAction_Commit_IsInstantiated As Boolean = False
  Private _foreignAssetAction_InvalidImport_IsInstantiated As Boolean = False
  Private _foreignAssetAction_ValidImport_IsInstantiated As Boolean = False
  Private _foreignAssetActionImport_Delete_IsInstantiated As Boolean = False
  Private _foreignAssetActionImport_DeleteInvalid_IsInstantiated As Boolean = False
  Private _foreignAssetActionImport_Validate_IsInstantiated As Boolean = False
  Private _foreignAssetDecision_IsInstantiated As Boolean = False
  Private _foreignAssetStatus_IsInstantiated As Boolean = False
  Private _haulier_IsInstantiated As Boolean = False
  Private _haulier_ByDispatchLoadTypeID_IsInstantiated As Boolean = False
  Private _haulier_BySalesOrderLoadTypeID_IsInstantiated As Boolean = False
  Private _haulierType_IsInstantiated As Boolean = False
  Private _hazardGroup_IsInstantiated As Boolean = False
  Private _hourOfDay_IsInstantiated As Boolean = False
  Private _importStatus_IsInstantiated As Boolean = False
  Private _invoiceFrequency_IsInstantiated As Boolean = False
  Private _invoiceLineType_IsInstantiated As Boolean = False
  Private _invoiceLineType_List_IsInstantiated As Boolean = False
  Private _invoiceLineType_SimpleList_IsInstantiated As Boolean = False
  Private _invoiceType_IsInstantiated As Boolean = False
  Private _loadType_IsInstantiated As Boolean = False
  Private _localDateTime_IsInstantiated As Boolean = False
  Private _location_IsInstantiated As Boolean = False
  Private _login_IsInstantiated As Boolean = False
  Private _loginSession_IsInstantiated As Boolean = False
  Private _loginSession_Overnight_IsInstantiated As Boolean = False
  Private _manufacturer_IsInstantiated As Boolean = False
  Private _manufacturer_ByAssetModel_IsInstantiated As Boolean = False
  Private _manufacturer_ByModelGroupOrAssetModel_IsInstantiated As Boolean = False
  Private _manufacturer_InclUnknown_IsInstantiated As Boolean = False
  Private _manufacturerModel_IsInstantiated As Boolean = False
  Private _manufactureYear_IsInstantiated As Boolean = False
  Private _modelGroup_IsInstantiated As Boolean = False
  Private _modelGroup_SimpleList_IsInstantiated As Boolean = False
  Private _modelGroupItem_IsInstantiated As Boolean = False
  Private _movement_AssetList_IsInstantiated As Boolean = False
  Private _movement_CheckInMovedFromConveyorList_IsInstantiated As Boolean = False
  Private _movement_CheckInMovedFromConveyorWebList_IsInstantiated As Boolean = False
  Private _movement_DispatchOrderProcessedList_IsInstantiated As Boolean = False
  Private _movement_DispatchOrderProcessedWebList_IsInstantiated As Boolean = False
  Private _movement_DispatchPalletList_IsInstantiated As Boolean = False
  Private _movement_List_IsInstantiated As Boolean = False
  Private _movement_ReportList_IsInstantiated As Boolean = False
  Private _movement_StockCageAssetList_IsInstantiated As Boolean = False
  Private _movement_StocktakeList_IsInstantiated As Boolean = False
  Private _movementType_SimpleList_IsInstantiated As Boolean = False
  Private _nominalCode_IsInstantiated As Boolean = False
  Private _overnight_IsInstantiated As Boolean = False
  Private _permissions_IsInstantiated As Boolean = False
  Private _permissions_Web_IsInstantiated As Boolean = False
  Private _permissionType_IsInstantiated As Boolean = False
  Private _pickList_IsInstantiated As Boolean = False
  Private _pickList_Abort_IsInstantiated As Boolean = False
  Private _pickList_Cancel_IsInstantiated As Boolean = False
  Private _pickList_Complete_IsInstantiated As Boolean = False
  Private _pickList_Confirm_IsInstantiated As Boolean = False
  Private _pickList_List_IsInstantiated As Boolean = False
  Private _pickListItem_IsInstantiated As Boolean = False
  Private _pickListItem_Abort_IsInstantiated As Boolean = False
  Private _pickListItem_DispatchOrderStockLocation_IsInstantiated As Boolean = False
  Private _pickListItem_List_IsInstantiated As Boolean = False
  Private _pickListItem_Missing_IsInstantiated As Boolean = False
  Private _pickListItem_Received_IsInstantiated As Boolean = False
  Private _pickListItemStatus_IsInstantiated As Boolean = False
  Private _pickListStatus_IsInstantiated As Boolean = False
  Private _refreshIndexes_IsInstantiated As Boolean = False
  Private _refreshViews_IsInstantiated As Boolean = False
  Private _remoteServer_IsInstantiated As Boolean = False
  Private _remoteServer_UpdateScript_IsInstantiated As Boolean = False
  Private _remoteServerType_IsInstantiated As Boolean = False
  Private _repatAsset_SuggestedOwnerRecipientList_IsInstantiated As Boolean = False
  Private _repatAssetAction_IsInstantiated As Boolean = False
  Private _repatAssetAction_Commit_IsInstantiated As Boolean = False
  Private _repatAssetAction_InvalidImport_IsInstantiated As Boolean = False
  Private _repatAssetAction_List_IsInstantiated As Boolean = False
  Private _repatAssetAction_ValidImport_IsInstantiated As Boolean = False
  Private _repatAssetActionFile_IsInstantiated As Boolean = False
  Private _repatAssetActionImport_Delete_IsInstantiated As Boolean = False
  Private _repatAssetActionImport_DeleteInvalid_IsInstantiated As Boolean = False
  Private _repatAssetActionImport_Validate_IsInstantiated As Boolean = False
  Private _repatAssetAllOwner_RecipientList_IsInstantiated As Boolean = False
  Private _repatAssetDecision_IsInstantiated As Boolean = False
  Private _repatAssetStatus_IsInstantiated As Boolean = False
  Private _reportFile_IsInstantiated As Boolean = False
  Private _reportFile_FileRefID_IsInstantiated As Boolean = False
  Private _reportFile_IsActive_IsInstantiated As Boolean = False
  Private _reportFile_Pending_IsInstantiated As Boolean = False
  Private _reportFile_Refresh_IsInstantiated As Boolean = False
  Private _reportType_IsInstantiated As Boolean = False
  Private _returnReason_IsInstantiated As Boolean = False
  Private _revokeAndGrant_IsInstantiated As Boolean = False
  Private _rowSecurity_IsInstantiated As Boolean = False
  Private _salesOrder_IsInstantiated As Boolean = False
  Private _salesOrder_Add_IsInstantiated As Boolean = False
  Private _salesOrder_CalcTotals_IsInstantiated As Boolean = False
  Private _salesOrder_Cancel_IsInstantiated As Boolean = False
  Private _salesOrder_CheckIn_IsInstantiated As Boolean = False
  Private _salesOrder_Confirm_IsInstantiated As Boolean = False
  Private _salesOrder_ConsignmentRecipientList_IsInstantiated As Boolean = False
  Private _salesOrder_Delivery_IsInstantiated As Boolean = False
  Private _salesOrder_DisposalReportSent_IsInstantiated As Boolean = False
  Private _salesOrder_List_IsInstantiated As Boolean = False
  Private _salesOrder_OriginatorRecipientList_IsInstantiated As Boolean = False
  Private _salesOrder_Overnight_IsInstantiated As Boolean = False
  Private _salesOrder_Refresh_IsInstantiated As Boolean = False
  Private _salesOrder_RepatriationReportSent_IsInstantiated As Boolean = False
  Private _salesOrder_Report_IsInstantiated As Boolean = False
  Private _salesOrder_SalesOrderLoadID_IsInstantiated As Boolean = False
  Private _salesOrder_SalesOrderLoadList_IsInstantiated As Boolean = False
  Private _salesOrder_Search_IsInstantiated As Boolean = False
  Private _salesOrder_TriageConsignmentReportSent_IsInstantiated As Boolean = False
  Private _salesOrder_TriageOriginatorReportSent_IsInstantiated As Boolean = False
  Private _salesOrderAssetType_IsInstantiated As Boolean = False
  Private _salesOrderAssetType_List_IsInstantiated As Boolean = False
  Private _salesOrderFile_IsInstantiated As Boolean = False
  Private _salesOrderLine_IsInstantiated As Boolean = False
  Private _salesOrderLine_AdditionalAsset_ReportList_IsInstantiated As Boolean = False
  Private _salesOrderLine_ApproveAllForDestruction_IsInstantiated As Boolean = False
  Private _salesOrderLine_ApproveAllForDispatch_IsInstantiated As Boolean = False
  Private _salesOrderLine_ApproveDispatch_IsInstantiated As Boolean = False
  Private _salesOrderLine_AssetMatchTypeID_IsInstantiated As Boolean = False
  Private _salesOrderLine_AssetReportStatusID_IsInstantiated As Boolean = False
  Private _salesOrderLine_AssetSerialNo_IsInstantiated As Boolean = False
  Private _salesOrderLine_AssetSerialNoList_IsInstantiated As Boolean = False
  Private _salesOrderLine_AssetServiceItem_IsInstantiated As Boolean = False
  Private _salesOrderLine_AssetServiceItemCalcTotals_IsInstantiated As Boolean = False
  Private _salesOrderLine_AuditTrail_IsInstantiated As Boolean = False
  Private _salesOrderLine_ByAssetID_IsInstantiated As Boolean = False
  Private _salesOrderLine_ByDispatchLoadID_IsInstantiated As Boolean = False
  Private _salesOrderLine_ByDispatchOrderID_IsInstantiated As Boolean = False
  Private _salesOrderLine_CalcSuggestedServiceContractID_IsInstantiated As Boolean = False
  Private _salesOrderLine_CalcTotals_IsInstantiated As Boolean = False
  Private _salesOrderLine_CheckedInList_IsInstantiated As Boolean = False
  Private _salesOrderLine_CheckedInRefresh_IsInstantiated As Boolean = False
  Private _salesOrderLine_CheckedInWebList_IsInstantiated As Boolean = False
  Private _salesOrderLine_CheckIn_IsInstantiated As Boolean = False
  Private _salesOrderLine_CheckInChangeList_IsInstantiated As Boolean = False
  Private _salesOrderLine_CheckInEditor_IsInstantiated As Boolean = False
  Private _salesOrderLine_CheckInPhoto_IsInstantiated As Boolean = False
  Private _salesOrderLine_ClearConveyor_IsInstantiated As Boolean = False
  Private _salesOrderLine_ClearLastForeignAssetDecisionByUID_IsInstantiated As Boolean = False
  Private _salesOrderLine_ClearLastRepatAssetDecisionByUID_IsInstantiated As Boolean = False
  Private _salesOrderLine_Commit_IsInstantiated As Boolean = False
  Private _salesOrderLine_ConveyorList_IsInstantiated As Boolean = False
  Private _salesOrderLine_DeleteIncorrectCheckIn_IsInstantiated As Boolean = False
  Private _salesOrderLine_Destroy_IsInstantiated As Boolean = False
  Private _salesOrderLine_DestroyAll_IsInstantiated As Boolean = False
  Private _salesOrderLine_Destroyed_ReportList_IsInstantiated As Boolean = False
  Private _salesOrderLine_DestructionApprovalList_IsInstantiated As Boolean = False
  Private _salesOrderLine_DestructionApproved_ReportList_IsInstantiated As Boolean = False
  Private _salesOrderLine_DestructionList_IsInstantiated As Boolean = False
  Private _salesOrderLine_DispatchApprovalList_IsInstantiated As Boolean = False
  Private _salesOrderLine_DispatchApproved_ReportList_IsInstantiated As Boolean = False
  Private _salesOrderLine_Dispatched_ReportList_IsInstantiated As Boolean = False
  Private _salesOrderLine_DispatchLayerStockLocationID_IsInstantiated As Boolean = False
  Private _salesOrderLine_DispatchPalletStockLocationID_IsInstantiated As Boolean = False
  Private _salesOrderLine_ExpectedAsset_ReportList_IsInstantiated As Boolean = False
  Private _salesOrderLine_FailedInWarranty_ReportList_IsInstantiated As Boolean = False
  Private _salesOrderLine_FailedNonWarranty_ReportList_IsInstantiated As Boolean = False
  Private _salesOrderLine_FailedOutWarranty_ReportList_IsInstantiated As Boolean = False
  Private _salesOrderLine_FailedUnknownWarranty_ReportList_IsInstantiated As Boolean = False
  Private _salesOrderLine_ForeignAssetActionText_IsInstantiated As Boolean = False
  Private _salesOrderLine_ForeignAssetConfirmedList_IsInstantiated As Boolean = False
  Private _salesOrderLine_ForeignAssetConfirmedSummaryList_IsInstantiated As Boolean = False
  Private _salesOrderLine_ForeignAssetConsignmentClientEmailSent_IsInstantiated As Boolean = False
  Private _salesOrderLine_ForeignAssetDecision_IsInstantiated As Boolean = False
  Private _salesOrderLine_ForeignAssetDecisionInProgressList_IsInstantiated As Boolean = False
  Private _salesOrderLine_ForeignAssetDecisionReviewList_IsInstantiated As Boolean = False
  Private _salesOrderLine_ForeignAssetDispatchDestructionList_IsInstantiated As Boolean = False
  Private _salesOrderLine_ForeignAssetOriginatorClientEmailSent_IsInstantiated As Boolean = False
  Private _salesOrderLine_ForeignAssetPendingList_IsInstantiated As Boolean = False
  Private _salesOrderLine_ForeignAssetPendingSummaryList_IsInstantiated As Boolean = False
  Private _salesOrderLine_InvalidImport_IsInstantiated As Boolean = False
  Private _salesOrderLine_InvalidServiceContractList_IsInstantiated As Boolean = False
  Private _salesOrderLine_IsCheckedInServiceContractReq_IsInstantiated As Boolean = False
  Private _salesOrderLine_IsCheckedInServiceContractReqSummary_IsInstantiated As Boolean = False
  Private _salesOrderLine_LastCheckedIn_IsInstantiated As Boolean = False
  Private _salesOrderLine_List_IsInstantiated As Boolean = False
  Private _salesOrderLine_MissingFileRefID_IsInstantiated As Boolean = False
  Private _salesOrderLine_MoreWorkReq_IsInstantiated As Boolean = False
  Private _salesOrderLine_OperativeDestructionList_IsInstantiated As Boolean = False
  Private _salesOrderLine_OperativeProcessingCalc_IsInstantiated As Boolean = False
  Private _salesOrderLine_OperativeProcessingList_IsInstantiated As Boolean = False
  Private _salesOrderLine_OperativeProcessingRefresh_IsInstantiated As Boolean = False
  Private _salesOrderLine_OperativeSummarySubTotalList_IsInstantiated As Boolean = False
  Private _salesOrderLine_OperativeSummaryTotalList_IsInstantiated As Boolean = False
  Private _salesOrderLine_OriginalServiceContractID_IsInstantiated As Boolean = False
  Private _salesOrderLine_OriginalServiceContractList_IsInstantiated As Boolean = False
  Private _salesOrderLine_Overnight_IsInstantiated As Boolean = False
  Private _salesOrderLine_ProcessingCheckedInList_IsInstantiated As Boolean = False
  Private _salesOrderLine_ProcessingCheckInPhotoList_IsInstantiated As Boolean = False
  Private _salesOrderLine_ProcessingComplete_ReportList_IsInstantiated As Boolean = False
  Private _salesOrderLine_ProcessingDestructionList_IsInstantiated As Boolean = False
  Private _salesOrderLine_ProcessingForeignAssetDecisionList_IsInstantiated As Boolean = False
  Private _salesOrderLine_ProcessingList_IsInstantiated As Boolean = False
  Private _salesOrderLine_ProcessingRefresh_IsInstantiated As Boolean = False
  Private _salesOrderLine_ProcessingSearch_IsInstantiated As Boolean = False
  Private _salesOrderLine_ProcessingStocktakeAssetList_IsInstantiated As Boolean = False
  Private _salesOrderLine_ProcessingSummaryList_IsInstantiated As Boolean = False
  Private _salesOrderLine_QuarantineList_IsInstantiated As Boolean = False
  Private _salesOrderLine_ReceivedAsset_ReportList_IsInstantiated As Boolean = False
  Private _salesOrderLine_RepatAllOwnerEmailList_IsInstantiated As Boolean = False
  Private _salesOrderLine_RepatAllOwnerEmailSent_IsInstantiated As Boolean = False
  Private _salesOrderLine_RepatAssetActionList_IsInstantiated As Boolean = False
  Private _salesOrderLine_RepatAssetActionText_IsInstantiated As Boolean = False
  Private _salesOrderLine_RepatAssetDecision_IsInstantiated As Boolean = False
  Private _salesOrderLine_RepatAssetDecisionInProgressList_IsInstantiated As Boolean = False
  Private _salesOrderLine_RepatAssetDecisionReviewList_IsInstantiated As Boolean = False
  Private _salesOrderLine_RepatAssetDispatchDestructionList_IsInstantiated As Boolean = False
  Private _salesOrderLine_RepatList_IsInstantiated As Boolean = False
  Private _salesOrderLine_Repatriated_ReportList_IsInstantiated As Boolean = False
  Private _salesOrderLine_RepatriationTransferList_IsInstantiated As Boolean = False
  Private _salesOrderLine_RepatSuggestedOwnerEmailSent_IsInstantiated As Boolean = False
  Private _salesOrderLine_RepatSummaryList_IsInstantiated As Boolean = False
  Private _salesOrderLine_ReportList_IsInstantiated As Boolean = False
  Private _salesOrderLine_SalesOrderLineInvoiceStatusID_IsInstantiated As Boolean = False
  Private _salesOrderLine_ServiceContractID_IsInstantiated As Boolean = False
  Private _salesOrderLine_ServiceContractTransferList_IsInstantiated As Boolean = False
  Private _salesOrderLine_SimpleList_IsInstantiated As Boolean = False
  Private _salesOrderLine_StockLayerStockLocationEditor_IsInstantiated As Boolean = False
  Private _salesOrderLine_StockLayerStockLocationID_IsInstantiated As Boolean = False
  Private _salesOrderLine_Stored_ReportList_IsInstantiated As Boolean = False
  Private _salesOrderLine_Summary_ReportList_IsInstantiated As Boolean = False
  Private _salesOrderLine_TriageAsset_ReportList_IsInstantiated As Boolean = False
  Private _salesOrderLine_UndoApproveAllForDispatch_IsInstantiated As Boolean = False
  Private _salesOrderLine_UndoDestructionApproval_IsInstantiated As Boolean = False
  Private _salesOrderLine_UndoDispatchApprovalList_IsInstantiated As Boolean = False
  Private _salesOrderLine_UndoForeignAssetDecision_IsInstantiated As Boolean = False
  Private _salesOrderLine_UndoIncorrectlyDestroyedAsset_IsInstantiated As Boolean = False
  Private _salesOrderLine_UndoRepatAssetDecision_IsInstantiated As Boolean = False
  Private _salesOrderLine_UpdateOwnerClient_IsInstantiated As Boolean = False
  Private _salesOrderLine_UpdateServiceContract_IsInstantiated As Boolean = False
  Private _salesOrderLine_Validate_IsInstantiated As Boolean = False
  Private _salesOrderLine_ValidImport_IsInstantiated As Boolean = False
  Private _salesOrderLine_WebAuditTrail_IsInstantiated As Boolean = False
  Private _salesOrderLineFile_IsInstantiated As Boolean = False
  Private _salesOrderLineFile_Import_IsInstantiated As Boolean = False
  Private _salesOrderLineImport_Delete_IsInstantiated As Boolean = False
  Private _salesOrderLineImport_DeleteInvalid_IsInstantiated As Boolean = False
  Private _salesOrderLineImport_Validate_IsInstantiated As Boolean = False
  Private _salesOrderLoad_IsInstantiated As Boolean = False
  Private _salesOrderLoad_Cancel_IsInstantiated As Boolean = False
  Private _salesOrderLoad_List_IsInstantiated As Boolean = False
  Private _salesOrderLoad_Search_IsInstantiated As Boolean = False
  Private _salesOrderLoadStatus_IsInstantiated As Boolean = False
  Private _salesOrderMode_Overnight_IsInstantiated As Boolean = False
  Private _salesOrderMode_Update_IsInstantiated As Boolean = False
  Private _salesOrderStatus_IsInstantiated As Boolean = False
  Private _salesOrderTransferLine_IsInstantiated As Boolean = False
  Private _salesOrderTransferLine_Add_IsInstantiated As Boolean = False
  Private _salesOrderTransferLine_AddAllRepatriation_IsInstantiated As Boolean = False
  Private _salesOrderTransferLine_AddAllServiceContract_IsInstantiated As Boolean = False
  Private _salesOrderTransferLine_Commit_IsInstantiated As Boolean = False
  Private _salesOrderTransferLine_Delete_IsInstantiated As Boolean = False
  Private _salesOrderTransferLine_InvalidImport_IsInstantiated As Boolean = False
  Private _salesOrderTransferLine_List_IsInstantiated As Boolean = False
  Private _salesOrderTransferLine_ServiceContractID_IsInstantiated As Boolean = False
  Private _salesOrderTransferLine_ValidImport_IsInstantiated As Boolean = False
  Private _salesOrderTransferLineImport_Delete_IsInstantiated As Boolean = False
  Private _salesOrderTransferLineImport_DeleteInvalid_IsInstantiated As Boolean = False
  Private _salesOrderTransferLineImport_Validate_IsInstantiated As Boolean = False
  Private _salesOrderType_IsInstantiated As Boolean = False
  Private _serverEdition_IsInstantiated As Boolean = False
  Private _serviceContract_IsInstantiated As Boolean = False
  Private _serviceContract_BySalesOrderID_IsInstantiated As Boolean = False
  Private _serviceContract_CheckIn_IsInstantiated As Boolean = False
  Private _serviceContract_Confirm_IsInstantiated As Boolean = False
  Private _serviceContract_List_IsInstantiated As Boolean = False
  Private _serviceContract_SimpleList_IsInstantiated As Boolean = False
  Private _serviceContract_UpdateAssetType_IsInstantiated As Boolean = False
  Private _serviceContractAssignment_IsInstantiated As Boolean = False
  Private _serviceContractAssignment_List_IsInstantiated As Boolean = False
  Private _serviceContractFile_IsInstantiated As Boolean = False
  Private _serviceContractItem_Commit_IsInstantiated As Boolean = False
  Private _serviceContractItem_InvalidImport_IsInstantiated As Boolean = False
  Private _serviceContractItem_List_IsInstantiated As Boolean = False
  Private _serviceContractItem_ValidImport_IsInstantiated As Boolean = False
  Private _serviceContractItemImport_Delete_IsInstantiated As Boolean = False
  Private _serviceContractItemImport_DeleteInvalid_IsInstantiated As Boolean = False
  Private _serviceContractItemImport_Validate_IsInstantiated As Boolean = False
  Private _serviceContractModel_IsInstantiated As Boolean = False
  Private _serviceItem_IsInstantiated As Boolean = False
  Private _serviceItem_Copy_IsInstantiated As Boolean = False
  Private _serviceItem_List_IsInstantiated As Boolean = False
  Private _serviceItem_SortOrder_IsInstantiated As Boolean = False
  Private _serviceItemFailureCategory_IsInstantiated As Boolean = False
  Private _serviceItemFailureCategory_List_IsInstantiated As Boolean = False
  Private _serviceItemType_IsInstantiated As Boolean = False
  Private _serviceType_IsInstantiated As Boolean = False
  Private _serviceType_All_IsInstantiated As Boolean = False
  Private _sIMIMEI_RecoveryList_IsInstantiated As Boolean = False
  Private _smartMeterGroup_IsInstantiated As Boolean = False
  Private _sQLRoleMember_AddAll_IsInstantiated As Boolean = False
  Private _sQLRoleMember_DropAll_IsInstantiated As Boolean = False
  Private _sQLUser_Invalid_IsInstantiated As Boolean = False
  Private _sQLUser_Missing_IsInstantiated As Boolean = False
  Private _stockLocation_IsInstantiated As Boolean = False
  Private _stockLocation_AddDispatchPallet_IsInstantiated As Boolean = False
  Private _stockLocation_AddStockCage_IsInstantiated As Boolean = False
  Private _stockLocation_AssignAllDispatchPalletDispatchLoadID_IsInstantiated As Boolean = False
  Private _stockLocation_AssignDispatchPalletDispatchLoadID_IsInstantiated As Boolean = False
  Private _stockLocation_BatchAddHandlingUnit_IsInstantiated As Boolean = False
  Private _stockLocation_CheckInArea_IsInstantiated As Boolean = False
  Private _stockLocation_CloseDispatchPallet_IsInstantiated As Boolean = False
  Private _stockLocation_CloseStockCage_IsInstantiated As Boolean = False
  Private _stockLocation_CompleteDispatchLayer_IsInstantiated As Boolean = False
  Private _stockLocation_CompleteDispatchPallet_IsInstantiated As Boolean = False
  Private _stockLocation_CompleteStockCage_IsInstantiated As Boolean = False
  Private _stockLocation_CompleteStockLayer_IsInstantiated As Boolean = False
  Private _stockLocation_DeliveryPalletCheckIn_IsInstantiated As Boolean = False
  Private _stockLocation_DeliveryPalletLabel_IsInstantiated As Boolean = False
  Private _stockLocation_DeliveryPalletList_IsInstantiated As Boolean = False
  Private _stockLocation_DeliveryPalletParentStockLocationID_IsInstantiated As Boolean = False
  Private _stockLocation_DispatchLayerList_IsInstantiated As Boolean = False
  Private _stockLocation_DispatchLayerSimpleList_IsInstantiated As Boolean = False
  Private _stockLocation_DispatchPallet_IsInstantiated As Boolean = False
  Private _stockLocation_DispatchPalletIsCompleteOrClosedList_IsInstantiated As Boolean = False
  Private _stockLocation_DispatchPalletLabel_IsInstantiated As Boolean = False
  Private _stockLocation_DispatchPalletList_IsInstantiated As Boolean = False
  Private _stockLocation_DispatchPalletParentStockLocationID_IsInstantiated As Boolean = False
  Private _stockLocation_EmptyStockCage_IsInstantiated As Boolean = False
  Private _stockLocation_GenerateStockCage_IsInstantiated As Boolean = False
  Private _stockLocation_HandlingUnit_IsInstantiated As Boolean = False
  Private _stockLocation_HandlingUnitLabel_IsInstantiated As Boolean = False
  Private _stockLocation_HandlingUnitList_IsInstantiated As Boolean = False
  Private _stockLocation_HandlingUnitParentStockLocationID_IsInstantiated As Boolean = False
  Private _stockLocation_ItemList_IsInstantiated As Boolean = False
  Private _stockLocation_ItemReportList_IsInstantiated As Boolean = False
  Private _stockLocation_Overnight_IsInstantiated As Boolean = False
  Private _stockLocation_SimpleList_IsInstantiated As Boolean = False
  Private _stockLocation_StockCage_IsInstantiated As Boolean = False
  Private _stockLocation_StockCageByHandlingUnitList_IsInstantiated As Boolean = False
  Private _stockLocation_StockCageCount_IsInstantiated As Boolean = False
  Private _stockLocation_StockCageLabel_IsInstantiated As Boolean = False
  Private _stockLocation_StockCageList_IsInstantiated As Boolean = False
  Private _stockLocation_StockCageMixedAsset_IsInstantiated As Boolean = False
  Private _stockLocation_StockCageMixedAssetList_IsInstantiated As Boolean = False
  Private _stockLocation_StockCageParentStockLocationID_IsInstantiated As Boolean = False
  Private _stockLocation_StockCageSearch_IsInstantiated As Boolean = False
  Private _stockLocation_StockCageSimpleList_IsInstantiated As Boolean = False
  Private _stockLocation_StockLayerList_IsInstantiated As Boolean = False
  Private _stockLocation_StockLayerSimpleList_IsInstantiated As Boolean = False
  Private _stockLocation_StockLocation_IsInstantiated As Boolean = False
  Private _stockLocation_StockLocationList_IsInstantiated As Boolean = False
  Private _stockLocation_StockTakeSearch_IsInstantiated As Boolean = False
  Private _stockLocation_SuggestedDispatchPallet_IsInstantiated As Boolean = False
  Private _stockLocation_SuggestedStockCageByAssetID_IsInstantiated As Boolean = False
  Private _stockLocation_SuggestedStockCageCheckIn_IsInstantiated As Boolean = False
  Private _stockLocation_Summary_IsInstantiated As Boolean = False
  Private _stockLocation_Validate_IsInstantiated As Boolean = False
  Private _stockLocationMovement_HandlingUnitStockCageList_IsInstantiated As Boolean = False
  Private _stockLocationMovement_ItemStockLocationList_IsInstantiated As Boolean = False
  Private _stockLocationMovement_List_IsInstantiated As Boolean = False
  Private _stockLocationMovement_PickListList_IsInstantiated As Boolean = False
  Private _stockLocationMovement_ReportList_IsInstantiated As Boolean = False
  Private _stockLocationMovement_StocktakeList_IsInstantiated As Boolean = False
  Private _stockLocationStatus_IsInstantiated As Boolean = False
  Private _stockLocationType_SimpleList_IsInstantiated As Boolean = False
  Private _stockTake_IsInstantiated As Boolean = False
  Private _stocktake_CalcTotals_IsInstantiated As Boolean = False
  Private _stocktake_Cancel_IsInstantiated As Boolean = False
  Private _stocktake_Complete_IsInstantiated As Boolean = False
  Private _stocktake_List_IsInstantiated As Boolean = False
  Private _stockTake_Simple_IsInstantiated As Boolean = False
  Private _stocktake_SimpleList_IsInstantiated As Boolean = False
  Private _stocktakeAsset_IsInstantiated As Boolean = False
  Private _stocktakeAsset_FullList_IsInstantiated As Boolean = False
  Private _stocktakeAsset_WebList_IsInstantiated As Boolean = False
  Private _stocktakeAssetAudit_IsInstantiated As Boolean = False
  Private _stocktakeAssetAudit_Commit_IsInstantiated As Boolean = False
  Private _stocktakeAssetAudit_InvalidImport_IsInstantiated As Boolean = False
  Private _stocktakeAssetAudit_ValidImport_IsInstantiated As Boolean = False
  Private _stocktakeAssetAuditImport_Delete_IsInstantiated As Boolean = False
  Private _stocktakeAssetAuditImport_DeleteInvalid_IsInstantiated As Boolean = False
  Private _stocktakeAssetAuditImport_Validate_IsInstantiated As Boolean = False
  Private _stocktakeItem_IsInstantiated As Boolean = False
  Private _stocktakeItem_FullList_IsInstantiated As Boolean = False
  Private _stocktakeItemStatus_IsInstantiated As Boolean = False
  Private _stocktakeStatus_IsInstantiated As Boolean = False
  Private _stocktakeStockLocation_IsInstantiated As Boolean = False
  Private _stocktakeStockLocation_Complete_IsInstantiated As Boolean = False
  Private _stocktakeStockLocation_DispatchPallet_IsInstantiated As Boolean = False
  Private _stocktakeStockLocation_DispatchPalletList_IsInstantiated As Boolean = False
  Private _stocktakeStockLocation_HandlingUnit_IsInstantiated As Boolean = False
  Private _stocktakeStockLocation_SimpleList_IsInstantiated As Boolean = False
  Private _stocktakeStockLocation_StockCage_IsInstantiated As Boolean = False
  Private _stocktakeStockLocation_StockCageList_IsInstantiated As Boolean = False
  Private _stocktakeStockLocation_StockLocation_IsInstantiated As Boolean = False
  Private _stocktakeStockLocation_StockLocationList_IsInstantiated As Boolean = False
  Private _stocktakeStockLocation_StocktakeAssetCount_IsInstantiated As Boolean = False
  Private _stocktakeStockLocation_StocktakeItemCount_IsInstantiated As Boolean = False
  Private _stocktakeStockLocation_TempStockCageStockLocationID_IsInstantiated As Boolean = False
  Private _stocktakeType_IsInstantiated As Boolean = False
  Private _sysDate_IsInstantiated As Boolean = False
  Private _sysDateTime_IsInstantiated As Boolean = False
  Private _templateFile_IsInstantiated As Boolean = False
  Private _title_IsInstantiated As Boolean = False
  Private _trafficLight_IsInstantiated As Boolean = False
  Private _twoFactorDevice_IsInstantiated As Boolean = False
  Private _twoFactorDevice_Overnight_IsInstantiated As Boolean = False
  Private _twoFactorType_IsInstantiated As Boolean = False
  Private _unauthorisedSession_IsInstantiated As Boolean = False
  Private _undoDispatchApproval_Commit_IsInstantiated As Boolean = False
  Private _undoDispatchApproval_InvalidImport_IsInstantiated As Boolean = False
  Private _undoDispatchApproval_ValidImport_IsInstantiated As Boolean = False
  Private _undoDispatchApprovalImport_Delete_IsInstantiated As Boolean = False
  Private _undoDispatchApprovalImport_DeleteInvalid_IsInstantiated As Boolean = False
  Private _undoDispatchApprovalImport_Validate_IsInstantiated As Boolean = False
  Private _undoRepatAssetAction_Commit_IsInstantiated As Boolean = False
  Private _undoRepatAssetAction_InvalidImport_IsInstantiated As Boolean = False
  Private _undoRepatAssetAction_ValidImport_IsInstantiated As Boolean = False
  Private _undoRepatAssetActionImport_Delete_IsInstantiated As Boolean = False
  Private _undoRepatAssetActionImport_DeleteInvalid_IsInstantiated As Boolean = False
  Private _undoRepatAssetActionImport_Validate_IsInstantiated As Boolean = False
  Private _vATRate_IsInstantiated As Boolean = False
  Private _vATType_IsInstantiated As Boolean = False
  Private _websiteAction_IsInstantiated As Boolean = False
  Private _workflowType_IsInstantiated As Boolean = False
  Private _yNAnswer_PassFail_IsInstantiated As Boolean = False
  Private _yNAnswer_YesNo_IsInstantiated As Boolean = False




#Region "Database Initialisation and Connection"

  ''' <summary>
  ''' Indicates whether the connected server is a SQL Azure server.
  ''' </summary>
  Public Property IsAzure As Boolean

  ''' <summary>
  ''' Indicates whether the connected database is a live database.
  ''' </summary>
  Public Property IsLiveDatabase As Boolean

  ''' <summary>
  ''' Indicates whether the connected server is a live server.
  ''' </summary>
  Public Property IsLiveServer As Boolean

  ''' <summary>
  ''' Opens the connection to the database and, on first connection, downloads the DBProcData
  ''' and the configuration data.
  ''' </summary>
  ''' <param name="dbServer">The database server.</param>
  ''' <param name="dbName">The database name.</param>
  ''' <param name="dbUser">The database user.</param>
  ''' <param name="dbUserPassword">The database user's password.</param>
  ''' <returns>True if the connection was opened and initialised successfully.</returns>
  Public Function OpenConn(dbServer As String, dbName As String, dbUser As String, dbUserPassword As String) As Boolean
    If Not DBConnection.OpenConn(dbServer, dbName, dbUser, dbUserPassword) Then
      Return False
    End If
    ' This query runs before the DBProcData table is loaded, so it cannot depend on per-procedure
    ' settings.
    Dim edition As CacheItem = ExecuteSqlSelect("SELECT CONVERT(VARCHAR(MAX), SERVERPROPERTY('edition')) AS ServerEdition")
    If Not edition.Success Then
      DBConnection.ConnectionError = edition.UserErrorMessage(Nothing)
      Return False
    End If
    If edition.IsEmpty Then
      DBConnection.ConnectionError = edition.EmptyDataErrorMessage
      Return False
    End If
    ' The edition is trimmed and compared exactly; any other edition text leaves IsAzure False.
    IsAzure = edition.Data.Rows(0).Field(Of String)("ServerEdition").Trim() = "SQL Azure"
    ' For master, neither DBProcData nor the config row is loaded, so the live flags are left
    ' unchanged.
    If dbName <> "master" Then
      ' DBProcData is downloaded once per instance, and later OpenConn calls reuse it.
      If _dbProcDataData Is Nothing Then
        Dim procData As CacheItem = DBProcData.[Get](Nothing)
        If Not procData.Success Then
          DBConnection.ConnectionError = procData.UserErrorMessage(Nothing)
          Return False
        End If
        If procData.IsEmpty Then
          DBConnection.ConnectionError = procData.EmptyDataErrorMessage
          Return False
        End If
        _dbProcDataData = procData.Data
      End If
      ' The config row is read only until a read succeeds, after which the live flags stay fixed.
      ' A failure here keeps the loaded DBProcData, so a retry only refetches the config.
      If Not _isInitialised Then
        Dim configData As CacheItem = Config.[Get](Nothing)
        If Not configData.Success Then
          DBConnection.ConnectionError = configData.UserErrorMessage(Nothing)
          Return False
        End If
        ' Exactly one config row is required; zero or several rows fail the connection.
        If Not configData.IsSingleRow Then
          DBConnection.ConnectionError = configData.SingleRowDataErrorMessage
          Return False
        End If
        IsLiveDatabase = configData.Data.Rows(0).Field(Of Boolean)(Silos.Config.Fields.ISLIVEDATABASE)
        IsLiveServer = configData.Data.Rows(0).Field(Of Boolean)(Silos.Config.Fields.ISLIVESERVER)
        _isInitialised = True
      End If
    End If
    Return True
  End Function

  ''' <summary>
  ''' Closes the connection to the database.
  ''' </summary>
  Public Sub CloseConn()
    DBConnection.CloseConn()
  End Sub

#Region "DBProcData"

  ''' <summary>
  ''' Gets the query-timeout value(in Seconds) for a specified ProcID.
  ''' </summary>
  ''' <param name="ProcID">The procId which is the primary key of the DBProcData table.</param>
  ''' <returns>The configured HData query timeout for the current client.</returns>
  Friend Function GetQueryTimeout(ProcID As Integer) As Integer
    Const DEFAULT_TIMEOUT As Integer = 30
    ' This is a special case of timeout calling the DBROUTINE table. Changing the timeout for 
    ' DBROUTINE should not be required as the cached data saves frequently requesting it from
    ' the database and doing so perpetuates the risk of getting blocked out, so only add another
    ' special case for this value if absolutely necessary, and think twice first.
    If ProcID = 18521 Then ' DBROUTINE
      Return DEFAULT_TIMEOUT
    End If
    Dim row As DataRow = GeneralHelpers.SafeRows(GeneralHelpers.Filter(_dbProcDataData, Silos.DBProcData.Fields.PROCID, ProcID), 0)
    ' The default applies both when no row matches ProcID and when QueryTimeout is null.
    Return If(row?.Field(Of Integer?)(Silos.DBProcData.Fields.QUERYTIMEOUT), DEFAULT_TIMEOUT)
  End Function

  ''' <summary>
  ''' Returns a CacheExpiryMins value obtained by calling p_SilicoDB_get_all_DBProcData 
  ''' for the given procId. 
  ''' </summary>
  ''' <param name="ProcID">The procId which is the primary key of the DBProcData table.</param>
  ''' <returns>the CacheExpiryMins value in minutes for the passed proc</returns>
  Friend Function GetCacheExpiryMins(ProcID As Integer) As Integer

    Const DEFAULT_CACHE_EXPIRY_MINS As Integer = 900 ' 15 Hours
    ' DBROUTINE gets the fixed default without consulting DBProcData, for the same reason as the
    ' query timeout.
    If ProcID = 18521 Then ' DBROUTINE
      Return DEFAULT_CACHE_EXPIRY_MINS
    End If
    Dim row As DataRow = GeneralHelpers.SafeRows(GeneralHelpers.Filter(_dbProcDataData, Silos.DBProcData.Fields.PROCID, ProcID), 0)
    ' The default applies both when no row matches ProcID and when CacheExpiryMins is null.
    Return If(row?.Field(Of Integer?)(Silos.DBProcData.Fields.CACHEEXPIRYMINS), DEFAULT_CACHE_EXPIRY_MINS)

  End Function

  ''' <summary>
  ''' Returns a MaxRows value obtained by calling p_SilicoDB_get_all_DBProcData 
  ''' for the given procId. 
  ''' </summary>
  ''' <param name="ProcID">The procId which is the primary key of the DBProcData table.</param>
  ''' <returns>the MaxRows value for the passed proc.</returns>
  Friend Function GetMaxRows(ProcID As Integer) As Integer?
    ' DBROUTINE never gets a row limit from DBProcData.
    If ProcID = 18521 Then
      Return Nothing
    End If
    Dim row As DataRow = GeneralHelpers.SafeRows(GeneralHelpers.Filter(_dbProcDataData, Silos.DBProcData.Fields.PROCID, ProcID), 0)
    ' This is Nothing both when no row matches ProcID and when MaxRows is null.
    Dim maxRows? As Integer = row?.Field(Of Integer?)(Silos.DBProcData.Fields.MAXROWS)
    If maxRows.HasValue Then
      Return maxRows
    Else
      Return Nothing
    End If
  End Function

#End Region

#End Region


#Region "Proc_InfoMessage Subroutines - Event handlers"


  ''' <summary>
  ''' Gets a print result after executing a db procedure
  ''' </summary>
  ''' <param name="e">SQLInfoMessageEventArgs</param>
  ''' <remarks>
  ''' This subroutine is triggered once a db procedure has been executed so we can have the Proc_Info messages
  ''' at the time of calling the ExecuteSQLCommand function.
  ''' </remarks>
  Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
    ' We don't log potential caution when commenting out the Sp as some other test are failing
    ' The caution is "Caution: Changing any part of an object name could break scripts and stored procedures."
    If e.Message <> "Caution: Changing any part of an object name could break scripts and stored procedures." Then
      InfoMessage.AppendLine(e.Message)
    End If
  End Sub

#End Region

#Region "DBService Worker Methods"

#Region "ExecuteSqlCommand"

  ''' <summary>
  ''' Execute a SQL Command ie: Insert or Update statement and return the execution status.
  ''' </summary>
  ''' <param name="sql">SQL Command to execute against the database.</param>
  ''' <param name="timeout">Optional parameter to over-ride the timeout (in seconds) for 
  ''' queries to the database</param>
  ''' <param name="isHideParameterText">Optional parameter to hide parameter text</param>
  ''' <remarks>This function is only designed to handle the formatting, and it is up to the calling
  ''' procedure to ensure that the text data is being correctly parsed. To maintain correct locale
  ''' handling, such as formatting dates and Decimals correctly with decimal point versus comma, this
  ''' functionality is available through the user configurable locale settings, which for convenience 
  ''' are stored in the [RegionCulture] of the [UserInfos] table ?..</remarks>
  Public Function ExecuteSqlCommand(sql As String, Optional timeout As Integer? = Nothing, _
  Optional isHideParameterText As Boolean = False) As ProcResult
    ' Ticks are taken before the command is built, so the elapsed time includes setup.
    Dim startTicks As Long = Date.Now.Ticks
    Dim cmd As SqlCommand = DBConnection.Conn.CreateCommand
    cmd.CommandText = sql
    Dim result As New ProcResult With {
                                .CommandText = sql,
                                .IsHideParameterText = isHideParameterText
                                }
    ' InfoMessage must already be assigned; it is cleared so only this command's messages are
    ' collected.
    InfoMessage.Clear()
    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
    ' With no timeout given, the command keeps the SqlCommand default of 30 seconds.
    If timeout IsNot Nothing Then cmd.CommandTimeout = timeout
    Try
      cmd.ExecuteNonQuery()
      result.Finalise(Nothing, startTicks, Nothing, Nothing, Nothing, False)
    Catch ex As SqlException
      result.Finalise(Nothing, startTicks, Nothing, Nothing, ex, False)
    Catch ex As Exception
      result.Finalise(Nothing, startTicks, Nothing, ex, Nothing, False)
    Finally
      ' The same builder instance is handed to the result, so the next command's Clear also
      ' empties the text seen through this result.
      result.Information = InfoMessage
      If cmd.Connection IsNot Nothing Then
        ' The handler is removed on every path so that handlers do not accumulate on the shared
        ' connection across calls.
        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
        ' The shared connection is closed after each command; ExecuteSqlSelect leaves it open.
        cmd.Connection.Close()
      End If
      cmd.Connection = Nothing
      cmd = Nothing
    End Try

    Return result
  End Function

  ''' <summary>
  ''' Execute a SQL Command or Script made of different commands ie: multiple Insert, Update or Delete statements
  ''' seperated by a "GO" in a database transaction.
  ''' <example>For example: delete from user, delete from contact, delete from user_contact(Each seperated with a GO) </example>
  ''' </summary>
  ''' <param name="sql">SQL Command to execute against the database.</param>
  ''' <param name="timeout">Optional parameter to over-ride the timeout (in seconds) for 
  ''' queries to the database</param>
  ''' <returns>An execution status of the database ProcResult</returns>
  ''' <remarks>This function is only designed to handle the formatting, and it is up to the calling
  ''' procedure to ensure that the text data is being correctly parsed. To maintain correct locale
  ''' handling, such as formatting dates and Decimals correctly with decimal point versus comma, this
  ''' functionality is available through the user configurable locale settings, which for convenience 
  ''' are stored in the [RegionCulture] of the [UserInfos] table.
  ''' This function should be use to execute a long running script in a database transaction to avoid 
  ''' any disaster recovery. Et, if for any reason the long script stopped or a connection is lost,
  ''' a rollback will apply as a SQL   transaction has a kinding of "ALL or NOTHING".
  ''' </remarks>
  Public Function ExecuteSqlScript(sql As String, Optional timeout As Integer? = Nothing) As ProcResult
    Dim startTicks As Long = Date.Now.Ticks
    Dim cmd As SqlCommand = DBConnection.Conn.CreateCommand
    ' The transaction is started on the shared connection, so OpenConn must have succeeded before
    ' this call.
    Dim SqlTrans As SqlTransaction = DBConnection.Conn.BeginTransaction()
    Dim result As New ProcResult With {.CommandText = sql}
    ' InfoMessage must already be assigned; it is cleared so only this script's messages are
    ' collected.
    InfoMessage.Clear()
    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
    If timeout IsNot Nothing Then cmd.CommandTimeout = timeout
    Try
      ' The added CRLF lets a final "GO" with no trailing newline still match. For example
      ' "A\r\nGO" becomes "A\r\nGO\r\n", which splits into "A\r\n" and "".
      sql = sql & vbCrLf
      'Any file "Database Script" that doesn't end with a "GO"
      'will throw "A Sql Script must end with a line containing only 'GO'"
      For Each str As String In Regex.Split(sql, "GO\r\n")
        ' Empty pieces, such as the one after the final GO, are skipped rather than sent as empty
        ' batches.
        If str <> "" Then
          ' Every batch runs in the same transaction. SqlClient rejects a command on a connection
          ' with a pending local transaction unless this is set.
          cmd.Transaction = SqlTrans
          cmd.CommandText = str
          cmd.ExecuteNonQuery()
        End If
      Next
      ' Commit happens only after every batch has succeeded, so a failure in any batch leaves none
      ' of them committed.
      SqlTrans.Commit()
      result.Finalise(Nothing, startTicks, Nothing, Nothing, Nothing, False)
    Catch sqlEx As SqlException
      Try
        ' The transaction's Connection is Nothing once it has completed or its connection is gone.
        ' Rollback is only attempted while it still has one.
        If SqlTrans.Connection IsNot Nothing Then
          SqlTrans.Rollback()
        End If
        result.Finalise(Nothing, startTicks, Nothing, Nothing, sqlEx, False)
      Catch ex As SqlException
        'If the connection dies, this sub will be executed
        result.Finalise(Nothing, startTicks, Nothing, Nothing, ex, False)
      End Try
    Catch ex As Exception
      Try
        If SqlTrans.Connection IsNot Nothing Then
          SqlTrans.Rollback()
        End If
        result.Finalise(Nothing, startTicks, Nothing, ex, Nothing, False)
      Catch sqlEx As SqlException
        'If the connection dies, this sub will be executed
        result.Finalise(Nothing, startTicks, Nothing, Nothing, sqlEx, False)
      End Try
    Finally
      ' The same builder instance is handed to the result, so the next command's Clear also
      ' empties the text seen through this result.
      result.Information = InfoMessage
      If cmd.Connection IsNot Nothing Then
        ' The handler is removed on every path so that handlers do not accumulate on the shared
        ' connection across calls.
        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
        ' The shared connection is closed after each script; ExecuteSqlSelect leaves it open.
        cmd.Connection.Close()
      End If
    End Try
    Return result

  End Function

#End Region

#Region "ExecuteSqlSelect"

  ''' <summary>
  ''' Execute a SQL Select statement against the database and return the data retrieved.
  ''' </summary>
  ''' <param name="sql">SQL Select statement to execute against the database.</param>
  ''' <param name="timeout">Optional parameter to over-ride the timeout (in seconds) for 
  ''' queries to the database</param>
  ''' <remarks>The function is only designed to load a single data table, to make connceptually
  ''' simple to deal with results. If in future we find a need to load multiple tables in a single
  ''' call, then a mechanism could be implemented here to achieve it and the results placed in the
  ''' ProcResult object. The single table could still be extracted from that object in the calling
  ''' function, but should remain default.<br/>
  ''' NB: In debug mode it is possible to see the resultant data in the raw SQL Output window</remarks>
  Public Function ExecuteSqlSelect(sql As String, Optional timeout As Integer? = Nothing) As CacheItem
    Dim startTicks As Long = Date.Now.Ticks
    Dim adp As New SqlDataAdapter
    Dim masterTable As New DataTable
    Dim cmd As SqlCommand = DBConnection.Conn.CreateCommand
    Dim result As New CacheItem With {.SelectCommand = sql}
    If timeout IsNot Nothing Then cmd.CommandTimeout = timeout
    Try
      cmd.CommandText = sql
      adp.SelectCommand = cmd
      ' Suspending notifications and constraints during the fill speeds up loading large results.
      masterTable.BeginLoadData()
      adp.Fill(masterTable)
      masterTable.EndLoadData()
      result.MasterData = masterTable
      ' The load time in ticks identifies this cache item.
      result.CacheItemID = Date.Now.Ticks
      result.Finalise(Nothing, startTicks, Nothing, Nothing, Nothing, False)
    Catch odbcEx As SqlException
      result.Finalise(Nothing, startTicks, Nothing, Nothing, odbcEx, False)
    Catch ex As Exception
      result.Finalise(Nothing, startTicks, Nothing, ex, Nothing, False)
    Finally
      adp.Dispose()
      masterTable.Dispose()
    End Try
    Return result
  End Function

#End Region

#End Region



    ''' <summary>
    ''' Empties the CacheItemList of every data-layer member named below, with one Clear call
    ''' per member, 781 calls in all. Only the members listed here are cleared. A member added
    ''' elsewhere with its own CacheItemList stays populated after this runs until a line for it
    ''' is added, so this list has to be edited by hand whenever a member is added or removed.
    ''' </summary>
    Public Sub ExpireAllCache()
        ' Members are listed roughly by name, and each base name is followed by its underscore
        ' variants. The order creates no dependency inside this method, because no line reads
        ' a list that an earlier line cleared. A new line can therefore go anywhere, but
        ' keeping it beside its base name makes a missing member easier to spot.
        APSV.DataLayer.Address.CacheItemList.Clear()
        ' Each variant is cleared by its own line. If this line is removed, this method no
        ' longer clears Address_ByDispatchOrderID, whatever happens to Address on the line
        ' above.
        APSV.DataLayer.Address_ByDispatchOrderID.CacheItemList.Clear()
        APSV.DataLayer.Address_BySalesOrderID.CacheItemList.Clear()
        APSV.DataLayer.Address_Copy.CacheItemList.Clear()
        ' Members whose names read as actions are cleared the same way as list members. This
        ' includes this one and the Commit, Delete, Validate and Overnight members further
        ' down. This method treats every listed CacheItemList alike and makes no distinction
        ' by name.
        APSV.DataLayer.Address_DeleteOrphans.CacheItemList.Clear()
        APSV.DataLayer.ApprovalMethod.CacheItemList.Clear()
        APSV.DataLayer.Asset.CacheItemList.Clear()
        APSV.DataLayer.Asset_AssetSerialNoSearch.CacheItemList.Clear()
        APSV.DataLayer.Asset_ChangeFailureCategory.CacheItemList.Clear()
        APSV.DataLayer.Asset_Destroy.CacheItemList.Clear()
        APSV.DataLayer.Asset_DestroyAll.CacheItemList.Clear()
        APSV.DataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear()
        APSV.DataLayer.Asset_DispatchPalletList.CacheItemList.Clear()
        APSV.DataLayer.Asset_Editor.CacheItemList.Clear()
        APSV.DataLayer.Asset_Export.CacheItemList.Clear()
        APSV.DataLayer.Asset_FindAndReplace.CacheItemList.Clear()
        APSV.DataLayer.Asset_List.CacheItemList.Clear()
        APSV.DataLayer.Asset_MergeDuplicate.CacheItemList.Clear()
        APSV.DataLayer.Asset_MergeDuplicateAll.CacheItemList.Clear()
        APSV.DataLayer.Asset_MissingStockLocationID.CacheItemList.Clear()
        APSV.DataLayer.Asset_OverviewList.CacheItemList.Clear()
        APSV.DataLayer.Asset_Query.CacheItemList.Clear()
        APSV.DataLayer.Asset_Refresh.CacheItemList.Clear()
        APSV.DataLayer.Asset_Search.CacheItemList.Clear()
        APSV.DataLayer.Asset_SimpleSearch.CacheItemList.Clear()
        APSV.DataLayer.Asset_StockCageList.CacheItemList.Clear()
        APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear()
        APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear()
        APSV.DataLayer.Asset_UpdateAssetType.CacheItemList.Clear()
        APSV.DataLayer.Asset_Web.CacheItemList.Clear()
        APSV.DataLayer.Asset_WebList.CacheItemList.Clear()
        APSV.DataLayer.AssetCheckIn.CacheItemList.Clear()
        APSV.DataLayer.AssetCheckIn_ByUniqueIdentifier.CacheItemList.Clear()
        APSV.DataLayer.AssetCheckIn_Complete.CacheItemList.Clear()
        APSV.DataLayer.AssetCheckIn_List.CacheItemList.Clear()
        APSV.DataLayer.AssetCheckInFile.CacheItemList.Clear()
        APSV.DataLayer.AssetEvent.CacheItemList.Clear()
        APSV.DataLayer.AssetEvent_Refresh.CacheItemList.Clear()
        APSV.DataLayer.AssetInstance.CacheItemList.Clear()
        APSV.DataLayer.AssetInstance_UpdateReverseRepairYNAnswerID.CacheItemList.Clear()
        APSV.DataLayer.AssetMatchType.CacheItemList.Clear()
        APSV.DataLayer.AssetModel.CacheItemList.Clear()
        APSV.DataLayer.AssetModel_ByServiceContract.CacheItemList.Clear()
        APSV.DataLayer.AssetModel_ForeignAssetDecisionInProgress.CacheItemList.Clear()
        APSV.DataLayer.AssetModel_InclAllModels.CacheItemList.Clear()
        APSV.DataLayer.AssetModel_InclUnknown.CacheItemList.Clear()
        APSV.DataLayer.AssetModel_MergeDuplicate.CacheItemList.Clear()
        APSV.DataLayer.AssetModel_RepatAssetDecisionInProgress.CacheItemList.Clear()
        APSV.DataLayer.AssetModel_SimpleList.CacheItemList.Clear()
        APSV.DataLayer.AssetPreCheckIn.CacheItemList.Clear()
        APSV.DataLayer.AssetPreCheckIn_List.CacheItemList.Clear()
        APSV.DataLayer.AssetPreCheckInItem.CacheItemList.Clear()
        APSV.DataLayer.AssetPreCheckInItem_ExportList.CacheItemList.Clear()
        APSV.DataLayer.AssetPreCheckInItem_FullList.CacheItemList.Clear()
        APSV.DataLayer.AssetPreCheckInItem_List.CacheItemList.Clear()
        APSV.DataLayer.AssetPreCheckInItem_Search.CacheItemList.Clear()
        APSV.DataLayer.AssetPreCheckInItem_SummaryList.CacheItemList.Clear()
        APSV.DataLayer.AssetPreCheckInStatus.CacheItemList.Clear()
        APSV.DataLayer.AssetServiceFile.CacheItemList.Clear()
        APSV.DataLayer.AssetServiceItem.CacheItemList.Clear()
        APSV.DataLayer.AssetServiceItem_CodeAndFailureExport.CacheItemList.Clear()
        APSV.DataLayer.AssetServiceItem_CodeAndFailureList.CacheItemList.Clear()
        APSV.DataLayer.AssetServiceItem_CodeAndFailureRefresh.CacheItemList.Clear()
        APSV.DataLayer.AssetServiceItem_List.CacheItemList.Clear()
        APSV.DataLayer.AssetServiceItem_Refresh.CacheItemList.Clear()
        APSV.DataLayer.AssetServiceItemStatus.CacheItemList.Clear()
        APSV.DataLayer.AssetStatus.CacheItemList.Clear()
        APSV.DataLayer.AssetStatus_CurrentList.CacheItemList.Clear()
        APSV.DataLayer.AssetStatusHistory_Refresh.CacheItemList.Clear()
        APSV.DataLayer.AssetStorage.CacheItemList.Clear()
        APSV.DataLayer.AssetStorage_Add.CacheItemList.Clear()
        APSV.DataLayer.AssetStorage_Auto.CacheItemList.Clear()
        APSV.DataLayer.AssetStorage_End.CacheItemList.Clear()
        APSV.DataLayer.AssetStorage_List.CacheItemList.Clear()
        APSV.DataLayer.AssetStorage_Overnight.CacheItemList.Clear()
        APSV.DataLayer.AssetStorage_ReportList.CacheItemList.Clear()
        APSV.DataLayer.AssetStorage_Summary_ReportList.CacheItemList.Clear()
        APSV.DataLayer.AssetStorage_SummaryList.CacheItemList.Clear()
        APSV.DataLayer.AssetType.CacheItemList.Clear()
        APSV.DataLayer.AssetType_ForeignAssetDecisionInProgress.CacheItemList.Clear()
        APSV.DataLayer.AssetType_MergeDuplicate.CacheItemList.Clear()
        APSV.DataLayer.AssetType_RepatAssetDecisionInProgress.CacheItemList.Clear()
        APSV.DataLayer.AssetType_SimpleList.CacheItemList.Clear()
        APSV.DataLayer.CalcInStockAsset.CacheItemList.Clear()
        APSV.DataLayer.CalcInStockAsset_Refresh.CacheItemList.Clear()
        APSV.DataLayer.CalcStockLocation_StockAnalysis.CacheItemList.Clear()
        APSV.DataLayer.CalcStockLocation_StockAnalysisRefresh.CacheItemList.Clear()
        APSV.DataLayer.Client.CacheItemList.Clear()
        APSV.DataLayer.Client_DispatchToClientByDispatchLoadID.CacheItemList.Clear()
        APSV.DataLayer.Client_ImportCount.CacheItemList.Clear()
        APSV.DataLayer.Client_List.CacheItemList.Clear()
        APSV.DataLayer.Client_MergeDuplicate.CacheItemList.Clear()
        APSV.DataLayer.Client_OwnerInclIndustryList.CacheItemList.Clear()
        APSV.DataLayer.Client_OwnerList.CacheItemList.Clear()
        APSV.DataLayer.Client_Simple.CacheItemList.Clear()
        APSV.DataLayer.Client_SimpleList.CacheItemList.Clear()
        APSV.DataLayer.ClientAsset.CacheItemList.Clear()
        ' The TorviNo and ValbeTro members form separate sets, and each line clears only the
        ' member it names. Clearing one set leaves the other set's lists as they were.
        APSV.DataLayer.ClientAsset_TorviNo_ImportCount.CacheItemList.Clear()
        APSV.DataLayer.ClientAsset_ValbeTro_ImportCount.CacheItemList.Clear()
        APSV.DataLayer.ClientAsset_SummaryList.CacheItemList.Clear()
        APSV.DataLayer.ClientAssetImport_TorviNo_Commit.CacheItemList.Clear()
        APSV.DataLayer.ClientAssetImport_TorviNo_Delete.CacheItemList.Clear()
        APSV.DataLayer.ClientAssetImport_TorviNo_DeleteInvalid.CacheItemList.Clear()
        APSV.DataLayer.ClientAssetImport_TorviNo_InvalidImport.CacheItemList.Clear()
        APSV.DataLayer.ClientAssetImport_TorviNo_Validate.CacheItemList.Clear()
        APSV.DataLayer.ClientAssetImport_TorviNo_ValidImport.CacheItemList.Clear()
        APSV.DataLayer.ClientAssetImport_ValbeTro_Commit.CacheItemList.Clear()
        APSV.DataLayer.ClientAssetImport_ValbeTro_Delete.CacheItemList.Clear()
        APSV.DataLayer.ClientAssetImport_ValbeTro_Validate.CacheItemList.Clear()
        APSV.DataLayer.ClientAssetModel.CacheItemList.Clear()
        APSV.DataLayer.ClientAssetType.CacheItemList.Clear()
        APSV.DataLayer.ClientAssetType_List.CacheItemList.Clear()
        APSV.DataLayer.ClientBadgeLabel.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoice.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoice_AddInvoiceGroup.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoice_AddManual.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoice_AddSeparate.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoice_CalcTotals.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoice_EmailList.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoice_InvoiceSent.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoice_InvoiceWebList.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoice_List.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoice_Refresh.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoice_Search.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoice_StatementApproved.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoice_StatementCancelled.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoice_StatementConfirmed.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoice_StatementWebList.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoice_Web.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceCreditLine.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceCreditLine_List.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceDebitLine.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceDebitLine_List.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceEmail.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceFile.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceFile_WebList.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceGroup.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceGroupType.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceJournal.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLine_AssetStorage.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLine_CalcAssetStorageRefresh.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLine_ClientPriceRefresh.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLine_CostPlusTransport.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLine_MonthlyFee.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLine_PalletStorage.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLine_Refresh.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLine_ReportList.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLine_Summary.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLine_TonneDestroyed.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLineType_GridList.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLineType_IsSelected.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceNominalBreakdown.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceNominalBreakdown_Refresh.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceQuery.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceQuery_List.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceQueryFile.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceStatus.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceSummaryLine.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceSummaryLine_FullList.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceSummaryLine_PendingList.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceSummaryLine_SimpleList.CacheItemList.Clear()
        APSV.DataLayer.ClientPrice.CacheItemList.Clear()
        APSV.DataLayer.ClientPrice_List.CacheItemList.Clear()
        APSV.DataLayer.ClientPrice_SimpleList.CacheItemList.Clear()
        APSV.DataLayer.ClientPriceItem.CacheItemList.Clear()
        APSV.DataLayer.ClientPriceItem_FuturePriceCount.CacheItemList.Clear()
        APSV.DataLayer.ClientPriceItem_Increment.CacheItemList.Clear()
        APSV.DataLayer.ClientPriceReview.CacheItemList.Clear()
        APSV.DataLayer.ClientPriceReview_FullList.CacheItemList.Clear()
        APSV.DataLayer.ClientPriceReview_List.CacheItemList.Clear()
        APSV.DataLayer.ClientPriceReviewStatus.CacheItemList.Clear()
        APSV.DataLayer.ClientSIMIMEI.CacheItemList.Clear()
        APSV.DataLayer.ClientSIMIMEI_Commit.CacheItemList.Clear()
        APSV.DataLayer.ClientSIMIMEI_InvalidImport.CacheItemList.Clear()
        APSV.DataLayer.ClientSIMIMEI_ValidImport.CacheItemList.Clear()
        APSV.DataLayer.ClientSIMIMEIImport_Delete.CacheItemList.Clear()
        APSV.DataLayer.ClientSIMIMEIImport_DeleteInvalid.CacheItemList.Clear()
        APSV.DataLayer.ClientSIMIMEIImport_Validate.CacheItemList.Clear()
        APSV.DataLayer.ClientType.CacheItemList.Clear()
        APSV.DataLayer.ClientTypeItem_GridList.CacheItemList.Clear()
        APSV.DataLayer.ClientTypeItem_IsSelected.CacheItemList.Clear()
        APSV.DataLayer.Config.CacheItemList.Clear()
        APSV.DataLayer.Config_AssetEventFromDateTime.CacheItemList.Clear()
        APSV.DataLayer.Config_AssetEventToDateTime.CacheItemList.Clear()
        APSV.DataLayer.Config_AzureLevelElevatedDateTime.CacheItemList.Clear()
        APSV.DataLayer.Config_ClearSecurityRefresh.CacheItemList.Clear()
        APSV.DataLayer.Config_ConveyorMode.CacheItemList.Clear()
        APSV.DataLayer.Config_ConveyorModeID.CacheItemList.Clear()
        APSV.DataLayer.Config_ConveyorWebDetails.CacheItemList.Clear()
        APSV.DataLayer.Config_Deployment.CacheItemList.Clear()
        APSV.DataLayer.Config_IsSecurityRefresh.CacheItemList.Clear()
        APSV.DataLayer.Config_IsWebsiteActionNotification.CacheItemList.Clear()
        APSV.DataLayer.Config_MainStatus.CacheItemList.Clear()
        APSV.DataLayer.Config_ReportText.CacheItemList.Clear()
        APSV.DataLayer.Config_ReSetIsDeploymentInProgress.CacheItemList.Clear()
        APSV.DataLayer.Config_ReSetIsFullValbeTroClientAssetImport.CacheItemList.Clear()
        APSV.DataLayer.Config_SetIsDeploymentInProgress.CacheItemList.Clear()
        APSV.DataLayer.Config_SetIsFullValbeTroClientAssetImport.CacheItemList.Clear()
        APSV.DataLayer.Config_SMSAlertRecipientList.CacheItemList.Clear()
        APSV.DataLayer.Config_UpdateScript.CacheItemList.Clear()
        APSV.DataLayer.Config_WebStatus.CacheItemList.Clear()
        APSV.DataLayer.ConsignmentClient_RepatAssetDecisionInProgress.CacheItemList.Clear()
        APSV.DataLayer.Contact.CacheItemList.Clear()
        APSV.DataLayer.Contact_InvoiceRecipientList.CacheItemList.Clear()
        APSV.DataLayer.Contact_List.CacheItemList.Clear()
        APSV.DataLayer.Contact_RepatAssetAllOwnerRecipientList.CacheItemList.Clear()
        APSV.DataLayer.Contact_SimpleList.CacheItemList.Clear()
        APSV.DataLayer.Contact_StatementApprovalContactList.CacheItemList.Clear()
        APSV.DataLayer.ConveyorAsset.CacheItemList.Clear()
        APSV.DataLayer.ConveyorAsset_List.CacheItemList.Clear()
        APSV.DataLayer.ConveyorLane.CacheItemList.Clear()
        APSV.DataLayer.ConveyorLane_ByAssetSerialNo.CacheItemList.Clear()
        APSV.DataLayer.ConveyorLane_List.CacheItemList.Clear()
        APSV.DataLayer.ConveyorLaneOwnerClient.CacheItemList.Clear()
        APSV.DataLayer.ConveyorMode.CacheItemList.Clear()
        APSV.DataLayer.ConveyorOutput.CacheItemList.Clear()
        APSV.DataLayer.ConveyorOutput_ByStockCageStockLocationID.CacheItemList.Clear()
        APSV.DataLayer.ConveyorOutput_Refresh.CacheItemList.Clear()
        APSV.DataLayer.ConveyorOutput_StockCageStockLocationName.CacheItemList.Clear()
        APSV.DataLayer.ConveyorStatus.CacheItemList.Clear()
        APSV.DataLayer.CurrentVersion.CacheItemList.Clear()
        APSV.DataLayer.DatabaseBackup.CacheItemList.Clear()
        APSV.DataLayer.DayOfWeek.CacheItemList.Clear()
        APSV.DataLayer.DBMenuSection.CacheItemList.Clear()
        APSV.DataLayer.DBProcData.CacheItemList.Clear()
        APSV.DataLayer.DBSchedule.CacheItemList.Clear()
        APSV.DataLayer.DBSchedule_Cancel.CacheItemList.Clear()
        APSV.DataLayer.DBSchedule_Immediate.CacheItemList.Clear()
        APSV.DataLayer.DBScheduleJob.CacheItemList.Clear()
        APSV.DataLayer.DBScheduleJob_ClearBlockedUntilDateTime.CacheItemList.Clear()
        APSV.DataLayer.DBScheduleJob_IsBlackOutTime.CacheItemList.Clear()
        APSV.DataLayer.DBScheduleJob_Reset.CacheItemList.Clear()
        APSV.DataLayer.DBScheduleJob_TaskList.CacheItemList.Clear()
        APSV.DataLayer.DBScheduleJobTable.CacheItemList.Clear()
        APSV.DataLayer.DBScheduler.CacheItemList.Clear()
        APSV.DataLayer.DBScheduler_List.CacheItemList.Clear()
        APSV.DataLayer.DBSecurityGroup.CacheItemList.Clear()
        APSV.DataLayer.DBUser.CacheItemList.Clear()
        APSV.DataLayer.DBUser_AdminPasswordResetRequest.CacheItemList.Clear()
        APSV.DataLayer.DBUser_ByUserName.CacheItemList.Clear()
        APSV.DataLayer.DBUser_CheckPassword.CacheItemList.Clear()
        APSV.DataLayer.DBUser_ClearPasswordReset.CacheItemList.Clear()
        APSV.DataLayer.DBUser_DALSecurity.CacheItemList.Clear()
        APSV.DataLayer.DBUser_DeleteIsNotVerified.CacheItemList.Clear()
        APSV.DataLayer.DBUser_ForcedLogOut.CacheItemList.Clear()
        APSV.DataLayer.DBUser_ForcedLogOutDateTime.CacheItemList.Clear()
        APSV.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear()
        APSV.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear()
        APSV.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear()
        APSV.DataLayer.DBUser_List.CacheItemList.Clear()
        APSV.DataLayer.DBUser_Options.CacheItemList.Clear()
        APSV.DataLayer.DBUser_PasswordResetEmailSent.CacheItemList.Clear()
        APSV.DataLayer.DBUser_PasswordResetRequest.CacheItemList.Clear()
        APSV.DataLayer.DBUser_PasswordResetRequestAll.CacheItemList.Clear()
        APSV.DataLayer.DBUser_SimpleList.CacheItemList.Clear()
        APSV.DataLayer.DBUser_SqlLoginAgentPassword.CacheItemList.Clear()
        APSV.DataLayer.DBUser_SQLServerList.CacheItemList.Clear()
        APSV.DataLayer.DBUser_TwoFactorAccessCode.CacheItemList.Clear()
        APSV.DataLayer.DBUser_TwoFactorAccessCodeRequest.CacheItemList.Clear()
        APSV.DataLayer.DBUser_TwoFactorAuthenticatorEmailSent.CacheItemList.Clear()
        APSV.DataLayer.DBUser_TwoFactorAuthenticatorRequest.CacheItemList.Clear()
        APSV.DataLayer.DBUser_Unauthorised.CacheItemList.Clear()
        APSV.DataLayer.DBUser_ValidateCode.CacheItemList.Clear()
        APSV.DataLayer.DBUser_Verified.CacheItemList.Clear()
        APSV.DataLayer.DBUser_VerifyEmailSent.CacheItemList.Clear()
        APSV.DataLayer.DBUser_VerifyRequest.CacheItemList.Clear()
        APSV.DataLayer.DBUserPassword.CacheItemList.Clear()
        APSV.DataLayer.DBUserPassword_IsCurrent.CacheItemList.Clear()
        APSV.DataLayer.DBUserPermission.CacheItemList.Clear()
        APSV.DataLayer.DBUserRole.CacheItemList.Clear()
        APSV.DataLayer.DBUserRole_InvalidSQLRole.CacheItemList.Clear()
        APSV.DataLayer.DBUserRole_MissingSQLRole.CacheItemList.Clear()
        APSV.DataLayer.DBUserRole_SimpleList.CacheItemList.Clear()
        APSV.DataLayer.DBUserRoleSecurity.CacheItemList.Clear()
        APSV.DataLayer.DBUserRoleSecurity_IsFullAccess.CacheItemList.Clear()
        APSV.DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear()
        APSV.DataLayer.DBUserRoleSecurity_Refresh.CacheItemList.Clear()
        APSV.DataLayer.DBWebCacheExpiry.CacheItemList.Clear()
        APSV.DataLayer.DebitCreditInvoiceLineType.CacheItemList.Clear()
        APSV.DataLayer.DebitCreditInvoiceLineType_List.CacheItemList.Clear()
        APSV.DataLayer.DebitCreditInvoiceLineType_SimpleList.CacheItemList.Clear()
        APSV.DataLayer.DebitCreditInvoiceLineType_SortOrder.CacheItemList.Clear()
        APSV.DataLayer.DestructionApproval_Commit.CacheItemList.Clear()
        APSV.DataLayer.DestructionApproval_InvalidImport.CacheItemList.Clear()
        APSV.DataLayer.DestructionApproval_ValidImport.CacheItemList.Clear()
        APSV.DataLayer.DestructionApprovalImport_Delete.CacheItemList.Clear()
        APSV.DataLayer.DestructionApprovalImport_DeleteInvalid.CacheItemList.Clear()
        APSV.DataLayer.DestructionApprovalImport_Validate.CacheItemList.Clear()
        APSV.DataLayer.DestructionCertificate.CacheItemList.Clear()
        APSV.DataLayer.DestructionCertificate_AssetList.CacheItemList.Clear()
        APSV.DataLayer.DestructionCertificate_FileRef.CacheItemList.Clear()
        APSV.DataLayer.DestructionCertificate_Generate.CacheItemList.Clear()
        APSV.DataLayer.DestructionCertificate_List.CacheItemList.Clear()
        APSV.DataLayer.DestructionCertificate_Sign.CacheItemList.Clear()
        APSV.DataLayer.DestructionCertificate_WebList.CacheItemList.Clear()
        APSV.DataLayer.DestructionCertificateStatus.CacheItemList.Clear()
        APSV.DataLayer.DestructionPermit.CacheItemList.Clear()
        APSV.DataLayer.DispatchApprovedStatus.CacheItemList.Clear()
        APSV.DataLayer.DispatchLoad.CacheItemList.Clear()
        APSV.DataLayer.DispatchLoad_Cancel.CacheItemList.Clear()
        APSV.DataLayer.DispatchLoad_Dispatch.CacheItemList.Clear()
        APSV.DataLayer.DispatchLoad_List.CacheItemList.Clear()
        APSV.DataLayer.DispatchLoad_SimpleList.CacheItemList.Clear()
        APSV.DataLayer.DispatchLoadOrder.CacheItemList.Clear()
        APSV.DataLayer.DispatchLoadStatus.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrder.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrder_AvailableToProcess.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrder_ByDispatchLoadID.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrder_CalcTotals.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrder_Cancel.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrder_Complete.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrder_DispatchList.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrder_InvalidImport.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrder_IsUpdated.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrder_List.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrder_SimpleList.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrder_StockCageValidate.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrder_ValidImport.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrderAssetType.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrderAssetType_List.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrderFile.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrderImport_Commit.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrderImport_Delete.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrderImport_DeleteInvalid.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrderImport_Validate.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrderPriority.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrderStatus.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrderStockLocation_LayerList.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrderStockLocation_List.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrderStockLocation_StockCageFullList.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrderStockLocation_StockCageList.CacheItemList.Clear()
        APSV.DataLayer.DispatchOrderType.CacheItemList.Clear()
        APSV.DataLayer.DropAllFunctions.CacheItemList.Clear()
        APSV.DataLayer.ErrorLog.CacheItemList.Clear()
        APSV.DataLayer.ErrorLog_Overnight.CacheItemList.Clear()
        APSV.DataLayer.ErrorLog_Retry.CacheItemList.Clear()
        APSV.DataLayer.ErrorLog_SQLTimeoutAlertText.CacheItemList.Clear()
        APSV.DataLayer.ErrorLog_SQLTimeoutList.CacheItemList.Clear()
        APSV.DataLayer.ErrorLog_Summary.CacheItemList.Clear()
        APSV.DataLayer.ErrorType.CacheItemList.Clear()
        APSV.DataLayer.EventLog.CacheItemList.Clear()
        APSV.DataLayer.EventLog_AutoComplete.CacheItemList.Clear()
        APSV.DataLayer.EventLog_Complete.CacheItemList.Clear()
        APSV.DataLayer.EventLog_DeploymentList.CacheItemList.Clear()
        APSV.DataLayer.EventLog_InProgressList.CacheItemList.Clear()
        APSV.DataLayer.EventLog_List.CacheItemList.Clear()
        APSV.DataLayer.EventLog_Notes.CacheItemList.Clear()
        APSV.DataLayer.EventLog_Overnight.CacheItemList.Clear()
        APSV.DataLayer.EventStatus.CacheItemList.Clear()
        APSV.DataLayer.FailureCategory.CacheItemList.Clear()
        APSV.DataLayer.FailureCategory_ByServiceItem.CacheItemList.Clear()
        APSV.DataLayer.FailureCategory_List.CacheItemList.Clear()
        APSV.DataLayer.FailureType.CacheItemList.Clear()
        APSV.DataLayer.FileRef.CacheItemList.Clear()
        APSV.DataLayer.FileRef_FileStorageList.CacheItemList.Clear()
        APSV.DataLayer.FileRef_OrphanList.CacheItemList.Clear()
        APSV.DataLayer.ForeignAsset_ConsignmentRecipientList.CacheItemList.Clear()
        APSV.DataLayer.ForeignAsset_OriginatorRecipientList.CacheItemList.Clear()
        APSV.DataLayer.ForeignAssetAction_Commit.CacheItemList.Clear()
        APSV.DataLayer.ForeignAssetAction_InvalidImport.CacheItemList.Clear()
        APSV.DataLayer.ForeignAssetAction_ValidImport.CacheItemList.Clear()
        APSV.DataLayer.ForeignAssetActionImport_Delete.CacheItemList.Clear()
        APSV.DataLayer.ForeignAssetActionImport_DeleteInvalid.CacheItemList.Clear()
        APSV.DataLayer.ForeignAssetActionImport_Validate.CacheItemList.Clear()
        APSV.DataLayer.ForeignAssetDecision.CacheItemList.Clear()
        APSV.DataLayer.ForeignAssetStatus.CacheItemList.Clear()
        APSV.DataLayer.Haulier.CacheItemList.Clear()
        APSV.DataLayer.Haulier_ByDispatchLoadTypeID.CacheItemList.Clear()
        APSV.DataLayer.Haulier_BySalesOrderLoadTypeID.CacheItemList.Clear()
        APSV.DataLayer.HaulierType.CacheItemList.Clear()
        APSV.DataLayer.HazardGroup.CacheItemList.Clear()
        APSV.DataLayer.HourOfDay.CacheItemList.Clear()
        APSV.DataLayer.ImportStatus.CacheItemList.Clear()
        APSV.DataLayer.InvoiceFrequency.CacheItemList.Clear()
        APSV.DataLayer.InvoiceLineType.CacheItemList.Clear()
        APSV.DataLayer.InvoiceLineType_List.CacheItemList.Clear()
        APSV.DataLayer.InvoiceLineType_SimpleList.CacheItemList.Clear()
        APSV.DataLayer.InvoiceType.CacheItemList.Clear()
        APSV.DataLayer.LoadType.CacheItemList.Clear()
        APSV.DataLayer.LocalDateTime.CacheItemList.Clear()
        APSV.DataLayer.Location.CacheItemList.Clear()
        APSV.DataLayer.Login.CacheItemList.Clear()
        APSV.DataLayer.LoginSession.CacheItemList.Clear()
        APSV.DataLayer.LoginSession_Overnight.CacheItemList.Clear()
        APSV.DataLayer.Manufacturer.CacheItemList.Clear()
        APSV.DataLayer.Manufacturer_ByAssetModel.CacheItemList.Clear()
        APSV.DataLayer.Manufacturer_ByModelGroupOrAssetModel.CacheItemList.Clear()
        APSV.DataLayer.Manufacturer_InclUnknown.CacheItemList.Clear()
        APSV.DataLayer.ManufacturerModel.CacheItemList.Clear()
        APSV.DataLayer.ManufactureYear.CacheItemList.Clear()
        APSV.DataLayer.ModelGroup.CacheItemList.Clear()
        APSV.DataLayer.ModelGroup_SimpleList.CacheItemList.Clear()
        APSV.DataLayer.ModelGroupItem.CacheItemList.Clear()
        APSV.DataLayer.Movement_AssetList.CacheItemList.Clear()
        APSV.DataLayer.Movement_CheckInMovedFromConveyorList.CacheItemList.Clear()
        APSV.DataLayer.Movement_CheckInMovedFromConveyorWebList.CacheItemList.Clear()
        APSV.DataLayer.Movement_DispatchOrderProcessedList.CacheItemList.Clear()
        APSV.DataLayer.Movement_DispatchOrderProcessedWebList.CacheItemList.Clear()
        APSV.DataLayer.Movement_DispatchPalletList.CacheItemList.Clear()
        APSV.DataLayer.Movement_List.CacheItemList.Clear()
        APSV.DataLayer.Movement_ReportList.CacheItemList.Clear()
        APSV.DataLayer.Movement_StockCageAssetList.CacheItemList.Clear()
        APSV.DataLayer.Movement_StocktakeList.CacheItemList.Clear()
        APSV.DataLayer.MovementType_SimpleList.CacheItemList.Clear()
        APSV.DataLayer.NominalCode.CacheItemList.Clear()
        APSV.DataLayer.Overnight.CacheItemList.Clear()
        APSV.DataLayer.Permissions.CacheItemList.Clear()
        APSV.DataLayer.Permissions_Web.CacheItemList.Clear()
        APSV.DataLayer.PermissionType.CacheItemList.Clear()
        APSV.DataLayer.PickList.CacheItemList.Clear()
        APSV.DataLayer.PickList_Abort.CacheItemList.Clear()
        APSV.DataLayer.PickList_Cancel.CacheItemList.Clear()
        APSV.DataLayer.PickList_Complete.CacheItemList.Clear()
        APSV.DataLayer.PickList_Confirm.CacheItemList.Clear()
        APSV.DataLayer.PickList_List.CacheItemList.Clear()
        APSV.DataLayer.PickListItem.CacheItemList.Clear()
        APSV.DataLayer.PickListItem_Abort.CacheItemList.Clear()
        APSV.DataLayer.PickListItem_DispatchOrderStockLocation.CacheItemList.Clear()
        APSV.DataLayer.PickListItem_List.CacheItemList.Clear()
        APSV.DataLayer.PickListItem_Missing.CacheItemList.Clear()
        APSV.DataLayer.PickListItem_Received.CacheItemList.Clear()
        APSV.DataLayer.PickListItemStatus.CacheItemList.Clear()
        APSV.DataLayer.PickListStatus.CacheItemList.Clear()
        APSV.DataLayer.RefreshIndexes.CacheItemList.Clear()
        APSV.DataLayer.RefreshViews.CacheItemList.Clear()
        APSV.DataLayer.RemoteServer.CacheItemList.Clear()
        APSV.DataLayer.RemoteServer_UpdateScript.CacheItemList.Clear()
        APSV.DataLayer.RemoteServerType.CacheItemList.Clear()
        APSV.DataLayer.RepatAsset_SuggestedOwnerRecipientList.CacheItemList.Clear()
        APSV.DataLayer.RepatAssetAction.CacheItemList.Clear()
        APSV.DataLayer.RepatAssetAction_Commit.CacheItemList.Clear()
        APSV.DataLayer.RepatAssetAction_InvalidImport.CacheItemList.Clear()
        APSV.DataLayer.RepatAssetAction_List.CacheItemList.Clear()
        APSV.DataLayer.RepatAssetAction_ValidImport.CacheItemList.Clear()
        APSV.DataLayer.RepatAssetActionFile.CacheItemList.Clear()
        APSV.DataLayer.RepatAssetActionImport_Delete.CacheItemList.Clear()
        APSV.DataLayer.RepatAssetActionImport_DeleteInvalid.CacheItemList.Clear()
        APSV.DataLayer.RepatAssetActionImport_Validate.CacheItemList.Clear()
        APSV.DataLayer.RepatAssetAllOwner_RecipientList.CacheItemList.Clear()
        APSV.DataLayer.RepatAssetDecision.CacheItemList.Clear()
        APSV.DataLayer.RepatAssetStatus.CacheItemList.Clear()
        APSV.DataLayer.ReportFile.CacheItemList.Clear()
        APSV.DataLayer.ReportFile_FileRefID.CacheItemList.Clear()
        APSV.DataLayer.ReportFile_IsActive.CacheItemList.Clear()
        APSV.DataLayer.ReportFile_Pending.CacheItemList.Clear()
        APSV.DataLayer.ReportFile_Refresh.CacheItemList.Clear()
        APSV.DataLayer.ReportType.CacheItemList.Clear()
        APSV.DataLayer.ReturnReason.CacheItemList.Clear()
        APSV.DataLayer.RevokeAndGrant.CacheItemList.Clear()
        APSV.DataLayer.RowSecurity.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_CalcTotals.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_Cancel.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_CheckIn.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_Confirm.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_ConsignmentRecipientList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_Delivery.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_DisposalReportSent.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_OriginatorRecipientList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_Overnight.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_Refresh.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_RepatriationReportSent.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_SalesOrderLoadID.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_TriageConsignmentReportSent.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_TriageOriginatorReportSent.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderAssetType.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderAssetType_List.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderFile.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_AdditionalAsset_ReportList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ApproveAllForDestruction.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ApproveAllForDispatch.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ApproveDispatch.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_AssetMatchTypeID.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_AssetReportStatusID.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_AssetSerialNo.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_AssetServiceItem.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_AssetServiceItemCalcTotals.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ByDispatchLoadID.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ByDispatchOrderID.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_CalcSuggestedServiceContractID.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_CalcTotals.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_CheckedInList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_CheckedInRefresh.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_CheckedInWebList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_CheckIn.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_CheckInChangeList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_CheckInPhoto.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ClearConveyor.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ClearLastForeignAssetDecisionByUID.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ClearLastRepatAssetDecisionByUID.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_Commit.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ConveyorList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_DeleteIncorrectCheckIn.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_Destroy.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_DestroyAll.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_Destroyed_ReportList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_DestructionApproved_ReportList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_DestructionList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_DispatchApprovalList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_DispatchApproved_ReportList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_Dispatched_ReportList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_DispatchLayerStockLocationID.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_DispatchPalletStockLocationID.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ExpectedAsset_ReportList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_FailedInWarranty_ReportList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_FailedNonWarranty_ReportList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_FailedOutWarranty_ReportList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_FailedUnknownWarranty_ReportList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ForeignAssetActionText.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ForeignAssetConfirmedSummaryList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ForeignAssetConsignmentClientEmailSent.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ForeignAssetDecision.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionInProgressList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ForeignAssetDecisionReviewList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ForeignAssetDispatchDestructionList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ForeignAssetOriginatorClientEmailSent.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ForeignAssetPendingList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ForeignAssetPendingSummaryList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_InvalidImport.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_InvalidServiceContractList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_IsCheckedInServiceContractReqSummary.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_LastCheckedIn.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_MissingFileRefID.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_MoreWorkReq.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_OperativeProcessingCalc.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_OperativeProcessingList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_OperativeProcessingRefresh.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_OperativeSummarySubTotalList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_OperativeSummaryTotalList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_OriginalServiceContractID.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_Overnight.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ProcessingCheckedInList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ProcessingCheckInPhotoList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ProcessingComplete_ReportList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ProcessingDestructionList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ProcessingForeignAssetDecisionList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ProcessingList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ProcessingRefresh.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ProcessingSearch.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ProcessingStocktakeAssetList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ProcessingSummaryList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_QuarantineList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ReceivedAsset_ReportList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatAllOwnerEmailList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatAllOwnerEmailSent.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatAssetActionList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatAssetActionText.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatAssetDecision.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_Repatriated_ReportList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatSuggestedOwnerEmailSent.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_RepatSummaryList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ReportList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_SalesOrderLineInvoiceStatusID.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ServiceContractID.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_StockLayerStockLocationID.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_Stored_ReportList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_Summary_ReportList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_TriageAsset_ReportList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_UndoApproveAllForDispatch.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_UndoDestructionApproval.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_UndoDispatchApprovalList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_UndoForeignAssetDecision.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_UndoIncorrectlyDestroyedAsset.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_UndoRepatAssetDecision.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_UpdateOwnerClient.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_UpdateServiceContract.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_Validate.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ValidImport.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLineFile.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLineFile_Import.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLineImport_Delete.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLineImport_DeleteInvalid.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLineImport_Validate.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLoad.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLoad_Cancel.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLoad_List.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLoad_Search.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLoadStatus.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderMode_Overnight.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderMode_Update.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderStatus.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderTransferLine.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderTransferLine_Add.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderTransferLine_AddAllRepatriation.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderTransferLine_AddAllServiceContract.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderTransferLine_Commit.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderTransferLine_Delete.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderTransferLine_InvalidImport.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderTransferLine_List.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderTransferLine_ServiceContractID.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderTransferLine_ValidImport.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderTransferLineImport_Delete.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderTransferLineImport_DeleteInvalid.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderTransferLineImport_Validate.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderType.CacheItemList.Clear()
        APSV.DataLayer.ServerEdition.CacheItemList.Clear()
        APSV.DataLayer.ServiceContract.CacheItemList.Clear()
        APSV.DataLayer.ServiceContract_BySalesOrderID.CacheItemList.Clear()
        APSV.DataLayer.ServiceContract_CheckIn.CacheItemList.Clear()
        APSV.DataLayer.ServiceContract_Confirm.CacheItemList.Clear()
        APSV.DataLayer.ServiceContract_List.CacheItemList.Clear()
        APSV.DataLayer.ServiceContract_SimpleList.CacheItemList.Clear()
        APSV.DataLayer.ServiceContract_UpdateAssetType.CacheItemList.Clear()
        APSV.DataLayer.ServiceContractAssignment.CacheItemList.Clear()
        APSV.DataLayer.ServiceContractAssignment_List.CacheItemList.Clear()
        APSV.DataLayer.ServiceContractFile.CacheItemList.Clear()
        APSV.DataLayer.ServiceContractItem_Commit.CacheItemList.Clear()
        APSV.DataLayer.ServiceContractItem_InvalidImport.CacheItemList.Clear()
        APSV.DataLayer.ServiceContractItem_List.CacheItemList.Clear()
        APSV.DataLayer.ServiceContractItem_ValidImport.CacheItemList.Clear()
        APSV.DataLayer.ServiceContractItemImport_Delete.CacheItemList.Clear()
        APSV.DataLayer.ServiceContractItemImport_DeleteInvalid.CacheItemList.Clear()
        APSV.DataLayer.ServiceContractItemImport_Validate.CacheItemList.Clear()
        APSV.DataLayer.ServiceContractModel.CacheItemList.Clear()
        APSV.DataLayer.ServiceItem.CacheItemList.Clear()
        APSV.DataLayer.ServiceItem_Copy.CacheItemList.Clear()
        APSV.DataLayer.ServiceItem_List.CacheItemList.Clear()
        APSV.DataLayer.ServiceItem_SortOrder.CacheItemList.Clear()
        APSV.DataLayer.ServiceItemFailureCategory.CacheItemList.Clear()
        APSV.DataLayer.ServiceItemFailureCategory_List.CacheItemList.Clear()
        APSV.DataLayer.ServiceItemType.CacheItemList.Clear()
        APSV.DataLayer.ServiceType.CacheItemList.Clear()
        APSV.DataLayer.ServiceType_All.CacheItemList.Clear()
        APSV.DataLayer.SIMIMEI_RecoveryList.CacheItemList.Clear()
        APSV.DataLayer.SmartMeterGroup.CacheItemList.Clear()
        APSV.DataLayer.SQLRoleMember_AddAll.CacheItemList.Clear()
        APSV.DataLayer.SQLRoleMember_DropAll.CacheItemList.Clear()
        APSV.DataLayer.SQLUser_Invalid.CacheItemList.Clear()
        APSV.DataLayer.SQLUser_Missing.CacheItemList.Clear()
        APSV.DataLayer.StockLocation.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_AddDispatchPallet.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_AddStockCage.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_AssignAllDispatchPalletDispatchLoadID.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_AssignDispatchPalletDispatchLoadID.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_BatchAddHandlingUnit.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_CheckInArea.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_CloseDispatchPallet.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_CloseStockCage.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_CompleteDispatchLayer.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_CompleteDispatchPallet.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_CompleteStockCage.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_CompleteStockLayer.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_DeliveryPalletCheckIn.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_DeliveryPalletLabel.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_DeliveryPalletList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_DeliveryPalletParentStockLocationID.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_DispatchLayerList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_DispatchLayerSimpleList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_DispatchPallet.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_DispatchPalletLabel.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_DispatchPalletList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_DispatchPalletParentStockLocationID.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_EmptyStockCage.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_GenerateStockCage.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_HandlingUnit.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_HandlingUnitLabel.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_HandlingUnitList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_HandlingUnitParentStockLocationID.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_ItemList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_ItemReportList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_Overnight.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_SimpleList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_StockCage.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_StockCageByHandlingUnitList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_StockCageCount.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_StockCageLabel.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_StockCageList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_StockCageMixedAsset.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_StockCageMixedAssetList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_StockCageParentStockLocationID.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_StockCageSearch.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_StockCageSimpleList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_StockLayerList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_StockLayerSimpleList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_StockLocation.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_StockLocationList.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_StockTakeSearch.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_SuggestedDispatchPallet.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_SuggestedStockCageCheckIn.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_Summary.CacheItemList.Clear()
        APSV.DataLayer.StockLocation_Validate.CacheItemList.Clear()
        APSV.DataLayer.StockLocationMovement_HandlingUnitStockCageList.CacheItemList.Clear()
        APSV.DataLayer.StockLocationMovement_ItemStockLocationList.CacheItemList.Clear()
        APSV.DataLayer.StockLocationMovement_List.CacheItemList.Clear()
        APSV.DataLayer.StockLocationMovement_PickListList.CacheItemList.Clear()
        APSV.DataLayer.StockLocationMovement_ReportList.CacheItemList.Clear()
        APSV.DataLayer.StockLocationMovement_StocktakeList.CacheItemList.Clear()
        APSV.DataLayer.StockLocationStatus.CacheItemList.Clear()
        APSV.DataLayer.StockLocationType_SimpleList.CacheItemList.Clear()
        ' Visual Basic matches names without regard to case, so the StockTake and Stocktake
        ' spellings in this block resolve to whichever member matches when case is ignored.
        ' Two members whose names differ only in case could not both be referred to here.
        APSV.DataLayer.StockTake.CacheItemList.Clear()
        APSV.DataLayer.Stocktake_CalcTotals.CacheItemList.Clear()
        APSV.DataLayer.Stocktake_Cancel.CacheItemList.Clear()
        APSV.DataLayer.Stocktake_Complete.CacheItemList.Clear()
        APSV.DataLayer.Stocktake_List.CacheItemList.Clear()
        APSV.DataLayer.StockTake_Simple.CacheItemList.Clear()
        APSV.DataLayer.Stocktake_SimpleList.CacheItemList.Clear()
        APSV.DataLayer.StocktakeAsset.CacheItemList.Clear()
        APSV.DataLayer.StocktakeAsset_FullList.CacheItemList.Clear()
        APSV.DataLayer.StocktakeAsset_WebList.CacheItemList.Clear()
        APSV.DataLayer.StocktakeAssetAudit.CacheItemList.Clear()
        APSV.DataLayer.StocktakeAssetAudit_Commit.CacheItemList.Clear()
        APSV.DataLayer.StocktakeAssetAudit_InvalidImport.CacheItemList.Clear()
        APSV.DataLayer.StocktakeAssetAudit_ValidImport.CacheItemList.Clear()
        APSV.DataLayer.StocktakeAssetAuditImport_Delete.CacheItemList.Clear()
        APSV.DataLayer.StocktakeAssetAuditImport_DeleteInvalid.CacheItemList.Clear()
        APSV.DataLayer.StocktakeAssetAuditImport_Validate.CacheItemList.Clear()
        APSV.DataLayer.StocktakeItem.CacheItemList.Clear()
        APSV.DataLayer.StocktakeItem_FullList.CacheItemList.Clear()
        APSV.DataLayer.StocktakeItemStatus.CacheItemList.Clear()
        APSV.DataLayer.StocktakeStatus.CacheItemList.Clear()
        APSV.DataLayer.StocktakeStockLocation.CacheItemList.Clear()
        APSV.DataLayer.StocktakeStockLocation_Complete.CacheItemList.Clear()
        APSV.DataLayer.StocktakeStockLocation_DispatchPallet.CacheItemList.Clear()
        APSV.DataLayer.StocktakeStockLocation_DispatchPalletList.CacheItemList.Clear()
        APSV.DataLayer.StocktakeStockLocation_HandlingUnit.CacheItemList.Clear()
        APSV.DataLayer.StocktakeStockLocation_SimpleList.CacheItemList.Clear()
        APSV.DataLayer.StocktakeStockLocation_StockCage.CacheItemList.Clear()
        APSV.DataLayer.StocktakeStockLocation_StockCageList.CacheItemList.Clear()
        APSV.DataLayer.StocktakeStockLocation_StockLocation.CacheItemList.Clear()
        APSV.DataLayer.StocktakeStockLocation_StockLocationList.CacheItemList.Clear()
        APSV.DataLayer.StocktakeStockLocation_StocktakeAssetCount.CacheItemList.Clear()
        APSV.DataLayer.StocktakeStockLocation_StocktakeItemCount.CacheItemList.Clear()
        APSV.DataLayer.StocktakeStockLocation_TempStockCageStockLocationID.CacheItemList.Clear()
        APSV.DataLayer.StocktakeType.CacheItemList.Clear()
        APSV.DataLayer.SysDate.CacheItemList.Clear()
        APSV.DataLayer.SysDateTime.CacheItemList.Clear()
        APSV.DataLayer.TemplateFile.CacheItemList.Clear()
        APSV.DataLayer.Title.CacheItemList.Clear()
        APSV.DataLayer.TrafficLight.CacheItemList.Clear()
        APSV.DataLayer.TwoFactorDevice.CacheItemList.Clear()
        APSV.DataLayer.TwoFactorDevice_Overnight.CacheItemList.Clear()
        APSV.DataLayer.TwoFactorType.CacheItemList.Clear()
        APSV.DataLayer.UnauthorisedSession.CacheItemList.Clear()
        APSV.DataLayer.UndoDispatchApproval_Commit.CacheItemList.Clear()
        APSV.DataLayer.UndoDispatchApproval_InvalidImport.CacheItemList.Clear()
        APSV.DataLayer.UndoDispatchApproval_ValidImport.CacheItemList.Clear()
        APSV.DataLayer.UndoDispatchApprovalImport_Delete.CacheItemList.Clear()
        APSV.DataLayer.UndoDispatchApprovalImport_DeleteInvalid.CacheItemList.Clear()
        APSV.DataLayer.UndoDispatchApprovalImport_Validate.CacheItemList.Clear()
        APSV.DataLayer.UndoRepatAssetAction_Commit.CacheItemList.Clear()
        APSV.DataLayer.UndoRepatAssetAction_InvalidImport.CacheItemList.Clear()
        APSV.DataLayer.UndoRepatAssetAction_ValidImport.CacheItemList.Clear()
        APSV.DataLayer.UndoRepatAssetActionImport_Delete.CacheItemList.Clear()
        APSV.DataLayer.UndoRepatAssetActionImport_DeleteInvalid.CacheItemList.Clear()
        APSV.DataLayer.UndoRepatAssetActionImport_Validate.CacheItemList.Clear()
        APSV.DataLayer.VATRate.CacheItemList.Clear()
        APSV.DataLayer.VATType.CacheItemList.Clear()
        APSV.DataLayer.WebsiteAction.CacheItemList.Clear()
        APSV.DataLayer.WorkflowType.CacheItemList.Clear()
        APSV.DataLayer.YNAnswer_PassFail.CacheItemList.Clear()
        ' On a normal return from this last call, every list named in this method has been
        ' emptied by it.
        APSV.DataLayer.YNAnswer_YesNo.CacheItemList.Clear()

    End Sub



#Region "Silo API's"

    ''' <summary>
    ''' Tells a caller whether Address has been built without building it. Reading this property
    ''' never touches _address or the credentials.
    ''' </summary>
    Public ReadOnly Property Address_IsInstantiated As Boolean
        Get
            Return _address_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Creates the API on the first read and returns that same instance on every later read of
    ''' this AppDBService object. There is no setter, so callers cannot replace the instance
    ''' through this property.
    ''' </summary>
    Public ReadOnly Property Address As GALROREN.Common.DAL.Silos.Address.API
        Get
            ' This Nothing check keeps one instance per service object. Without it, every
            ' access would build a new API and read the credentials again.
            If _address Is Nothing Then
                ' DBConnection.AppDbCredentials is read only here, at first creation, and the
                ' instance is built with whatever it holds at that moment. Later reads of
                ' Address do not consult it again. If the constructor throws, _address stays
                ' Nothing and the next read tries again.
                _address = New GALROREN.Common.DAL.Silos.Address.API(DBConnection.AppDbCredentials)
            End If
            ' This runs on every read, not only the first. It must come after the assignment
            ' so that a constructor that throws leaves the flag False.
            _address_IsInstantiated = True
            Return _address
        End Get
    End Property

    ''' <summary>
    ''' Reading this flag does not create the Address_ByDispatchOrderID instance.
    ''' </summary>
    Public ReadOnly Property Address_ByDispatchOrderID_IsInstantiated As Boolean
        Get
            Return _address_ByDispatchOrderID_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built once per service object from the credentials current at the first read. Later
    ''' reads return the cached instance.
    ''' </summary>
    Public ReadOnly Property Address_ByDispatchOrderID As GALROREN.Common.DAL.Silos.Address_ByDispatchOrderID.API
        Get
            If _address_ByDispatchOrderID Is Nothing Then
                _address_ByDispatchOrderID = New GALROREN.Common.DAL.Silos.Address_ByDispatchOrderID.API(DBConnection.AppDbCredentials)
            End If
            _address_ByDispatchOrderID_IsInstantiated = True
            Return _address_ByDispatchOrderID
        End Get
    End Property

    Public ReadOnly Property Address_BySalesOrderID_IsInstantiated As Boolean
        Get
            Return _address_BySalesOrderID_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern as Address. The instance is created on the first read, and the flag
    ''' turns True only once construction succeeds.
    ''' </summary>
    Public ReadOnly Property Address_BySalesOrderID As GALROREN.Common.DAL.Silos.Address_BySalesOrderID.API
        Get
            If _address_BySalesOrderID Is Nothing Then
                _address_BySalesOrderID = New GALROREN.Common.DAL.Silos.Address_BySalesOrderID.API(DBConnection.AppDbCredentials)
            End If
            _address_BySalesOrderID_IsInstantiated = True
            Return _address_BySalesOrderID
        End Get
    End Property

    Public ReadOnly Property Address_Copy_IsInstantiated As Boolean
        Get
            Return _address_Copy_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Created on the first read with the credentials current at that moment. Later changes to
    ''' AppDbCredentials do not reach this cached instance.
    ''' </summary>
    Public ReadOnly Property Address_Copy As GALROREN.Common.DAL.Silos.Address_Copy.API
        Get
            If _address_Copy Is Nothing Then
                _address_Copy = New GALROREN.Common.DAL.Silos.Address_Copy.API(DBConnection.AppDbCredentials)
            End If
            _address_Copy_IsInstantiated = True
            Return _address_Copy
        End Get
    End Property

    Public ReadOnly Property Address_DeleteOrphans_IsInstantiated As Boolean
        Get
            Return _address_DeleteOrphans_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' One instance per service object. If the constructor fails, the field stays Nothing and
    ''' the next read retries the construction.
    ''' </summary>
    Public ReadOnly Property Address_DeleteOrphans As GALROREN.Common.DAL.Silos.Address_DeleteOrphans.API
        Get
            If _address_DeleteOrphans Is Nothing Then
                _address_DeleteOrphans = New GALROREN.Common.DAL.Silos.Address_DeleteOrphans.API(DBConnection.AppDbCredentials)
            End If
            _address_DeleteOrphans_IsInstantiated = True
            Return _address_DeleteOrphans
        End Get
    End Property

    ''' <summary>
    ''' Reading this flag does not create the ApprovalMethod instance.
    ''' </summary>
    Public ReadOnly Property ApprovalMethod_IsInstantiated As Boolean
        Get
            Return _approvalMethod_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built on the first read and then reused. The flag is True only after construction has
    ''' succeeded.
    ''' </summary>
    Public ReadOnly Property ApprovalMethod As GALROREN.Common.DAL.Silos.ApprovalMethod.API
        Get
            If _approvalMethod Is Nothing Then
                _approvalMethod = New GALROREN.Common.DAL.Silos.ApprovalMethod.API(DBConnection.AppDbCredentials)
            End If
            _approvalMethod_IsInstantiated = True
            Return _approvalMethod
        End Get
    End Property

    ''' <summary>
    ''' Reading this flag does not create the Asset instance.
    ''' </summary>
    Public ReadOnly Property Asset_IsInstantiated As Boolean
        Get
            Return _asset_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Created once per service object from the credentials current at the first read. Every
    ''' later read returns that same object.
    ''' </summary>
    Public ReadOnly Property Asset As GALROREN.Common.DAL.Silos.Asset.API
        Get
            If _asset Is Nothing Then
                _asset = New GALROREN.Common.DAL.Silos.Asset.API(DBConnection.AppDbCredentials)
            End If
            _asset_IsInstantiated = True
            Return _asset
        End Get
    End Property

    Public ReadOnly Property Asset_AssetSerialNoSearch_IsInstantiated As Boolean
        Get
            Return _asset_AssetSerialNoSearch_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily created on the first read and cached. AppDbCredentials is not read again after
    ''' that point.
    ''' </summary>
    Public ReadOnly Property Asset_AssetSerialNoSearch As GALROREN.Common.DAL.Silos.Asset_AssetSerialNoSearch.API
        Get
            If _asset_AssetSerialNoSearch Is Nothing Then
                _asset_AssetSerialNoSearch = New GALROREN.Common.DAL.Silos.Asset_AssetSerialNoSearch.API(DBConnection.AppDbCredentials)
            End If
            _asset_AssetSerialNoSearch_IsInstantiated = True
            Return _asset_AssetSerialNoSearch
        End Get
    End Property

    Public ReadOnly Property Asset_ChangeFailureCategory_IsInstantiated As Boolean
        Get
            Return _asset_ChangeFailureCategory_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern as Address. The flag turns True on the first read that completes
    ''' without an exception.
    ''' </summary>
    Public ReadOnly Property Asset_ChangeFailureCategory As GALROREN.Common.DAL.Silos.Asset_ChangeFailureCategory.API
        Get
            If _asset_ChangeFailureCategory Is Nothing Then
                _asset_ChangeFailureCategory = New GALROREN.Common.DAL.Silos.Asset_ChangeFailureCategory.API(DBConnection.AppDbCredentials)
            End If
            _asset_ChangeFailureCategory_IsInstantiated = True
            Return _asset_ChangeFailureCategory
        End Get
    End Property

    Public ReadOnly Property Asset_Destroy_IsInstantiated As Boolean
        Get
            Return _asset_Destroy_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built once on the first read. A constructor exception leaves both the field and the flag
    ''' unset, so the next read retries.
    ''' </summary>
    Public ReadOnly Property Asset_Destroy As GALROREN.Common.DAL.Silos.Asset_Destroy.API
        Get
            If _asset_Destroy Is Nothing Then
                _asset_Destroy = New GALROREN.Common.DAL.Silos.Asset_Destroy.API(DBConnection.AppDbCredentials)
            End If
            _asset_Destroy_IsInstantiated = True
            Return _asset_Destroy
        End Get
    End Property

    Public ReadOnly Property Asset_DestroyAll_IsInstantiated As Boolean
        Get
            Return _asset_DestroyAll_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Created on the first read and then reused for the lifetime of this service object.
    ''' </summary>
    Public ReadOnly Property Asset_DestroyAll As GALROREN.Common.DAL.Silos.Asset_DestroyAll.API
        Get
            If _asset_DestroyAll Is Nothing Then
                _asset_DestroyAll = New GALROREN.Common.DAL.Silos.Asset_DestroyAll.API(DBConnection.AppDbCredentials)
            End If
            _asset_DestroyAll_IsInstantiated = True
            Return _asset_DestroyAll
        End Get
    End Property

    Public ReadOnly Property Asset_DispatchOrderProcessing_IsInstantiated As Boolean
        Get
            Return _asset_DispatchOrderProcessing_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The first read builds the instance with the credentials current then. Later reads return
    ''' the cached object.
    ''' </summary>
    Public ReadOnly Property Asset_DispatchOrderProcessing As GALROREN.Common.DAL.Silos.Asset_DispatchOrderProcessing.API
        Get
            If _asset_DispatchOrderProcessing Is Nothing Then
                _asset_DispatchOrderProcessing = New GALROREN.Common.DAL.Silos.Asset_DispatchOrderProcessing.API(DBConnection.AppDbCredentials)
            End If
            _asset_DispatchOrderProcessing_IsInstantiated = True
            Return _asset_DispatchOrderProcessing
        End Get
    End Property

    Public ReadOnly Property Asset_DispatchPalletList_IsInstantiated As Boolean
        Get
            Return _asset_DispatchPalletList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' One instance per service object. Reading the matching _IsInstantiated property does not
    ''' trigger its construction.
    ''' </summary>
    Public ReadOnly Property Asset_DispatchPalletList As GALROREN.Common.DAL.Silos.Asset_DispatchPalletList.API
        Get
            If _asset_DispatchPalletList Is Nothing Then
                _asset_DispatchPalletList = New GALROREN.Common.DAL.Silos.Asset_DispatchPalletList.API(DBConnection.AppDbCredentials)
            End If
            _asset_DispatchPalletList_IsInstantiated = True
            Return _asset_DispatchPalletList
        End Get
    End Property

    Public ReadOnly Property Asset_Editor_IsInstantiated As Boolean
        Get
            Return _asset_Editor_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily built and cached. The flag is set after the assignment, so a failed construction
    ''' leaves it False.
    ''' </summary>
    Public ReadOnly Property Asset_Editor As GALROREN.Common.DAL.Silos.Asset_Editor.API
        Get
            If _asset_Editor Is Nothing Then
                _asset_Editor = New GALROREN.Common.DAL.Silos.Asset_Editor.API(DBConnection.AppDbCredentials)
            End If
            _asset_Editor_IsInstantiated = True
            Return _asset_Editor
        End Get
    End Property

    Public ReadOnly Property Asset_Export_IsInstantiated As Boolean
        Get
            Return _asset_Export_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Created on the first read from AppDbCredentials. Later changes to those credentials do
    ''' not reach this instance.
    ''' </summary>
    Public ReadOnly Property Asset_Export As GALROREN.Common.DAL.Silos.Asset_Export.API
        Get
            If _asset_Export Is Nothing Then
                _asset_Export = New GALROREN.Common.DAL.Silos.Asset_Export.API(DBConnection.AppDbCredentials)
            End If
            _asset_Export_IsInstantiated = True
            Return _asset_Export
        End Get
    End Property

    Public ReadOnly Property Asset_FindAndReplace_IsInstantiated As Boolean
        Get
            Return _asset_FindAndReplace_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern as Address. The instance is built once and returned unchanged on every
    ''' later read.
    ''' </summary>
    Public ReadOnly Property Asset_FindAndReplace As GALROREN.Common.DAL.Silos.Asset_FindAndReplace.API
        Get
            If _asset_FindAndReplace Is Nothing Then
                _asset_FindAndReplace = New GALROREN.Common.DAL.Silos.Asset_FindAndReplace.API(DBConnection.AppDbCredentials)
            End If
            _asset_FindAndReplace_IsInstantiated = True
            Return _asset_FindAndReplace
        End Get
    End Property

    Public ReadOnly Property Asset_List_IsInstantiated As Boolean
        Get
            Return _asset_List_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built on the first read. The flag is True only when the field holds an instance.
    ''' </summary>
    Public ReadOnly Property Asset_List As GALROREN.Common.DAL.Silos.Asset_List.API
        Get
            If _asset_List Is Nothing Then
                _asset_List = New GALROREN.Common.DAL.Silos.Asset_List.API(DBConnection.AppDbCredentials)
            End If
            _asset_List_IsInstantiated = True
            Return _asset_List
        End Get
    End Property

    Public ReadOnly Property Asset_MergeDuplicate_IsInstantiated As Boolean
        Get
            Return _asset_MergeDuplicate_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Created once per service object. A constructor that throws leaves the field Nothing, so
    ''' the next read tries again.
    ''' </summary>
    Public ReadOnly Property Asset_MergeDuplicate As GALROREN.Common.DAL.Silos.Asset_MergeDuplicate.API
        Get
            If _asset_MergeDuplicate Is Nothing Then
                _asset_MergeDuplicate = New GALROREN.Common.DAL.Silos.Asset_MergeDuplicate.API(DBConnection.AppDbCredentials)
            End If
            _asset_MergeDuplicate_IsInstantiated = True
            Return _asset_MergeDuplicate
        End Get
    End Property

    Public ReadOnly Property Asset_MergeDuplicateAll_IsInstantiated As Boolean
        Get
            Return _asset_MergeDuplicateAll_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily created on the first read with the credentials current then, and reused
    ''' afterwards.
    ''' </summary>
    Public ReadOnly Property Asset_MergeDuplicateAll As GALROREN.Common.DAL.Silos.Asset_MergeDuplicateAll.API
        Get
            If _asset_MergeDuplicateAll Is Nothing Then
                _asset_MergeDuplicateAll = New GALROREN.Common.DAL.Silos.Asset_MergeDuplicateAll.API(DBConnection.AppDbCredentials)
            End If
            _asset_MergeDuplicateAll_IsInstantiated = True
            Return _asset_MergeDuplicateAll
        End Get
    End Property

    Public ReadOnly Property Asset_MissingStockLocationID_IsInstantiated As Boolean
        Get
            Return _asset_MissingStockLocationID_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' One cached instance per service object. The flag turns True once the first construction
    ''' succeeds.
    ''' </summary>
    Public ReadOnly Property Asset_MissingStockLocationID As GALROREN.Common.DAL.Silos.Asset_MissingStockLocationID.API
        Get
            If _asset_MissingStockLocationID Is Nothing Then
                _asset_MissingStockLocationID = New GALROREN.Common.DAL.Silos.Asset_MissingStockLocationID.API(DBConnection.AppDbCredentials)
            End If
            _asset_MissingStockLocationID_IsInstantiated = True
            Return _asset_MissingStockLocationID
        End Get
    End Property

    Public ReadOnly Property Asset_OverviewList_IsInstantiated As Boolean
        Get
            Return _asset_OverviewList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built on the first read and then reused. Credentials are read only at that first
    ''' construction.
    ''' </summary>
    Public ReadOnly Property Asset_OverviewList As GALROREN.Common.DAL.Silos.Asset_OverviewList.API
        Get
            If _asset_OverviewList Is Nothing Then
                _asset_OverviewList = New GALROREN.Common.DAL.Silos.Asset_OverviewList.API(DBConnection.AppDbCredentials)
            End If
            _asset_OverviewList_IsInstantiated = True
            Return _asset_OverviewList
        End Get
    End Property

    Public ReadOnly Property Asset_Query_IsInstantiated As Boolean
        Get
            Return _asset_Query_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern as Address. Reading the _IsInstantiated property does not build this
    ''' object.
    ''' </summary>
    Public ReadOnly Property Asset_Query As GALROREN.Common.DAL.Silos.Asset_Query.API
        Get
            If _asset_Query Is Nothing Then
                _asset_Query = New GALROREN.Common.DAL.Silos.Asset_Query.API(DBConnection.AppDbCredentials)
            End If
            _asset_Query_IsInstantiated = True
            Return _asset_Query
        End Get
    End Property

    Public ReadOnly Property Asset_Refresh_IsInstantiated As Boolean
        Get
            Return _asset_Refresh_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Created on the first read. Every later read returns the same instance without reading
    ''' AppDbCredentials again.
    ''' </summary>
    Public ReadOnly Property Asset_Refresh As GALROREN.Common.DAL.Silos.Asset_Refresh.API
        Get
            If _asset_Refresh Is Nothing Then
                _asset_Refresh = New GALROREN.Common.DAL.Silos.Asset_Refresh.API(DBConnection.AppDbCredentials)
            End If
            _asset_Refresh_IsInstantiated = True
            Return _asset_Refresh
        End Get
    End Property

    Public ReadOnly Property Asset_Search_IsInstantiated As Boolean
        Get
            Return _asset_Search_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily built and cached for the lifetime of this service object.
    ''' </summary>
    Public ReadOnly Property Asset_Search As GALROREN.Common.DAL.Silos.Asset_Search.API
        Get
            If _asset_Search Is Nothing Then
                _asset_Search = New GALROREN.Common.DAL.Silos.Asset_Search.API(DBConnection.AppDbCredentials)
            End If
            _asset_Search_IsInstantiated = True
            Return _asset_Search
        End Get
    End Property

    Public ReadOnly Property Asset_SimpleSearch_IsInstantiated As Boolean
        Get
            Return _asset_SimpleSearch_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built once on the first read. A failed construction leaves the flag False and the field
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property Asset_SimpleSearch As GALROREN.Common.DAL.Silos.Asset_SimpleSearch.API
        Get
            If _asset_SimpleSearch Is Nothing Then
                _asset_SimpleSearch = New GALROREN.Common.DAL.Silos.Asset_SimpleSearch.API(DBConnection.AppDbCredentials)
            End If
            _asset_SimpleSearch_IsInstantiated = True
            Return _asset_SimpleSearch
        End Get
    End Property

    Public ReadOnly Property Asset_StockCageList_IsInstantiated As Boolean
        Get
            Return _asset_StockCageList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Created on the first read from the credentials current then. Later reads return the
    ''' cached object.
    ''' </summary>
    Public ReadOnly Property Asset_StockCageList As GALROREN.Common.DAL.Silos.Asset_StockCageList.API
        Get
            If _asset_StockCageList Is Nothing Then
                _asset_StockCageList = New GALROREN.Common.DAL.Silos.Asset_StockCageList.API(DBConnection.AppDbCredentials)
            End If
            _asset_StockCageList_IsInstantiated = True
            Return _asset_StockCageList
        End Get
    End Property

    Public ReadOnly Property Asset_StockTakeSearch_IsInstantiated As Boolean
        Get
            Return _asset_StockTakeSearch_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' One instance per service object. The flag is set only after the assignment has
    ''' succeeded.
    ''' </summary>
    Public ReadOnly Property Asset_StockTakeSearch As GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.API
        Get
            If _asset_StockTakeSearch Is Nothing Then
                _asset_StockTakeSearch = New GALROREN.Common.DAL.Silos.Asset_StockTakeSearch.API(DBConnection.AppDbCredentials)
            End If
            _asset_StockTakeSearch_IsInstantiated = True
            Return _asset_StockTakeSearch
        End Get
    End Property

    Public ReadOnly Property Asset_StocktakeSimpleSearch_IsInstantiated As Boolean
        Get
            Return _asset_StocktakeSimpleSearch_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern as Address. The instance is built on the first read and reused
    ''' afterwards.
    ''' </summary>
    Public ReadOnly Property Asset_StocktakeSimpleSearch As GALROREN.Common.DAL.Silos.Asset_StocktakeSimpleSearch.API
        Get
            If _asset_StocktakeSimpleSearch Is Nothing Then
                _asset_StocktakeSimpleSearch = New GALROREN.Common.DAL.Silos.Asset_StocktakeSimpleSearch.API(DBConnection.AppDbCredentials)
            End If
            _asset_StocktakeSimpleSearch_IsInstantiated = True
            Return _asset_StocktakeSimpleSearch
        End Get
    End Property

    Public ReadOnly Property Asset_UpdateAssetType_IsInstantiated As Boolean
        Get
            Return _asset_UpdateAssetType_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily created once. Later changes to AppDbCredentials do not reach the cached instance.
    ''' </summary>
    Public ReadOnly Property Asset_UpdateAssetType As GALROREN.Common.DAL.Silos.Asset_UpdateAssetType.API
        Get
            If _asset_UpdateAssetType Is Nothing Then
                _asset_UpdateAssetType = New GALROREN.Common.DAL.Silos.Asset_UpdateAssetType.API(DBConnection.AppDbCredentials)
            End If
            _asset_UpdateAssetType_IsInstantiated = True
            Return _asset_UpdateAssetType
        End Get
    End Property

    Public ReadOnly Property Asset_Web_IsInstantiated As Boolean
        Get
            Return _asset_Web_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built on the first read and cached. The flag turns True only after construction
    ''' succeeds.
    ''' </summary>
    Public ReadOnly Property Asset_Web As GALROREN.Common.DAL.Silos.Asset_Web.API
        Get
            If _asset_Web Is Nothing Then
                _asset_Web = New GALROREN.Common.DAL.Silos.Asset_Web.API(DBConnection.AppDbCredentials)
            End If
            _asset_Web_IsInstantiated = True
            Return _asset_Web
        End Get
    End Property

    Public ReadOnly Property Asset_WebList_IsInstantiated As Boolean
        Get
            Return _asset_WebList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Created once per service object. Reading the matching _IsInstantiated property does not
    ''' create it.
    ''' </summary>
    Public ReadOnly Property Asset_WebList As GALROREN.Common.DAL.Silos.Asset_WebList.API
        Get
            If _asset_WebList Is Nothing Then
                _asset_WebList = New GALROREN.Common.DAL.Silos.Asset_WebList.API(DBConnection.AppDbCredentials)
            End If
            _asset_WebList_IsInstantiated = True
            Return _asset_WebList
        End Get
    End Property

    ''' <summary>
    ''' Reading this flag does not create the AssetCheckIn instance.
    ''' </summary>
    Public ReadOnly Property AssetCheckIn_IsInstantiated As Boolean
        Get
            Return _assetCheckIn_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built on the first read from the credentials current then, and reused on every later
    ''' read.
    ''' </summary>
    Public ReadOnly Property AssetCheckIn As GALROREN.Common.DAL.Silos.AssetCheckIn.API
        Get
            If _assetCheckIn Is Nothing Then
                _assetCheckIn = New GALROREN.Common.DAL.Silos.AssetCheckIn.API(DBConnection.AppDbCredentials)
            End If
            _assetCheckIn_IsInstantiated = True
            Return _assetCheckIn
        End Get
    End Property

    Public ReadOnly Property AssetCheckIn_ByUniqueIdentifier_IsInstantiated As Boolean
        Get
            Return _assetCheckIn_ByUniqueIdentifier_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern as Address. A constructor exception leaves the field Nothing, so the
    ''' next read retries.
    ''' </summary>
    Public ReadOnly Property AssetCheckIn_ByUniqueIdentifier As GALROREN.Common.DAL.Silos.AssetCheckIn_ByUniqueIdentifier.API
        Get
            If _assetCheckIn_ByUniqueIdentifier Is Nothing Then
                _assetCheckIn_ByUniqueIdentifier = New GALROREN.Common.DAL.Silos.AssetCheckIn_ByUniqueIdentifier.API(DBConnection.AppDbCredentials)
            End If
            _assetCheckIn_ByUniqueIdentifier_IsInstantiated = True
            Return _assetCheckIn_ByUniqueIdentifier
        End Get
    End Property

    Public ReadOnly Property AssetCheckIn_Complete_IsInstantiated As Boolean
        Get
            Return _assetCheckIn_Complete_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily created and cached. AppDbCredentials is read only at the first construction.
    ''' </summary>
    Public ReadOnly Property AssetCheckIn_Complete As GALROREN.Common.DAL.Silos.AssetCheckIn_Complete.API
        Get
            If _assetCheckIn_Complete Is Nothing Then
                _assetCheckIn_Complete = New GALROREN.Common.DAL.Silos.AssetCheckIn_Complete.API(DBConnection.AppDbCredentials)
            End If
            _assetCheckIn_Complete_IsInstantiated = True
            Return _assetCheckIn_Complete
        End Get
    End Property

    Public ReadOnly Property AssetCheckIn_List_IsInstantiated As Boolean
        Get
            Return _assetCheckIn_List_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' One instance per service object. The flag is True exactly when the field has been
    ''' assigned.
    ''' </summary>
    Public ReadOnly Property AssetCheckIn_List As GALROREN.Common.DAL.Silos.AssetCheckIn_List.API
        Get
            If _assetCheckIn_List Is Nothing Then
                _assetCheckIn_List = New GALROREN.Common.DAL.Silos.AssetCheckIn_List.API(DBConnection.AppDbCredentials)
            End If
            _assetCheckIn_List_IsInstantiated = True
            Return _assetCheckIn_List
        End Get
    End Property

    Public ReadOnly Property AssetCheckInFile_IsInstantiated As Boolean
        Get
            Return _assetCheckInFile_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Created on the first read and returned unchanged on every later read.
    ''' </summary>
    Public ReadOnly Property AssetCheckInFile As GALROREN.Common.DAL.Silos.AssetCheckInFile.API
        Get
            If _assetCheckInFile Is Nothing Then
                _assetCheckInFile = New GALROREN.Common.DAL.Silos.AssetCheckInFile.API(DBConnection.AppDbCredentials)
            End If
            _assetCheckInFile_IsInstantiated = True
            Return _assetCheckInFile
        End Get
    End Property

    ''' <summary>
    ''' Reading this flag does not create the AssetEvent instance.
    ''' </summary>
    Public ReadOnly Property AssetEvent_IsInstantiated As Boolean
        Get
            Return _assetEvent_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built once per service object with the credentials current at the first read.
    ''' </summary>
    Public ReadOnly Property AssetEvent As GALROREN.Common.DAL.Silos.AssetEvent.API
        Get
            If _assetEvent Is Nothing Then
                _assetEvent = New GALROREN.Common.DAL.Silos.AssetEvent.API(DBConnection.AppDbCredentials)
            End If
            _assetEvent_IsInstantiated = True
            Return _assetEvent
        End Get
    End Property

    Public ReadOnly Property AssetEvent_Refresh_IsInstantiated As Boolean
        Get
            Return _assetEvent_Refresh_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern as Address. The flag turns True after the first successful
    ''' construction.
    ''' </summary>
    Public ReadOnly Property AssetEvent_Refresh As GALROREN.Common.DAL.Silos.AssetEvent_Refresh.API
        Get
            If _assetEvent_Refresh Is Nothing Then
                _assetEvent_Refresh = New GALROREN.Common.DAL.Silos.AssetEvent_Refresh.API(DBConnection.AppDbCredentials)
            End If
            _assetEvent_Refresh_IsInstantiated = True
            Return _assetEvent_Refresh
        End Get
    End Property

    ''' <summary>
    ''' Reading this flag does not create the AssetInstance instance.
    ''' </summary>
    Public ReadOnly Property AssetInstance_IsInstantiated As Boolean
        Get
            Return _assetInstance_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily created on the first read and cached for the lifetime of this service object.
    ''' </summary>
    Public ReadOnly Property AssetInstance As GALROREN.Common.DAL.Silos.AssetInstance.API
        Get
            If _assetInstance Is Nothing Then
                _assetInstance = New GALROREN.Common.DAL.Silos.AssetInstance.API(DBConnection.AppDbCredentials)
            End If
            _assetInstance_IsInstantiated = True
            Return _assetInstance
        End Get
    End Property

    Public ReadOnly Property AssetInstance_UpdateReverseRepairYNAnswerID_IsInstantiated As Boolean
        Get
            Return _assetInstance_UpdateReverseRepairYNAnswerID_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built once on the first read. Later changes to AppDbCredentials do not reach this
    ''' instance.
    ''' </summary>
    Public ReadOnly Property AssetInstance_UpdateReverseRepairYNAnswerID As GALROREN.Common.DAL.Silos.AssetInstance_UpdateReverseRepairYNAnswerID.API
        Get
            If _assetInstance_UpdateReverseRepairYNAnswerID Is Nothing Then
                _assetInstance_UpdateReverseRepairYNAnswerID = New GALROREN.Common.DAL.Silos.AssetInstance_UpdateReverseRepairYNAnswerID.API(DBConnection.AppDbCredentials)
            End If
            _assetInstance_UpdateReverseRepairYNAnswerID_IsInstantiated = True
            Return _assetInstance_UpdateReverseRepairYNAnswerID
        End Get
    End Property

    Public ReadOnly Property AssetMatchType_IsInstantiated As Boolean
        Get
            Return _assetMatchType_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Created on the first read. A failed construction leaves both the field and the flag
    ''' unset.
    ''' </summary>
    Public ReadOnly Property AssetMatchType As GALROREN.Common.DAL.Silos.AssetMatchType.API
        Get
            If _assetMatchType Is Nothing Then
                _assetMatchType = New GALROREN.Common.DAL.Silos.AssetMatchType.API(DBConnection.AppDbCredentials)
            End If
            _assetMatchType_IsInstantiated = True
            Return _assetMatchType
        End Get
    End Property

    ''' <summary>
    ''' Reading this flag does not create the AssetModel instance.
    ''' </summary>
    Public ReadOnly Property AssetModel_IsInstantiated As Boolean
        Get
            Return _assetModel_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' One instance per service object, built from the credentials current at the first read.
    ''' </summary>
    Public ReadOnly Property AssetModel As GALROREN.Common.DAL.Silos.AssetModel.API
        Get
            If _assetModel Is Nothing Then
                _assetModel = New GALROREN.Common.DAL.Silos.AssetModel.API(DBConnection.AppDbCredentials)
            End If
            _assetModel_IsInstantiated = True
            Return _assetModel
        End Get
    End Property

    Public ReadOnly Property AssetModel_ByServiceContract_IsInstantiated As Boolean
        Get
            Return _assetModel_ByServiceContract_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern as Address. The instance is created once and reused afterwards.
    ''' </summary>
    Public ReadOnly Property AssetModel_ByServiceContract As GALROREN.Common.DAL.Silos.AssetModel_ByServiceContract.API
        Get
            If _assetModel_ByServiceContract Is Nothing Then
                _assetModel_ByServiceContract = New GALROREN.Common.DAL.Silos.AssetModel_ByServiceContract.API(DBConnection.AppDbCredentials)
            End If
            _assetModel_ByServiceContract_IsInstantiated = True
            Return _assetModel_ByServiceContract
        End Get
    End Property

    Public ReadOnly Property AssetModel_ForeignAssetDecisionInProgress_IsInstantiated As Boolean
        Get
            Return _assetModel_ForeignAssetDecisionInProgress_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily built on the first read. The flag is set only after the assignment succeeds.
    ''' </summary>
    Public ReadOnly Property AssetModel_ForeignAssetDecisionInProgress As GALROREN.Common.DAL.Silos.AssetModel_ForeignAssetDecisionInProgress.API
        Get
            If _assetModel_ForeignAssetDecisionInProgress Is Nothing Then
                _assetModel_ForeignAssetDecisionInProgress = New GALROREN.Common.DAL.Silos.AssetModel_ForeignAssetDecisionInProgress.API(DBConnection.AppDbCredentials)
            End If
            _assetModel_ForeignAssetDecisionInProgress_IsInstantiated = True
            Return _assetModel_ForeignAssetDecisionInProgress
        End Get
    End Property

    Public ReadOnly Property AssetModel_InclAllModels_IsInstantiated As Boolean
        Get
            Return _assetModel_InclAllModels_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Created once per service object and returned unchanged on every later read.
    ''' </summary>
    Public ReadOnly Property AssetModel_InclAllModels As GALROREN.Common.DAL.Silos.AssetModel_InclAllModels.API
        Get
            If _assetModel_InclAllModels Is Nothing Then
                _assetModel_InclAllModels = New GALROREN.Common.DAL.Silos.AssetModel_InclAllModels.API(DBConnection.AppDbCredentials)
            End If
            _assetModel_InclAllModels_IsInstantiated = True
            Return _assetModel_InclAllModels
        End Get
    End Property

    Public ReadOnly Property AssetModel_InclUnknown_IsInstantiated As Boolean
        Get
            Return _assetModel_InclUnknown_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built on the first read with the credentials current then. Later reads return the cached
    ''' instance.
    ''' </summary>
    Public ReadOnly Property AssetModel_InclUnknown As GALROREN.Common.DAL.Silos.AssetModel_InclUnknown.API
        Get
            If _assetModel_InclUnknown Is Nothing Then
                _assetModel_InclUnknown = New GALROREN.Common.DAL.Silos.AssetModel_InclUnknown.API(DBConnection.AppDbCredentials)
            End If
            _assetModel_InclUnknown_IsInstantiated = True
            Return _assetModel_InclUnknown
        End Get
    End Property

    Public ReadOnly Property AssetModel_MergeDuplicate_IsInstantiated As Boolean
        Get
            Return _assetModel_MergeDuplicate_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern as Address. A constructor exception leaves the field Nothing, so the
    ''' next read retries.
    ''' </summary>
    Public ReadOnly Property AssetModel_MergeDuplicate As GALROREN.Common.DAL.Silos.AssetModel_MergeDuplicate.API
        Get
            If _assetModel_MergeDuplicate Is Nothing Then
                _assetModel_MergeDuplicate = New GALROREN.Common.DAL.Silos.AssetModel_MergeDuplicate.API(DBConnection.AppDbCredentials)
            End If
            _assetModel_MergeDuplicate_IsInstantiated = True
            Return _assetModel_MergeDuplicate
        End Get
    End Property

    Public ReadOnly Property AssetModel_RepatAssetDecisionInProgress_IsInstantiated As Boolean
        Get
            Return _assetModel_RepatAssetDecisionInProgress_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily created and cached. Reading the matching _IsInstantiated property does not build
    ''' it.
    ''' </summary>
    Public ReadOnly Property AssetModel_RepatAssetDecisionInProgress As GALROREN.Common.DAL.Silos.AssetModel_RepatAssetDecisionInProgress.API
        Get
            If _assetModel_RepatAssetDecisionInProgress Is Nothing Then
                _assetModel_RepatAssetDecisionInProgress = New GALROREN.Common.DAL.Silos.AssetModel_RepatAssetDecisionInProgress.API(DBConnection.AppDbCredentials)
            End If
            _assetModel_RepatAssetDecisionInProgress_IsInstantiated = True
            Return _assetModel_RepatAssetDecisionInProgress
        End Get
    End Property

    Public ReadOnly Property AssetModel_SimpleList_IsInstantiated As Boolean
        Get
            Return _assetModel_SimpleList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' One instance per service object. AppDbCredentials is read only at its first
    ''' construction.
    ''' </summary>
    Public ReadOnly Property AssetModel_SimpleList As GALROREN.Common.DAL.Silos.AssetModel_SimpleList.API
        Get
            If _assetModel_SimpleList Is Nothing Then
                _assetModel_SimpleList = New GALROREN.Common.DAL.Silos.AssetModel_SimpleList.API(DBConnection.AppDbCredentials)
            End If
            _assetModel_SimpleList_IsInstantiated = True
            Return _assetModel_SimpleList
        End Get
    End Property

    ''' <summary>
    ''' Reading this flag does not create the AssetPreCheckIn instance.
    ''' </summary>
    Public ReadOnly Property AssetPreCheckIn_IsInstantiated As Boolean
        Get
            Return _assetPreCheckIn_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built on the first read and reused for the lifetime of this service object.
    ''' </summary>
    Public ReadOnly Property AssetPreCheckIn As GALROREN.Common.DAL.Silos.AssetPreCheckIn.API
        Get
            If _assetPreCheckIn Is Nothing Then
                _assetPreCheckIn = New GALROREN.Common.DAL.Silos.AssetPreCheckIn.API(DBConnection.AppDbCredentials)
            End If
            _assetPreCheckIn_IsInstantiated = True
            Return _assetPreCheckIn
        End Get
    End Property

    Public ReadOnly Property AssetPreCheckIn_List_IsInstantiated As Boolean
        Get
            Return _assetPreCheckIn_List_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Created once. The flag turns True only after construction has succeeded.
    ''' </summary>
    Public ReadOnly Property AssetPreCheckIn_List As GALROREN.Common.DAL.Silos.AssetPreCheckIn_List.API
        Get
            If _assetPreCheckIn_List Is Nothing Then
                _assetPreCheckIn_List = New GALROREN.Common.DAL.Silos.AssetPreCheckIn_List.API(DBConnection.AppDbCredentials)
            End If
            _assetPreCheckIn_List_IsInstantiated = True
            Return _assetPreCheckIn_List
        End Get
    End Property

    Public ReadOnly Property AssetPreCheckInItem_IsInstantiated As Boolean
        Get
            Return _assetPreCheckInItem_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern as Address. The instance is built on the first read from the
    ''' credentials current then.
    ''' </summary>
    Public ReadOnly Property AssetPreCheckInItem As GALROREN.Common.DAL.Silos.AssetPreCheckInItem.API
        Get
            If _assetPreCheckInItem Is Nothing Then
                _assetPreCheckInItem = New GALROREN.Common.DAL.Silos.AssetPreCheckInItem.API(DBConnection.AppDbCredentials)
            End If
            _assetPreCheckInItem_IsInstantiated = True
            Return _assetPreCheckInItem
        End Get
    End Property

    Public ReadOnly Property AssetPreCheckInItem_ExportList_IsInstantiated As Boolean
        Get
            Return _assetPreCheckInItem_ExportList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily created and cached. Later changes to AppDbCredentials do not reach this instance.
    ''' </summary>
    Public ReadOnly Property AssetPreCheckInItem_ExportList As GALROREN.Common.DAL.Silos.AssetPreCheckInItem_ExportList.API
        Get
            If _assetPreCheckInItem_ExportList Is Nothing Then
                _assetPreCheckInItem_ExportList = New GALROREN.Common.DAL.Silos.AssetPreCheckInItem_ExportList.API(DBConnection.AppDbCredentials)
            End If
            _assetPreCheckInItem_ExportList_IsInstantiated = True
            Return _assetPreCheckInItem_ExportList
        End Get
    End Property

    Public ReadOnly Property AssetPreCheckInItem_FullList_IsInstantiated As Boolean
        Get
            Return _assetPreCheckInItem_FullList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' One instance per service object. A failed construction leaves the flag False.
    ''' </summary>
    Public ReadOnly Property AssetPreCheckInItem_FullList As GALROREN.Common.DAL.Silos.AssetPreCheckInItem_FullList.API
        Get
            If _assetPreCheckInItem_FullList Is Nothing Then
                _assetPreCheckInItem_FullList = New GALROREN.Common.DAL.Silos.AssetPreCheckInItem_FullList.API(DBConnection.AppDbCredentials)
            End If
            _assetPreCheckInItem_FullList_IsInstantiated = True
            Return _assetPreCheckInItem_FullList
        End Get
    End Property

    Public ReadOnly Property AssetPreCheckInItem_List_IsInstantiated As Boolean
        Get
            Return _assetPreCheckInItem_List_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Built on the first read and returned unchanged on every later read.
    ''' </summary>
    Public ReadOnly Property AssetPreCheckInItem_List As GALROREN.Common.DAL.Silos.AssetPreCheckInItem_List.API
        Get
            If _assetPreCheckInItem_List Is Nothing Then
                _assetPreCheckInItem_List = New GALROREN.Common.DAL.Silos.AssetPreCheckInItem_List.API(DBConnection.AppDbCredentials)
            End If
            _assetPreCheckInItem_List_IsInstantiated = True
            Return _assetPreCheckInItem_List
        End Get
    End Property

    Public ReadOnly Property AssetPreCheckInItem_Search_IsInstantiated As Boolean
        Get
            Return _assetPreCheckInItem_Search_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern as Address. The flag is True exactly when the field holds an instance.
    ''' </summary>
    Public ReadOnly Property AssetPreCheckInItem_Search As GALROREN.Common.DAL.Silos.AssetPreCheckInItem_Search.API
        Get
            If _assetPreCheckInItem_Search Is Nothing Then
                _assetPreCheckInItem_Search = New GALROREN.Common.DAL.Silos.AssetPreCheckInItem_Search.API(DBConnection.AppDbCredentials)
            End If
            _assetPreCheckInItem_Search_IsInstantiated = True
            Return _assetPreCheckInItem_Search
        End Get
    End Property

    Public ReadOnly Property AssetPreCheckInItem_SummaryList_IsInstantiated As Boolean
        Get
            Return _assetPreCheckInItem_SummaryList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Created on the first read with the credentials current then, and cached afterwards.
    ''' </summary>
    Public ReadOnly Property AssetPreCheckInItem_SummaryList As GALROREN.Common.DAL.Silos.AssetPreCheckInItem_SummaryList.API
        Get
            If _assetPreCheckInItem_SummaryList Is Nothing Then
                _assetPreCheckInItem_SummaryList = New GALROREN.Common.DAL.Silos.AssetPreCheckInItem_SummaryList.API(DBConnection.AppDbCredentials)
            End If
            _assetPreCheckInItem_SummaryList_IsInstantiated = True
            Return _assetPreCheckInItem_SummaryList
        End Get
    End Property

#End Region



    ''' <summary>
    ''' Every module below follows one pattern. A Boolean property only reports, and a matching
    ''' accessor builds the module the first time it is read, then returns that same instance on
    ''' every later read. Reading an _IsInstantiated property never creates the module, so it
    ''' can be checked, for example before tidying up, without opening anything new. It stays
    ''' False until the matching accessor has been read at least once.
    ''' </summary>
    Public ReadOnly Property AssetPreCheckInStatus_IsInstantiated As Boolean
        Get
            Return _assetPreCheckInStatus_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The module is built on first read from DBConnection.AppDbCredentials. That is the only
    ''' point where credentials are handed to it; later reads return the stored instance and do
    ''' not look at the credentials again.
    ''' </summary>
    Public ReadOnly Property AssetPreCheckInStatus As Silos.AssetPreCheckInStatus.API
        Get
            ' If the constructor throws, the assignment never happens, the field stays Nothing
            ' and the next read tries again.
            If _assetPreCheckInStatus Is Nothing Then _assetPreCheckInStatus = New Silos.AssetPreCheckInStatus.API(DBConnection.AppDbCredentials)
            ' The flag is set after construction, so a failed construction leaves it False. It
            ' is written on every read, which changes nothing once it is True, and nothing in
            ' this class sets it back to False.
            _assetPreCheckInStatus_IsInstantiated = True
            ' All callers share this one instance for the life of the service, so any state
            ' the module holds is seen by every caller.
            Return _assetPreCheckInStatus
        End Get
    End Property

    ''' <summary>
    ''' Stays False until AssetServiceFile has been read; reading this builds nothing.
    ''' </summary>
    Public ReadOnly Property AssetServiceFile_IsInstantiated As Boolean
        Get
            Return _assetServiceFile_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetServiceFile As Silos.AssetServiceFile.API
        Get
            ' Built once from the credentials in effect at the first read; a throw leaves both
            ' the field and the flag unchanged.
            If _assetServiceFile Is Nothing Then _assetServiceFile = New Silos.AssetServiceFile.API(DBConnection.AppDbCredentials)
            _assetServiceFile_IsInstantiated = True
            Return _assetServiceFile
        End Get
    End Property

    ''' <summary>
    ''' Reports only; it does not build AssetServiceItem.
    ''' </summary>
    Public ReadOnly Property AssetServiceItem_IsInstantiated As Boolean
        Get
            Return _assetServiceItem_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetServiceItem As Silos.AssetServiceItem.API
        Get
            ' Same rule as above: the first read constructs the module, and every later read
            ' reuses it.
            If _assetServiceItem Is Nothing Then _assetServiceItem = New Silos.AssetServiceItem.API(DBConnection.AppDbCredentials)
            _assetServiceItem_IsInstantiated = True
            Return _assetServiceItem
        End Get
    End Property

    ''' <summary>
    ''' This flag is separate from the AssetServiceItem flag, so using one module never marks
    ''' the other as used.
    ''' </summary>
    Public ReadOnly Property AssetServiceItem_CodeAndFailureExport_IsInstantiated As Boolean
        Get
            Return _assetServiceItem_CodeAndFailureExport_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetServiceItem_CodeAndFailureExport As Silos.AssetServiceItem_CodeAndFailureExport.API
        Get
            ' Constructed on first read only; the flag below is reached only if construction
            ' succeeded.
            If _assetServiceItem_CodeAndFailureExport Is Nothing Then _assetServiceItem_CodeAndFailureExport = New Silos.AssetServiceItem_CodeAndFailureExport.API(DBConnection.AppDbCredentials)
            _assetServiceItem_CodeAndFailureExport_IsInstantiated = True
            Return _assetServiceItem_CodeAndFailureExport
        End Get
    End Property

    ''' <summary>
    ''' Stays False until the list module has been read at least once.
    ''' </summary>
    Public ReadOnly Property AssetServiceItem_CodeAndFailureList_IsInstantiated As Boolean
        Get
            Return _assetServiceItem_CodeAndFailureList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetServiceItem_CodeAndFailureList As Silos.AssetServiceItem_CodeAndFailureList.API
        Get
            ' The instance is created once and then shared by every caller of this property.
            If _assetServiceItem_CodeAndFailureList Is Nothing Then _assetServiceItem_CodeAndFailureList = New Silos.AssetServiceItem_CodeAndFailureList.API(DBConnection.AppDbCredentials)
            _assetServiceItem_CodeAndFailureList_IsInstantiated = True
            Return _assetServiceItem_CodeAndFailureList
        End Get
    End Property

    ''' <summary>
    ''' Reading this never triggers the refresh module's constructor.
    ''' </summary>
    Public ReadOnly Property AssetServiceItem_CodeAndFailureRefresh_IsInstantiated As Boolean
        Get
            Return _assetServiceItem_CodeAndFailureRefresh_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetServiceItem_CodeAndFailureRefresh As Silos.AssetServiceItem_CodeAndFailureRefresh.API
        Get
            ' Constructed lazily, so a service that never refreshes never creates this module.
            If _assetServiceItem_CodeAndFailureRefresh Is Nothing Then _assetServiceItem_CodeAndFailureRefresh = New Silos.AssetServiceItem_CodeAndFailureRefresh.API(DBConnection.AppDbCredentials)
            _assetServiceItem_CodeAndFailureRefresh_IsInstantiated = True
            Return _assetServiceItem_CodeAndFailureRefresh
        End Get
    End Property

    ''' <summary>
    ''' Tracks only AssetServiceItem_List, independent of the other AssetServiceItem flags.
    ''' </summary>
    Public ReadOnly Property AssetServiceItem_List_IsInstantiated As Boolean
        Get
            Return _assetServiceItem_List_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetServiceItem_List As Silos.AssetServiceItem_List.API
        Get
            ' The first read pays the construction cost; later reads return the stored field.
            If _assetServiceItem_List Is Nothing Then _assetServiceItem_List = New Silos.AssetServiceItem_List.API(DBConnection.AppDbCredentials)
            _assetServiceItem_List_IsInstantiated = True
            Return _assetServiceItem_List
        End Get
    End Property

    ''' <summary>
    ''' Stays False until AssetServiceItem_Refresh is read.
    ''' </summary>
    Public ReadOnly Property AssetServiceItem_Refresh_IsInstantiated As Boolean
        Get
            Return _assetServiceItem_Refresh_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetServiceItem_Refresh As Silos.AssetServiceItem_Refresh.API
        Get
            ' If the constructor fails, the next read retries with the credentials current at
            ' that time.
            If _assetServiceItem_Refresh Is Nothing Then _assetServiceItem_Refresh = New Silos.AssetServiceItem_Refresh.API(DBConnection.AppDbCredentials)
            _assetServiceItem_Refresh_IsInstantiated = True
            Return _assetServiceItem_Refresh
        End Get
    End Property

    ''' <summary>
    ''' Reports only; reading this has no side effect.
    ''' </summary>
    Public ReadOnly Property AssetServiceItemStatus_IsInstantiated As Boolean
        Get
            Return _assetServiceItemStatus_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetServiceItemStatus As Silos.AssetServiceItemStatus.API
        Get
            ' Built once on demand and reused afterwards.
            If _assetServiceItemStatus Is Nothing Then _assetServiceItemStatus = New Silos.AssetServiceItemStatus.API(DBConnection.AppDbCredentials)
            _assetServiceItemStatus_IsInstantiated = True
            Return _assetServiceItemStatus
        End Get
    End Property

    ''' <summary>
    ''' Separate from AssetStatus_CurrentList_IsInstantiated; each module keeps its own flag.
    ''' </summary>
    Public ReadOnly Property AssetStatus_IsInstantiated As Boolean
        Get
            Return _assetStatus_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetStatus As Silos.AssetStatus.API
        Get
            ' A throw here leaves _assetStatus as Nothing and the flag False.
            If _assetStatus Is Nothing Then _assetStatus = New Silos.AssetStatus.API(DBConnection.AppDbCredentials)
            _assetStatus_IsInstantiated = True
            Return _assetStatus
        End Get
    End Property

    ''' <summary>
    ''' Stays False until the current-list module has been read.
    ''' </summary>
    Public ReadOnly Property AssetStatus_CurrentList_IsInstantiated As Boolean
        Get
            Return _assetStatus_CurrentList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetStatus_CurrentList As Silos.AssetStatus_CurrentList.API
        Get
            ' Lazily built and then shared, like the modules above.
            If _assetStatus_CurrentList Is Nothing Then _assetStatus_CurrentList = New Silos.AssetStatus_CurrentList.API(DBConnection.AppDbCredentials)
            _assetStatus_CurrentList_IsInstantiated = True
            Return _assetStatus_CurrentList
        End Get
    End Property

    ''' <summary>
    ''' Reading this never creates the history refresh module.
    ''' </summary>
    Public ReadOnly Property AssetStatusHistory_Refresh_IsInstantiated As Boolean
        Get
            Return _assetStatusHistory_Refresh_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetStatusHistory_Refresh As Silos.AssetStatusHistory_Refresh.API
        Get
            ' Constructed on the first read only; the flag is set on that read and every later
            ' one.
            If _assetStatusHistory_Refresh Is Nothing Then _assetStatusHistory_Refresh = New Silos.AssetStatusHistory_Refresh.API(DBConnection.AppDbCredentials)
            _assetStatusHistory_Refresh_IsInstantiated = True
            Return _assetStatusHistory_Refresh
        End Get
    End Property

    ''' <summary>
    ''' Tracks only AssetStorage, not the AssetStorage_ modules that follow.
    ''' </summary>
    Public ReadOnly Property AssetStorage_IsInstantiated As Boolean
        Get
            Return _assetStorage_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetStorage As Silos.AssetStorage.API
        Get
            ' Built on first read from the current credentials, then reused.
            If _assetStorage Is Nothing Then _assetStorage = New Silos.AssetStorage.API(DBConnection.AppDbCredentials)
            _assetStorage_IsInstantiated = True
            Return _assetStorage
        End Get
    End Property

    ''' <summary>
    ''' Reports only; it does not build AssetStorage_Add.
    ''' </summary>
    Public ReadOnly Property AssetStorage_Add_IsInstantiated As Boolean
        Get
            Return _assetStorage_Add_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetStorage_Add As Silos.AssetStorage_Add.API
        Get
            ' One shared instance per service once this has been read.
            If _assetStorage_Add Is Nothing Then _assetStorage_Add = New Silos.AssetStorage_Add.API(DBConnection.AppDbCredentials)
            _assetStorage_Add_IsInstantiated = True
            Return _assetStorage_Add
        End Get
    End Property

    ''' <summary>
    ''' Stays False until AssetStorage_Auto has been read.
    ''' </summary>
    Public ReadOnly Property AssetStorage_Auto_IsInstantiated As Boolean
        Get
            Return _assetStorage_Auto_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetStorage_Auto As Silos.AssetStorage_Auto.API
        Get
            ' The flag is reached only after construction has succeeded.
            If _assetStorage_Auto Is Nothing Then _assetStorage_Auto = New Silos.AssetStorage_Auto.API(DBConnection.AppDbCredentials)
            _assetStorage_Auto_IsInstantiated = True
            Return _assetStorage_Auto
        End Get
    End Property

    ''' <summary>
    ''' Reading this never creates AssetStorage_End.
    ''' </summary>
    Public ReadOnly Property AssetStorage_End_IsInstantiated As Boolean
        Get
            Return _assetStorage_End_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetStorage_End As Silos.AssetStorage_End.API
        Get
            ' Created lazily and kept for the life of the service.
            If _assetStorage_End Is Nothing Then _assetStorage_End = New Silos.AssetStorage_End.API(DBConnection.AppDbCredentials)
            _assetStorage_End_IsInstantiated = True
            Return _assetStorage_End
        End Get
    End Property

    ''' <summary>
    ''' Separate from the report and summary list flags below.
    ''' </summary>
    Public ReadOnly Property AssetStorage_List_IsInstantiated As Boolean
        Get
            Return _assetStorage_List_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetStorage_List As Silos.AssetStorage_List.API
        Get
            ' The first read constructs the module; later reads return the same object.
            If _assetStorage_List Is Nothing Then _assetStorage_List = New Silos.AssetStorage_List.API(DBConnection.AppDbCredentials)
            _assetStorage_List_IsInstantiated = True
            Return _assetStorage_List
        End Get
    End Property

    ''' <summary>
    ''' Reports only; reading this has no side effect.
    ''' </summary>
    Public ReadOnly Property AssetStorage_Overnight_IsInstantiated As Boolean
        Get
            Return _assetStorage_Overnight_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetStorage_Overnight As Silos.AssetStorage_Overnight.API
        Get
            ' A failed construction leaves this module unbuilt and its flag False.
            If _assetStorage_Overnight Is Nothing Then _assetStorage_Overnight = New Silos.AssetStorage_Overnight.API(DBConnection.AppDbCredentials)
            _assetStorage_Overnight_IsInstantiated = True
            Return _assetStorage_Overnight
        End Get
    End Property

    ''' <summary>
    ''' Tracks only AssetStorage_ReportList; AssetStorage_Summary_ReportList has its own flag.
    ''' </summary>
    Public ReadOnly Property AssetStorage_ReportList_IsInstantiated As Boolean
        Get
            Return _assetStorage_ReportList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetStorage_ReportList As Silos.AssetStorage_ReportList.API
        Get
            ' Built once on demand, then shared.
            If _assetStorage_ReportList Is Nothing Then _assetStorage_ReportList = New Silos.AssetStorage_ReportList.API(DBConnection.AppDbCredentials)
            _assetStorage_ReportList_IsInstantiated = True
            Return _assetStorage_ReportList
        End Get
    End Property

    ''' <summary>
    ''' Stays False until the summary report module has been read.
    ''' </summary>
    Public ReadOnly Property AssetStorage_Summary_ReportList_IsInstantiated As Boolean
        Get
            Return _assetStorage_Summary_ReportList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetStorage_Summary_ReportList As Silos.AssetStorage_Summary_ReportList.API
        Get
            ' Same lazy construction; the credentials are read only on the first successful
            ' read.
            If _assetStorage_Summary_ReportList Is Nothing Then _assetStorage_Summary_ReportList = New Silos.AssetStorage_Summary_ReportList.API(DBConnection.AppDbCredentials)
            _assetStorage_Summary_ReportList_IsInstantiated = True
            Return _assetStorage_Summary_ReportList
        End Get
    End Property

    ''' <summary>
    ''' Distinct from AssetStorage_Summary_ReportList_IsInstantiated despite the similar name.
    ''' </summary>
    Public ReadOnly Property AssetStorage_SummaryList_IsInstantiated As Boolean
        Get
            Return _assetStorage_SummaryList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetStorage_SummaryList As Silos.AssetStorage_SummaryList.API
        Get
            ' Constructed on first read and reused afterwards.
            If _assetStorage_SummaryList Is Nothing Then _assetStorage_SummaryList = New Silos.AssetStorage_SummaryList.API(DBConnection.AppDbCredentials)
            _assetStorage_SummaryList_IsInstantiated = True
            Return _assetStorage_SummaryList
        End Get
    End Property

    ''' <summary>
    ''' Tracks AssetType alone, not the AssetType_ modules below.
    ''' </summary>
    Public ReadOnly Property AssetType_IsInstantiated As Boolean
        Get
            Return _assetType_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetType As Silos.AssetType.API
        Get
            ' If this constructor throws, the flag stays False and the next read retries.
            If _assetType Is Nothing Then _assetType = New Silos.AssetType.API(DBConnection.AppDbCredentials)
            _assetType_IsInstantiated = True
            Return _assetType
        End Get
    End Property

    ''' <summary>
    ''' Reports only; it does not build the module.
    ''' </summary>
    Public ReadOnly Property AssetType_ForeignAssetDecisionInProgress_IsInstantiated As Boolean
        Get
            Return _assetType_ForeignAssetDecisionInProgress_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetType_ForeignAssetDecisionInProgress As Silos.AssetType_ForeignAssetDecisionInProgress.API
        Get
            ' Built lazily; a service that never reads this property never creates the module.
            If _assetType_ForeignAssetDecisionInProgress Is Nothing Then _assetType_ForeignAssetDecisionInProgress = New Silos.AssetType_ForeignAssetDecisionInProgress.API(DBConnection.AppDbCredentials)
            _assetType_ForeignAssetDecisionInProgress_IsInstantiated = True
            Return _assetType_ForeignAssetDecisionInProgress
        End Get
    End Property

    ''' <summary>
    ''' Stays False until AssetType_MergeDuplicate has been read.
    ''' </summary>
    Public ReadOnly Property AssetType_MergeDuplicate_IsInstantiated As Boolean
        Get
            Return _assetType_MergeDuplicate_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetType_MergeDuplicate As Silos.AssetType_MergeDuplicate.API
        Get
            ' One instance, created on the first read and then shared.
            If _assetType_MergeDuplicate Is Nothing Then _assetType_MergeDuplicate = New Silos.AssetType_MergeDuplicate.API(DBConnection.AppDbCredentials)
            _assetType_MergeDuplicate_IsInstantiated = True
            Return _assetType_MergeDuplicate
        End Get
    End Property

    ''' <summary>
    ''' Separate from the ForeignAssetDecisionInProgress flag.
    ''' </summary>
    Public ReadOnly Property AssetType_RepatAssetDecisionInProgress_IsInstantiated As Boolean
        Get
            Return _assetType_RepatAssetDecisionInProgress_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetType_RepatAssetDecisionInProgress As Silos.AssetType_RepatAssetDecisionInProgress.API
        Get
            ' The flag is set only once construction has returned.
            If _assetType_RepatAssetDecisionInProgress Is Nothing Then _assetType_RepatAssetDecisionInProgress = New Silos.AssetType_RepatAssetDecisionInProgress.API(DBConnection.AppDbCredentials)
            _assetType_RepatAssetDecisionInProgress_IsInstantiated = True
            Return _assetType_RepatAssetDecisionInProgress
        End Get
    End Property

    ''' <summary>
    ''' Reading this never builds the simple list module.
    ''' </summary>
    Public ReadOnly Property AssetType_SimpleList_IsInstantiated As Boolean
        Get
            Return _assetType_SimpleList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property AssetType_SimpleList As Silos.AssetType_SimpleList.API
        Get
            ' Constructed on demand and reused.
            If _assetType_SimpleList Is Nothing Then _assetType_SimpleList = New Silos.AssetType_SimpleList.API(DBConnection.AppDbCredentials)
            _assetType_SimpleList_IsInstantiated = True
            Return _assetType_SimpleList
        End Get
    End Property

    ''' <summary>
    ''' Tracks CalcInStockAsset only; the refresh module keeps its own flag.
    ''' </summary>
    Public ReadOnly Property CalcInStockAsset_IsInstantiated As Boolean
        Get
            Return _calcInStockAsset_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property CalcInStockAsset As Silos.CalcInStockAsset.API
        Get
            ' Built on first read from the current credentials.
            If _calcInStockAsset Is Nothing Then _calcInStockAsset = New Silos.CalcInStockAsset.API(DBConnection.AppDbCredentials)
            _calcInStockAsset_IsInstantiated = True
            Return _calcInStockAsset
        End Get
    End Property

    ''' <summary>
    ''' Stays False until CalcInStockAsset_Refresh has been read.
    ''' </summary>
    Public ReadOnly Property CalcInStockAsset_Refresh_IsInstantiated As Boolean
        Get
            Return _calcInStockAsset_Refresh_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property CalcInStockAsset_Refresh As Silos.CalcInStockAsset_Refresh.API
        Get
            ' A throw leaves both the field and the flag unchanged.
            If _calcInStockAsset_Refresh Is Nothing Then _calcInStockAsset_Refresh = New Silos.CalcInStockAsset_Refresh.API(DBConnection.AppDbCredentials)
            _calcInStockAsset_Refresh_IsInstantiated = True
            Return _calcInStockAsset_Refresh
        End Get
    End Property

    ''' <summary>
    ''' Reports only; reading it has no side effect.
    ''' </summary>
    Public ReadOnly Property CalcStockLocation_StockAnalysis_IsInstantiated As Boolean
        Get
            Return _calcStockLocation_StockAnalysis_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property CalcStockLocation_StockAnalysis As Silos.CalcStockLocation_StockAnalysis.API
        Get
            ' Created once, then shared by every caller.
            If _calcStockLocation_StockAnalysis Is Nothing Then _calcStockLocation_StockAnalysis = New Silos.CalcStockLocation_StockAnalysis.API(DBConnection.AppDbCredentials)
            _calcStockLocation_StockAnalysis_IsInstantiated = True
            Return _calcStockLocation_StockAnalysis
        End Get
    End Property

    ''' <summary>
    ''' Separate from CalcStockLocation_StockAnalysis_IsInstantiated.
    ''' </summary>
    Public ReadOnly Property CalcStockLocation_StockAnalysisRefresh_IsInstantiated As Boolean
        Get
            Return _calcStockLocation_StockAnalysisRefresh_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property CalcStockLocation_StockAnalysisRefresh As Silos.CalcStockLocation_StockAnalysisRefresh.API
        Get
            ' Lazily constructed; the first successful read fixes the instance.
            If _calcStockLocation_StockAnalysisRefresh Is Nothing Then _calcStockLocation_StockAnalysisRefresh = New Silos.CalcStockLocation_StockAnalysisRefresh.API(DBConnection.AppDbCredentials)
            _calcStockLocation_StockAnalysisRefresh_IsInstantiated = True
            Return _calcStockLocation_StockAnalysisRefresh
        End Get
    End Property

    ''' <summary>
    ''' Tracks Client alone, not the Client_ modules below.
    ''' </summary>
    Public ReadOnly Property Client_IsInstantiated As Boolean
        Get
            Return _client_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Client As Silos.Client.API
        Get
            ' Built on first read and reused for the life of the service.
            If _client Is Nothing Then _client = New Silos.Client.API(DBConnection.AppDbCredentials)
            _client_IsInstantiated = True
            Return _client
        End Get
    End Property

    ''' <summary>
    ''' Reading this never creates the dispatch module.
    ''' </summary>
    Public ReadOnly Property Client_DispatchToClientByDispatchLoadID_IsInstantiated As Boolean
        Get
            Return _client_DispatchToClientByDispatchLoadID_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Client_DispatchToClientByDispatchLoadID As Silos.Client_DispatchToClientByDispatchLoadID.API
        Get
            ' The first read constructs the module; the flag follows only on success.
            If _client_DispatchToClientByDispatchLoadID Is Nothing Then _client_DispatchToClientByDispatchLoadID = New Silos.Client_DispatchToClientByDispatchLoadID.API(DBConnection.AppDbCredentials)
            _client_DispatchToClientByDispatchLoadID_IsInstantiated = True
            Return _client_DispatchToClientByDispatchLoadID
        End Get
    End Property

    ''' <summary>
    ''' Stays False until Client_ImportCount has been read.
    ''' </summary>
    Public ReadOnly Property Client_ImportCount_IsInstantiated As Boolean
        Get
            Return _client_ImportCount_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Client_ImportCount As Silos.Client_ImportCount.API
        Get
            ' One shared instance once this has been read.
            If _client_ImportCount Is Nothing Then _client_ImportCount = New Silos.Client_ImportCount.API(DBConnection.AppDbCredentials)
            _client_ImportCount_IsInstantiated = True
            Return _client_ImportCount
        End Get
    End Property

    ''' <summary>
    ''' Reports only; it does not build Client_List.
    ''' </summary>
    Public ReadOnly Property Client_List_IsInstantiated As Boolean
        Get
            Return _client_List_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Client_List As Silos.Client_List.API
        Get
            ' Constructed on demand, then reused.
            If _client_List Is Nothing Then _client_List = New Silos.Client_List.API(DBConnection.AppDbCredentials)
            _client_List_IsInstantiated = True
            Return _client_List
        End Get
    End Property

    ''' <summary>
    ''' Stays False until Client_MergeDuplicate has been read.
    ''' </summary>
    Public ReadOnly Property Client_MergeDuplicate_IsInstantiated As Boolean
        Get
            Return _client_MergeDuplicate_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Client_MergeDuplicate As Silos.Client_MergeDuplicate.API
        Get
            ' A failed construction leaves this property able to retry on the next read.
            If _client_MergeDuplicate Is Nothing Then _client_MergeDuplicate = New Silos.Client_MergeDuplicate.API(DBConnection.AppDbCredentials)
            _client_MergeDuplicate_IsInstantiated = True
            Return _client_MergeDuplicate
        End Get
    End Property

    ''' <summary>
    ''' Separate from the Client_OwnerList flag.
    ''' </summary>
    Public ReadOnly Property Client_OwnerInclIndustryList_IsInstantiated As Boolean
        Get
            Return _client_OwnerInclIndustryList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Client_OwnerInclIndustryList As Silos.Client_OwnerInclIndustryList.API
        Get
            ' Built once from the credentials in effect at the first read.
            If _client_OwnerInclIndustryList Is Nothing Then _client_OwnerInclIndustryList = New Silos.Client_OwnerInclIndustryList.API(DBConnection.AppDbCredentials)
            _client_OwnerInclIndustryList_IsInstantiated = True
            Return _client_OwnerInclIndustryList
        End Get
    End Property

    ''' <summary>
    ''' Reading this never builds Client_OwnerList.
    ''' </summary>
    Public ReadOnly Property Client_OwnerList_IsInstantiated As Boolean
        Get
            Return _client_OwnerList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Client_OwnerList As Silos.Client_OwnerList.API
        Get
            ' Lazily created and then shared.
            If _client_OwnerList Is Nothing Then _client_OwnerList = New Silos.Client_OwnerList.API(DBConnection.AppDbCredentials)
            _client_OwnerList_IsInstantiated = True
            Return _client_OwnerList
        End Get
    End Property

    ''' <summary>
    ''' Distinct from Client_SimpleList_IsInstantiated.
    ''' </summary>
    Public ReadOnly Property Client_Simple_IsInstantiated As Boolean
        Get
            Return _client_Simple_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Client_Simple As Silos.Client_Simple.API
        Get
            ' Constructed on the first read only.
            If _client_Simple Is Nothing Then _client_Simple = New Silos.Client_Simple.API(DBConnection.AppDbCredentials)
            _client_Simple_IsInstantiated = True
            Return _client_Simple
        End Get
    End Property

    ''' <summary>
    ''' Stays False until Client_SimpleList has been read.
    ''' </summary>
    Public ReadOnly Property Client_SimpleList_IsInstantiated As Boolean
        Get
            Return _client_SimpleList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property Client_SimpleList As Silos.Client_SimpleList.API
        Get
            ' One instance per service once it has been read.
            If _client_SimpleList Is Nothing Then _client_SimpleList = New Silos.Client_SimpleList.API(DBConnection.AppDbCredentials)
            _client_SimpleList_IsInstantiated = True
            Return _client_SimpleList
        End Get
    End Property

    ''' <summary>
    ''' Tracks ClientAsset alone, not the ClientAsset_ modules below.
    ''' </summary>
    Public ReadOnly Property ClientAsset_IsInstantiated As Boolean
        Get
            Return _clientAsset_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ClientAsset As Silos.ClientAsset.API
        Get
            ' Built on demand and reused.
            If _clientAsset Is Nothing Then _clientAsset = New Silos.ClientAsset.API(DBConnection.AppDbCredentials)
            _clientAsset_IsInstantiated = True
            Return _clientAsset
        End Get
    End Property

    ''' <summary>
    ''' Reports only; reading it has no side effect.
    ''' </summary>
    Public ReadOnly Property ClientAsset_TorviNo_ImportCount_IsInstantiated As Boolean
        Get
            Return _clientAsset_TorviNo_ImportCount_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ClientAsset_TorviNo_ImportCount As Silos.ClientAsset_TorviNo_ImportCount.API
        Get
            ' Created lazily; the flag is set only after construction succeeds.
            If _clientAsset_TorviNo_ImportCount Is Nothing Then _clientAsset_TorviNo_ImportCount = New Silos.ClientAsset_TorviNo_ImportCount.API(DBConnection.AppDbCredentials)
            _clientAsset_TorviNo_ImportCount_IsInstantiated = True
            Return _clientAsset_TorviNo_ImportCount
        End Get
    End Property

    ''' <summary>
    ''' Separate from the TorviNo import-count flag.
    ''' </summary>
    Public ReadOnly Property ClientAsset_ValbeTro_ImportCount_IsInstantiated As Boolean
        Get
            Return _clientAsset_ValbeTro_ImportCount_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ClientAsset_ValbeTro_ImportCount As Silos.ClientAsset_ValbeTro_ImportCount.API
        Get
            ' Built once on first read, then shared.
            If _clientAsset_ValbeTro_ImportCount Is Nothing Then _clientAsset_ValbeTro_ImportCount = New Silos.ClientAsset_ValbeTro_ImportCount.API(DBConnection.AppDbCredentials)
            _clientAsset_ValbeTro_ImportCount_IsInstantiated = True
            Return _clientAsset_ValbeTro_ImportCount
        End Get
    End Property

    ''' <summary>
    ''' Stays False until ClientAsset_SummaryList has been read.
    ''' </summary>
    Public ReadOnly Property ClientAsset_SummaryList_IsInstantiated As Boolean
        Get
            Return _clientAsset_SummaryList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ClientAsset_SummaryList As Silos.ClientAsset_SummaryList.API
        Get
            ' Constructed on demand and kept.
            If _clientAsset_SummaryList Is Nothing Then _clientAsset_SummaryList = New Silos.ClientAsset_SummaryList.API(DBConnection.AppDbCredentials)
            _clientAsset_SummaryList_IsInstantiated = True
            Return _clientAsset_SummaryList
        End Get
    End Property

    ''' <summary>
    ''' Each TorviNo import module below has its own flag; reading one never marks another as
    ''' used.
    ''' </summary>
    Public ReadOnly Property ClientAssetImport_TorviNo_Commit_IsInstantiated As Boolean
        Get
            Return _clientAssetImport_TorviNo_Commit_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ClientAssetImport_TorviNo_Commit As Silos.ClientAssetImport_TorviNo_Commit.API
        Get
            ' Built on first read; this accessor does not build or check any other import
            ' module.
            If _clientAssetImport_TorviNo_Commit Is Nothing Then _clientAssetImport_TorviNo_Commit = New Silos.ClientAssetImport_TorviNo_Commit.API(DBConnection.AppDbCredentials)
            _clientAssetImport_TorviNo_Commit_IsInstantiated = True
            Return _clientAssetImport_TorviNo_Commit
        End Get
    End Property

    Public ReadOnly Property ClientAssetImport_TorviNo_Delete_IsInstantiated As Boolean
        Get
            Return _clientAssetImport_TorviNo_Delete_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ClientAssetImport_TorviNo_Delete As Silos.ClientAssetImport_TorviNo_Delete.API
        Get
            ' A throw here leaves the field Nothing and the flag False.
            If _clientAssetImport_TorviNo_Delete Is Nothing Then _clientAssetImport_TorviNo_Delete = New Silos.ClientAssetImport_TorviNo_Delete.API(DBConnection.AppDbCredentials)
            _clientAssetImport_TorviNo_Delete_IsInstantiated = True
            Return _clientAssetImport_TorviNo_Delete
        End Get
    End Property

    Public ReadOnly Property ClientAssetImport_TorviNo_DeleteInvalid_IsInstantiated As Boolean
        Get
            Return _clientAssetImport_TorviNo_DeleteInvalid_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ClientAssetImport_TorviNo_DeleteInvalid As Silos.ClientAssetImport_TorviNo_DeleteInvalid.API
        Get
            ' Lazily created and then shared.
            If _clientAssetImport_TorviNo_DeleteInvalid Is Nothing Then _clientAssetImport_TorviNo_DeleteInvalid = New Silos.ClientAssetImport_TorviNo_DeleteInvalid.API(DBConnection.AppDbCredentials)
            _clientAssetImport_TorviNo_DeleteInvalid_IsInstantiated = True
            Return _clientAssetImport_TorviNo_DeleteInvalid
        End Get
    End Property

    Public ReadOnly Property ClientAssetImport_TorviNo_InvalidImport_IsInstantiated As Boolean
        Get
            Return _clientAssetImport_TorviNo_InvalidImport_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ClientAssetImport_TorviNo_InvalidImport As Silos.ClientAssetImport_TorviNo_InvalidImport.API
        Get
            ' Constructed only when first read.
            If _clientAssetImport_TorviNo_InvalidImport Is Nothing Then _clientAssetImport_TorviNo_InvalidImport = New Silos.ClientAssetImport_TorviNo_InvalidImport.API(DBConnection.AppDbCredentials)
            _clientAssetImport_TorviNo_InvalidImport_IsInstantiated = True
            Return _clientAssetImport_TorviNo_InvalidImport
        End Get
    End Property

    Public ReadOnly Property ClientAssetImport_TorviNo_Validate_IsInstantiated As Boolean
        Get
            Return _clientAssetImport_TorviNo_Validate_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ClientAssetImport_TorviNo_Validate As Silos.ClientAssetImport_TorviNo_Validate.API
        Get
            ' Built on demand; later reads return the same instance.
            If _clientAssetImport_TorviNo_Validate Is Nothing Then _clientAssetImport_TorviNo_Validate = New Silos.ClientAssetImport_TorviNo_Validate.API(DBConnection.AppDbCredentials)
            _clientAssetImport_TorviNo_Validate_IsInstantiated = True
            Return _clientAssetImport_TorviNo_Validate
        End Get
    End Property

    Public ReadOnly Property ClientAssetImport_TorviNo_ValidImport_IsInstantiated As Boolean
        Get
            Return _clientAssetImport_TorviNo_ValidImport_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ClientAssetImport_TorviNo_ValidImport As Silos.ClientAssetImport_TorviNo_ValidImport.API
        Get
            ' The flag is set only after construction returns.
            If _clientAssetImport_TorviNo_ValidImport Is Nothing Then _clientAssetImport_TorviNo_ValidImport = New Silos.ClientAssetImport_TorviNo_ValidImport.API(DBConnection.AppDbCredentials)
            _clientAssetImport_TorviNo_ValidImport_IsInstantiated = True
            Return _clientAssetImport_TorviNo_ValidImport
        End Get
    End Property

    ''' <summary>
    ''' Each ValbeTro import module below keeps its own flag.
    ''' </summary>
    Public ReadOnly Property ClientAssetImport_ValbeTro_Commit_IsInstantiated As Boolean
        Get
            Return _clientAssetImport_ValbeTro_Commit_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ClientAssetImport_ValbeTro_Commit As Silos.ClientAssetImport_ValbeTro_Commit.API
        Get
            ' Built on first read, independently of the other ValbeTro modules.
            If _clientAssetImport_ValbeTro_Commit Is Nothing Then _clientAssetImport_ValbeTro_Commit = New Silos.ClientAssetImport_ValbeTro_Commit.API(DBConnection.AppDbCredentials)
            _clientAssetImport_ValbeTro_Commit_IsInstantiated = True
            Return _clientAssetImport_ValbeTro_Commit
        End Get
    End Property

    Public ReadOnly Property ClientAssetImport_ValbeTro_Delete_IsInstantiated As Boolean
        Get
            Return _clientAssetImport_ValbeTro_Delete_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ClientAssetImport_ValbeTro_Delete As Silos.ClientAssetImport_ValbeTro_Delete.API
        Get
            ' A failed construction lets the next read retry.
            If _clientAssetImport_ValbeTro_Delete Is Nothing Then _clientAssetImport_ValbeTro_Delete = New Silos.ClientAssetImport_ValbeTro_Delete.API(DBConnection.AppDbCredentials)
            _clientAssetImport_ValbeTro_Delete_IsInstantiated = True
            Return _clientAssetImport_ValbeTro_Delete
        End Get
    End Property

    Public ReadOnly Property ClientAssetImport_ValbeTro_Validate_IsInstantiated As Boolean
        Get
            Return _clientAssetImport_ValbeTro_Validate_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ClientAssetImport_ValbeTro_Validate As Silos.ClientAssetImport_ValbeTro_Validate.API
        Get
            ' Constructed once and shared afterwards.
            If _clientAssetImport_ValbeTro_Validate Is Nothing Then _clientAssetImport_ValbeTro_Validate = New Silos.ClientAssetImport_ValbeTro_Validate.API(DBConnection.AppDbCredentials)
            _clientAssetImport_ValbeTro_Validate_IsInstantiated = True
            Return _clientAssetImport_ValbeTro_Validate
        End Get
    End Property

    ''' <summary>
    ''' Reading this only returns the stored flag; it builds nothing.
    ''' </summary>
    Public ReadOnly Property ClientAssetModel_IsInstantiated As Boolean
        Get
            Return _clientAssetModel_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Returns one Silos.ClientAssetModel.API per AppDbService. The first read builds it from
    ''' DBConnection.AppDbCredentials.
    ''' </summary>
    Public ReadOnly Property ClientAssetModel() As Silos.ClientAssetModel.API
        Get
            ' The Nothing test is the only guard. The constructor therefore runs once per
            ' AppDbService, as long as it succeeds.
            If _clientAssetModel Is Nothing Then
                ' AppDbCredentials is read only here, when the field is still empty. Later reads
                ' of this property never consult it again.
                _clientAssetModel = New Silos.ClientAssetModel.API(DBConnection.AppDbCredentials)
            End If
            ' The flag is set only after construction. If the constructor throws, the flag stays
            ' False and the field stays Nothing, so the next read tries again.
            _clientAssetModel_IsInstantiated = True
            ' Every caller gets the same instance, so any state it holds is shared across all
            ' users of this AppDbService.
            Return _clientAssetModel
        End Get
    End Property

    ''' <summary>
    ''' Reading this flag never creates the service. It turns True only after the ClientAssetType
    ''' getter has built or reused its instance.
    ''' </summary>
    Public ReadOnly Property ClientAssetType_IsInstantiated As Boolean
        Get
            Return _clientAssetType_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Builds the ClientAssetType API on first read and reuses it after that.
    ''' </summary>
    Public ReadOnly Property ClientAssetType() As Silos.ClientAssetType.API
        Get
            If _clientAssetType Is Nothing Then
                _clientAssetType = New Silos.ClientAssetType.API(DBConnection.AppDbCredentials)
            End If
            ' Writing True on every read keeps this in step with the field. While the flag is
            ' True, the field is never Nothing.
            _clientAssetType_IsInstantiated = True
            Return _clientAssetType
        End Get
    End Property

    ''' <summary>
    ''' This is a read-only check. It stays False until ClientAssetType_List is first read, and it
    ''' never resets.
    ''' </summary>
    Public ReadOnly Property ClientAssetType_List_IsInstantiated As Boolean
        Get
            Return _clientAssetType_List_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily built, following the same rule as ClientAssetType: the constructor runs once, and
    ''' failures are retried on the next read.
    ''' </summary>
    Public ReadOnly Property ClientAssetType_List() As Silos.ClientAssetType_List.API
        Get
            If _clientAssetType_List Is Nothing Then
                _clientAssetType_List = New Silos.ClientAssetType_List.API(DBConnection.AppDbCredentials)
            End If
            ' Set on every read, not only on the read that creates the instance, so repeated reads
            ' leave it True.
            _clientAssetType_List_IsInstantiated = True
            Return _clientAssetType_List
        End Get
    End Property

    ''' <summary>
    ''' Tells whether ClientBadgeLabel has been read, without creating it as a side effect.
    ''' </summary>
    Public ReadOnly Property ClientBadgeLabel_IsInstantiated As Boolean
        Get
            Return _clientBadgeLabel_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily creates the ClientBadgeLabel API from AppDbCredentials on first read.
    ''' </summary>
    Public ReadOnly Property ClientBadgeLabel() As Silos.ClientBadgeLabel.API
        Get
            If _clientBadgeLabel Is Nothing Then
                _clientBadgeLabel = New Silos.ClientBadgeLabel.API(DBConnection.AppDbCredentials)
            End If
            ' Kept after the If block so a throwing constructor leaves this False.
            _clientBadgeLabel_IsInstantiated = True
            Return _clientBadgeLabel
        End Get
    End Property

    ''' <summary>
    ''' False until ClientInvoice has been read successfully at least once.
    ''' </summary>
    Public ReadOnly Property ClientInvoice_IsInstantiated As Boolean
        Get
            Return _clientInvoice_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Shared ClientInvoice API, built once per AppDbService on first read.
    ''' </summary>
    Public ReadOnly Property ClientInvoice() As Silos.ClientInvoice.API
        Get
            If _clientInvoice Is Nothing Then
                _clientInvoice = New Silos.ClientInvoice.API(DBConnection.AppDbCredentials)
            End If
            ' This line is reached only when _clientInvoice holds an instance, so True always
            ' means the field is set.
            _clientInvoice_IsInstantiated = True
            Return _clientInvoice
        End Get
    End Property

    ''' <summary>
    ''' Reading this never triggers construction of ClientInvoice_AddInvoiceGroup.
    ''' </summary>
    Public ReadOnly Property ClientInvoice_AddInvoiceGroup_IsInstantiated As Boolean
        Get
            Return _clientInvoice_AddInvoiceGroup_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built on first read, then the same instance is returned.
    ''' </summary>
    Public ReadOnly Property ClientInvoice_AddInvoiceGroup() As Silos.ClientInvoice_AddInvoiceGroup.API
        Get
            If _clientInvoice_AddInvoiceGroup Is Nothing Then
                _clientInvoice_AddInvoiceGroup = New Silos.ClientInvoice_AddInvoiceGroup.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoice_AddInvoiceGroup_IsInstantiated = True
            Return _clientInvoice_AddInvoiceGroup
        End Get
    End Property

    ''' <summary>
    ''' Reports whether ClientInvoice_AddManual has been read, without creating it.
    ''' </summary>
    Public ReadOnly Property ClientInvoice_AddManual_IsInstantiated As Boolean
        Get
            Return _clientInvoice_AddManual_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily created. Every caller shares the single instance.
    ''' </summary>
    Public ReadOnly Property ClientInvoice_AddManual() As Silos.ClientInvoice_AddManual.API
        Get
            If _clientInvoice_AddManual Is Nothing Then
                _clientInvoice_AddManual = New Silos.ClientInvoice_AddManual.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoice_AddManual_IsInstantiated = True
            Return _clientInvoice_AddManual
        End Get
    End Property

    ''' <summary>
    ''' False until the ClientInvoice_AddSeparate getter has returned at least once.
    ''' </summary>
    Public ReadOnly Property ClientInvoice_AddSeparate_IsInstantiated As Boolean
        Get
            Return _clientInvoice_AddSeparate_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built from AppDbCredentials only while the field is Nothing.
    ''' </summary>
    Public ReadOnly Property ClientInvoice_AddSeparate() As Silos.ClientInvoice_AddSeparate.API
        Get
            If _clientInvoice_AddSeparate Is Nothing Then
                _clientInvoice_AddSeparate = New Silos.ClientInvoice_AddSeparate.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoice_AddSeparate_IsInstantiated = True
            Return _clientInvoice_AddSeparate
        End Get
    End Property

    ''' <summary>
    ''' A read-only flag. Checking it does not create ClientInvoice_CalcTotals.
    ''' </summary>
    Public ReadOnly Property ClientInvoice_CalcTotals_IsInstantiated As Boolean
        Get
            Return _clientInvoice_CalcTotals_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' One ClientInvoice_CalcTotals API per AppDbService, created on first read.
    ''' </summary>
    Public ReadOnly Property ClientInvoice_CalcTotals() As Silos.ClientInvoice_CalcTotals.API
        Get
            If _clientInvoice_CalcTotals Is Nothing Then
                _clientInvoice_CalcTotals = New Silos.ClientInvoice_CalcTotals.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoice_CalcTotals_IsInstantiated = True
            Return _clientInvoice_CalcTotals
        End Get
    End Property

    ''' <summary>
    ''' Stays False until ClientInvoice_EmailList is read.
    ''' </summary>
    Public ReadOnly Property ClientInvoice_EmailList_IsInstantiated As Boolean
        Get
            Return _clientInvoice_EmailList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily created and then reused. A failed construction is retried on the next read.
    ''' </summary>
    Public ReadOnly Property ClientInvoice_EmailList() As Silos.ClientInvoice_EmailList.API
        Get
            If _clientInvoice_EmailList Is Nothing Then
                _clientInvoice_EmailList = New Silos.ClientInvoice_EmailList.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoice_EmailList_IsInstantiated = True
            Return _clientInvoice_EmailList
        End Get
    End Property

    ''' <summary>
    ''' Reading this does not create ClientInvoice_InvoiceSent.
    ''' </summary>
    Public ReadOnly Property ClientInvoice_InvoiceSent_IsInstantiated As Boolean
        Get
            Return _clientInvoice_InvoiceSent_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Created on first read from AppDbCredentials, then shared.
    ''' </summary>
    Public ReadOnly Property ClientInvoice_InvoiceSent() As Silos.ClientInvoice_InvoiceSent.API
        Get
            If _clientInvoice_InvoiceSent Is Nothing Then
                _clientInvoice_InvoiceSent = New Silos.ClientInvoice_InvoiceSent.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoice_InvoiceSent_IsInstantiated = True
            Return _clientInvoice_InvoiceSent
        End Get
    End Property

    ''' <summary>
    ''' True once ClientInvoice_InvoiceWebList has been read, and never reset afterwards.
    ''' </summary>
    Public ReadOnly Property ClientInvoice_InvoiceWebList_IsInstantiated As Boolean
        Get
            Return _clientInvoice_InvoiceWebList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The first read builds the instance. Later reads return the same object.
    ''' </summary>
    Public ReadOnly Property ClientInvoice_InvoiceWebList() As Silos.ClientInvoice_InvoiceWebList.API
        Get
            If _clientInvoice_InvoiceWebList Is Nothing Then
                _clientInvoice_InvoiceWebList = New Silos.ClientInvoice_InvoiceWebList.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoice_InvoiceWebList_IsInstantiated = True
            Return _clientInvoice_InvoiceWebList
        End Get
    End Property

    ''' <summary>
    ''' Checking this leaves ClientInvoice_List uncreated.
    ''' </summary>
    Public ReadOnly Property ClientInvoice_List_IsInstantiated As Boolean
        Get
            Return _clientInvoice_List_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily built, following the same create-once rule as the other services.
    ''' </summary>
    Public ReadOnly Property ClientInvoice_List() As Silos.ClientInvoice_List.API
        Get
            If _clientInvoice_List Is Nothing Then
                _clientInvoice_List = New Silos.ClientInvoice_List.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoice_List_IsInstantiated = True
            Return _clientInvoice_List
        End Get
    End Property

    ''' <summary>
    ''' False until ClientInvoice_Refresh has been read successfully.
    ''' </summary>
    Public ReadOnly Property ClientInvoice_Refresh_IsInstantiated As Boolean
        Get
            Return _clientInvoice_Refresh_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' One shared ClientInvoice_Refresh API, built on first read.
    ''' </summary>
    Public ReadOnly Property ClientInvoice_Refresh() As Silos.ClientInvoice_Refresh.API
        Get
            If _clientInvoice_Refresh Is Nothing Then
                _clientInvoice_Refresh = New Silos.ClientInvoice_Refresh.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoice_Refresh_IsInstantiated = True
            Return _clientInvoice_Refresh
        End Get
    End Property

    ''' <summary>
    ''' A read-only flag for ClientInvoice_Search. It has no side effects.
    ''' </summary>
    Public ReadOnly Property ClientInvoice_Search_IsInstantiated As Boolean
        Get
            Return _clientInvoice_Search_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Constructed only while the field is Nothing, then reused.
    ''' </summary>
    Public ReadOnly Property ClientInvoice_Search() As Silos.ClientInvoice_Search.API
        Get
            If _clientInvoice_Search Is Nothing Then
                _clientInvoice_Search = New Silos.ClientInvoice_Search.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoice_Search_IsInstantiated = True
            Return _clientInvoice_Search
        End Get
    End Property

    ''' <summary>
    ''' Reports whether ClientInvoice_StatementApproved has been read.
    ''' </summary>
    Public ReadOnly Property ClientInvoice_StatementApproved_IsInstantiated As Boolean
        Get
            Return _clientInvoice_StatementApproved_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily created from AppDbCredentials on first read.
    ''' </summary>
    Public ReadOnly Property ClientInvoice_StatementApproved() As Silos.ClientInvoice_StatementApproved.API
        Get
            If _clientInvoice_StatementApproved Is Nothing Then
                _clientInvoice_StatementApproved = New Silos.ClientInvoice_StatementApproved.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoice_StatementApproved_IsInstantiated = True
            Return _clientInvoice_StatementApproved
        End Get
    End Property

    ''' <summary>
    ''' Checking this does not create ClientInvoice_StatementCancelled.
    ''' </summary>
    Public ReadOnly Property ClientInvoice_StatementCancelled_IsInstantiated As Boolean
        Get
            Return _clientInvoice_StatementCancelled_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Created once per AppDbService, then shared by every caller.
    ''' </summary>
    Public ReadOnly Property ClientInvoice_StatementCancelled() As Silos.ClientInvoice_StatementCancelled.API
        Get
            If _clientInvoice_StatementCancelled Is Nothing Then
                _clientInvoice_StatementCancelled = New Silos.ClientInvoice_StatementCancelled.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoice_StatementCancelled_IsInstantiated = True
            Return _clientInvoice_StatementCancelled
        End Get
    End Property

    ''' <summary>
    ''' Stays False until ClientInvoice_StatementConfirmed is first read.
    ''' </summary>
    Public ReadOnly Property ClientInvoice_StatementConfirmed_IsInstantiated As Boolean
        Get
            Return _clientInvoice_StatementConfirmed_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The first read builds the instance. A constructor failure leaves the field empty, so the
    ''' next read retries.
    ''' </summary>
    Public ReadOnly Property ClientInvoice_StatementConfirmed() As Silos.ClientInvoice_StatementConfirmed.API
        Get
            If _clientInvoice_StatementConfirmed Is Nothing Then
                _clientInvoice_StatementConfirmed = New Silos.ClientInvoice_StatementConfirmed.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoice_StatementConfirmed_IsInstantiated = True
            Return _clientInvoice_StatementConfirmed
        End Get
    End Property

    ''' <summary>
    ''' A read-only flag. It never creates ClientInvoice_StatementWebList.
    ''' </summary>
    Public ReadOnly Property ClientInvoice_StatementWebList_IsInstantiated As Boolean
        Get
            Return _clientInvoice_StatementWebList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily built, then the same instance is returned.
    ''' </summary>
    Public ReadOnly Property ClientInvoice_StatementWebList() As Silos.ClientInvoice_StatementWebList.API
        Get
            If _clientInvoice_StatementWebList Is Nothing Then
                _clientInvoice_StatementWebList = New Silos.ClientInvoice_StatementWebList.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoice_StatementWebList_IsInstantiated = True
            Return _clientInvoice_StatementWebList
        End Get
    End Property

    ''' <summary>
    ''' True only after ClientInvoice_Web has been read successfully.
    ''' </summary>
    Public ReadOnly Property ClientInvoice_Web_IsInstantiated As Boolean
        Get
            Return _clientInvoice_Web_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' One shared ClientInvoice_Web API, created on first read.
    ''' </summary>
    Public ReadOnly Property ClientInvoice_Web() As Silos.ClientInvoice_Web.API
        Get
            If _clientInvoice_Web Is Nothing Then
                _clientInvoice_Web = New Silos.ClientInvoice_Web.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoice_Web_IsInstantiated = True
            Return _clientInvoice_Web
        End Get
    End Property

    ''' <summary>
    ''' Reading this never creates ClientInvoiceCreditLine.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceCreditLine_IsInstantiated As Boolean
        Get
            Return _clientInvoiceCreditLine_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built from AppDbCredentials on first read and reused after that.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceCreditLine() As Silos.ClientInvoiceCreditLine.API
        Get
            If _clientInvoiceCreditLine Is Nothing Then
                _clientInvoiceCreditLine = New Silos.ClientInvoiceCreditLine.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoiceCreditLine_IsInstantiated = True
            Return _clientInvoiceCreditLine
        End Get
    End Property

    ''' <summary>
    ''' Reports whether ClientInvoiceCreditLine_List has been read.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceCreditLine_List_IsInstantiated As Boolean
        Get
            Return _clientInvoiceCreditLine_List_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily created. Every caller shares the single instance.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceCreditLine_List() As Silos.ClientInvoiceCreditLine_List.API
        Get
            If _clientInvoiceCreditLine_List Is Nothing Then
                _clientInvoiceCreditLine_List = New Silos.ClientInvoiceCreditLine_List.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoiceCreditLine_List_IsInstantiated = True
            Return _clientInvoiceCreditLine_List
        End Get
    End Property

    ''' <summary>
    ''' Stays False until ClientInvoiceDebitLine is read.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceDebitLine_IsInstantiated As Boolean
        Get
            Return _clientInvoiceDebitLine_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Created once per AppDbService on first read.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceDebitLine() As Silos.ClientInvoiceDebitLine.API
        Get
            If _clientInvoiceDebitLine Is Nothing Then
                _clientInvoiceDebitLine = New Silos.ClientInvoiceDebitLine.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoiceDebitLine_IsInstantiated = True
            Return _clientInvoiceDebitLine
        End Get
    End Property

    ''' <summary>
    ''' Checking this does not create ClientInvoiceDebitLine_List.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceDebitLine_List_IsInstantiated As Boolean
        Get
            Return _clientInvoiceDebitLine_List_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The first read builds the instance. Later reads reuse it.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceDebitLine_List() As Silos.ClientInvoiceDebitLine_List.API
        Get
            If _clientInvoiceDebitLine_List Is Nothing Then
                _clientInvoiceDebitLine_List = New Silos.ClientInvoiceDebitLine_List.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoiceDebitLine_List_IsInstantiated = True
            Return _clientInvoiceDebitLine_List
        End Get
    End Property

    ''' <summary>
    ''' A read-only flag for ClientInvoiceEmail. It has no side effects.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceEmail_IsInstantiated As Boolean
        Get
            Return _clientInvoiceEmail_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily built from AppDbCredentials, then shared.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceEmail() As Silos.ClientInvoiceEmail.API
        Get
            If _clientInvoiceEmail Is Nothing Then
                _clientInvoiceEmail = New Silos.ClientInvoiceEmail.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoiceEmail_IsInstantiated = True
            Return _clientInvoiceEmail
        End Get
    End Property

    ''' <summary>
    ''' True once ClientInvoiceFile has been read, and never reset.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceFile_IsInstantiated As Boolean
        Get
            Return _clientInvoiceFile_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' One ClientInvoiceFile API per AppDbService, created on first read.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceFile() As Silos.ClientInvoiceFile.API
        Get
            If _clientInvoiceFile Is Nothing Then
                _clientInvoiceFile = New Silos.ClientInvoiceFile.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoiceFile_IsInstantiated = True
            Return _clientInvoiceFile
        End Get
    End Property

    ''' <summary>
    ''' Reading this leaves ClientInvoiceFile_WebList uncreated.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceFile_WebList_IsInstantiated As Boolean
        Get
            Return _clientInvoiceFile_WebList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Constructed only while the field is Nothing.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceFile_WebList() As Silos.ClientInvoiceFile_WebList.API
        Get
            If _clientInvoiceFile_WebList Is Nothing Then
                _clientInvoiceFile_WebList = New Silos.ClientInvoiceFile_WebList.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoiceFile_WebList_IsInstantiated = True
            Return _clientInvoiceFile_WebList
        End Get
    End Property

    ''' <summary>
    ''' Reports whether ClientInvoiceGroup has been read.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceGroup_IsInstantiated As Boolean
        Get
            Return _clientInvoiceGroup_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily created, then returned unchanged on every later read.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceGroup() As Silos.ClientInvoiceGroup.API
        Get
            If _clientInvoiceGroup Is Nothing Then
                _clientInvoiceGroup = New Silos.ClientInvoiceGroup.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoiceGroup_IsInstantiated = True
            Return _clientInvoiceGroup
        End Get
    End Property

    ''' <summary>
    ''' Stays False until ClientInvoiceGroupType is first read.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceGroupType_IsInstantiated As Boolean
        Get
            Return _clientInvoiceGroupType_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built on first read from AppDbCredentials.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceGroupType() As Silos.ClientInvoiceGroupType.API
        Get
            If _clientInvoiceGroupType Is Nothing Then
                _clientInvoiceGroupType = New Silos.ClientInvoiceGroupType.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoiceGroupType_IsInstantiated = True
            Return _clientInvoiceGroupType
        End Get
    End Property

    ''' <summary>
    ''' Checking this does not create ClientInvoiceJournal.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceJournal_IsInstantiated As Boolean
        Get
            Return _clientInvoiceJournal_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' One shared ClientInvoiceJournal API, created lazily.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceJournal() As Silos.ClientInvoiceJournal.API
        Get
            If _clientInvoiceJournal Is Nothing Then
                _clientInvoiceJournal = New Silos.ClientInvoiceJournal.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoiceJournal_IsInstantiated = True
            Return _clientInvoiceJournal
        End Get
    End Property

    ''' <summary>
    ''' True only after ClientInvoiceLine has been read successfully.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceLine_IsInstantiated As Boolean
        Get
            Return _clientInvoiceLine_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily built, and a failed construction is retried on the next read.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceLine() As Silos.ClientInvoiceLine.API
        Get
            If _clientInvoiceLine Is Nothing Then
                _clientInvoiceLine = New Silos.ClientInvoiceLine.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoiceLine_IsInstantiated = True
            Return _clientInvoiceLine
        End Get
    End Property

    ''' <summary>
    ''' A read-only flag. It never creates ClientInvoiceLine_AssetActivity.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceLine_AssetActivity_IsInstantiated As Boolean
        Get
            Return _clientInvoiceLine_AssetActivity_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The first read creates the instance. Later reads reuse it.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceLine_AssetActivity() As Silos.ClientInvoiceLine_AssetActivity.API
        Get
            If _clientInvoiceLine_AssetActivity Is Nothing Then
                _clientInvoiceLine_AssetActivity = New Silos.ClientInvoiceLine_AssetActivity.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoiceLine_AssetActivity_IsInstantiated = True
            Return _clientInvoiceLine_AssetActivity
        End Get
    End Property

    ''' <summary>
    ''' Reports whether ClientInvoiceLine_AssetStorage has been read.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceLine_AssetStorage_IsInstantiated As Boolean
        Get
            Return _clientInvoiceLine_AssetStorage_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Created once per AppDbService, then shared.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceLine_AssetStorage() As Silos.ClientInvoiceLine_AssetStorage.API
        Get
            If _clientInvoiceLine_AssetStorage Is Nothing Then
                _clientInvoiceLine_AssetStorage = New Silos.ClientInvoiceLine_AssetStorage.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoiceLine_AssetStorage_IsInstantiated = True
            Return _clientInvoiceLine_AssetStorage
        End Get
    End Property

    ''' <summary>
    ''' Reading this does not create ClientInvoiceLine_CalcAssetStorageRefresh.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceLine_CalcAssetStorageRefresh_IsInstantiated As Boolean
        Get
            Return _clientInvoiceLine_CalcAssetStorageRefresh_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily built from AppDbCredentials on first read.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceLine_CalcAssetStorageRefresh() As Silos.ClientInvoiceLine_CalcAssetStorageRefresh.API
        Get
            If _clientInvoiceLine_CalcAssetStorageRefresh Is Nothing Then
                _clientInvoiceLine_CalcAssetStorageRefresh = New Silos.ClientInvoiceLine_CalcAssetStorageRefresh.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoiceLine_CalcAssetStorageRefresh_IsInstantiated = True
            Return _clientInvoiceLine_CalcAssetStorageRefresh
        End Get
    End Property

    ''' <summary>
    ''' Stays False until ClientInvoiceLine_ClientPriceRefresh is read.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceLine_ClientPriceRefresh_IsInstantiated As Boolean
        Get
            Return _clientInvoiceLine_ClientPriceRefresh_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' One instance per AppDbService, created on first read.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceLine_ClientPriceRefresh() As Silos.ClientInvoiceLine_ClientPriceRefresh.API
        Get
            If _clientInvoiceLine_ClientPriceRefresh Is Nothing Then
                _clientInvoiceLine_ClientPriceRefresh = New Silos.ClientInvoiceLine_ClientPriceRefresh.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoiceLine_ClientPriceRefresh_IsInstantiated = True
            Return _clientInvoiceLine_ClientPriceRefresh
        End Get
    End Property

    ''' <summary>
    ''' Checking this leaves ClientInvoiceLine_CostPlusTransport uncreated.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceLine_CostPlusTransport_IsInstantiated As Boolean
        Get
            Return _clientInvoiceLine_CostPlusTransport_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily created, then reused by every caller.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceLine_CostPlusTransport() As Silos.ClientInvoiceLine_CostPlusTransport.API
        Get
            If _clientInvoiceLine_CostPlusTransport Is Nothing Then
                _clientInvoiceLine_CostPlusTransport = New Silos.ClientInvoiceLine_CostPlusTransport.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoiceLine_CostPlusTransport_IsInstantiated = True
            Return _clientInvoiceLine_CostPlusTransport
        End Get
    End Property

    ''' <summary>
    ''' True once ClientInvoiceLine_ExportList has been read.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceLine_ExportList_IsInstantiated As Boolean
        Get
            Return _clientInvoiceLine_ExportList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Constructed only while the field is Nothing.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceLine_ExportList() As Silos.ClientInvoiceLine_ExportList.API
        Get
            If _clientInvoiceLine_ExportList Is Nothing Then
                _clientInvoiceLine_ExportList = New Silos.ClientInvoiceLine_ExportList.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoiceLine_ExportList_IsInstantiated = True
            Return _clientInvoiceLine_ExportList
        End Get
    End Property

    ''' <summary>
    ''' A read-only flag for ClientInvoiceLine_MonthlyFee.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceLine_MonthlyFee_IsInstantiated As Boolean
        Get
            Return _clientInvoiceLine_MonthlyFee_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built on first read and returned unchanged afterwards.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceLine_MonthlyFee() As Silos.ClientInvoiceLine_MonthlyFee.API
        Get
            If _clientInvoiceLine_MonthlyFee Is Nothing Then
                _clientInvoiceLine_MonthlyFee = New Silos.ClientInvoiceLine_MonthlyFee.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoiceLine_MonthlyFee_IsInstantiated = True
            Return _clientInvoiceLine_MonthlyFee
        End Get
    End Property

    ''' <summary>
    ''' Reading this never creates ClientInvoiceLine_PalletStorage.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceLine_PalletStorage_IsInstantiated As Boolean
        Get
            Return _clientInvoiceLine_PalletStorage_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily created from AppDbCredentials.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceLine_PalletStorage() As Silos.ClientInvoiceLine_PalletStorage.API
        Get
            If _clientInvoiceLine_PalletStorage Is Nothing Then
                _clientInvoiceLine_PalletStorage = New Silos.ClientInvoiceLine_PalletStorage.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoiceLine_PalletStorage_IsInstantiated = True
            Return _clientInvoiceLine_PalletStorage
        End Get
    End Property

    ''' <summary>
    ''' Reports whether ClientInvoiceLine_Refresh has been read.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceLine_Refresh_IsInstantiated As Boolean
        Get
            Return _clientInvoiceLine_Refresh_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' One shared instance, created on first read.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceLine_Refresh() As Silos.ClientInvoiceLine_Refresh.API
        Get
            If _clientInvoiceLine_Refresh Is Nothing Then
                _clientInvoiceLine_Refresh = New Silos.ClientInvoiceLine_Refresh.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoiceLine_Refresh_IsInstantiated = True
            Return _clientInvoiceLine_Refresh
        End Get
    End Property

    ''' <summary>
    ''' Stays False until ClientInvoiceLine_ReportList is read.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceLine_ReportList_IsInstantiated As Boolean
        Get
            Return _clientInvoiceLine_ReportList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily built, then reused.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceLine_ReportList() As Silos.ClientInvoiceLine_ReportList.API
        Get
            If _clientInvoiceLine_ReportList Is Nothing Then
                _clientInvoiceLine_ReportList = New Silos.ClientInvoiceLine_ReportList.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoiceLine_ReportList_IsInstantiated = True
            Return _clientInvoiceLine_ReportList
        End Get
    End Property

    ''' <summary>
    ''' Checking this does not create ClientInvoiceLine_Summary.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceLine_Summary_IsInstantiated As Boolean
        Get
            Return _clientInvoiceLine_Summary_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Created once per AppDbService on first read.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceLine_Summary() As Silos.ClientInvoiceLine_Summary.API
        Get
            If _clientInvoiceLine_Summary Is Nothing Then
                _clientInvoiceLine_Summary = New Silos.ClientInvoiceLine_Summary.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoiceLine_Summary_IsInstantiated = True
            Return _clientInvoiceLine_Summary
        End Get
    End Property

    ''' <summary>
    ''' True only after ClientInvoiceLine_TonneDestroyed has been read successfully.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceLine_TonneDestroyed_IsInstantiated As Boolean
        Get
            Return _clientInvoiceLine_TonneDestroyed_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The first read builds the instance from AppDbCredentials.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceLine_TonneDestroyed() As Silos.ClientInvoiceLine_TonneDestroyed.API
        Get
            If _clientInvoiceLine_TonneDestroyed Is Nothing Then
                _clientInvoiceLine_TonneDestroyed = New Silos.ClientInvoiceLine_TonneDestroyed.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoiceLine_TonneDestroyed_IsInstantiated = True
            Return _clientInvoiceLine_TonneDestroyed
        End Get
    End Property

    ''' <summary>
    ''' A read-only flag. It never creates ClientInvoiceLineType_GridList.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceLineType_GridList_IsInstantiated As Boolean
        Get
            Return _clientInvoiceLineType_GridList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily created, then shared.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceLineType_GridList() As Silos.ClientInvoiceLineType_GridList.API
        Get
            If _clientInvoiceLineType_GridList Is Nothing Then
                _clientInvoiceLineType_GridList = New Silos.ClientInvoiceLineType_GridList.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoiceLineType_GridList_IsInstantiated = True
            Return _clientInvoiceLineType_GridList
        End Get
    End Property

    ''' <summary>
    ''' Reports whether ClientInvoiceLineType_IsSelected has been read.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceLineType_IsSelected_IsInstantiated As Boolean
        Get
            Return _clientInvoiceLineType_IsSelected_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built on first read, then reused.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceLineType_IsSelected() As Silos.ClientInvoiceLineType_IsSelected.API
        Get
            If _clientInvoiceLineType_IsSelected Is Nothing Then
                _clientInvoiceLineType_IsSelected = New Silos.ClientInvoiceLineType_IsSelected.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoiceLineType_IsSelected_IsInstantiated = True
            Return _clientInvoiceLineType_IsSelected
        End Get
    End Property

    ''' <summary>
    ''' Reading this does not create ClientInvoiceNominalBreakdown.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceNominalBreakdown_IsInstantiated As Boolean
        Get
            Return _clientInvoiceNominalBreakdown_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' One ClientInvoiceNominalBreakdown API per AppDbService.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceNominalBreakdown() As Silos.ClientInvoiceNominalBreakdown.API
        Get
            If _clientInvoiceNominalBreakdown Is Nothing Then
                _clientInvoiceNominalBreakdown = New Silos.ClientInvoiceNominalBreakdown.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoiceNominalBreakdown_IsInstantiated = True
            Return _clientInvoiceNominalBreakdown
        End Get
    End Property

    ''' <summary>
    ''' Stays False until ClientInvoiceNominalBreakdown_Refresh is read.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceNominalBreakdown_Refresh_IsInstantiated As Boolean
        Get
            Return _clientInvoiceNominalBreakdown_Refresh_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily created from AppDbCredentials.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceNominalBreakdown_Refresh() As Silos.ClientInvoiceNominalBreakdown_Refresh.API
        Get
            If _clientInvoiceNominalBreakdown_Refresh Is Nothing Then
                _clientInvoiceNominalBreakdown_Refresh = New Silos.ClientInvoiceNominalBreakdown_Refresh.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoiceNominalBreakdown_Refresh_IsInstantiated = True
            Return _clientInvoiceNominalBreakdown_Refresh
        End Get
    End Property

    ''' <summary>
    ''' Checking this leaves ClientInvoiceQuery uncreated.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceQuery_IsInstantiated As Boolean
        Get
            Return _clientInvoiceQuery_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Created on first read and shared after that.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceQuery() As Silos.ClientInvoiceQuery.API
        Get
            If _clientInvoiceQuery Is Nothing Then
                _clientInvoiceQuery = New Silos.ClientInvoiceQuery.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoiceQuery_IsInstantiated = True
            Return _clientInvoiceQuery
        End Get
    End Property

    ''' <summary>
    ''' True once ClientInvoiceQuery_List has been read.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceQuery_List_IsInstantiated As Boolean
        Get
            Return _clientInvoiceQuery_List_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily built, then reused.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceQuery_List() As Silos.ClientInvoiceQuery_List.API
        Get
            If _clientInvoiceQuery_List Is Nothing Then
                _clientInvoiceQuery_List = New Silos.ClientInvoiceQuery_List.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoiceQuery_List_IsInstantiated = True
            Return _clientInvoiceQuery_List
        End Get
    End Property

    ''' <summary>
    ''' A read-only flag for ClientInvoiceQueryFile.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceQueryFile_IsInstantiated As Boolean
        Get
            Return _clientInvoiceQueryFile_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' One shared instance, created on first read.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceQueryFile() As Silos.ClientInvoiceQueryFile.API
        Get
            If _clientInvoiceQueryFile Is Nothing Then
                _clientInvoiceQueryFile = New Silos.ClientInvoiceQueryFile.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoiceQueryFile_IsInstantiated = True
            Return _clientInvoiceQueryFile
        End Get
    End Property

    ''' <summary>
    ''' Reports whether ClientInvoiceStatus has been read, without creating it.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceStatus_IsInstantiated As Boolean
        Get
            Return _clientInvoiceStatus_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily created from AppDbCredentials, then reused.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceStatus() As Silos.ClientInvoiceStatus.API
        Get
            If _clientInvoiceStatus Is Nothing Then
                _clientInvoiceStatus = New Silos.ClientInvoiceStatus.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoiceStatus_IsInstantiated = True
            Return _clientInvoiceStatus
        End Get
    End Property

    ''' <summary>
    ''' Returns the stored flag for ClientInvoiceSummaryLine. Reading it has no side effects.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceSummaryLine_IsInstantiated As Boolean
        Get
            Return _clientInvoiceSummaryLine_IsInstantiated
        End Get
    End Property


  ''' <summary>
  ''' Lazily creates the client invoice summary line API on the first read and returns that same
  ''' instance on every later read of this AppDBService. Reading the property is what triggers
  ''' creation. Every API property in this class follows this shape, and the notes here apply to
  ''' each of them.
  ''' </summary>
  Public ReadOnly Property ClientInvoiceSummaryLine As GALROREN.Common.DAL.Silos.ClientInvoiceSummaryLine.API
    Get
      ' The Nothing check is the only guard. These getters assign the field once and never
      ' replace it, so the API object lives as long as this AppDBService instance.
      If _clientInvoiceSummaryLine Is Nothing Then
        ' AppDbCredentials is read only here, on the first access. Later reads reuse the
        ' instance already built and do not pass the credentials to it again.
        _clientInvoiceSummaryLine = New GALROREN.Common.DAL.Silos.ClientInvoiceSummaryLine.API(DBConnection.AppDbCredentials)
    End If
      ' The flag is set only after the constructor returns. If the constructor throws, the field
      ' stays Nothing and the flag stays False, so the next read tries to create the API again.
      ' The flag is also set on every read, which changes nothing after the first because these
      ' getters never set it back to False.
      _clientInvoiceSummaryLine_IsInstantiated = True
      Return _clientInvoiceSummaryLine
  End Get
  End Property

  ''' <summary>
  ''' Returns only the flag, so checking it never creates the API or reads the connection
  ''' credentials. True means the getter below has been read at least once on this instance. False
  ''' means it has not, or that every attempt so far threw.
  ''' </summary>
  Public ReadOnly Property ClientInvoiceSummaryLine_FullList_IsInstantiated As Boolean
    Get
      Return _clientInvoiceSummaryLine_FullList_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property ClientInvoiceSummaryLine_FullList As GALROREN.Common.DAL.Silos.ClientInvoiceSummaryLine_FullList.API
    Get
      If _clientInvoiceSummaryLine_FullList Is Nothing Then
        _clientInvoiceSummaryLine_FullList = New GALROREN.Common.DAL.Silos.ClientInvoiceSummaryLine_FullList.API(DBConnection.AppDbCredentials)
    End If
      _clientInvoiceSummaryLine_FullList_IsInstantiated = True
      Return _clientInvoiceSummaryLine_FullList
  End Get
  End Property

  Public ReadOnly Property ClientInvoiceSummaryLine_PendingList_IsInstantiated As Boolean
    Get
      Return _clientInvoiceSummaryLine_PendingList_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property ClientInvoiceSummaryLine_PendingList As GALROREN.Common.DAL.Silos.ClientInvoiceSummaryLine_PendingList.API
    Get
      If _clientInvoiceSummaryLine_PendingList Is Nothing Then
        _clientInvoiceSummaryLine_PendingList = New GALROREN.Common.DAL.Silos.ClientInvoiceSummaryLine_PendingList.API(DBConnection.AppDbCredentials)
    End If
      _clientInvoiceSummaryLine_PendingList_IsInstantiated = True
      Return _clientInvoiceSummaryLine_PendingList
  End Get
  End Property

  Public ReadOnly Property ClientInvoiceSummaryLine_SimpleList_IsInstantiated As Boolean
    Get
      Return _clientInvoiceSummaryLine_SimpleList_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property ClientInvoiceSummaryLine_SimpleList As GALROREN.Common.DAL.Silos.ClientInvoiceSummaryLine_SimpleList.API
    Get
      If _clientInvoiceSummaryLine_SimpleList Is Nothing Then
        _clientInvoiceSummaryLine_SimpleList = New GALROREN.Common.DAL.Silos.ClientInvoiceSummaryLine_SimpleList.API(DBConnection.AppDbCredentials)
    End If
      _clientInvoiceSummaryLine_SimpleList_IsInstantiated = True
      Return _clientInvoiceSummaryLine_SimpleList
  End Get
  End Property

  ''' <summary>
  ''' Each price member below gets its own API instance and its own flag. Reading ClientPrice does
  ''' not create ClientPrice_List, ClientPriceItem or any other member, and it does not set their
  ''' flags.
  ''' </summary>
  Public ReadOnly Property ClientPrice_IsInstantiated As Boolean
    Get
      Return _clientPrice_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property ClientPrice As GALROREN.Common.DAL.Silos.ClientPrice.API
    Get
      If _clientPrice Is Nothing Then
        _clientPrice = New GALROREN.Common.DAL.Silos.ClientPrice.API(DBConnection.AppDbCredentials)
    End If
      _clientPrice_IsInstantiated = True
      Return _clientPrice
  End Get
  End Property

  Public ReadOnly Property ClientPrice_List_IsInstantiated As Boolean
    Get
      Return _clientPrice_List_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property ClientPrice_List As GALROREN.Common.DAL.Silos.ClientPrice_List.API
    Get
      If _clientPrice_List Is Nothing Then
        _clientPrice_List = New GALROREN.Common.DAL.Silos.ClientPrice_List.API(DBConnection.AppDbCredentials)
    End If
      _clientPrice_List_IsInstantiated = True
      Return _clientPrice_List
  End Get
  End Property

  Public ReadOnly Property ClientPrice_SimpleList_IsInstantiated As Boolean
    Get
      Return _clientPrice_SimpleList_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property ClientPrice_SimpleList As GALROREN.Common.DAL.Silos.ClientPrice_SimpleList.API
    Get
      If _clientPrice_SimpleList Is Nothing Then
        _clientPrice_SimpleList = New GALROREN.Common.DAL.Silos.ClientPrice_SimpleList.API(DBConnection.AppDbCredentials)
    End If
      _clientPrice_SimpleList_IsInstantiated = True
      Return _clientPrice_SimpleList
  End Get
  End Property

  Public ReadOnly Property ClientPriceItem_IsInstantiated As Boolean
    Get
      Return _clientPriceItem_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property ClientPriceItem As GALROREN.Common.DAL.Silos.ClientPriceItem.API
    Get
      If _clientPriceItem Is Nothing Then
        _clientPriceItem = New GALROREN.Common.DAL.Silos.ClientPriceItem.API(DBConnection.AppDbCredentials)
    End If
      _clientPriceItem_IsInstantiated = True
      Return _clientPriceItem
  End Get
  End Property

  Public ReadOnly Property ClientPriceItem_FuturePriceCount_IsInstantiated As Boolean
    Get
      Return _clientPriceItem_FuturePriceCount_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property ClientPriceItem_FuturePriceCount As GALROREN.Common.DAL.Silos.ClientPriceItem_FuturePriceCount.API
    Get
      If _clientPriceItem_FuturePriceCount Is Nothing Then
        _clientPriceItem_FuturePriceCount = New GALROREN.Common.DAL.Silos.ClientPriceItem_FuturePriceCount.API(DBConnection.AppDbCredentials)
    End If
      _clientPriceItem_FuturePriceCount_IsInstantiated = True
      Return _clientPriceItem_FuturePriceCount
  End Get
  End Property

  Public ReadOnly Property ClientPriceItem_Increment_IsInstantiated As Boolean
    Get
      Return _clientPriceItem_Increment_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property ClientPriceItem_Increment As GALROREN.Common.DAL.Silos.ClientPriceItem_Increment.API
    Get
      If _clientPriceItem_Increment Is Nothing Then
        _clientPriceItem_Increment = New GALROREN.Common.DAL.Silos.ClientPriceItem_Increment.API(DBConnection.AppDbCredentials)
    End If
      _clientPriceItem_Increment_IsInstantiated = True
      Return _clientPriceItem_Increment
  End Get
  End Property

  ''' <summary>
  ''' The price review members are independent of one another. Creating ClientPriceReview leaves
  ''' ClientPriceReview_List, ClientPriceReview_FullList and ClientPriceReviewStatus uncreated
  ''' until each is read.
  ''' </summary>
  Public ReadOnly Property ClientPriceReview_IsInstantiated As Boolean
    Get
      Return _clientPriceReview_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property ClientPriceReview As GALROREN.Common.DAL.Silos.ClientPriceReview.API
    Get
      If _clientPriceReview Is Nothing Then
        _clientPriceReview = New GALROREN.Common.DAL.Silos.ClientPriceReview.API(DBConnection.AppDbCredentials)
    End If
      _clientPriceReview_IsInstantiated = True
      Return _clientPriceReview
  End Get
  End Property

  Public ReadOnly Property ClientPriceReview_FullList_IsInstantiated As Boolean
    Get
      Return _clientPriceReview_FullList_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property ClientPriceReview_FullList As GALROREN.Common.DAL.Silos.ClientPriceReview_FullList.API
    Get
      If _clientPriceReview_FullList Is Nothing Then
        _clientPriceReview_FullList = New GALROREN.Common.DAL.Silos.ClientPriceReview_FullList.API(DBConnection.AppDbCredentials)
    End If
      _clientPriceReview_FullList_IsInstantiated = True
      Return _clientPriceReview_FullList
  End Get
  End Property

  Public ReadOnly Property ClientPriceReview_List_IsInstantiated As Boolean
    Get
      Return _clientPriceReview_List_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property ClientPriceReview_List As GALROREN.Common.DAL.Silos.ClientPriceReview_List.API
    Get
      If _clientPriceReview_List Is Nothing Then
        _clientPriceReview_List = New GALROREN.Common.DAL.Silos.ClientPriceReview_List.API(DBConnection.AppDbCredentials)
    End If
      _clientPriceReview_List_IsInstantiated = True
      Return _clientPriceReview_List
  End Get
  End Property

  Public ReadOnly Property ClientPriceReviewStatus_IsInstantiated As Boolean
    Get
      Return _clientPriceReviewStatus_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property ClientPriceReviewStatus As GALROREN.Common.DAL.Silos.ClientPriceReviewStatus.API
    Get
      If _clientPriceReviewStatus Is Nothing Then
        _clientPriceReviewStatus = New GALROREN.Common.DAL.Silos.ClientPriceReviewStatus.API(DBConnection.AppDbCredentials)
    End If
      _clientPriceReviewStatus_IsInstantiated = True
      Return _clientPriceReviewStatus
  End Get
  End Property

  ''' <summary>
  ''' The SIM/IMEI import steps (validate, commit, the valid and invalid import lists and both
  ''' deletes) are separate instances with separate flags. Nothing here enforces an order between
  ''' them; whatever order the steps need is left to the caller.
  ''' </summary>
  Public ReadOnly Property ClientSIMIMEI_IsInstantiated As Boolean
    Get
      Return _clientSIMIMEI_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property ClientSIMIMEI As GALROREN.Common.DAL.Silos.ClientSIMIMEI.API
    Get
      If _clientSIMIMEI Is Nothing Then
        _clientSIMIMEI = New GALROREN.Common.DAL.Silos.ClientSIMIMEI.API(DBConnection.AppDbCredentials)
    End If
      _clientSIMIMEI_IsInstantiated = True
      Return _clientSIMIMEI
  End Get
  End Property

  Public ReadOnly Property ClientSIMIMEI_Commit_IsInstantiated As Boolean
    Get
      Return _clientSIMIMEI_Commit_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property ClientSIMIMEI_Commit As GALROREN.Common.DAL.Silos.ClientSIMIMEI_Commit.API
    Get
      If _clientSIMIMEI_Commit Is Nothing Then
        _clientSIMIMEI_Commit = New GALROREN.Common.DAL.Silos.ClientSIMIMEI_Commit.API(DBConnection.AppDbCredentials)
    End If
      _clientSIMIMEI_Commit_IsInstantiated = True
      Return _clientSIMIMEI_Commit
  End Get
  End Property

  Public ReadOnly Property ClientSIMIMEI_InvalidImport_IsInstantiated As Boolean
    Get
      Return _clientSIMIMEI_InvalidImport_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property ClientSIMIMEI_InvalidImport As GALROREN.Common.DAL.Silos.ClientSIMIMEI_InvalidImport.API
    Get
      If _clientSIMIMEI_InvalidImport Is Nothing Then
        _clientSIMIMEI_InvalidImport = New GALROREN.Common.DAL.Silos.ClientSIMIMEI_InvalidImport.API(DBConnection.AppDbCredentials)
    End If
      _clientSIMIMEI_InvalidImport_IsInstantiated = True
      Return _clientSIMIMEI_InvalidImport
  End Get
  End Property

  Public ReadOnly Property ClientSIMIMEI_ValidImport_IsInstantiated As Boolean
    Get
      Return _clientSIMIMEI_ValidImport_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property ClientSIMIMEI_ValidImport As GALROREN.Common.DAL.Silos.ClientSIMIMEI_ValidImport.API
    Get
      If _clientSIMIMEI_ValidImport Is Nothing Then
        _clientSIMIMEI_ValidImport = New GALROREN.Common.DAL.Silos.ClientSIMIMEI_ValidImport.API(DBConnection.AppDbCredentials)
    End If
      _clientSIMIMEI_ValidImport_IsInstantiated = True
      Return _clientSIMIMEI_ValidImport
  End Get
  End Property

  Public ReadOnly Property ClientSIMIMEIImport_Delete_IsInstantiated As Boolean
    Get
      Return _clientSIMIMEIImport_Delete_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property ClientSIMIMEIImport_Delete As GALROREN.Common.DAL.Silos.ClientSIMIMEIImport_Delete.API
    Get
      If _clientSIMIMEIImport_Delete Is Nothing Then
        _clientSIMIMEIImport_Delete = New GALROREN.Common.DAL.Silos.ClientSIMIMEIImport_Delete.API(DBConnection.AppDbCredentials)
    End If
      _clientSIMIMEIImport_Delete_IsInstantiated = True
      Return _clientSIMIMEIImport_Delete
  End Get
  End Property

  Public ReadOnly Property ClientSIMIMEIImport_DeleteInvalid_IsInstantiated As Boolean
    Get
      Return _clientSIMIMEIImport_DeleteInvalid_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property ClientSIMIMEIImport_DeleteInvalid As GALROREN.Common.DAL.Silos.ClientSIMIMEIImport_DeleteInvalid.API
    Get
      If _clientSIMIMEIImport_DeleteInvalid Is Nothing Then
        _clientSIMIMEIImport_DeleteInvalid = New GALROREN.Common.DAL.Silos.ClientSIMIMEIImport_DeleteInvalid.API(DBConnection.AppDbCredentials)
    End If
      _clientSIMIMEIImport_DeleteInvalid_IsInstantiated = True
      Return _clientSIMIMEIImport_DeleteInvalid
  End Get
  End Property

  Public ReadOnly Property ClientSIMIMEIImport_Validate_IsInstantiated As Boolean
    Get
      Return _clientSIMIMEIImport_Validate_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property ClientSIMIMEIImport_Validate As GALROREN.Common.DAL.Silos.ClientSIMIMEIImport_Validate.API
    Get
      If _clientSIMIMEIImport_Validate Is Nothing Then
        _clientSIMIMEIImport_Validate = New GALROREN.Common.DAL.Silos.ClientSIMIMEIImport_Validate.API(DBConnection.AppDbCredentials)
    End If
      _clientSIMIMEIImport_Validate_IsInstantiated = True
      Return _clientSIMIMEIImport_Validate
  End Get
  End Property

  Public ReadOnly Property ClientType_IsInstantiated As Boolean
    Get
      Return _clientType_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property ClientType As GALROREN.Common.DAL.Silos.ClientType.API
    Get
      If _clientType Is Nothing Then
        _clientType = New GALROREN.Common.DAL.Silos.ClientType.API(DBConnection.AppDbCredentials)
    End If
      _clientType_IsInstantiated = True
      Return _clientType
  End Get
  End Property

  Public ReadOnly Property ClientTypeItem_GridList_IsInstantiated As Boolean
    Get
      Return _clientTypeItem_GridList_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property ClientTypeItem_GridList As GALROREN.Common.DAL.Silos.ClientTypeItem_GridList.API
    Get
      If _clientTypeItem_GridList Is Nothing Then
        _clientTypeItem_GridList = New GALROREN.Common.DAL.Silos.ClientTypeItem_GridList.API(DBConnection.AppDbCredentials)
    End If
      _clientTypeItem_GridList_IsInstantiated = True
      Return _clientTypeItem_GridList
  End Get
  End Property

  Public ReadOnly Property ClientTypeItem_IsSelected_IsInstantiated As Boolean
    Get
      Return _clientTypeItem_IsSelected_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property ClientTypeItem_IsSelected As GALROREN.Common.DAL.Silos.ClientTypeItem_IsSelected.API
    Get
      If _clientTypeItem_IsSelected Is Nothing Then
        _clientTypeItem_IsSelected = New GALROREN.Common.DAL.Silos.ClientTypeItem_IsSelected.API(DBConnection.AppDbCredentials)
    End If
      _clientTypeItem_IsSelected_IsInstantiated = True
      Return _clientTypeItem_IsSelected
  End Get
  End Property

  ''' <summary>
  ''' Config and each Config_ member below are created independently. Reading Config does not
  ''' create any Config_ member, and the reverse is also true.
  ''' </summary>
  Public ReadOnly Property Config_IsInstantiated As Boolean
    Get
      Return _config_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Config As GALROREN.Common.DAL.Silos.Config.API
    Get
      If _config Is Nothing Then
        _config = New GALROREN.Common.DAL.Silos.Config.API(DBConnection.AppDbCredentials)
    End If
      _config_IsInstantiated = True
      Return _config
  End Get
  End Property

  Public ReadOnly Property Config_AssetEventFromDateTime_IsInstantiated As Boolean
    Get
      Return _config_AssetEventFromDateTime_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Config_AssetEventFromDateTime As GALROREN.Common.DAL.Silos.Config_AssetEventFromDateTime.API
    Get
      If _config_AssetEventFromDateTime Is Nothing Then
        _config_AssetEventFromDateTime = New GALROREN.Common.DAL.Silos.Config_AssetEventFromDateTime.API(DBConnection.AppDbCredentials)
    End If
      _config_AssetEventFromDateTime_IsInstantiated = True
      Return _config_AssetEventFromDateTime
  End Get
  End Property

  Public ReadOnly Property Config_AssetEventToDateTime_IsInstantiated As Boolean
    Get
      Return _config_AssetEventToDateTime_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Config_AssetEventToDateTime As GALROREN.Common.DAL.Silos.Config_AssetEventToDateTime.API
    Get
      If _config_AssetEventToDateTime Is Nothing Then
        _config_AssetEventToDateTime = New GALROREN.Common.DAL.Silos.Config_AssetEventToDateTime.API(DBConnection.AppDbCredentials)
    End If
      _config_AssetEventToDateTime_IsInstantiated = True
      Return _config_AssetEventToDateTime
  End Get
  End Property

  Public ReadOnly Property Config_AzureLevelElevatedDateTime_IsInstantiated As Boolean
    Get
      Return _config_AzureLevelElevatedDateTime_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Config_AzureLevelElevatedDateTime As GALROREN.Common.DAL.Silos.Config_AzureLevelElevatedDateTime.API
    Get
      If _config_AzureLevelElevatedDateTime Is Nothing Then
        _config_AzureLevelElevatedDateTime = New GALROREN.Common.DAL.Silos.Config_AzureLevelElevatedDateTime.API(DBConnection.AppDbCredentials)
    End If
      _config_AzureLevelElevatedDateTime_IsInstantiated = True
      Return _config_AzureLevelElevatedDateTime
  End Get
  End Property

  Public ReadOnly Property Config_ClearSecurityRefresh_IsInstantiated As Boolean
    Get
      Return _config_ClearSecurityRefresh_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Config_ClearSecurityRefresh As GALROREN.Common.DAL.Silos.Config_ClearSecurityRefresh.API
    Get
      If _config_ClearSecurityRefresh Is Nothing Then
        _config_ClearSecurityRefresh = New GALROREN.Common.DAL.Silos.Config_ClearSecurityRefresh.API(DBConnection.AppDbCredentials)
    End If
      _config_ClearSecurityRefresh_IsInstantiated = True
      Return _config_ClearSecurityRefresh
  End Get
  End Property

  Public ReadOnly Property Config_ConveyorMode_IsInstantiated As Boolean
    Get
      Return _config_ConveyorMode_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Config_ConveyorMode As GALROREN.Common.DAL.Silos.Config_ConveyorMode.API
    Get
      If _config_ConveyorMode Is Nothing Then
        _config_ConveyorMode = New GALROREN.Common.DAL.Silos.Config_ConveyorMode.API(DBConnection.AppDbCredentials)
    End If
      _config_ConveyorMode_IsInstantiated = True
      Return _config_ConveyorMode
  End Get
  End Property

  Public ReadOnly Property Config_ConveyorModeID_IsInstantiated As Boolean
    Get
      Return _config_ConveyorModeID_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Config_ConveyorModeID As GALROREN.Common.DAL.Silos.Config_ConveyorModeID.API
    Get
      If _config_ConveyorModeID Is Nothing Then
        _config_ConveyorModeID = New GALROREN.Common.DAL.Silos.Config_ConveyorModeID.API(DBConnection.AppDbCredentials)
    End If
      _config_ConveyorModeID_IsInstantiated = True
      Return _config_ConveyorModeID
  End Get
  End Property

  Public ReadOnly Property Config_ConveyorWebDetails_IsInstantiated As Boolean
    Get
      Return _config_ConveyorWebDetails_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Config_ConveyorWebDetails As GALROREN.Common.DAL.Silos.Config_ConveyorWebDetails.API
    Get
      If _config_ConveyorWebDetails Is Nothing Then
        _config_ConveyorWebDetails = New GALROREN.Common.DAL.Silos.Config_ConveyorWebDetails.API(DBConnection.AppDbCredentials)
    End If
      _config_ConveyorWebDetails_IsInstantiated = True
      Return _config_ConveyorWebDetails
  End Get
  End Property

  Public ReadOnly Property Config_Deployment_IsInstantiated As Boolean
    Get
      Return _config_Deployment_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Config_Deployment As GALROREN.Common.DAL.Silos.Config_Deployment.API
    Get
      If _config_Deployment Is Nothing Then
        _config_Deployment = New GALROREN.Common.DAL.Silos.Config_Deployment.API(DBConnection.AppDbCredentials)
    End If
      _config_Deployment_IsInstantiated = True
      Return _config_Deployment
  End Get
  End Property

  Public ReadOnly Property Config_IsSecurityRefresh_IsInstantiated As Boolean
    Get
      Return _config_IsSecurityRefresh_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Config_IsSecurityRefresh As GALROREN.Common.DAL.Silos.Config_IsSecurityRefresh.API
    Get
      If _config_IsSecurityRefresh Is Nothing Then
        _config_IsSecurityRefresh = New GALROREN.Common.DAL.Silos.Config_IsSecurityRefresh.API(DBConnection.AppDbCredentials)
    End If
      _config_IsSecurityRefresh_IsInstantiated = True
      Return _config_IsSecurityRefresh
  End Get
  End Property

  Public ReadOnly Property Config_IsWebsiteActionNotification_IsInstantiated As Boolean
    Get
      Return _config_IsWebsiteActionNotification_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Config_IsWebsiteActionNotification As GALROREN.Common.DAL.Silos.Config_IsWebsiteActionNotification.API
    Get
      If _config_IsWebsiteActionNotification Is Nothing Then
        _config_IsWebsiteActionNotification = New GALROREN.Common.DAL.Silos.Config_IsWebsiteActionNotification.API(DBConnection.AppDbCredentials)
    End If
      _config_IsWebsiteActionNotification_IsInstantiated = True
      Return _config_IsWebsiteActionNotification
  End Get
  End Property

  Public ReadOnly Property Config_MainStatus_IsInstantiated As Boolean
    Get
      Return _config_MainStatus_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Config_MainStatus As GALROREN.Common.DAL.Silos.Config_MainStatus.API
    Get
      If _config_MainStatus Is Nothing Then
        _config_MainStatus = New GALROREN.Common.DAL.Silos.Config_MainStatus.API(DBConnection.AppDbCredentials)
    End If
      _config_MainStatus_IsInstantiated = True
      Return _config_MainStatus
  End Get
  End Property

  Public ReadOnly Property Config_ReportText_IsInstantiated As Boolean
    Get
      Return _config_ReportText_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Config_ReportText As GALROREN.Common.DAL.Silos.Config_ReportText.API
    Get
      If _config_ReportText Is Nothing Then
        _config_ReportText = New GALROREN.Common.DAL.Silos.Config_ReportText.API(DBConnection.AppDbCredentials)
    End If
      _config_ReportText_IsInstantiated = True
      Return _config_ReportText
  End Get
  End Property

  ''' <summary>
  ''' The Set and ReSet members come in pairs but are separate objects with separate flags. Having
  ''' created one says nothing about whether its partner exists.
  ''' </summary>
  Public ReadOnly Property Config_ReSetIsDeploymentInProgress_IsInstantiated As Boolean
    Get
      Return _config_ReSetIsDeploymentInProgress_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Config_ReSetIsDeploymentInProgress As GALROREN.Common.DAL.Silos.Config_ReSetIsDeploymentInProgress.API
    Get
      If _config_ReSetIsDeploymentInProgress Is Nothing Then
        _config_ReSetIsDeploymentInProgress = New GALROREN.Common.DAL.Silos.Config_ReSetIsDeploymentInProgress.API(DBConnection.AppDbCredentials)
    End If
      _config_ReSetIsDeploymentInProgress_IsInstantiated = True
      Return _config_ReSetIsDeploymentInProgress
  End Get
  End Property

  Public ReadOnly Property Config_ReSetIsFullValbeTroClientAssetImport_IsInstantiated As Boolean
    Get
      Return _config_ReSetIsFullValbeTroClientAssetImport_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Config_ReSetIsFullValbeTroClientAssetImport As GALROREN.Common.DAL.Silos.Config_ReSetIsFullValbeTroClientAssetImport.API
    Get
      If _config_ReSetIsFullValbeTroClientAssetImport Is Nothing Then
        _config_ReSetIsFullValbeTroClientAssetImport = New GALROREN.Common.DAL.Silos.Config_ReSetIsFullValbeTroClientAssetImport.API(DBConnection.AppDbCredentials)
    End If
      _config_ReSetIsFullValbeTroClientAssetImport_IsInstantiated = True
      Return _config_ReSetIsFullValbeTroClientAssetImport
  End Get
  End Property

  Public ReadOnly Property Config_SetIsDeploymentInProgress_IsInstantiated As Boolean
    Get
      Return _config_SetIsDeploymentInProgress_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Config_SetIsDeploymentInProgress As GALROREN.Common.DAL.Silos.Config_SetIsDeploymentInProgress.API
    Get
      If _config_SetIsDeploymentInProgress Is Nothing Then
        _config_SetIsDeploymentInProgress = New GALROREN.Common.DAL.Silos.Config_SetIsDeploymentInProgress.API(DBConnection.AppDbCredentials)
    End If
      _config_SetIsDeploymentInProgress_IsInstantiated = True
      Return _config_SetIsDeploymentInProgress
  End Get
  End Property

  Public ReadOnly Property Config_SetIsFullValbeTroClientAssetImport_IsInstantiated As Boolean
    Get
      Return _config_SetIsFullValbeTroClientAssetImport_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Config_SetIsFullValbeTroClientAssetImport As GALROREN.Common.DAL.Silos.Config_SetIsFullValbeTroClientAssetImport.API
    Get
      If _config_SetIsFullValbeTroClientAssetImport Is Nothing Then
        _config_SetIsFullValbeTroClientAssetImport = New GALROREN.Common.DAL.Silos.Config_SetIsFullValbeTroClientAssetImport.API(DBConnection.AppDbCredentials)
    End If
      _config_SetIsFullValbeTroClientAssetImport_IsInstantiated = True
      Return _config_SetIsFullValbeTroClientAssetImport
  End Get
  End Property

  Public ReadOnly Property Config_SMSAlertRecipientList_IsInstantiated As Boolean
    Get
      Return _config_SMSAlertRecipientList_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Config_SMSAlertRecipientList As GALROREN.Common.DAL.Silos.Config_SMSAlertRecipientList.API
    Get
      If _config_SMSAlertRecipientList Is Nothing Then
        _config_SMSAlertRecipientList = New GALROREN.Common.DAL.Silos.Config_SMSAlertRecipientList.API(DBConnection.AppDbCredentials)
    End If
      _config_SMSAlertRecipientList_IsInstantiated = True
      Return _config_SMSAlertRecipientList
  End Get
  End Property

  Public ReadOnly Property Config_UpdateScript_IsInstantiated As Boolean
    Get
      Return _config_UpdateScript_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Config_UpdateScript As GALROREN.Common.DAL.Silos.Config_UpdateScript.API
    Get
      If _config_UpdateScript Is Nothing Then
        _config_UpdateScript = New GALROREN.Common.DAL.Silos.Config_UpdateScript.API(DBConnection.AppDbCredentials)
    End If
      _config_UpdateScript_IsInstantiated = True
      Return _config_UpdateScript
  End Get
  End Property

  Public ReadOnly Property Config_WebStatus_IsInstantiated As Boolean
    Get
      Return _config_WebStatus_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Config_WebStatus As GALROREN.Common.DAL.Silos.Config_WebStatus.API
    Get
      If _config_WebStatus Is Nothing Then
        _config_WebStatus = New GALROREN.Common.DAL.Silos.Config_WebStatus.API(DBConnection.AppDbCredentials)
    End If
      _config_WebStatus_IsInstantiated = True
      Return _config_WebStatus
  End Get
  End Property

  Public ReadOnly Property ConsignmentClient_RepatAssetDecisionInProgress_IsInstantiated As Boolean
    Get
      Return _consignmentClient_RepatAssetDecisionInProgress_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property ConsignmentClient_RepatAssetDecisionInProgress As GALROREN.Common.DAL.Silos.ConsignmentClient_RepatAssetDecisionInProgress.API
    Get
      If _consignmentClient_RepatAssetDecisionInProgress Is Nothing Then
        _consignmentClient_RepatAssetDecisionInProgress = New GALROREN.Common.DAL.Silos.ConsignmentClient_RepatAssetDecisionInProgress.API(DBConnection.AppDbCredentials)
    End If
      _consignmentClient_RepatAssetDecisionInProgress_IsInstantiated = True
      Return _consignmentClient_RepatAssetDecisionInProgress
  End Get
  End Property

  ''' <summary>
  ''' The contact lists are each created on their own first read. Reading Contact does not create
  ''' any Contact_ list.
  ''' </summary>
  Public ReadOnly Property Contact_IsInstantiated As Boolean
    Get
      Return _contact_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Contact As GALROREN.Common.DAL.Silos.Contact.API
    Get
      If _contact Is Nothing Then
        _contact = New GALROREN.Common.DAL.Silos.Contact.API(DBConnection.AppDbCredentials)
    End If
      _contact_IsInstantiated = True
      Return _contact
  End Get
  End Property

  Public ReadOnly Property Contact_InvoiceRecipientList_IsInstantiated As Boolean
    Get
      Return _contact_InvoiceRecipientList_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Contact_InvoiceRecipientList As GALROREN.Common.DAL.Silos.Contact_InvoiceRecipientList.API
    Get
      If _contact_InvoiceRecipientList Is Nothing Then
        _contact_InvoiceRecipientList = New GALROREN.Common.DAL.Silos.Contact_InvoiceRecipientList.API(DBConnection.AppDbCredentials)
    End If
      _contact_InvoiceRecipientList_IsInstantiated = True
      Return _contact_InvoiceRecipientList
  End Get
  End Property

  Public ReadOnly Property Contact_List_IsInstantiated As Boolean
    Get
      Return _contact_List_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Contact_List As GALROREN.Common.DAL.Silos.Contact_List.API
    Get
      If _contact_List Is Nothing Then
        _contact_List = New GALROREN.Common.DAL.Silos.Contact_List.API(DBConnection.AppDbCredentials)
    End If
      _contact_List_IsInstantiated = True
      Return _contact_List
  End Get
  End Property

  Public ReadOnly Property Contact_RepatAssetAllOwnerRecipientList_IsInstantiated As Boolean
    Get
      Return _contact_RepatAssetAllOwnerRecipientList_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Contact_RepatAssetAllOwnerRecipientList As GALROREN.Common.DAL.Silos.Contact_RepatAssetAllOwnerRecipientList.API
    Get
      If _contact_RepatAssetAllOwnerRecipientList Is Nothing Then
        _contact_RepatAssetAllOwnerRecipientList = New GALROREN.Common.DAL.Silos.Contact_RepatAssetAllOwnerRecipientList.API(DBConnection.AppDbCredentials)
    End If
      _contact_RepatAssetAllOwnerRecipientList_IsInstantiated = True
      Return _contact_RepatAssetAllOwnerRecipientList
  End Get
  End Property

  Public ReadOnly Property Contact_SimpleList_IsInstantiated As Boolean
    Get
      Return _contact_SimpleList_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Contact_SimpleList As GALROREN.Common.DAL.Silos.Contact_SimpleList.API
    Get
      If _contact_SimpleList Is Nothing Then
        _contact_SimpleList = New GALROREN.Common.DAL.Silos.Contact_SimpleList.API(DBConnection.AppDbCredentials)
    End If
      _contact_SimpleList_IsInstantiated = True
      Return _contact_SimpleList
  End Get
  End Property

  Public ReadOnly Property Contact_StatementApprovalContactList_IsInstantiated As Boolean
    Get
      Return _contact_StatementApprovalContactList_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property Contact_StatementApprovalContactList As GALROREN.Common.DAL.Silos.Contact_StatementApprovalContactList.API
    Get
      If _contact_StatementApprovalContactList Is Nothing Then
        _contact_StatementApprovalContactList = New GALROREN.Common.DAL.Silos.Contact_StatementApprovalContactList.API(DBConnection.AppDbCredentials)
    End If
      _contact_StatementApprovalContactList_IsInstantiated = True
      Return _contact_StatementApprovalContactList
  End Get
  End Property

  Public ReadOnly Property ConveyorAsset_IsInstantiated As Boolean
    Get
      Return _conveyorAsset_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property ConveyorAsset As GALROREN.Common.DAL.Silos.ConveyorAsset.API
    Get
      If _conveyorAsset Is Nothing Then
        _conveyorAsset = New GALROREN.Common.DAL.Silos.ConveyorAsset.API(DBConnection.AppDbCredentials)
    End If
      _conveyorAsset_IsInstantiated = True
      Return _conveyorAsset
  End Get
  End Property

  Public ReadOnly Property ConveyorAsset_List_IsInstantiated As Boolean
    Get
      Return _conveyorAsset_List_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property ConveyorAsset_List As GALROREN.Common.DAL.Silos.ConveyorAsset_List.API
    Get
      If _conveyorAsset_List Is Nothing Then
        _conveyorAsset_List = New GALROREN.Common.DAL.Silos.ConveyorAsset_List.API(DBConnection.AppDbCredentials)
    End If
      _conveyorAsset_List_IsInstantiated = True
      Return _conveyorAsset_List
  End Get
  End Property

  ''' <summary>
  ''' Reading this flag alone creates nothing and reads no credentials. It returns whatever
  ''' _conveyorLane_IsInstantiated holds.
  ''' </summary>
  Public ReadOnly Property ConveyorLane_IsInstantiated As Boolean
    Get
      Return _conveyorLane_IsInstantiated
    End Get
  End Property



#Region "GetAPIReference Methods"
#End Region

#Region "Method Instancing"


#Region "Properties"

#Region "Silos"


    ''' <summary>
    ''' Entry point created on first read. All getters in this region follow the same
    ''' create-once, then flag, then return order.
    ''' </summary>
    Public ReadOnly Property ConveyorLane As Silos.ConveyorLane.API
        Get
            ' The object is built only while the field is Nothing. Credentials are read once,
            ' at first use, and every later read returns the same cached instance.
            If _conveyorLane Is Nothing Then
                ' If this constructor throws, the field stays Nothing and the flag below is
                ' never reached. The next read tries again with whatever
                ' DBConnection.AppDbCredentials holds at that moment.
                _conveyorLane = New Silos.ConveyorLane.API(DBConnection.AppDbCredentials)
            End If
            ' The flag is set on every read, not only when the instance is built. It therefore
            ' means "this getter has returned an instance at least once", not "this read
            ' created it".
            _conveyorLane_IsInstantiated = True
            Return _conveyorLane
        End Get
    End Property


    ''' <summary>
    ''' Built with the application credentials on first read. The flag is set even when the
    ''' cached instance is reused.
    ''' </summary>
    Public ReadOnly Property ConveyorLane_ByAssetSerialNo As Silos.ConveyorLane_ByAssetSerialNo.API
        Get
            If _conveyorLane_ByAssetSerialNo Is Nothing Then
                _conveyorLane_ByAssetSerialNo = New Silos.ConveyorLane_ByAssetSerialNo.API(DBConnection.AppDbCredentials)
            End If
            _conveyorLane_ByAssetSerialNo_IsInstantiated = True
            Return _conveyorLane_ByAssetSerialNo
        End Get
    End Property

    ''' <summary>
    ''' Reading this flag never creates the instance, so callers can test it without opening an
    ''' entry point. Example: before any read of ConveyorLane_ByAssetSerialNo it returns False;
    ''' after one read it returns True, and later reads keep it True.
    ''' </summary>
    Public ReadOnly Property ConveyorLane_ByAssetSerialNo_IsInstantiated As Boolean
        Get
            Return _conveyorLane_ByAssetSerialNo_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Same create-once rule. Credentials are taken only when _conveyorLane_List is still
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property ConveyorLane_List As Silos.ConveyorLane_List.API
        Get
            If _conveyorLane_List Is Nothing Then
                _conveyorLane_List = New Silos.ConveyorLane_List.API(DBConnection.AppDbCredentials)
            End If
            _conveyorLane_List_IsInstantiated = True
            Return _conveyorLane_List
        End Get
    End Property

    ''' <summary>
    ''' Side-effect free; it only reports whether ConveyorLane_List has been read.
    ''' </summary>
    Public ReadOnly Property ConveyorLane_List_IsInstantiated As Boolean
        Get
            Return _conveyorLane_List_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' The first read constructs the instance and later reads return it unchanged. Each read
    ''' also sets the flag.
    ''' </summary>
    Public ReadOnly Property ConveyorLaneOwnerClient As Silos.ConveyorLaneOwnerClient.API
        Get
            If _conveyorLaneOwnerClient Is Nothing Then
                _conveyorLaneOwnerClient = New Silos.ConveyorLaneOwnerClient.API(DBConnection.AppDbCredentials)
            End If
            _conveyorLaneOwnerClient_IsInstantiated = True
            Return _conveyorLaneOwnerClient
        End Get
    End Property

    ''' <summary>
    ''' Returns False until ConveyorLaneOwnerClient has been read at least once.
    ''' </summary>
    Public ReadOnly Property ConveyorLaneOwnerClient_IsInstantiated As Boolean
        Get
            Return _conveyorLaneOwnerClient_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Created lazily. Credentials read at first use apply for the life of the cached instance.
    ''' </summary>
    Public ReadOnly Property ConveyorMode As Silos.ConveyorMode.API
        Get
            If _conveyorMode Is Nothing Then
                _conveyorMode = New Silos.ConveyorMode.API(DBConnection.AppDbCredentials)
            End If
            _conveyorMode_IsInstantiated = True
            Return _conveyorMode
        End Get
    End Property

    ''' <summary>
    ''' Does not trigger creation of ConveyorMode.
    ''' </summary>
    Public ReadOnly Property ConveyorMode_IsInstantiated As Boolean
        Get
            Return _conveyorMode_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' One cached instance. A failed construction leaves the field Nothing, so the next read
    ''' retries.
    ''' </summary>
    Public ReadOnly Property ConveyorOutput As Silos.ConveyorOutput.API
        Get
            If _conveyorOutput Is Nothing Then
                _conveyorOutput = New Silos.ConveyorOutput.API(DBConnection.AppDbCredentials)
            End If
            _conveyorOutput_IsInstantiated = True
            Return _conveyorOutput
        End Get
    End Property

    ''' <summary>
    ''' True only after ConveyorOutput has returned an instance.
    ''' </summary>
    Public ReadOnly Property ConveyorOutput_IsInstantiated As Boolean
        Get
            Return _conveyorOutput_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Created on first read with the application credentials, then reused.
    ''' </summary>
    Public ReadOnly Property ConveyorOutput_ByStockCageStockLocationID As Silos.ConveyorOutput_ByStockCageStockLocationID.API
        Get
            If _conveyorOutput_ByStockCageStockLocationID Is Nothing Then
                _conveyorOutput_ByStockCageStockLocationID = New Silos.ConveyorOutput_ByStockCageStockLocationID.API(DBConnection.AppDbCredentials)
            End If
            _conveyorOutput_ByStockCageStockLocationID_IsInstantiated = True
            Return _conveyorOutput_ByStockCageStockLocationID
        End Get
    End Property

    ''' <summary>
    ''' Reading this does not build the lookup instance.
    ''' </summary>
    Public ReadOnly Property ConveyorOutput_ByStockCageStockLocationID_IsInstantiated As Boolean
        Get
            Return _conveyorOutput_ByStockCageStockLocationID_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' The flag is set after creation, so it stays False if the constructor throws.
    ''' </summary>
    Public ReadOnly Property ConveyorOutput_Refresh As Silos.ConveyorOutput_Refresh.API
        Get
            If _conveyorOutput_Refresh Is Nothing Then
                _conveyorOutput_Refresh = New Silos.ConveyorOutput_Refresh.API(DBConnection.AppDbCredentials)
            End If
            _conveyorOutput_Refresh_IsInstantiated = True
            Return _conveyorOutput_Refresh
        End Get
    End Property

    ''' <summary>
    ''' Reports use of ConveyorOutput_Refresh without creating it.
    ''' </summary>
    Public ReadOnly Property ConveyorOutput_Refresh_IsInstantiated As Boolean
        Get
            Return _conveyorOutput_Refresh_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Lazy creation. Credentials are read only when the field is Nothing.
    ''' </summary>
    Public ReadOnly Property ConveyorOutput_StockCageStockLocationName As Silos.ConveyorOutput_StockCageStockLocationName.API
        Get
            If _conveyorOutput_StockCageStockLocationName Is Nothing Then
                _conveyorOutput_StockCageStockLocationName = New Silos.ConveyorOutput_StockCageStockLocationName.API(DBConnection.AppDbCredentials)
            End If
            _conveyorOutput_StockCageStockLocationName_IsInstantiated = True
            Return _conveyorOutput_StockCageStockLocationName
        End Get
    End Property

    ''' <summary>
    ''' Side-effect free flag for ConveyorOutput_StockCageStockLocationName.
    ''' </summary>
    Public ReadOnly Property ConveyorOutput_StockCageStockLocationName_IsInstantiated As Boolean
        Get
            Return _conveyorOutput_StockCageStockLocationName_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Same create-once, flag, return order as the other entry points.
    ''' </summary>
    Public ReadOnly Property ConveyorStatus As Silos.ConveyorStatus.API
        Get
            If _conveyorStatus Is Nothing Then
                _conveyorStatus = New Silos.ConveyorStatus.API(DBConnection.AppDbCredentials)
            End If
            _conveyorStatus_IsInstantiated = True
            Return _conveyorStatus
        End Get
    End Property

    ''' <summary>
    ''' False until ConveyorStatus is read.
    ''' </summary>
    Public ReadOnly Property ConveyorStatus_IsInstantiated As Boolean
        Get
            Return _conveyorStatus_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Built once. Later reads return the cached instance without consulting the credentials
    ''' again.
    ''' </summary>
    Public ReadOnly Property CurrentVersion As Silos.CurrentVersion.API
        Get
            If _currentVersion Is Nothing Then
                _currentVersion = New Silos.CurrentVersion.API(DBConnection.AppDbCredentials)
            End If
            _currentVersion_IsInstantiated = True
            Return _currentVersion
        End Get
    End Property

    ''' <summary>
    ''' Reading this does not create CurrentVersion.
    ''' </summary>
    Public ReadOnly Property CurrentVersion_IsInstantiated As Boolean
        Get
            Return _currentVersion_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Created on first read. A throwing constructor leaves both the field and the flag
    ''' unchanged.
    ''' </summary>
    Public ReadOnly Property DatabaseBackup As Silos.DatabaseBackup.API
        Get
            If _databaseBackup Is Nothing Then
                _databaseBackup = New Silos.DatabaseBackup.API(DBConnection.AppDbCredentials)
            End If
            _databaseBackup_IsInstantiated = True
            Return _databaseBackup
        End Get
    End Property

    ''' <summary>
    ''' True once DatabaseBackup has returned an instance.
    ''' </summary>
    Public ReadOnly Property DatabaseBackup_IsInstantiated As Boolean
        Get
            Return _databaseBackup_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Same lazy pattern. The name matches the Silos type, not System.DayOfWeek.
    ''' </summary>
    Public ReadOnly Property DayOfWeek As Silos.DayOfWeek.API
        Get
            If _dayOfWeek Is Nothing Then
                _dayOfWeek = New Silos.DayOfWeek.API(DBConnection.AppDbCredentials)
            End If
            _dayOfWeek_IsInstantiated = True
            Return _dayOfWeek
        End Get
    End Property

    ''' <summary>
    ''' Does not trigger creation of the DayOfWeek entry point.
    ''' </summary>
    Public ReadOnly Property DayOfWeek_IsInstantiated As Boolean
        Get
            Return _dayOfWeek_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' The instance is built on first access and reused afterwards.
    ''' </summary>
    Public ReadOnly Property DBMenuSection As Silos.DBMenuSection.API
        Get
            If _dBMenuSection Is Nothing Then
                _dBMenuSection = New Silos.DBMenuSection.API(DBConnection.AppDbCredentials)
            End If
            _dBMenuSection_IsInstantiated = True
            Return _dBMenuSection
        End Get
    End Property

    ''' <summary>
    ''' Side-effect free; it only reads the flag.
    ''' </summary>
    Public ReadOnly Property DBMenuSection_IsInstantiated As Boolean
        Get
            Return _dBMenuSection_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Created lazily with the application credentials. Every read sets the flag.
    ''' </summary>
    Public ReadOnly Property DBProcData As Silos.DBProcData.API
        Get
            If _dBProcData Is Nothing Then
                _dBProcData = New Silos.DBProcData.API(DBConnection.AppDbCredentials)
            End If
            _dBProcData_IsInstantiated = True
            Return _dBProcData
        End Get
    End Property

    ''' <summary>
    ''' False until DBProcData has been read.
    ''' </summary>
    Public ReadOnly Property DBProcData_IsInstantiated As Boolean
        Get
            Return _dBProcData_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' One cached instance, created on first read.
    ''' </summary>
    Public ReadOnly Property DBSchedule As Silos.DBSchedule.API
        Get
            If _dBSchedule Is Nothing Then
                _dBSchedule = New Silos.DBSchedule.API(DBConnection.AppDbCredentials)
            End If
            _dBSchedule_IsInstantiated = True
            Return _dBSchedule
        End Get
    End Property

    ''' <summary>
    ''' Does not create DBSchedule.
    ''' </summary>
    Public ReadOnly Property DBSchedule_IsInstantiated As Boolean
        Get
            Return _dBSchedule_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Lazy creation. Credentials are read only while the field is Nothing.
    ''' </summary>
    Public ReadOnly Property DBSchedule_Cancel As Silos.DBSchedule_Cancel.API
        Get
            If _dBSchedule_Cancel Is Nothing Then
                _dBSchedule_Cancel = New Silos.DBSchedule_Cancel.API(DBConnection.AppDbCredentials)
            End If
            _dBSchedule_Cancel_IsInstantiated = True
            Return _dBSchedule_Cancel
        End Get
    End Property

    ''' <summary>
    ''' True once DBSchedule_Cancel has returned an instance.
    ''' </summary>
    Public ReadOnly Property DBSchedule_Cancel_IsInstantiated As Boolean
        Get
            Return _dBSchedule_Cancel_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Same create-once rule. The flag is set after construction succeeds.
    ''' </summary>
    Public ReadOnly Property DBSchedule_Immediate As Silos.DBSchedule_Immediate.API
        Get
            If _dBSchedule_Immediate Is Nothing Then
                _dBSchedule_Immediate = New Silos.DBSchedule_Immediate.API(DBConnection.AppDbCredentials)
            End If
            _dBSchedule_Immediate_IsInstantiated = True
            Return _dBSchedule_Immediate
        End Get
    End Property

    ''' <summary>
    ''' Reading this does not build DBSchedule_Immediate.
    ''' </summary>
    Public ReadOnly Property DBSchedule_Immediate_IsInstantiated As Boolean
        Get
            Return _dBSchedule_Immediate_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Built on first read, then reused.
    ''' </summary>
    Public ReadOnly Property DBScheduleJob As Silos.DBScheduleJob.API
        Get
            If _dBScheduleJob Is Nothing Then
                _dBScheduleJob = New Silos.DBScheduleJob.API(DBConnection.AppDbCredentials)
            End If
            _dBScheduleJob_IsInstantiated = True
            Return _dBScheduleJob
        End Get
    End Property

    ''' <summary>
    ''' Side-effect free flag for DBScheduleJob.
    ''' </summary>
    Public ReadOnly Property DBScheduleJob_IsInstantiated As Boolean
        Get
            Return _dBScheduleJob_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Created lazily. Later reads return the same instance.
    ''' </summary>
    Public ReadOnly Property DBScheduleJob_ClearBlockedUntilDateTime As Silos.DBScheduleJob_ClearBlockedUntilDateTime.API
        Get
            If _dBScheduleJob_ClearBlockedUntilDateTime Is Nothing Then
                _dBScheduleJob_ClearBlockedUntilDateTime = New Silos.DBScheduleJob_ClearBlockedUntilDateTime.API(DBConnection.AppDbCredentials)
            End If
            _dBScheduleJob_ClearBlockedUntilDateTime_IsInstantiated = True
            Return _dBScheduleJob_ClearBlockedUntilDateTime
        End Get
    End Property

    ''' <summary>
    ''' False until DBScheduleJob_ClearBlockedUntilDateTime is read.
    ''' </summary>
    Public ReadOnly Property DBScheduleJob_ClearBlockedUntilDateTime_IsInstantiated As Boolean
        Get
            Return _dBScheduleJob_ClearBlockedUntilDateTime_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' The first read constructs the instance and every read sets the flag.
    ''' </summary>
    Public ReadOnly Property DBScheduleJob_IsBlackOutTime As Silos.DBScheduleJob_IsBlackOutTime.API
        Get
            If _dBScheduleJob_IsBlackOutTime Is Nothing Then
                _dBScheduleJob_IsBlackOutTime = New Silos.DBScheduleJob_IsBlackOutTime.API(DBConnection.AppDbCredentials)
            End If
            _dBScheduleJob_IsBlackOutTime_IsInstantiated = True
            Return _dBScheduleJob_IsBlackOutTime
        End Get
    End Property

    ''' <summary>
    ''' Does not trigger creation.
    ''' </summary>
    Public ReadOnly Property DBScheduleJob_IsBlackOutTime_IsInstantiated As Boolean
        Get
            Return _dBScheduleJob_IsBlackOutTime_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Same lazy pattern with the application credentials.
    ''' </summary>
    Public ReadOnly Property DBScheduleJob_Reset As Silos.DBScheduleJob_Reset.API
        Get
            If _dBScheduleJob_Reset Is Nothing Then
                _dBScheduleJob_Reset = New Silos.DBScheduleJob_Reset.API(DBConnection.AppDbCredentials)
            End If
            _dBScheduleJob_Reset_IsInstantiated = True
            Return _dBScheduleJob_Reset
        End Get
    End Property

    ''' <summary>
    ''' True once DBScheduleJob_Reset has returned an instance.
    ''' </summary>
    Public ReadOnly Property DBScheduleJob_Reset_IsInstantiated As Boolean
        Get
            Return _dBScheduleJob_Reset_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Created on first read. A failed construction is retried on the next read.
    ''' </summary>
    Public ReadOnly Property DBScheduleJob_TaskList As Silos.DBScheduleJob_TaskList.API
        Get
            If _dBScheduleJob_TaskList Is Nothing Then
                _dBScheduleJob_TaskList = New Silos.DBScheduleJob_TaskList.API(DBConnection.AppDbCredentials)
            End If
            _dBScheduleJob_TaskList_IsInstantiated = True
            Return _dBScheduleJob_TaskList
        End Get
    End Property

    ''' <summary>
    ''' Reading this does not build DBScheduleJob_TaskList.
    ''' </summary>
    Public ReadOnly Property DBScheduleJob_TaskList_IsInstantiated As Boolean
        Get
            Return _dBScheduleJob_TaskList_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' One cached instance, built when the field is Nothing.
    ''' </summary>
    Public ReadOnly Property DBScheduleJobTable As Silos.DBScheduleJobTable.API
        Get
            If _dBScheduleJobTable Is Nothing Then
                _dBScheduleJobTable = New Silos.DBScheduleJobTable.API(DBConnection.AppDbCredentials)
            End If
            _dBScheduleJobTable_IsInstantiated = True
            Return _dBScheduleJobTable
        End Get
    End Property

    ''' <summary>
    ''' Side-effect free flag.
    ''' </summary>
    Public ReadOnly Property DBScheduleJobTable_IsInstantiated As Boolean
        Get
            Return _dBScheduleJobTable_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Lazy creation, then reuse of the cached instance.
    ''' </summary>
    Public ReadOnly Property DBScheduler As Silos.DBScheduler.API
        Get
            If _dBScheduler Is Nothing Then
                _dBScheduler = New Silos.DBScheduler.API(DBConnection.AppDbCredentials)
            End If
            _dBScheduler_IsInstantiated = True
            Return _dBScheduler
        End Get
    End Property

    ''' <summary>
    ''' False until DBScheduler is read.
    ''' </summary>
    Public ReadOnly Property DBScheduler_IsInstantiated As Boolean
        Get
            Return _dBScheduler_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Same create-once, flag, return order.
    ''' </summary>
    Public ReadOnly Property DBScheduler_List As Silos.DBScheduler_List.API
        Get
            If _dBScheduler_List Is Nothing Then
                _dBScheduler_List = New Silos.DBScheduler_List.API(DBConnection.AppDbCredentials)
            End If
            _dBScheduler_List_IsInstantiated = True
            Return _dBScheduler_List
        End Get
    End Property

    ''' <summary>
    ''' Does not create DBScheduler_List.
    ''' </summary>
    Public ReadOnly Property DBScheduler_List_IsInstantiated As Boolean
        Get
            Return _dBScheduler_List_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Built on first read with the application credentials.
    ''' </summary>
    Public ReadOnly Property DBSecurityGroup As Silos.DBSecurityGroup.API
        Get
            If _dBSecurityGroup Is Nothing Then
                _dBSecurityGroup = New Silos.DBSecurityGroup.API(DBConnection.AppDbCredentials)
            End If
            _dBSecurityGroup_IsInstantiated = True
            Return _dBSecurityGroup
        End Get
    End Property

    ''' <summary>
    ''' True once DBSecurityGroup has returned an instance.
    ''' </summary>
    Public ReadOnly Property DBSecurityGroup_IsInstantiated As Boolean
        Get
            Return _dBSecurityGroup_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Created lazily. Every read sets the flag, including reads that reuse the instance.
    ''' </summary>
    Public ReadOnly Property DBUser As Silos.DBUser.API
        Get
            If _dBUser Is Nothing Then
                _dBUser = New Silos.DBUser.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_IsInstantiated = True
            Return _dBUser
        End Get
    End Property

    ''' <summary>
    ''' Reading this does not build DBUser.
    ''' </summary>
    Public ReadOnly Property DBUser_IsInstantiated As Boolean
        Get
            Return _dBUser_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Same lazy pattern. Credentials are read only at first creation.
    ''' </summary>
    Public ReadOnly Property DBUser_AdminPasswordResetRequest As Silos.DBUser_AdminPasswordResetRequest.API
        Get
            If _dBUser_AdminPasswordResetRequest Is Nothing Then
                _dBUser_AdminPasswordResetRequest = New Silos.DBUser_AdminPasswordResetRequest.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_AdminPasswordResetRequest_IsInstantiated = True
            Return _dBUser_AdminPasswordResetRequest
        End Get
    End Property

    ''' <summary>
    ''' Side-effect free flag for DBUser_AdminPasswordResetRequest.
    ''' </summary>
    Public ReadOnly Property DBUser_AdminPasswordResetRequest_IsInstantiated As Boolean
        Get
            Return _dBUser_AdminPasswordResetRequest_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' One cached instance, created on first read.
    ''' </summary>
    Public ReadOnly Property DBUser_ByUserName As Silos.DBUser_ByUserName.API
        Get
            If _dBUser_ByUserName Is Nothing Then
                _dBUser_ByUserName = New Silos.DBUser_ByUserName.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_ByUserName_IsInstantiated = True
            Return _dBUser_ByUserName
        End Get
    End Property

    ''' <summary>
    ''' False until DBUser_ByUserName is read.
    ''' </summary>
    Public ReadOnly Property DBUser_ByUserName_IsInstantiated As Boolean
        Get
            Return _dBUser_ByUserName_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Created lazily and reused afterwards.
    ''' </summary>
    Public ReadOnly Property DBUser_CheckPassword As Silos.DBUser_CheckPassword.API
        Get
            If _dBUser_CheckPassword Is Nothing Then
                _dBUser_CheckPassword = New Silos.DBUser_CheckPassword.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_CheckPassword_IsInstantiated = True
            Return _dBUser_CheckPassword
        End Get
    End Property

    ''' <summary>
    ''' Does not trigger creation of DBUser_CheckPassword.
    ''' </summary>
    Public ReadOnly Property DBUser_CheckPassword_IsInstantiated As Boolean
        Get
            Return _dBUser_CheckPassword_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' The first read constructs the instance. The flag is set after construction.
    ''' </summary>
    Public ReadOnly Property DBUser_ClearPasswordReset As Silos.DBUser_ClearPasswordReset.API
        Get
            If _dBUser_ClearPasswordReset Is Nothing Then
                _dBUser_ClearPasswordReset = New Silos.DBUser_ClearPasswordReset.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_ClearPasswordReset_IsInstantiated = True
            Return _dBUser_ClearPasswordReset
        End Get
    End Property

    ''' <summary>
    ''' True once DBUser_ClearPasswordReset has returned an instance.
    ''' </summary>
    Public ReadOnly Property DBUser_ClearPasswordReset_IsInstantiated As Boolean
        Get
            Return _dBUser_ClearPasswordReset_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Same create-once rule with the application credentials.
    ''' </summary>
    Public ReadOnly Property DBUser_DALSecurity As Silos.DBUser_DALSecurity.API
        Get
            If _dBUser_DALSecurity Is Nothing Then
                _dBUser_DALSecurity = New Silos.DBUser_DALSecurity.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_DALSecurity_IsInstantiated = True
            Return _dBUser_DALSecurity
        End Get
    End Property

    ''' <summary>
    ''' Reading this does not build DBUser_DALSecurity.
    ''' </summary>
    Public ReadOnly Property DBUser_DALSecurity_IsInstantiated As Boolean
        Get
            Return _dBUser_DALSecurity_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Lazy creation, then reuse.
    ''' </summary>
    Public ReadOnly Property DBUser_DeleteIsNotVerified As Silos.DBUser_DeleteIsNotVerified.API
        Get
            If _dBUser_DeleteIsNotVerified Is Nothing Then
                _dBUser_DeleteIsNotVerified = New Silos.DBUser_DeleteIsNotVerified.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_DeleteIsNotVerified_IsInstantiated = True
            Return _dBUser_DeleteIsNotVerified
        End Get
    End Property

    ''' <summary>
    ''' Side-effect free flag.
    ''' </summary>
    Public ReadOnly Property DBUser_DeleteIsNotVerified_IsInstantiated As Boolean
        Get
            Return _dBUser_DeleteIsNotVerified_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Built on first read; later reads return the same instance.
    ''' </summary>
    Public ReadOnly Property DBUser_ForcedLogOut As Silos.DBUser_ForcedLogOut.API
        Get
            If _dBUser_ForcedLogOut Is Nothing Then
                _dBUser_ForcedLogOut = New Silos.DBUser_ForcedLogOut.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_ForcedLogOut_IsInstantiated = True
            Return _dBUser_ForcedLogOut
        End Get
    End Property

    ''' <summary>
    ''' False until DBUser_ForcedLogOut is read.
    ''' </summary>
    Public ReadOnly Property DBUser_ForcedLogOut_IsInstantiated As Boolean
        Get
            Return _dBUser_ForcedLogOut_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Same lazy pattern as the other entry points.
    ''' </summary>
    Public ReadOnly Property DBUser_ForcedLogOutDateTime As Silos.DBUser_ForcedLogOutDateTime.API
        Get
            If _dBUser_ForcedLogOutDateTime Is Nothing Then
                _dBUser_ForcedLogOutDateTime = New Silos.DBUser_ForcedLogOutDateTime.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_ForcedLogOutDateTime_IsInstantiated = True
            Return _dBUser_ForcedLogOutDateTime
        End Get
    End Property

    ''' <summary>
    ''' Does not create DBUser_ForcedLogOutDateTime.
    ''' </summary>
    Public ReadOnly Property DBUser_ForcedLogOutDateTime_IsInstantiated As Boolean
        Get
            Return _dBUser_ForcedLogOutDateTime_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Created on first read. A failed construction is retried on the next read.
    ''' </summary>
    Public ReadOnly Property DBUser_IsAllPasswordResetEmailPending As Silos.DBUser_IsAllPasswordResetEmailPending.API
        Get
            If _dBUser_IsAllPasswordResetEmailPending Is Nothing Then
                _dBUser_IsAllPasswordResetEmailPending = New Silos.DBUser_IsAllPasswordResetEmailPending.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_IsAllPasswordResetEmailPending_IsInstantiated = True
            Return _dBUser_IsAllPasswordResetEmailPending
        End Get
    End Property

    ''' <summary>
    ''' True once DBUser_IsAllPasswordResetEmailPending has returned an instance.
    ''' </summary>
    Public ReadOnly Property DBUser_IsAllPasswordResetEmailPending_IsInstantiated As Boolean
        Get
            Return _dBUser_IsAllPasswordResetEmailPending_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' One cached instance, built while the field is Nothing.
    ''' </summary>
    Public ReadOnly Property DBUser_IsTwoFactorAuthenticatorEmailPending As Silos.DBUser_IsTwoFactorAuthenticatorEmailPending.API
        Get
            If _dBUser_IsTwoFactorAuthenticatorEmailPending Is Nothing Then
                _dBUser_IsTwoFactorAuthenticatorEmailPending = New Silos.DBUser_IsTwoFactorAuthenticatorEmailPending.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_IsTwoFactorAuthenticatorEmailPending_IsInstantiated = True
            Return _dBUser_IsTwoFactorAuthenticatorEmailPending
        End Get
    End Property

    ''' <summary>
    ''' Reading this does not build the instance.
    ''' </summary>
    Public ReadOnly Property DBUser_IsTwoFactorAuthenticatorEmailPending_IsInstantiated As Boolean
        Get
            Return _dBUser_IsTwoFactorAuthenticatorEmailPending_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Lazy creation with the application credentials.
    ''' </summary>
    Public ReadOnly Property DBUser_IsVerifyEmailPending As Silos.DBUser_IsVerifyEmailPending.API
        Get
            If _dBUser_IsVerifyEmailPending Is Nothing Then
                _dBUser_IsVerifyEmailPending = New Silos.DBUser_IsVerifyEmailPending.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_IsVerifyEmailPending_IsInstantiated = True
            Return _dBUser_IsVerifyEmailPending
        End Get
    End Property

    ''' <summary>
    ''' Side-effect free flag.
    ''' </summary>
    Public ReadOnly Property DBUser_IsVerifyEmailPending_IsInstantiated As Boolean
        Get
            Return _dBUser_IsVerifyEmailPending_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Same create-once, flag, return order.
    ''' </summary>
    Public ReadOnly Property DBUser_List As Silos.DBUser_List.API
        Get
            If _dBUser_List Is Nothing Then
                _dBUser_List = New Silos.DBUser_List.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_List_IsInstantiated = True
            Return _dBUser_List
        End Get
    End Property

    ''' <summary>
    ''' False until DBUser_List is read.
    ''' </summary>
    Public ReadOnly Property DBUser_List_IsInstantiated As Boolean
        Get
            Return _dBUser_List_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Built on first read, then reused.
    ''' </summary>
    Public ReadOnly Property DBUser_Options As Silos.DBUser_Options.API
        Get
            If _dBUser_Options Is Nothing Then
                _dBUser_Options = New Silos.DBUser_Options.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_Options_IsInstantiated = True
            Return _dBUser_Options
        End Get
    End Property

    ''' <summary>
    ''' Does not trigger creation of DBUser_Options.
    ''' </summary>
    Public ReadOnly Property DBUser_Options_IsInstantiated As Boolean
        Get
            Return _dBUser_Options_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Created lazily. Every read sets the flag.
    ''' </summary>
    Public ReadOnly Property DBUser_PasswordResetEmailSent As Silos.DBUser_PasswordResetEmailSent.API
        Get
            If _dBUser_PasswordResetEmailSent Is Nothing Then
                _dBUser_PasswordResetEmailSent = New Silos.DBUser_PasswordResetEmailSent.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_PasswordResetEmailSent_IsInstantiated = True
            Return _dBUser_PasswordResetEmailSent
        End Get
    End Property

    ''' <summary>
    ''' True once DBUser_PasswordResetEmailSent has returned an instance.
    ''' </summary>
    Public ReadOnly Property DBUser_PasswordResetEmailSent_IsInstantiated As Boolean
        Get
            Return _dBUser_PasswordResetEmailSent_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Same lazy pattern. Credentials are read only at first creation.
    ''' </summary>
    Public ReadOnly Property DBUser_PasswordResetRequest As Silos.DBUser_PasswordResetRequest.API
        Get
            If _dBUser_PasswordResetRequest Is Nothing Then
                _dBUser_PasswordResetRequest = New Silos.DBUser_PasswordResetRequest.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_PasswordResetRequest_IsInstantiated = True
            Return _dBUser_PasswordResetRequest
        End Get
    End Property

    ''' <summary>
    ''' Reading this does not build DBUser_PasswordResetRequest.
    ''' </summary>
    Public ReadOnly Property DBUser_PasswordResetRequest_IsInstantiated As Boolean
        Get
            Return _dBUser_PasswordResetRequest_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' One cached instance, created on first read.
    ''' </summary>
    Public ReadOnly Property DBUser_PasswordResetRequestAll As Silos.DBUser_PasswordResetRequestAll.API
        Get
            If _dBUser_PasswordResetRequestAll Is Nothing Then
                _dBUser_PasswordResetRequestAll = New Silos.DBUser_PasswordResetRequestAll.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_PasswordResetRequestAll_IsInstantiated = True
            Return _dBUser_PasswordResetRequestAll
        End Get
    End Property

    ''' <summary>
    ''' Side-effect free flag.
    ''' </summary>
    Public ReadOnly Property DBUser_PasswordResetRequestAll_IsInstantiated As Boolean
        Get
            Return _dBUser_PasswordResetRequestAll_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Lazy creation, then reuse.
    ''' </summary>
    Public ReadOnly Property DBUser_SimpleList As Silos.DBUser_SimpleList.API
        Get
            If _dBUser_SimpleList Is Nothing Then
                _dBUser_SimpleList = New Silos.DBUser_SimpleList.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_SimpleList_IsInstantiated = True
            Return _dBUser_SimpleList
        End Get
    End Property

    ''' <summary>
    ''' False until DBUser_SimpleList is read.
    ''' </summary>
    Public ReadOnly Property DBUser_SimpleList_IsInstantiated As Boolean
        Get
            Return _dBUser_SimpleList_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Built on first read with the application credentials.
    ''' </summary>
    Public ReadOnly Property DBUser_SqlLoginAgentPassword As Silos.DBUser_SqlLoginAgentPassword.API
        Get
            If _dBUser_SqlLoginAgentPassword Is Nothing Then
                _dBUser_SqlLoginAgentPassword = New Silos.DBUser_SqlLoginAgentPassword.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_SqlLoginAgentPassword_IsInstantiated = True
            Return _dBUser_SqlLoginAgentPassword
        End Get
    End Property

    ''' <summary>
    ''' Does not create DBUser_SqlLoginAgentPassword.
    ''' </summary>
    Public ReadOnly Property DBUser_SqlLoginAgentPassword_IsInstantiated As Boolean
        Get
            Return _dBUser_SqlLoginAgentPassword_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Same create-once rule.
    ''' </summary>
    Public ReadOnly Property DBUser_SQLServerList As Silos.DBUser_SQLServerList.API
        Get
            If _dBUser_SQLServerList Is Nothing Then
                _dBUser_SQLServerList = New Silos.DBUser_SQLServerList.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_SQLServerList_IsInstantiated = True
            Return _dBUser_SQLServerList
        End Get
    End Property

    ''' <summary>
    ''' True once DBUser_SQLServerList has returned an instance.
    ''' </summary>
    Public ReadOnly Property DBUser_SQLServerList_IsInstantiated As Boolean
        Get
            Return _dBUser_SQLServerList_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Created lazily. A throwing constructor leaves the field Nothing.
    ''' </summary>
    Public ReadOnly Property DBUser_TwoFactorAccessCode As Silos.DBUser_TwoFactorAccessCode.API
        Get
            If _dBUser_TwoFactorAccessCode Is Nothing Then
                _dBUser_TwoFactorAccessCode = New Silos.DBUser_TwoFactorAccessCode.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_TwoFactorAccessCode_IsInstantiated = True
            Return _dBUser_TwoFactorAccessCode
        End Get
    End Property

    ''' <summary>
    ''' Reading this does not build DBUser_TwoFactorAccessCode.
    ''' </summary>
    Public ReadOnly Property DBUser_TwoFactorAccessCode_IsInstantiated As Boolean
        Get
            Return _dBUser_TwoFactorAccessCode_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' One cached instance, built while the field is Nothing.
    ''' </summary>
    Public ReadOnly Property DBUser_TwoFactorAccessCodeRequest As Silos.DBUser_TwoFactorAccessCodeRequest.API
        Get
            If _dBUser_TwoFactorAccessCodeRequest Is Nothing Then
                _dBUser_TwoFactorAccessCodeRequest = New Silos.DBUser_TwoFactorAccessCodeRequest.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_TwoFactorAccessCodeRequest_IsInstantiated = True
            Return _dBUser_TwoFactorAccessCodeRequest
        End Get
    End Property

    ''' <summary>
    ''' Side-effect free flag.
    ''' </summary>
    Public ReadOnly Property DBUser_TwoFactorAccessCodeRequest_IsInstantiated As Boolean
        Get
            Return _dBUser_TwoFactorAccessCodeRequest_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Lazy creation, then reuse of the same instance.
    ''' </summary>
    Public ReadOnly Property DBUser_TwoFactorAuthenticatorEmailSent As Silos.DBUser_TwoFactorAuthenticatorEmailSent.API
        Get
            If _dBUser_TwoFactorAuthenticatorEmailSent Is Nothing Then
                _dBUser_TwoFactorAuthenticatorEmailSent = New Silos.DBUser_TwoFactorAuthenticatorEmailSent.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_TwoFactorAuthenticatorEmailSent_IsInstantiated = True
            Return _dBUser_TwoFactorAuthenticatorEmailSent
        End Get
    End Property

    ''' <summary>
    ''' False until DBUser_TwoFactorAuthenticatorEmailSent is read.
    ''' </summary>
    Public ReadOnly Property DBUser_TwoFactorAuthenticatorEmailSent_IsInstantiated As Boolean
        Get
            Return _dBUser_TwoFactorAuthenticatorEmailSent_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Same create-once, flag, return order.
    ''' </summary>
    Public ReadOnly Property DBUser_TwoFactorAuthenticatorRequest As Silos.DBUser_TwoFactorAuthenticatorRequest.API
        Get
            If _dBUser_TwoFactorAuthenticatorRequest Is Nothing Then
                _dBUser_TwoFactorAuthenticatorRequest = New Silos.DBUser_TwoFactorAuthenticatorRequest.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_TwoFactorAuthenticatorRequest_IsInstantiated = True
            Return _dBUser_TwoFactorAuthenticatorRequest
        End Get
    End Property

    ''' <summary>
    ''' Does not trigger creation.
    ''' </summary>
    Public ReadOnly Property DBUser_TwoFactorAuthenticatorRequest_IsInstantiated As Boolean
        Get
            Return _dBUser_TwoFactorAuthenticatorRequest_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Built on first read with the application credentials.
    ''' </summary>
    Public ReadOnly Property DBUser_Unauthorised As Silos.DBUser_Unauthorised.API
        Get
            If _dBUser_Unauthorised Is Nothing Then
                _dBUser_Unauthorised = New Silos.DBUser_Unauthorised.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_Unauthorised_IsInstantiated = True
            Return _dBUser_Unauthorised
        End Get
    End Property

    ''' <summary>
    ''' True once DBUser_Unauthorised has returned an instance.
    ''' </summary>
    Public ReadOnly Property DBUser_Unauthorised_IsInstantiated As Boolean
        Get
            Return _dBUser_Unauthorised_IsInstantiated
        End Get
    End Property


    ''' <summary>
    ''' Created lazily and reused on every later read.
    ''' </summary>
    Public ReadOnly Property DBUser_ValidateCode As Silos.DBUser_ValidateCode.API
        Get
            If _dBUser_ValidateCode Is Nothing Then
                _dBUser_ValidateCode = New Silos.DBUser_ValidateCode.API(DBConnection.AppDbCredentials)
            End If
            _dBUser_ValidateCode_IsInstantiated = True
            Return _dBUser_ValidateCode
        End Get
    End Property

    ''' <summary>
    ''' Reading this does not build DBUser_ValidateCode.
    ''' </summary>
    Public ReadOnly Property DBUser_ValidateCode_IsInstantiated As Boolean
        Get
            Return _dBUser_ValidateCode_IsInstantiated
        End Get
    End Property


    Public ReadOnly Property DBUser_Verified_IsInstantiated As Boolean
        Get
            Return _dBUser_Verified_IsInstantiated
        End Get
    End Property


#End Region

#End Region

#End Region 'Method Instancing

#Region "Clear Data"



#End Region

#Region "Add Item to Collection"


#End Region



#Region "Adapters"
	
	''' <summary>
	''' Each adapter below follows one shape: a ReadOnly property that builds its API on first read,
	''' a private backing field, a private flag, and a public _IsInstantiated property that returns
	''' the flag. Reading the adapter property creates the helper; reading the flag does not.
	''' </summary>
	Public ReadOnly Property DBUser_Verified As DBUser_Verified.API
		Get
			' The field, not the flag, decides whether to construct. Each AppDBService instance
			' builds at most one of this helper per successful first read and returns that same
			' object on every later read.
			If _dBUser_Verified Is Nothing Then
				' DBConnection.AppDbCredentials is read only here, on the first read of this
				' property. Later reads return the cached helper without passing credentials
				' again, so a change to AppDbCredentials after that point does not reach this
				' helper.
				_dBUser_Verified = New DBUser_Verified.API(DBConnection.AppDbCredentials)
			End If

			' The flag is set on every read, not only on the read that creates the helper, so it
			' is True from the first successful read onward. If the constructor above throws, this
			' line is not reached. The field then stays Nothing and the flag stays False, and the
			' next read tries to construct again.
			_dBUser_Verified_IsInstantiated = True
			Return _dBUser_Verified
		End Get
	End Property
	''' <summary>
	''' Reading this creates nothing, so a caller can learn whether DBUser_VerifyEmailSent was ever
	''' opened without opening it as a side effect.
	''' </summary>
	Public ReadOnly Property DBUser_VerifyEmailSent_IsInstantiated As Boolean
		Get
			Return _dBUser_VerifyEmailSent_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DBUser_VerifyEmailSent As DBUser_VerifyEmailSent.API
		Get
			If _dBUser_VerifyEmailSent Is Nothing Then
				_dBUser_VerifyEmailSent = New DBUser_VerifyEmailSent.API(DBConnection.AppDbCredentials)
			End If

			' The flag is set after construction, not before, so a constructor that throws cannot
			' leave the flag True beside a field that is still Nothing.
			_dBUser_VerifyEmailSent_IsInstantiated = True
			Return _dBUser_VerifyEmailSent
		End Get
	End Property
	Public ReadOnly Property DBUser_VerifyRequest_IsInstantiated As Boolean
		Get
			Return _dBUser_VerifyRequest_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DBUser_VerifyRequest As DBUser_VerifyRequest.API
		Get
			If _dBUser_VerifyRequest Is Nothing Then
				_dBUser_VerifyRequest = New DBUser_VerifyRequest.API(DBConnection.AppDbCredentials)
			End If

			_dBUser_VerifyRequest_IsInstantiated = True
			Return _dBUser_VerifyRequest
		End Get
	End Property
	''' <summary>
	''' Reports without side effects; unlike DBUserPassword, it never constructs the password
	''' helper.
	''' </summary>
	Public ReadOnly Property DBUserPassword_IsInstantiated As Boolean
		Get
			Return _dBUserPassword_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DBUserPassword As DBUserPassword.API
		Get
			If _dBUserPassword Is Nothing Then
				_dBUserPassword = New DBUserPassword.API(DBConnection.AppDbCredentials)
			End If

			_dBUserPassword_IsInstantiated = True
			Return _dBUserPassword
		End Get
	End Property
	Public ReadOnly Property DBUserPassword_IsCurrent_IsInstantiated As Boolean
		Get
			Return _dBUserPassword_IsCurrent_IsInstantiated
		End Get
	End Property
	''' <summary>
	''' Built independently of DBUserPassword: reading one does not create the other or set the
	''' other's flag.
	''' </summary>
	Public ReadOnly Property DBUserPassword_IsCurrent As DBUserPassword_IsCurrent.API
		Get
			If _dBUserPassword_IsCurrent Is Nothing Then
				_dBUserPassword_IsCurrent = New DBUserPassword_IsCurrent.API(DBConnection.AppDbCredentials)
			End If

			_dBUserPassword_IsCurrent_IsInstantiated = True
			Return _dBUserPassword_IsCurrent
		End Get
	End Property
	''' <summary>
	''' True only after DBUserPermission itself has been read; reading any role adapter leaves it
	''' False.
	''' </summary>
	Public ReadOnly Property DBUserPermission_IsInstantiated As Boolean
		Get
			Return _dBUserPermission_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DBUserPermission As DBUserPermission.API
		Get
			If _dBUserPermission Is Nothing Then
				_dBUserPermission = New DBUserPermission.API(DBConnection.AppDbCredentials)
			End If

			_dBUserPermission_IsInstantiated = True
			Return _dBUserPermission
		End Get
	End Property
	''' <summary>
	''' Each role adapter has its own flag. A True here says nothing about DBUserRole_SimpleList or
	''' the role security adapters.
	''' </summary>
	Public ReadOnly Property DBUserRole_IsInstantiated As Boolean
		Get
			Return _dBUserRole_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DBUserRole As DBUserRole.API
		Get
			If _dBUserRole Is Nothing Then
				_dBUserRole = New DBUserRole.API(DBConnection.AppDbCredentials)
			End If

			_dBUserRole_IsInstantiated = True
			Return _dBUserRole
		End Get
	End Property
	Public ReadOnly Property DBUserRole_InvalidSQLRole_IsInstantiated As Boolean
		Get
			Return _dBUserRole_InvalidSQLRole_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DBUserRole_InvalidSQLRole As DBUserRole_InvalidSQLRole.API
		Get
			If _dBUserRole_InvalidSQLRole Is Nothing Then
				_dBUserRole_InvalidSQLRole = New DBUserRole_InvalidSQLRole.API(DBConnection.AppDbCredentials)
			End If

			_dBUserRole_InvalidSQLRole_IsInstantiated = True
			Return _dBUserRole_InvalidSQLRole
		End Get
	End Property
	Public ReadOnly Property DBUserRole_MissingSQLRole_IsInstantiated As Boolean
		Get
			Return _dBUserRole_MissingSQLRole_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DBUserRole_MissingSQLRole As DBUserRole_MissingSQLRole.API
		Get
			If _dBUserRole_MissingSQLRole Is Nothing Then
				_dBUserRole_MissingSQLRole = New DBUserRole_MissingSQLRole.API(DBConnection.AppDbCredentials)
			End If

			_dBUserRole_MissingSQLRole_IsInstantiated = True
			Return _dBUserRole_MissingSQLRole
		End Get
	End Property
	Public ReadOnly Property DBUserRole_SimpleList_IsInstantiated As Boolean
		Get
			Return _dBUserRole_SimpleList_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DBUserRole_SimpleList As DBUserRole_SimpleList.API
		Get
			If _dBUserRole_SimpleList Is Nothing Then
				_dBUserRole_SimpleList = New DBUserRole_SimpleList.API(DBConnection.AppDbCredentials)
			End If

			_dBUserRole_SimpleList_IsInstantiated = True
			Return _dBUserRole_SimpleList
		End Get
	End Property
	''' <summary>
	''' Reports whether DBUserRoleSecurity was read. Its _IsFullAccess, _List and _Refresh adapters
	''' are tracked separately below.
	''' </summary>
	Public ReadOnly Property DBUserRoleSecurity_IsInstantiated As Boolean
		Get
			Return _dBUserRoleSecurity_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DBUserRoleSecurity As DBUserRoleSecurity.API
		Get
			If _dBUserRoleSecurity Is Nothing Then
				_dBUserRoleSecurity = New DBUserRoleSecurity.API(DBConnection.AppDbCredentials)
			End If

			_dBUserRoleSecurity_IsInstantiated = True
			Return _dBUserRoleSecurity
		End Get
	End Property
	Public ReadOnly Property DBUserRoleSecurity_IsFullAccess_IsInstantiated As Boolean
		Get
			Return _dBUserRoleSecurity_IsFullAccess_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DBUserRoleSecurity_IsFullAccess As DBUserRoleSecurity_IsFullAccess.API
		Get
			If _dBUserRoleSecurity_IsFullAccess Is Nothing Then
				_dBUserRoleSecurity_IsFullAccess = New DBUserRoleSecurity_IsFullAccess.API(DBConnection.AppDbCredentials)
			End If

			_dBUserRoleSecurity_IsFullAccess_IsInstantiated = True
			Return _dBUserRoleSecurity_IsFullAccess
		End Get
	End Property
	Public ReadOnly Property DBUserRoleSecurity_List_IsInstantiated As Boolean
		Get
			Return _dBUserRoleSecurity_List_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DBUserRoleSecurity_List As DBUserRoleSecurity_List.API
		Get
			If _dBUserRoleSecurity_List Is Nothing Then
				_dBUserRoleSecurity_List = New DBUserRoleSecurity_List.API(DBConnection.AppDbCredentials)
			End If

			_dBUserRoleSecurity_List_IsInstantiated = True
			Return _dBUserRoleSecurity_List
		End Get
	End Property
	Public ReadOnly Property DBUserRoleSecurity_Refresh_IsInstantiated As Boolean
		Get
			Return _dBUserRoleSecurity_Refresh_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DBUserRoleSecurity_Refresh As DBUserRoleSecurity_Refresh.API
		Get
			If _dBUserRoleSecurity_Refresh Is Nothing Then
				_dBUserRoleSecurity_Refresh = New DBUserRoleSecurity_Refresh.API(DBConnection.AppDbCredentials)
			End If

			_dBUserRoleSecurity_Refresh_IsInstantiated = True
			Return _dBUserRoleSecurity_Refresh
		End Get
	End Property
	''' <summary>
	''' Reading this creates nothing; DBWebCacheExpiry is constructed only by reading the adapter
	''' property below.
	''' </summary>
	Public ReadOnly Property DBWebCacheExpiry_IsInstantiated As Boolean
		Get
			Return _dBWebCacheExpiry_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DBWebCacheExpiry As DBWebCacheExpiry.API
		Get
			If _dBWebCacheExpiry Is Nothing Then
				_dBWebCacheExpiry = New DBWebCacheExpiry.API(DBConnection.AppDbCredentials)
			End If

			_dBWebCacheExpiry_IsInstantiated = True
			Return _dBWebCacheExpiry
		End Get
	End Property
	''' <summary>
	''' DebitCreditInvoiceLineType and its _List, _SimpleList and _SortOrder adapters each hold
	''' their own helper and flag, so this reflects only the base adapter.
	''' </summary>
	Public ReadOnly Property DebitCreditInvoiceLineType_IsInstantiated As Boolean
		Get
			Return _debitCreditInvoiceLineType_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DebitCreditInvoiceLineType As DebitCreditInvoiceLineType.API
		Get
			If _debitCreditInvoiceLineType Is Nothing Then
				_debitCreditInvoiceLineType = New DebitCreditInvoiceLineType.API(DBConnection.AppDbCredentials)
			End If

			_debitCreditInvoiceLineType_IsInstantiated = True
			Return _debitCreditInvoiceLineType
		End Get
	End Property
	Public ReadOnly Property DebitCreditInvoiceLineType_List_IsInstantiated As Boolean
		Get
			Return _debitCreditInvoiceLineType_List_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DebitCreditInvoiceLineType_List As DebitCreditInvoiceLineType_List.API
		Get
			If _debitCreditInvoiceLineType_List Is Nothing Then
				_debitCreditInvoiceLineType_List = New DebitCreditInvoiceLineType_List.API(DBConnection.AppDbCredentials)
			End If

			_debitCreditInvoiceLineType_List_IsInstantiated = True
			Return _debitCreditInvoiceLineType_List
		End Get
	End Property
	Public ReadOnly Property DebitCreditInvoiceLineType_SimpleList_IsInstantiated As Boolean
		Get
			Return _debitCreditInvoiceLineType_SimpleList_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DebitCreditInvoiceLineType_SimpleList As DebitCreditInvoiceLineType_SimpleList.API
		Get
			If _debitCreditInvoiceLineType_SimpleList Is Nothing Then
				_debitCreditInvoiceLineType_SimpleList = New DebitCreditInvoiceLineType_SimpleList.API(DBConnection.AppDbCredentials)
			End If

			_debitCreditInvoiceLineType_SimpleList_IsInstantiated = True
			Return _debitCreditInvoiceLineType_SimpleList
		End Get
	End Property
	Public ReadOnly Property DebitCreditInvoiceLineType_SortOrder_IsInstantiated As Boolean
		Get
			Return _debitCreditInvoiceLineType_SortOrder_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DebitCreditInvoiceLineType_SortOrder As DebitCreditInvoiceLineType_SortOrder.API
		Get
			If _debitCreditInvoiceLineType_SortOrder Is Nothing Then
				_debitCreditInvoiceLineType_SortOrder = New DebitCreditInvoiceLineType_SortOrder.API(DBConnection.AppDbCredentials)
			End If

			_debitCreditInvoiceLineType_SortOrder_IsInstantiated = True
			Return _debitCreditInvoiceLineType_SortOrder
		End Get
	End Property
	''' <summary>
	''' True only after DestructionApproval_Commit has been read; the import adapters below keep
	''' separate flags.
	''' </summary>
	Public ReadOnly Property DestructionApproval_Commit_IsInstantiated As Boolean
		Get
			Return _destructionApproval_Commit_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DestructionApproval_Commit As DestructionApproval_Commit.API
		Get
			If _destructionApproval_Commit Is Nothing Then
				_destructionApproval_Commit = New DestructionApproval_Commit.API(DBConnection.AppDbCredentials)
			End If

			_destructionApproval_Commit_IsInstantiated = True
			Return _destructionApproval_Commit
		End Get
	End Property
	Public ReadOnly Property DestructionApproval_InvalidImport_IsInstantiated As Boolean
		Get
			Return _destructionApproval_InvalidImport_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DestructionApproval_InvalidImport As DestructionApproval_InvalidImport.API
		Get
			If _destructionApproval_InvalidImport Is Nothing Then
				_destructionApproval_InvalidImport = New DestructionApproval_InvalidImport.API(DBConnection.AppDbCredentials)
			End If

			_destructionApproval_InvalidImport_IsInstantiated = True
			Return _destructionApproval_InvalidImport
		End Get
	End Property
	Public ReadOnly Property DestructionApproval_ValidImport_IsInstantiated As Boolean
		Get
			Return _destructionApproval_ValidImport_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DestructionApproval_ValidImport As DestructionApproval_ValidImport.API
		Get
			If _destructionApproval_ValidImport Is Nothing Then
				_destructionApproval_ValidImport = New DestructionApproval_ValidImport.API(DBConnection.AppDbCredentials)
			End If

			_destructionApproval_ValidImport_IsInstantiated = True
			Return _destructionApproval_ValidImport
		End Get
	End Property
	''' <summary>
	''' The DestructionApprovalImport adapters are distinct from the DestructionApproval adapters
	''' above; each pair of field and flag changes only through its own getter.
	''' </summary>
	Public ReadOnly Property DestructionApprovalImport_Delete_IsInstantiated As Boolean
		Get
			Return _destructionApprovalImport_Delete_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DestructionApprovalImport_Delete As DestructionApprovalImport_Delete.API
		Get
			If _destructionApprovalImport_Delete Is Nothing Then
				_destructionApprovalImport_Delete = New DestructionApprovalImport_Delete.API(DBConnection.AppDbCredentials)
			End If

			_destructionApprovalImport_Delete_IsInstantiated = True
			Return _destructionApprovalImport_Delete
		End Get
	End Property
	Public ReadOnly Property DestructionApprovalImport_DeleteInvalid_IsInstantiated As Boolean
		Get
			Return _destructionApprovalImport_DeleteInvalid_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DestructionApprovalImport_DeleteInvalid As DestructionApprovalImport_DeleteInvalid.API
		Get
			If _destructionApprovalImport_DeleteInvalid Is Nothing Then
				_destructionApprovalImport_DeleteInvalid = New DestructionApprovalImport_DeleteInvalid.API(DBConnection.AppDbCredentials)
			End If

			_destructionApprovalImport_DeleteInvalid_IsInstantiated = True
			Return _destructionApprovalImport_DeleteInvalid
		End Get
	End Property
	Public ReadOnly Property DestructionApprovalImport_Validate_IsInstantiated As Boolean
		Get
			Return _destructionApprovalImport_Validate_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DestructionApprovalImport_Validate As DestructionApprovalImport_Validate.API
		Get
			If _destructionApprovalImport_Validate Is Nothing Then
				_destructionApprovalImport_Validate = New DestructionApprovalImport_Validate.API(DBConnection.AppDbCredentials)
			End If

			_destructionApprovalImport_Validate_IsInstantiated = True
			Return _destructionApprovalImport_Validate
		End Get
	End Property
	''' <summary>
	''' Reports whether the base DestructionCertificate helper exists; the certificate adapters that
	''' follow are created and tracked one by one.
	''' </summary>
	Public ReadOnly Property DestructionCertificate_IsInstantiated As Boolean
		Get
			Return _destructionCertificate_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DestructionCertificate As DestructionCertificate.API
		Get
			If _destructionCertificate Is Nothing Then
				_destructionCertificate = New DestructionCertificate.API(DBConnection.AppDbCredentials)
			End If

			_destructionCertificate_IsInstantiated = True
			Return _destructionCertificate
		End Get
	End Property
	Public ReadOnly Property DestructionCertificate_AssetList_IsInstantiated As Boolean
		Get
			Return _destructionCertificate_AssetList_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DestructionCertificate_AssetList As DestructionCertificate_AssetList.API
		Get
			If _destructionCertificate_AssetList Is Nothing Then
				_destructionCertificate_AssetList = New DestructionCertificate_AssetList.API(DBConnection.AppDbCredentials)
			End If

			_destructionCertificate_AssetList_IsInstantiated = True
			Return _destructionCertificate_AssetList
		End Get
	End Property
	Public ReadOnly Property DestructionCertificate_FileRef_IsInstantiated As Boolean
		Get
			Return _destructionCertificate_FileRef_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DestructionCertificate_FileRef As DestructionCertificate_FileRef.API
		Get
			If _destructionCertificate_FileRef Is Nothing Then
				_destructionCertificate_FileRef = New DestructionCertificate_FileRef.API(DBConnection.AppDbCredentials)
			End If

			_destructionCertificate_FileRef_IsInstantiated = True
			Return _destructionCertificate_FileRef
		End Get
	End Property
	Public ReadOnly Property DestructionCertificate_Generate_IsInstantiated As Boolean
		Get
			Return _destructionCertificate_Generate_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DestructionCertificate_Generate As DestructionCertificate_Generate.API
		Get
			If _destructionCertificate_Generate Is Nothing Then
				_destructionCertificate_Generate = New DestructionCertificate_Generate.API(DBConnection.AppDbCredentials)
			End If

			_destructionCertificate_Generate_IsInstantiated = True
			Return _destructionCertificate_Generate
		End Get
	End Property
	Public ReadOnly Property DestructionCertificate_List_IsInstantiated As Boolean
		Get
			Return _destructionCertificate_List_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DestructionCertificate_List As DestructionCertificate_List.API
		Get
			If _destructionCertificate_List Is Nothing Then
				_destructionCertificate_List = New DestructionCertificate_List.API(DBConnection.AppDbCredentials)
			End If

			_destructionCertificate_List_IsInstantiated = True
			Return _destructionCertificate_List
		End Get
	End Property
	Public ReadOnly Property DestructionCertificate_Sign_IsInstantiated As Boolean
		Get
			Return _destructionCertificate_Sign_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DestructionCertificate_Sign As DestructionCertificate_Sign.API
		Get
			If _destructionCertificate_Sign Is Nothing Then
				_destructionCertificate_Sign = New DestructionCertificate_Sign.API(DBConnection.AppDbCredentials)
			End If

			_destructionCertificate_Sign_IsInstantiated = True
			Return _destructionCertificate_Sign
		End Get
	End Property
	Public ReadOnly Property DestructionCertificate_WebList_IsInstantiated As Boolean
		Get
			Return _destructionCertificate_WebList_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DestructionCertificate_WebList As DestructionCertificate_WebList.API
		Get
			If _destructionCertificate_WebList Is Nothing Then
				_destructionCertificate_WebList = New DestructionCertificate_WebList.API(DBConnection.AppDbCredentials)
			End If

			_destructionCertificate_WebList_IsInstantiated = True
			Return _destructionCertificate_WebList
		End Get
	End Property
	''' <summary>
	''' Reading this does not create DestructionCertificateStatus.
	''' </summary>
	Public ReadOnly Property DestructionCertificateStatus_IsInstantiated As Boolean
		Get
			Return _destructionCertificateStatus_IsInstantiated
		End Get
	End Property
	Public ReadOnly Property DestructionCertificateStatus As DestructionCertificateStatus.API
		Get
			If _destructionCertificateStatus Is Nothing Then
				_destructionCertificateStatus = New DestructionCertificateStatus.API(DBConnection.AppDbCredentials)
			End If

			_destructionCertificateStatus_IsInstantiated = True
			Return _destructionCertificateStatus
		End Get
	End Property

    ''' <summary>
    ''' Reading this does not create DestructionPermit; only reading the adapter property below
    ''' does.
    ''' </summary>
    Public ReadOnly Property DestructionPermit_IsInstantiated As Boolean
        Get
            Return _destructionPermit_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DestructionPermit As DestructionPermit.API
        Get
            If _destructionPermit Is Nothing Then
                _destructionPermit = New DestructionPermit.API(DBConnection.AppDbCredentials)
            End If

            _destructionPermit_IsInstantiated = True
            Return _destructionPermit
        End Get
    End Property
    ''' <summary>
    ''' Reports without side effects; DispatchApprovedStatus is built only by its own getter.
    ''' </summary>
    Public ReadOnly Property DispatchApprovedStatus_IsInstantiated As Boolean
        Get
            Return _dispatchApprovedStatus_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DispatchApprovedStatus As DispatchApprovedStatus.API
        Get
            If _dispatchApprovedStatus Is Nothing Then
                _dispatchApprovedStatus = New DispatchApprovedStatus.API(DBConnection.AppDbCredentials)
            End If

            _dispatchApprovedStatus_IsInstantiated = True
            Return _dispatchApprovedStatus
        End Get
    End Property
    ''' <summary>
    ''' Tracks only DispatchLoad. DispatchLoad_Cancel, _Dispatch, _List and _SimpleList each set
    ''' their own flag when read.
    ''' </summary>
    Public ReadOnly Property DispatchLoad_IsInstantiated As Boolean
        Get
            Return _dispatchLoad_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DispatchLoad As DispatchLoad.API
        Get
            If _dispatchLoad Is Nothing Then
                _dispatchLoad = New DispatchLoad.API(DBConnection.AppDbCredentials)
            End If

            _dispatchLoad_IsInstantiated = True
            Return _dispatchLoad
        End Get
    End Property
    Public ReadOnly Property DispatchLoad_Cancel_IsInstantiated As Boolean
        Get
            Return _dispatchLoad_Cancel_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DispatchLoad_Cancel As DispatchLoad_Cancel.API
        Get
            If _dispatchLoad_Cancel Is Nothing Then
                _dispatchLoad_Cancel = New DispatchLoad_Cancel.API(DBConnection.AppDbCredentials)
            End If

            _dispatchLoad_Cancel_IsInstantiated = True
            Return _dispatchLoad_Cancel
        End Get
    End Property
    Public ReadOnly Property DispatchLoad_Dispatch_IsInstantiated As Boolean
        Get
            Return _dispatchLoad_Dispatch_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DispatchLoad_Dispatch As DispatchLoad_Dispatch.API
        Get
            If _dispatchLoad_Dispatch Is Nothing Then
                _dispatchLoad_Dispatch = New DispatchLoad_Dispatch.API(DBConnection.AppDbCredentials)
            End If

            _dispatchLoad_Dispatch_IsInstantiated = True
            Return _dispatchLoad_Dispatch
        End Get
    End Property
    Public ReadOnly Property DispatchLoad_List_IsInstantiated As Boolean
        Get
            Return _dispatchLoad_List_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DispatchLoad_List As DispatchLoad_List.API
        Get
            If _dispatchLoad_List Is Nothing Then
                _dispatchLoad_List = New DispatchLoad_List.API(DBConnection.AppDbCredentials)
            End If

            _dispatchLoad_List_IsInstantiated = True
            Return _dispatchLoad_List
        End Get
    End Property
    Public ReadOnly Property DispatchLoad_SimpleList_IsInstantiated As Boolean
        Get
            Return _dispatchLoad_SimpleList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DispatchLoad_SimpleList As DispatchLoad_SimpleList.API
        Get
            If _dispatchLoad_SimpleList Is Nothing Then
                _dispatchLoad_SimpleList = New DispatchLoad_SimpleList.API(DBConnection.AppDbCredentials)
            End If

            _dispatchLoad_SimpleList_IsInstantiated = True
            Return _dispatchLoad_SimpleList
        End Get
    End Property
    ''' <summary>
    ''' DispatchLoadOrder has its own helper and flag, separate from both DispatchLoad and
    ''' DispatchOrder.
    ''' </summary>
    Public ReadOnly Property DispatchLoadOrder_IsInstantiated As Boolean
        Get
            Return _dispatchLoadOrder_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DispatchLoadOrder As DispatchLoadOrder.API
        Get
            If _dispatchLoadOrder Is Nothing Then
                _dispatchLoadOrder = New DispatchLoadOrder.API(DBConnection.AppDbCredentials)
            End If

            _dispatchLoadOrder_IsInstantiated = True
            Return _dispatchLoadOrder
        End Get
    End Property
    ''' <summary>
    ''' Reading this does not create DispatchLoadStatus.
    ''' </summary>
    Public ReadOnly Property DispatchLoadStatus_IsInstantiated As Boolean
        Get
            Return _dispatchLoadStatus_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DispatchLoadStatus As DispatchLoadStatus.API
        Get
            If _dispatchLoadStatus Is Nothing Then
                _dispatchLoadStatus = New DispatchLoadStatus.API(DBConnection.AppDbCredentials)
            End If

            _dispatchLoadStatus_IsInstantiated = True
            Return _dispatchLoadStatus
        End Get
    End Property
    ''' <summary>
    ''' For example, reading DispatchOrder three times constructs one DispatchOrder.API and leaves
    ''' this flag True. Reading only this flag constructs none, and the flag stays False.
    ''' </summary>
    Public ReadOnly Property DispatchOrder_IsInstantiated As Boolean
        Get
            Return _dispatchOrder_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Every read after the first returns the same DispatchOrder.API, so state held inside that
    ''' helper is shared by all callers of this service instance.
    ''' </summary>
    Public ReadOnly Property DispatchOrder As DispatchOrder.API
        Get
            If _dispatchOrder Is Nothing Then
                _dispatchOrder = New DispatchOrder.API(DBConnection.AppDbCredentials)
            End If

            _dispatchOrder_IsInstantiated = True
            Return _dispatchOrder
        End Get
    End Property
    Public ReadOnly Property DispatchOrder_AvailableToProcess_IsInstantiated As Boolean
        Get
            Return _dispatchOrder_AvailableToProcess_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DispatchOrder_AvailableToProcess As DispatchOrder_AvailableToProcess.API
        Get
            If _dispatchOrder_AvailableToProcess Is Nothing Then
                _dispatchOrder_AvailableToProcess = New DispatchOrder_AvailableToProcess.API(DBConnection.AppDbCredentials)
            End If

            _dispatchOrder_AvailableToProcess_IsInstantiated = True
            Return _dispatchOrder_AvailableToProcess
        End Get
    End Property
    ''' <summary>
    ''' True only after DispatchOrder_ByDispatchLoadID has been read; reading DispatchLoad or
    ''' DispatchOrder does not set it.
    ''' </summary>
    Public ReadOnly Property DispatchOrder_ByDispatchLoadID_IsInstantiated As Boolean
        Get
            Return _dispatchOrder_ByDispatchLoadID_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DispatchOrder_ByDispatchLoadID As DispatchOrder_ByDispatchLoadID.API
        Get
            If _dispatchOrder_ByDispatchLoadID Is Nothing Then
                _dispatchOrder_ByDispatchLoadID = New DispatchOrder_ByDispatchLoadID.API(DBConnection.AppDbCredentials)
            End If

            _dispatchOrder_ByDispatchLoadID_IsInstantiated = True
            Return _dispatchOrder_ByDispatchLoadID
        End Get
    End Property
    ''' <summary>
    ''' Reports without side effects; DispatchOrder_CalcTotals is built only by its own getter.
    ''' </summary>
    Public ReadOnly Property DispatchOrder_CalcTotals_IsInstantiated As Boolean
        Get
            Return _dispatchOrder_CalcTotals_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DispatchOrder_CalcTotals As DispatchOrder_CalcTotals.API
        Get
            If _dispatchOrder_CalcTotals Is Nothing Then
                _dispatchOrder_CalcTotals = New DispatchOrder_CalcTotals.API(DBConnection.AppDbCredentials)
            End If

            _dispatchOrder_CalcTotals_IsInstantiated = True
            Return _dispatchOrder_CalcTotals
        End Get
    End Property
    Public ReadOnly Property DispatchOrder_Cancel_IsInstantiated As Boolean
        Get
            Return _dispatchOrder_Cancel_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DispatchOrder_Cancel As DispatchOrder_Cancel.API
        Get
            If _dispatchOrder_Cancel Is Nothing Then
                _dispatchOrder_Cancel = New DispatchOrder_Cancel.API(DBConnection.AppDbCredentials)
            End If

            _dispatchOrder_Cancel_IsInstantiated = True
            Return _dispatchOrder_Cancel
        End Get
    End Property
    Public ReadOnly Property DispatchOrder_Complete_IsInstantiated As Boolean
        Get
            Return _dispatchOrder_Complete_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DispatchOrder_Complete As DispatchOrder_Complete.API
        Get
            If _dispatchOrder_Complete Is Nothing Then
                _dispatchOrder_Complete = New DispatchOrder_Complete.API(DBConnection.AppDbCredentials)
            End If

            _dispatchOrder_Complete_IsInstantiated = True
            Return _dispatchOrder_Complete
        End Get
    End Property
    Public ReadOnly Property DispatchOrder_DispatchList_IsInstantiated As Boolean
        Get
            Return _dispatchOrder_DispatchList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DispatchOrder_DispatchList As DispatchOrder_DispatchList.API
        Get
            If _dispatchOrder_DispatchList Is Nothing Then
                _dispatchOrder_DispatchList = New DispatchOrder_DispatchList.API(DBConnection.AppDbCredentials)
            End If

            _dispatchOrder_DispatchList_IsInstantiated = True
            Return _dispatchOrder_DispatchList
        End Get
    End Property
    ''' <summary>
    ''' Reading this does not create DispatchOrder_InvalidImport.
    ''' </summary>
    Public ReadOnly Property DispatchOrder_InvalidImport_IsInstantiated As Boolean
        Get
            Return _dispatchOrder_InvalidImport_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DispatchOrder_InvalidImport As DispatchOrder_InvalidImport.API
        Get
            If _dispatchOrder_InvalidImport Is Nothing Then
                _dispatchOrder_InvalidImport = New DispatchOrder_InvalidImport.API(DBConnection.AppDbCredentials)
            End If

            _dispatchOrder_InvalidImport_IsInstantiated = True
            Return _dispatchOrder_InvalidImport
        End Get
    End Property
    Public ReadOnly Property DispatchOrder_IsUpdated_IsInstantiated As Boolean
        Get
            Return _dispatchOrder_IsUpdated_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DispatchOrder_IsUpdated As DispatchOrder_IsUpdated.API
        Get
            If _dispatchOrder_IsUpdated Is Nothing Then
                _dispatchOrder_IsUpdated = New DispatchOrder_IsUpdated.API(DBConnection.AppDbCredentials)
            End If

            _dispatchOrder_IsUpdated_IsInstantiated = True
            Return _dispatchOrder_IsUpdated
        End Get
    End Property
    Public ReadOnly Property DispatchOrder_List_IsInstantiated As Boolean
        Get
            Return _dispatchOrder_List_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DispatchOrder_List As DispatchOrder_List.API
        Get
            If _dispatchOrder_List Is Nothing Then
                _dispatchOrder_List = New DispatchOrder_List.API(DBConnection.AppDbCredentials)
            End If

            _dispatchOrder_List_IsInstantiated = True
            Return _dispatchOrder_List
        End Get
    End Property
    Public ReadOnly Property DispatchOrder_SimpleList_IsInstantiated As Boolean
        Get
            Return _dispatchOrder_SimpleList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property DispatchOrder_SimpleList As DispatchOrder_SimpleList.API
        Get
            If _dispatchOrder_SimpleList Is Nothing Then
                _dispatchOrder_SimpleList = New DispatchOrder_SimpleList.API(DBConnection.AppDbCredentials)
            End If

            _dispatchOrder_SimpleList_IsInstantiated = True
            Return _dispatchOrder_SimpleList
        End Get
    End Property
    ''' <summary>
    ''' Reports only; reading this property creates nothing.
    ''' </summary>
    Public ReadOnly Property DispatchOrder_StockCageValidate_IsInstantiated As Boolean
        Get
            Return _dispatchOrder_StockCageValidate_IsInstantiated
        End Get
    End Property
#End Region



#Region " Silo Classes "

    ''' <summary>
    ''' Lazy accessor for the DispatchOrder_StockCageValidate API. Every read returns the same
    ''' instance for the lifetime of this AppDBService, so any state that object holds is shared
    ''' by all callers of this service object.
    ''' </summary>
    Public ReadOnly Property DispatchOrder_StockCageValidate() As DispatchOrder_StockCageValidate.API
        Get
            ' The constructor runs only on a read that finds the field Nothing. Later reads
            ' skip it and reuse the cached object.
            If _dispatchOrder_StockCageValidate Is Nothing Then
                ' DBConnection.AppDbCredentials is read here once, at creation. A credential
                ' value that changes after the first read does not reach the cached instance.
                _dispatchOrder_StockCageValidate = New DispatchOrder_StockCageValidate.API(DBConnection.AppDbCredentials)
            End If

            ' The flag is set on every read, and only after creation has succeeded. If the
            ' constructor throws, the flag stays False and the field stays Nothing, so the
            ' next read tries creation again.
            _dispatchOrder_StockCageValidate_IsInstantiated = True
            Return _dispatchOrder_StockCageValidate
        End Get
    End Property

    ''' <summary>
    ''' Reading this flag never creates the API object. It can be checked without opening an
    ''' access point as a side effect.
    ''' </summary>
    Public ReadOnly Property DispatchOrder_ValidImport_IsInstantiated() As Boolean
        Get
            Return _dispatchOrder_ValidImport_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern as the accessors above. The flag assignment comes after the Nothing
    ''' check, so a read that fails in the constructor leaves both the field and the flag unset.
    ''' </summary>
    Public ReadOnly Property DispatchOrder_ValidImport() As DispatchOrder_ValidImport.API
        Get
            ' Only the first read takes this branch. An instance created earlier is never
            ' replaced, even if the credentials have changed since.
            If _dispatchOrder_ValidImport Is Nothing Then
                _dispatchOrder_ValidImport = New DispatchOrder_ValidImport.API(DBConnection.AppDbCredentials)
            End If
            ' Within this file the flag is True exactly when the field holds an instance,
            ' because both are written only here and in this order.
            _dispatchOrder_ValidImport_IsInstantiated = True
            Return _dispatchOrder_ValidImport
        End Get
    End Property

    Public ReadOnly Property DispatchOrderAssetType_IsInstantiated() As Boolean
        Get
            Return _dispatchOrderAssetType_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Returns one shared DispatchOrderAssetType.API per service object. The credentials come
    ''' from DBConnection at first read only.
    ''' </summary>
    Public ReadOnly Property DispatchOrderAssetType() As DispatchOrderAssetType.API
        Get
            If _dispatchOrderAssetType Is Nothing Then
                _dispatchOrderAssetType = New DispatchOrderAssetType.API(DBConnection.AppDbCredentials)
            End If
            _dispatchOrderAssetType_IsInstantiated = True
            Return _dispatchOrderAssetType
        End Get
    End Property

    Public ReadOnly Property DispatchOrderAssetType_List_IsInstantiated() As Boolean
        Get
            Return _dispatchOrderAssetType_List_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Separate from DispatchOrderAssetType, with its own instance and flag. Reading one never
    ''' creates or flags the other.
    ''' </summary>
    Public ReadOnly Property DispatchOrderAssetType_List() As DispatchOrderAssetType_List.API
        Get
            If _dispatchOrderAssetType_List Is Nothing Then
                _dispatchOrderAssetType_List = New DispatchOrderAssetType_List.API(DBConnection.AppDbCredentials)
            End If
            _dispatchOrderAssetType_List_IsInstantiated = True
            Return _dispatchOrderAssetType_List
        End Get
    End Property

    Public ReadOnly Property DispatchOrderFile_IsInstantiated() As Boolean
        Get
            Return _dispatchOrderFile_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The first read creates the DispatchOrderFile API from the current AppDbCredentials.
    ''' Every later read returns that same object and sets the flag again, which has no further
    ''' effect.
    ''' </summary>
    Public ReadOnly Property DispatchOrderFile() As DispatchOrderFile.API
        Get
            If _dispatchOrderFile Is Nothing Then
                _dispatchOrderFile = New DispatchOrderFile.API(DBConnection.AppDbCredentials)
            End If
            _dispatchOrderFile_IsInstantiated = True
            Return _dispatchOrderFile
        End Get
    End Property

    Public ReadOnly Property DispatchOrderImport_Commit_IsInstantiated() As Boolean
        Get
            Return _dispatchOrderImport_Commit_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazy, cached accessor. Whether this instance exists says nothing about the Delete,
    ''' DeleteInvalid or Validate accessors, which are created independently.
    ''' </summary>
    Public ReadOnly Property DispatchOrderImport_Commit() As DispatchOrderImport_Commit.API
        Get
            If _dispatchOrderImport_Commit Is Nothing Then
                _dispatchOrderImport_Commit = New DispatchOrderImport_Commit.API(DBConnection.AppDbCredentials)
            End If
            _dispatchOrderImport_Commit_IsInstantiated = True
            Return _dispatchOrderImport_Commit
        End Get
    End Property

    Public ReadOnly Property DispatchOrderImport_Delete_IsInstantiated() As Boolean
        Get
            Return _dispatchOrderImport_Delete_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily creates DispatchOrderImport_Delete.API once per service object. If creation
    ''' throws, no flag is set and a later read retries.
    ''' </summary>
    Public ReadOnly Property DispatchOrderImport_Delete() As DispatchOrderImport_Delete.API
        Get
            If _dispatchOrderImport_Delete Is Nothing Then
                _dispatchOrderImport_Delete = New DispatchOrderImport_Delete.API(DBConnection.AppDbCredentials)
            End If
            _dispatchOrderImport_Delete_IsInstantiated = True
            Return _dispatchOrderImport_Delete
        End Get
    End Property

    Public ReadOnly Property DispatchOrderImport_DeleteInvalid_IsInstantiated() As Boolean
        Get
            Return _dispatchOrderImport_DeleteInvalid_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern. It is independent of DispatchOrderImport_Delete, so reading one
    ''' leaves the other's field Nothing and its flag False.
    ''' </summary>
    Public ReadOnly Property DispatchOrderImport_DeleteInvalid() As DispatchOrderImport_DeleteInvalid.API
        Get
            If _dispatchOrderImport_DeleteInvalid Is Nothing Then
                _dispatchOrderImport_DeleteInvalid = New DispatchOrderImport_DeleteInvalid.API(DBConnection.AppDbCredentials)
            End If
            _dispatchOrderImport_DeleteInvalid_IsInstantiated = True
            Return _dispatchOrderImport_DeleteInvalid
        End Get
    End Property

    Public ReadOnly Property DispatchOrderImport_Validate_IsInstantiated() As Boolean
        Get
            Return _dispatchOrderImport_Validate_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Cached accessor for DispatchOrderImport_Validate. The shown code imposes no order among
    ''' the Validate, Commit and Delete accessors; any of them can be read first.
    ''' </summary>
    Public ReadOnly Property DispatchOrderImport_Validate() As DispatchOrderImport_Validate.API
        Get
            If _dispatchOrderImport_Validate Is Nothing Then
                _dispatchOrderImport_Validate = New DispatchOrderImport_Validate.API(DBConnection.AppDbCredentials)
            End If
            _dispatchOrderImport_Validate_IsInstantiated = True
            Return _dispatchOrderImport_Validate
        End Get
    End Property

    Public ReadOnly Property DispatchOrderPriority_IsInstantiated() As Boolean
        Get
            Return _dispatchOrderPriority_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lookup-style accessor created on first read. After that the object and the credentials
    ''' captured at creation are reused.
    ''' </summary>
    Public ReadOnly Property DispatchOrderPriority() As DispatchOrderPriority.API
        Get
            If _dispatchOrderPriority Is Nothing Then
                _dispatchOrderPriority = New DispatchOrderPriority.API(DBConnection.AppDbCredentials)
            End If
            _dispatchOrderPriority_IsInstantiated = True
            Return _dispatchOrderPriority
        End Get
    End Property

    Public ReadOnly Property DispatchOrderStatus_IsInstantiated() As Boolean
        Get
            Return _dispatchOrderStatus_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' DispatchOrderStatus.API is created once per service object.
    ''' DispatchOrderStatus_IsInstantiated turns True on first successful read and stays True.
    ''' </summary>
    Public ReadOnly Property DispatchOrderStatus() As DispatchOrderStatus.API
        Get
            If _dispatchOrderStatus Is Nothing Then
                _dispatchOrderStatus = New DispatchOrderStatus.API(DBConnection.AppDbCredentials)
            End If
            _dispatchOrderStatus_IsInstantiated = True
            Return _dispatchOrderStatus
        End Get
    End Property

    Public ReadOnly Property DispatchOrderStockLocation_LayerList_IsInstantiated() As Boolean
        Get
            Return _dispatchOrderStockLocation_LayerList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Cached accessor for DispatchOrderStockLocation_LayerList. Each stock location accessor
    ''' owns a separate instance and flag.
    ''' </summary>
    Public ReadOnly Property DispatchOrderStockLocation_LayerList() As DispatchOrderStockLocation_LayerList.API
        Get
            If _dispatchOrderStockLocation_LayerList Is Nothing Then
                _dispatchOrderStockLocation_LayerList = New DispatchOrderStockLocation_LayerList.API(DBConnection.AppDbCredentials)
            End If
            _dispatchOrderStockLocation_LayerList_IsInstantiated = True
            Return _dispatchOrderStockLocation_LayerList
        End Get
    End Property

    Public ReadOnly Property DispatchOrderStockLocation_List_IsInstantiated() As Boolean
        Get
            Return _dispatchOrderStockLocation_List_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern. A read here does not create the LayerList, StockCageList or
    ''' StockCageFullList objects.
    ''' </summary>
    Public ReadOnly Property DispatchOrderStockLocation_List() As DispatchOrderStockLocation_List.API
        Get
            If _dispatchOrderStockLocation_List Is Nothing Then
                _dispatchOrderStockLocation_List = New DispatchOrderStockLocation_List.API(DBConnection.AppDbCredentials)
            End If
            _dispatchOrderStockLocation_List_IsInstantiated = True
            Return _dispatchOrderStockLocation_List
        End Get
    End Property

    Public ReadOnly Property DispatchOrderStockLocation_StockCageFullList_IsInstantiated() As Boolean
        Get
            Return _dispatchOrderStockLocation_StockCageFullList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' StockCageFullList and StockCageList are separate accessors with separate flags. Reading
    ''' one leaves the other Nothing and False.
    ''' </summary>
    Public ReadOnly Property DispatchOrderStockLocation_StockCageFullList() As DispatchOrderStockLocation_StockCageFullList.API
        Get
            If _dispatchOrderStockLocation_StockCageFullList Is Nothing Then
                _dispatchOrderStockLocation_StockCageFullList = New DispatchOrderStockLocation_StockCageFullList.API(DBConnection.AppDbCredentials)
            End If
            _dispatchOrderStockLocation_StockCageFullList_IsInstantiated = True
            Return _dispatchOrderStockLocation_StockCageFullList
        End Get
    End Property

    Public ReadOnly Property DispatchOrderStockLocation_StockCageList_IsInstantiated() As Boolean
        Get
            Return _dispatchOrderStockLocation_StockCageList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazily created on first read from AppDbCredentials, then returned unchanged on every
    ''' later read.
    ''' </summary>
    Public ReadOnly Property DispatchOrderStockLocation_StockCageList() As DispatchOrderStockLocation_StockCageList.API
        Get
            If _dispatchOrderStockLocation_StockCageList Is Nothing Then
                _dispatchOrderStockLocation_StockCageList = New DispatchOrderStockLocation_StockCageList.API(DBConnection.AppDbCredentials)
            End If
            _dispatchOrderStockLocation_StockCageList_IsInstantiated = True
            Return _dispatchOrderStockLocation_StockCageList
        End Get
    End Property

    Public ReadOnly Property DispatchOrderType_IsInstantiated() As Boolean
        Get
            Return _dispatchOrderType_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Cached accessor for DispatchOrderType. The flag is set only after the field is known to
    ''' hold an instance.
    ''' </summary>
    Public ReadOnly Property DispatchOrderType() As DispatchOrderType.API
        Get
            If _dispatchOrderType Is Nothing Then
                _dispatchOrderType = New DispatchOrderType.API(DBConnection.AppDbCredentials)
            End If
            _dispatchOrderType_IsInstantiated = True
            Return _dispatchOrderType
        End Get
    End Property

    Public ReadOnly Property DropAllFunctions_IsInstantiated() As Boolean
        Get
            Return _dropAllFunctions_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern as the other accessors. No instance exists, and
    ''' DropAllFunctions_IsInstantiated stays False, until this getter is read.
    ''' </summary>
    Public ReadOnly Property DropAllFunctions() As DropAllFunctions.API
        Get
            If _dropAllFunctions Is Nothing Then
                _dropAllFunctions = New DropAllFunctions.API(DBConnection.AppDbCredentials)
            End If
            _dropAllFunctions_IsInstantiated = True
            Return _dropAllFunctions
        End Get
    End Property

    Public ReadOnly Property ErrorLog_IsInstantiated() As Boolean
        Get
            Return _errorLog_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' One ErrorLog.API per service object, built from the credentials present at first read.
    ''' </summary>
    Public ReadOnly Property ErrorLog() As ErrorLog.API
        Get
            If _errorLog Is Nothing Then
                _errorLog = New ErrorLog.API(DBConnection.AppDbCredentials)
            End If
            _errorLog_IsInstantiated = True
            Return _errorLog
        End Get
    End Property

    Public ReadOnly Property ErrorLog_Overnight_IsInstantiated() As Boolean
        Get
            Return _errorLog_Overnight_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The overnight variant has its own instance. Reading ErrorLog does not create it, and
    ''' reading it does not create ErrorLog.
    ''' </summary>
    Public ReadOnly Property ErrorLog_Overnight() As ErrorLog_Overnight.API
        Get
            If _errorLog_Overnight Is Nothing Then
                _errorLog_Overnight = New ErrorLog_Overnight.API(DBConnection.AppDbCredentials)
            End If
            _errorLog_Overnight_IsInstantiated = True
            Return _errorLog_Overnight
        End Get
    End Property

    Public ReadOnly Property ErrorLog_Retry_IsInstantiated() As Boolean
        Get
            Return _errorLog_Retry_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Cached accessor for ErrorLog_Retry. A constructor failure leaves the flag False and the
    ''' field Nothing, so the next read retries creation.
    ''' </summary>
    Public ReadOnly Property ErrorLog_Retry() As ErrorLog_Retry.API
        Get
            If _errorLog_Retry Is Nothing Then
                _errorLog_Retry = New ErrorLog_Retry.API(DBConnection.AppDbCredentials)
            End If
            _errorLog_Retry_IsInstantiated = True
            Return _errorLog_Retry
        End Get
    End Property

    Public ReadOnly Property ErrorLog_SQLTimeoutAlertText_IsInstantiated() As Boolean
        Get
            Return _errorLog_SQLTimeoutAlertText_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Created on first read and reused afterwards. The credentials are taken once, at
    ''' creation.
    ''' </summary>
    Public ReadOnly Property ErrorLog_SQLTimeoutAlertText() As ErrorLog_SQLTimeoutAlertText.API
        Get
            If _errorLog_SQLTimeoutAlertText Is Nothing Then
                _errorLog_SQLTimeoutAlertText = New ErrorLog_SQLTimeoutAlertText.API(DBConnection.AppDbCredentials)
            End If
            _errorLog_SQLTimeoutAlertText_IsInstantiated = True
            Return _errorLog_SQLTimeoutAlertText
        End Get
    End Property

    Public ReadOnly Property ErrorLog_SQLTimeoutList_IsInstantiated() As Boolean
        Get
            Return _errorLog_SQLTimeoutList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern, independent of ErrorLog_SQLTimeoutAlertText. The two flags can
    ''' differ.
    ''' </summary>
    Public ReadOnly Property ErrorLog_SQLTimeoutList() As ErrorLog_SQLTimeoutList.API
        Get
            If _errorLog_SQLTimeoutList Is Nothing Then
                _errorLog_SQLTimeoutList = New ErrorLog_SQLTimeoutList.API(DBConnection.AppDbCredentials)
            End If
            _errorLog_SQLTimeoutList_IsInstantiated = True
            Return _errorLog_SQLTimeoutList
        End Get
    End Property

    Public ReadOnly Property ErrorLog_Summary_IsInstantiated() As Boolean
        Get
            Return _errorLog_Summary_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Cached accessor for ErrorLog_Summary. Within this file its flag is True exactly when the
    ''' field holds an instance.
    ''' </summary>
    Public ReadOnly Property ErrorLog_Summary() As ErrorLog_Summary.API
        Get
            If _errorLog_Summary Is Nothing Then
                _errorLog_Summary = New ErrorLog_Summary.API(DBConnection.AppDbCredentials)
            End If
            _errorLog_Summary_IsInstantiated = True
            Return _errorLog_Summary
        End Get
    End Property

    Public ReadOnly Property ErrorType_IsInstantiated() As Boolean
        Get
            Return _errorType_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' ErrorType.API is created once per service object and shared by every caller of this
    ''' property.
    ''' </summary>
    Public ReadOnly Property ErrorType() As ErrorType.API
        Get
            If _errorType Is Nothing Then
                _errorType = New ErrorType.API(DBConnection.AppDbCredentials)
            End If
            _errorType_IsInstantiated = True
            Return _errorType
        End Get
    End Property

    Public ReadOnly Property EventLog_IsInstantiated() As Boolean
        Get
            Return _eventLog_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Backing pair for EventLog. The EventLog_* accessors below each keep their own field and
    ''' flag.
    ''' </summary>
    Public ReadOnly Property EventLog() As EventLog.API
        Get
            If _eventLog Is Nothing Then
                _eventLog = New EventLog.API(DBConnection.AppDbCredentials)
            End If
            _eventLog_IsInstantiated = True
            Return _eventLog
        End Get
    End Property

    Public ReadOnly Property EventLog_AutoComplete_IsInstantiated() As Boolean
        Get
            Return _eventLog_AutoComplete_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazy accessor. Reading EventLog_AutoComplete does not create or flag EventLog_Complete,
    ''' and the reverse also holds.
    ''' </summary>
    Public ReadOnly Property EventLog_AutoComplete() As EventLog_AutoComplete.API
        Get
            If _eventLog_AutoComplete Is Nothing Then
                _eventLog_AutoComplete = New EventLog_AutoComplete.API(DBConnection.AppDbCredentials)
            End If
            _eventLog_AutoComplete_IsInstantiated = True
            Return _eventLog_AutoComplete
        End Get
    End Property

    Public ReadOnly Property EventLog_Complete_IsInstantiated() As Boolean
        Get
            Return _eventLog_Complete_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Cached accessor for EventLog_Complete. It is created from AppDbCredentials on first read
    ''' only.
    ''' </summary>
    Public ReadOnly Property EventLog_Complete() As EventLog_Complete.API
        Get
            If _eventLog_Complete Is Nothing Then
                _eventLog_Complete = New EventLog_Complete.API(DBConnection.AppDbCredentials)
            End If
            _eventLog_Complete_IsInstantiated = True
            Return _eventLog_Complete
        End Get
    End Property

    Public ReadOnly Property EventLog_DeploymentList_IsInstantiated() As Boolean
        Get
            Return _eventLog_DeploymentList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern. EventLog_DeploymentList_IsInstantiated records whether this getter
    ''' has ever returned an instance.
    ''' </summary>
    Public ReadOnly Property EventLog_DeploymentList() As EventLog_DeploymentList.API
        Get
            If _eventLog_DeploymentList Is Nothing Then
                _eventLog_DeploymentList = New EventLog_DeploymentList.API(DBConnection.AppDbCredentials)
            End If
            _eventLog_DeploymentList_IsInstantiated = True
            Return _eventLog_DeploymentList
        End Get
    End Property

    Public ReadOnly Property EventLog_InProgressList_IsInstantiated() As Boolean
        Get
            Return _eventLog_InProgressList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' One shared EventLog_InProgressList.API per service object. Later credential changes do
    ''' not reach it.
    ''' </summary>
    Public ReadOnly Property EventLog_InProgressList() As EventLog_InProgressList.API
        Get
            If _eventLog_InProgressList Is Nothing Then
                _eventLog_InProgressList = New EventLog_InProgressList.API(DBConnection.AppDbCredentials)
            End If
            _eventLog_InProgressList_IsInstantiated = True
            Return _eventLog_InProgressList
        End Get
    End Property

    Public ReadOnly Property EventLog_List_IsInstantiated() As Boolean
        Get
            Return _eventLog_List_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Cached accessor for EventLog_List, independent of EventLog itself.
    ''' </summary>
    Public ReadOnly Property EventLog_List() As EventLog_List.API
        Get
            If _eventLog_List Is Nothing Then
                _eventLog_List = New EventLog_List.API(DBConnection.AppDbCredentials)
            End If
            _eventLog_List_IsInstantiated = True
            Return _eventLog_List
        End Get
    End Property

    Public ReadOnly Property EventLog_Notes_IsInstantiated() As Boolean
        Get
            Return _eventLog_Notes_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Created on first read. The flag is set on every read but only matters on the first.
    ''' </summary>
    Public ReadOnly Property EventLog_Notes() As EventLog_Notes.API
        Get
            If _eventLog_Notes Is Nothing Then
                _eventLog_Notes = New EventLog_Notes.API(DBConnection.AppDbCredentials)
            End If
            _eventLog_Notes_IsInstantiated = True
            Return _eventLog_Notes
        End Get
    End Property

    Public ReadOnly Property EventLog_Overnight_IsInstantiated() As Boolean
        Get
            Return _eventLog_Overnight_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The overnight event log accessor has its own instance, separate from ErrorLog_Overnight.
    ''' </summary>
    Public ReadOnly Property EventLog_Overnight() As EventLog_Overnight.API
        Get
            If _eventLog_Overnight Is Nothing Then
                _eventLog_Overnight = New EventLog_Overnight.API(DBConnection.AppDbCredentials)
            End If
            _eventLog_Overnight_IsInstantiated = True
            Return _eventLog_Overnight
        End Get
    End Property

    Public ReadOnly Property EventStatus_IsInstantiated() As Boolean
        Get
            Return _eventStatus_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazy lookup accessor for EventStatus, with the same create-once, flag-after rules.
    ''' </summary>
    Public ReadOnly Property EventStatus() As EventStatus.API
        Get
            If _eventStatus Is Nothing Then
                _eventStatus = New EventStatus.API(DBConnection.AppDbCredentials)
            End If
            _eventStatus_IsInstantiated = True
            Return _eventStatus
        End Get
    End Property

    Public ReadOnly Property FailureCategory_IsInstantiated() As Boolean
        Get
            Return _failureCategory_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Backing pair for FailureCategory. ByServiceItem and List are created separately below.
    ''' </summary>
    Public ReadOnly Property FailureCategory() As FailureCategory.API
        Get
            If _failureCategory Is Nothing Then
                _failureCategory = New FailureCategory.API(DBConnection.AppDbCredentials)
            End If
            _failureCategory_IsInstantiated = True
            Return _failureCategory
        End Get
    End Property

    Public ReadOnly Property FailureCategory_ByServiceItem_IsInstantiated() As Boolean
        Get
            Return _failureCategory_ByServiceItem_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Cached accessor. A read here does not create FailureCategory or FailureCategory_List.
    ''' </summary>
    Public ReadOnly Property FailureCategory_ByServiceItem() As FailureCategory_ByServiceItem.API
        Get
            If _failureCategory_ByServiceItem Is Nothing Then
                _failureCategory_ByServiceItem = New FailureCategory_ByServiceItem.API(DBConnection.AppDbCredentials)
            End If
            _failureCategory_ByServiceItem_IsInstantiated = True
            Return _failureCategory_ByServiceItem
        End Get
    End Property

    Public ReadOnly Property FailureCategory_List_IsInstantiated() As Boolean
        Get
            Return _failureCategory_List_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern. Its flag changes only when this getter is read.
    ''' </summary>
    Public ReadOnly Property FailureCategory_List() As FailureCategory_List.API
        Get
            If _failureCategory_List Is Nothing Then
                _failureCategory_List = New FailureCategory_List.API(DBConnection.AppDbCredentials)
            End If
            _failureCategory_List_IsInstantiated = True
            Return _failureCategory_List
        End Get
    End Property

    Public ReadOnly Property FailureType_IsInstantiated() As Boolean
        Get
            Return _failureType_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' FailureType.API is created once from the credentials present at first read.
    ''' </summary>
    Public ReadOnly Property FailureType() As FailureType.API
        Get
            If _failureType Is Nothing Then
                _failureType = New FailureType.API(DBConnection.AppDbCredentials)
            End If
            _failureType_IsInstantiated = True
            Return _failureType
        End Get
    End Property

    Public ReadOnly Property FileRef_IsInstantiated() As Boolean
        Get
            Return _fileRef_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Cached accessor for FileRef. FileRef_FileStorageList and FileRef_OrphanList have their
    ''' own instances.
    ''' </summary>
    Public ReadOnly Property FileRef() As FileRef.API
        Get
            If _fileRef Is Nothing Then
                _fileRef = New FileRef.API(DBConnection.AppDbCredentials)
            End If
            _fileRef_IsInstantiated = True
            Return _fileRef
        End Get
    End Property

    Public ReadOnly Property FileRef_FileStorageList_IsInstantiated() As Boolean
        Get
            Return _fileRef_FileStorageList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazy accessor. If creation throws, the flag stays False and the next read retries.
    ''' </summary>
    Public ReadOnly Property FileRef_FileStorageList() As FileRef_FileStorageList.API
        Get
            If _fileRef_FileStorageList Is Nothing Then
                _fileRef_FileStorageList = New FileRef_FileStorageList.API(DBConnection.AppDbCredentials)
            End If
            _fileRef_FileStorageList_IsInstantiated = True
            Return _fileRef_FileStorageList
        End Get
    End Property

    Public ReadOnly Property FileRef_OrphanList_IsInstantiated() As Boolean
        Get
            Return _fileRef_OrphanList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern. It is independent of the other FileRef accessors.
    ''' </summary>
    Public ReadOnly Property FileRef_OrphanList() As FileRef_OrphanList.API
        Get
            If _fileRef_OrphanList Is Nothing Then
                _fileRef_OrphanList = New FileRef_OrphanList.API(DBConnection.AppDbCredentials)
            End If
            _fileRef_OrphanList_IsInstantiated = True
            Return _fileRef_OrphanList
        End Get
    End Property

    Public ReadOnly Property ForeignAsset_ConsignmentRecipientList_IsInstantiated() As Boolean
        Get
            Return _foreignAsset_ConsignmentRecipientList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Cached accessor for ForeignAsset_ConsignmentRecipientList. The originator variant below
    ''' is created separately.
    ''' </summary>
    Public ReadOnly Property ForeignAsset_ConsignmentRecipientList() As ForeignAsset_ConsignmentRecipientList.API
        Get
            If _foreignAsset_ConsignmentRecipientList Is Nothing Then
                _foreignAsset_ConsignmentRecipientList = New ForeignAsset_ConsignmentRecipientList.API(DBConnection.AppDbCredentials)
            End If
            _foreignAsset_ConsignmentRecipientList_IsInstantiated = True
            Return _foreignAsset_ConsignmentRecipientList
        End Get
    End Property

    Public ReadOnly Property ForeignAsset_OriginatorRecipientList_IsInstantiated() As Boolean
        Get
            Return _foreignAsset_OriginatorRecipientList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' One shared instance per service object, built on first read.
    ''' </summary>
    Public ReadOnly Property ForeignAsset_OriginatorRecipientList() As ForeignAsset_OriginatorRecipientList.API
        Get
            If _foreignAsset_OriginatorRecipientList Is Nothing Then
                _foreignAsset_OriginatorRecipientList = New ForeignAsset_OriginatorRecipientList.API(DBConnection.AppDbCredentials)
            End If
            _foreignAsset_OriginatorRecipientList_IsInstantiated = True
            Return _foreignAsset_OriginatorRecipientList
        End Get
    End Property

    Public ReadOnly Property ForeignAssetAction_Commit_IsInstantiated() As Boolean
        Get
            Return _foreignAssetAction_Commit_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Backing pair for ForeignAssetAction_Commit. Each ForeignAssetAction accessor keeps its
    ''' own field and flag, so a commit read does not imply that any import accessor was read.
    ''' </summary>
    Public ReadOnly Property ForeignAssetAction_Commit() As ForeignAssetAction_Commit.API
        Get
            If _foreignAssetAction_Commit Is Nothing Then
                _foreignAssetAction_Commit = New ForeignAssetAction_Commit.API(DBConnection.AppDbCredentials)
            End If
            _foreignAssetAction_Commit_IsInstantiated = True
            Return _foreignAssetAction_Commit
        End Get
    End Property

    Public ReadOnly Property ForeignAssetAction_InvalidImport_IsInstantiated() As Boolean
        Get
            Return _foreignAssetAction_InvalidImport_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazy accessor for the invalid-import API. It is separate from
    ''' ForeignAssetAction_ValidImport.
    ''' </summary>
    Public ReadOnly Property ForeignAssetAction_InvalidImport() As ForeignAssetAction_InvalidImport.API
        Get
            If _foreignAssetAction_InvalidImport Is Nothing Then
                _foreignAssetAction_InvalidImport = New ForeignAssetAction_InvalidImport.API(DBConnection.AppDbCredentials)
            End If
            _foreignAssetAction_InvalidImport_IsInstantiated = True
            Return _foreignAssetAction_InvalidImport
        End Get
    End Property

    Public ReadOnly Property ForeignAssetAction_ValidImport_IsInstantiated() As Boolean
        Get
            Return _foreignAssetAction_ValidImport_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Cached accessor. Reading it leaves ForeignAssetAction_InvalidImport unset.
    ''' </summary>
    Public ReadOnly Property ForeignAssetAction_ValidImport() As ForeignAssetAction_ValidImport.API
        Get
            If _foreignAssetAction_ValidImport Is Nothing Then
                _foreignAssetAction_ValidImport = New ForeignAssetAction_ValidImport.API(DBConnection.AppDbCredentials)
            End If
            _foreignAssetAction_ValidImport_IsInstantiated = True
            Return _foreignAssetAction_ValidImport
        End Get
    End Property

    Public ReadOnly Property ForeignAssetActionImport_Delete_IsInstantiated() As Boolean
        Get
            Return _foreignAssetActionImport_Delete_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern. The shown code imposes no ordering among the ForeignAssetActionImport
    ''' accessors.
    ''' </summary>
    Public ReadOnly Property ForeignAssetActionImport_Delete() As ForeignAssetActionImport_Delete.API
        Get
            If _foreignAssetActionImport_Delete Is Nothing Then
                _foreignAssetActionImport_Delete = New ForeignAssetActionImport_Delete.API(DBConnection.AppDbCredentials)
            End If
            _foreignAssetActionImport_Delete_IsInstantiated = True
            Return _foreignAssetActionImport_Delete
        End Get
    End Property

    Public ReadOnly Property ForeignAssetActionImport_DeleteInvalid_IsInstantiated() As Boolean
        Get
            Return _foreignAssetActionImport_DeleteInvalid_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Created on first read from AppDbCredentials and reused afterwards.
    ''' </summary>
    Public ReadOnly Property ForeignAssetActionImport_DeleteInvalid() As ForeignAssetActionImport_DeleteInvalid.API
        Get
            If _foreignAssetActionImport_DeleteInvalid Is Nothing Then
                _foreignAssetActionImport_DeleteInvalid = New ForeignAssetActionImport_DeleteInvalid.API(DBConnection.AppDbCredentials)
            End If
            _foreignAssetActionImport_DeleteInvalid_IsInstantiated = True
            Return _foreignAssetActionImport_DeleteInvalid
        End Get
    End Property

    Public ReadOnly Property ForeignAssetActionImport_Validate_IsInstantiated() As Boolean
        Get
            Return _foreignAssetActionImport_Validate_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Cached accessor for ForeignAssetActionImport_Validate. Its flag is True only after a
    ''' successful read.
    ''' </summary>
    Public ReadOnly Property ForeignAssetActionImport_Validate() As ForeignAssetActionImport_Validate.API
        Get
            If _foreignAssetActionImport_Validate Is Nothing Then
                _foreignAssetActionImport_Validate = New ForeignAssetActionImport_Validate.API(DBConnection.AppDbCredentials)
            End If
            _foreignAssetActionImport_Validate_IsInstantiated = True
            Return _foreignAssetActionImport_Validate
        End Get
    End Property

    Public ReadOnly Property ForeignAssetDecision_IsInstantiated() As Boolean
        Get
            Return _foreignAssetDecision_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' ForeignAssetDecision.API is created once per service object.
    ''' </summary>
    Public ReadOnly Property ForeignAssetDecision() As ForeignAssetDecision.API
        Get
            If _foreignAssetDecision Is Nothing Then
                _foreignAssetDecision = New ForeignAssetDecision.API(DBConnection.AppDbCredentials)
            End If
            _foreignAssetDecision_IsInstantiated = True
            Return _foreignAssetDecision
        End Get
    End Property

    Public ReadOnly Property ForeignAssetStatus_IsInstantiated() As Boolean
        Get
            Return _foreignAssetStatus_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazy accessor for ForeignAssetStatus with the same create-once rule.
    ''' </summary>
    Public ReadOnly Property ForeignAssetStatus() As ForeignAssetStatus.API
        Get
            If _foreignAssetStatus Is Nothing Then
                _foreignAssetStatus = New ForeignAssetStatus.API(DBConnection.AppDbCredentials)
            End If
            _foreignAssetStatus_IsInstantiated = True
            Return _foreignAssetStatus
        End Get
    End Property

    Public ReadOnly Property Haulier_IsInstantiated() As Boolean
        Get
            Return _haulier_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Backing pair for Haulier. The ByDispatchLoadTypeID and BySalesOrderLoadTypeID accessors
    ''' are created independently.
    ''' </summary>
    Public ReadOnly Property Haulier() As Haulier.API
        Get
            If _haulier Is Nothing Then
                _haulier = New Haulier.API(DBConnection.AppDbCredentials)
            End If
            _haulier_IsInstantiated = True
            Return _haulier
        End Get
    End Property

    Public ReadOnly Property Haulier_ByDispatchLoadTypeID_IsInstantiated() As Boolean
        Get
            Return _haulier_ByDispatchLoadTypeID_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Cached accessor. It is separate from the sales order variant below, so the two flags can
    ''' differ.
    ''' </summary>
    Public ReadOnly Property Haulier_ByDispatchLoadTypeID() As Haulier_ByDispatchLoadTypeID.API
        Get
            If _haulier_ByDispatchLoadTypeID Is Nothing Then
                _haulier_ByDispatchLoadTypeID = New Haulier_ByDispatchLoadTypeID.API(DBConnection.AppDbCredentials)
            End If
            _haulier_ByDispatchLoadTypeID_IsInstantiated = True
            Return _haulier_ByDispatchLoadTypeID
        End Get
    End Property

    Public ReadOnly Property Haulier_BySalesOrderLoadTypeID_IsInstantiated() As Boolean
        Get
            Return _haulier_BySalesOrderLoadTypeID_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern. Credentials are captured at first read only.
    ''' </summary>
    Public ReadOnly Property Haulier_BySalesOrderLoadTypeID() As Haulier_BySalesOrderLoadTypeID.API
        Get
            If _haulier_BySalesOrderLoadTypeID Is Nothing Then
                _haulier_BySalesOrderLoadTypeID = New Haulier_BySalesOrderLoadTypeID.API(DBConnection.AppDbCredentials)
            End If
            _haulier_BySalesOrderLoadTypeID_IsInstantiated = True
            Return _haulier_BySalesOrderLoadTypeID
        End Get
    End Property

    Public ReadOnly Property HaulierType_IsInstantiated() As Boolean
        Get
            Return _haulierType_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' HaulierType.API is created once and shared by all callers of this service object.
    ''' </summary>
    Public ReadOnly Property HaulierType() As HaulierType.API
        Get
            If _haulierType Is Nothing Then
                _haulierType = New HaulierType.API(DBConnection.AppDbCredentials)
            End If
            _haulierType_IsInstantiated = True
            Return _haulierType
        End Get
    End Property

    Public ReadOnly Property HazardGroup_IsInstantiated() As Boolean
        Get
            Return _hazardGroup_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Cached accessor for HazardGroup. Its flag is True exactly when an instance has been
    ''' created.
    ''' </summary>
    Public ReadOnly Property HazardGroup() As HazardGroup.API
        Get
            If _hazardGroup Is Nothing Then
                _hazardGroup = New HazardGroup.API(DBConnection.AppDbCredentials)
            End If
            _hazardGroup_IsInstantiated = True
            Return _hazardGroup
        End Get
    End Property

    Public ReadOnly Property HourOfDay_IsInstantiated() As Boolean
        Get
            Return _hourOfDay_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Lazy accessor for HourOfDay, following the same create-once, flag-after rules as every
    ''' accessor in this region.
    ''' </summary>
    Public ReadOnly Property HourOfDay() As HourOfDay.API
        Get
            If _hourOfDay Is Nothing Then
                _hourOfDay = New HourOfDay.API(DBConnection.AppDbCredentials)
            End If
            _hourOfDay_IsInstantiated = True
            Return _hourOfDay
        End Get
    End Property

#End Region



#Region "Silos"


  '	XXX ImportStatus
  ''' <summary>
  ''' Reading this flag never creates the ImportStatus API. It only reports whether the
  ''' ImportStatus property has been read at least once on this instance.
  ''' </summary>
  Public ReadOnly Property ImportStatus_IsInstantiated() As Boolean
    Get
      Return _importStatus_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property ImportStatus As GALROREN.Common.DAL.Silos.ImportStatus.API
    Get
      ' On every read after the first successful one this test is false, so no new API object is
      ' built.
      If Me._importStatus Is Nothing Then

        ' DBConnection.AppDbCredentials is read here, only on first access. Later reads return
        ' the existing object without reading the credentials again.
        Me._importStatus = New GALROREN.Common.DAL.Silos.ImportStatus.API(DBConnection.AppDbCredentials)

      End If

      ' The flag is set after construction. If the constructor throws, the field stays Nothing,
      ' the flag stays False, and the next read tries construction again.
      _importStatus_IsInstantiated = True

      ' Every caller of this AppDBService gets the same object. A separate AppDBService holds
      ' its own one.
      Return Me._importStatus
    End Get
  End Property


  '	XXX InvoiceFrequency
  ''' <summary>
  ''' True once InvoiceFrequency has been read. No code in this class ever clears it.
  ''' </summary>
  Public ReadOnly Property InvoiceFrequency_IsInstantiated() As Boolean
    Get
      Return _invoiceFrequency_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property InvoiceFrequency As GALROREN.Common.DAL.Silos.InvoiceFrequency.API
    Get
      If Me._invoiceFrequency Is Nothing Then

        ' Built on first read from the current AppDbCredentials. A constructor exception leaves
        ' the field Nothing, so the next read retries.
        Me._invoiceFrequency = New GALROREN.Common.DAL.Silos.InvoiceFrequency.API(DBConnection.AppDbCredentials)

      End If

      ' This runs on every read, not just the one that creates the object. It therefore records
      ' use rather than creation.
      _invoiceFrequency_IsInstantiated = True

      Return Me._invoiceFrequency
    End Get
  End Property


  '	XXX InvoiceLineType
  ''' <summary>
  ''' Checking this flag does not build the InvoiceLineType API.
  ''' </summary>
  Public ReadOnly Property InvoiceLineType_IsInstantiated() As Boolean
    Get
      Return _invoiceLineType_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property InvoiceLineType As GALROREN.Common.DAL.Silos.InvoiceLineType.API
    Get
      If Me._invoiceLineType Is Nothing Then

        ' Created at most once per AppDBService unless construction fails, in which case the
        ' next read tries again.
        Me._invoiceLineType = New GALROREN.Common.DAL.Silos.InvoiceLineType.API(DBConnection.AppDbCredentials)

      End If

      ' The flag stays False until a read gets past construction without throwing.
      _invoiceLineType_IsInstantiated = True

      Return Me._invoiceLineType
    End Get
  End Property


  '	XXX InvoiceLineType_List
  ''' <summary>
  ''' Reports whether InvoiceLineType_List has been read. It is independent of the InvoiceLineType
  ''' flag.
  ''' </summary>
  Public ReadOnly Property InvoiceLineType_List_IsInstantiated() As Boolean
    Get
      Return _invoiceLineType_List_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property InvoiceLineType_List As GALROREN.Common.DAL.Silos.InvoiceLineType_List.API
    Get
      If Me._invoiceLineType_List Is Nothing Then

        ' InvoiceLineType_List gets its own API object even though it shares a prefix with
        ' InvoiceLineType. Reading one never creates the other.
        Me._invoiceLineType_List = New GALROREN.Common.DAL.Silos.InvoiceLineType_List.API(DBConnection.AppDbCredentials)

      End If

      _invoiceLineType_List_IsInstantiated = True

      Return Me._invoiceLineType_List
    End Get
  End Property


  '	XXX InvoiceLineType_SimpleList
  ''' <summary>
  ''' True after the first read of InvoiceLineType_SimpleList completes construction.
  ''' </summary>
  Public ReadOnly Property InvoiceLineType_SimpleList_IsInstantiated() As Boolean
    Get
      Return _invoiceLineType_SimpleList_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property InvoiceLineType_SimpleList As GALROREN.Common.DAL.Silos.InvoiceLineType_SimpleList.API
    Get
      If Me._invoiceLineType_SimpleList Is Nothing Then

        ' Built lazily on first read, from DBConnection.AppDbCredentials as it stands at that
        ' moment.
        Me._invoiceLineType_SimpleList = New GALROREN.Common.DAL.Silos.InvoiceLineType_SimpleList.API(DBConnection.AppDbCredentials)

      End If

      _invoiceLineType_SimpleList_IsInstantiated = True

      Return Me._invoiceLineType_SimpleList
    End Get
  End Property


  '	XXX InvoiceType
  ''' <summary>
  ''' Reading this never instantiates InvoiceType.
  ''' </summary>
  Public ReadOnly Property InvoiceType_IsInstantiated() As Boolean
    Get
      Return _invoiceType_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property InvoiceType As GALROREN.Common.DAL.Silos.InvoiceType.API
    Get
      If Me._invoiceType Is Nothing Then

        ' Later reads reuse this object instead of building another one.
        Me._invoiceType = New GALROREN.Common.DAL.Silos.InvoiceType.API(DBConnection.AppDbCredentials)

      End If

      ' Set after construction, so a constructor exception leaves this False.
      _invoiceType_IsInstantiated = True

      Return Me._invoiceType
    End Get
  End Property


  '	XXX LoadType
  ''' <summary>
  ''' Becomes True on the first read of LoadType and is never reset here.
  ''' </summary>
  Public ReadOnly Property LoadType_IsInstantiated() As Boolean
    Get
      Return _loadType_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property LoadType As GALROREN.Common.DAL.Silos.LoadType.API
    Get
      If Me._loadType Is Nothing Then

        ' Credentials are taken only on this first read. The object is reused afterwards.
        Me._loadType = New GALROREN.Common.DAL.Silos.LoadType.API(DBConnection.AppDbCredentials)

      End If

      _loadType_IsInstantiated = True

      Return Me._loadType
    End Get
  End Property


  '	XXX LocalDateTime
  ''' <summary>
  ''' Only a read of LocalDateTime sets this. Checking the flag has no side effect.
  ''' </summary>
  Public ReadOnly Property LocalDateTime_IsInstantiated() As Boolean
    Get
      Return _localDateTime_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property LocalDateTime As GALROREN.Common.DAL.Silos.LocalDateTime.API
    Get
      If Me._localDateTime Is Nothing Then

        ' If this constructor throws, the field stays Nothing and the next read repeats the
        ' attempt.
        Me._localDateTime = New GALROREN.Common.DAL.Silos.LocalDateTime.API(DBConnection.AppDbCredentials)

      End If

      _localDateTime_IsInstantiated = True

      Return Me._localDateTime
    End Get
  End Property


  '	XXX Location
  ''' <summary>
  ''' Reports use of Location. It does not create the API.
  ''' </summary>
  Public ReadOnly Property Location_IsInstantiated() As Boolean
    Get
      Return _location_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property Location As GALROREN.Common.DAL.Silos.Location.API
    Get
      If Me._location Is Nothing Then

        ' One Location API per AppDBService, created on first read.
        Me._location = New GALROREN.Common.DAL.Silos.Location.API(DBConnection.AppDbCredentials)

      End If

      _location_IsInstantiated = True

      Return Me._location
    End Get
  End Property


  '	XXX Login
  ''' <summary>
  ''' True once Login has been read. Reading the flag does not create the Login API.
  ''' </summary>
  Public ReadOnly Property Login_IsInstantiated() As Boolean
    Get
      Return _login_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property Login As GALROREN.Common.DAL.Silos.Login.API
    Get
      If Me._login Is Nothing Then

        ' Built from AppDbCredentials on the first read only. Later reads return this same
        ' object.
        Me._login = New GALROREN.Common.DAL.Silos.Login.API(DBConnection.AppDbCredentials)

      End If

      _login_IsInstantiated = True

      Return Me._login
    End Get
  End Property


  '	XXX LoginSession
  ''' <summary>
  ''' Independent of the Login flag. Each property tracks only its own reads.
  ''' </summary>
  Public ReadOnly Property LoginSession_IsInstantiated() As Boolean
    Get
      Return _loginSession_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property LoginSession As GALROREN.Common.DAL.Silos.LoginSession.API
    Get
      If Me._loginSession Is Nothing Then

        ' LoginSession is constructed separately from Login and LoginSession_Overnight. Reading
        ' one never creates another.
        Me._loginSession = New GALROREN.Common.DAL.Silos.LoginSession.API(DBConnection.AppDbCredentials)

      End If

      _loginSession_IsInstantiated = True

      Return Me._loginSession
    End Get
  End Property


  '	XXX LoginSession_Overnight
  ''' <summary>
  ''' True after the first read of LoginSession_Overnight.
  ''' </summary>
  Public ReadOnly Property LoginSession_Overnight_IsInstantiated() As Boolean
    Get
      Return _loginSession_Overnight_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property LoginSession_Overnight As GALROREN.Common.DAL.Silos.LoginSession_Overnight.API
    Get
      If Me._loginSession_Overnight Is Nothing Then

        ' Created once and reused. A constructor failure leaves the field Nothing for a retry on
        ' the next read.
        Me._loginSession_Overnight = New GALROREN.Common.DAL.Silos.LoginSession_Overnight.API(DBConnection.AppDbCredentials)

      End If

      _loginSession_Overnight_IsInstantiated = True

      Return Me._loginSession_Overnight
    End Get
  End Property


  '	XXX Manufacturer
  ''' <summary>
  ''' Reflects reads of Manufacturer only, not of the Manufacturer_* variants.
  ''' </summary>
  Public ReadOnly Property Manufacturer_IsInstantiated() As Boolean
    Get
      Return _manufacturer_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property Manufacturer As GALROREN.Common.DAL.Silos.Manufacturer.API
    Get
      If Me._manufacturer Is Nothing Then

        ' Each Manufacturer variant below has its own lazily created API. This one is not shared
        ' with them.
        Me._manufacturer = New GALROREN.Common.DAL.Silos.Manufacturer.API(DBConnection.AppDbCredentials)

      End If

      _manufacturer_IsInstantiated = True

      Return Me._manufacturer
    End Get
  End Property


  '	XXX Manufacturer_ByAssetModel
  ''' <summary>
  ''' Set only by reads of Manufacturer_ByAssetModel.
  ''' </summary>
  Public ReadOnly Property Manufacturer_ByAssetModel_IsInstantiated() As Boolean
    Get
      Return _manufacturer_ByAssetModel_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property Manufacturer_ByAssetModel As GALROREN.Common.DAL.Silos.Manufacturer_ByAssetModel.API
    Get
      If Me._manufacturer_ByAssetModel Is Nothing Then

        ' Constructed on first read from the current AppDbCredentials.
        Me._manufacturer_ByAssetModel = New GALROREN.Common.DAL.Silos.Manufacturer_ByAssetModel.API(DBConnection.AppDbCredentials)

      End If

      _manufacturer_ByAssetModel_IsInstantiated = True

      Return Me._manufacturer_ByAssetModel
    End Get
  End Property


  '	XXX Manufacturer_ByModelGroupOrAssetModel
  ''' <summary>
  ''' Checking this flag leaves Manufacturer_ByModelGroupOrAssetModel uncreated.
  ''' </summary>
  Public ReadOnly Property Manufacturer_ByModelGroupOrAssetModel_IsInstantiated() As Boolean
    Get
      Return _manufacturer_ByModelGroupOrAssetModel_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property Manufacturer_ByModelGroupOrAssetModel As GALROREN.Common.DAL.Silos.Manufacturer_ByModelGroupOrAssetModel.API
    Get
      If Me._manufacturer_ByModelGroupOrAssetModel Is Nothing Then

        ' Later reads return this object without constructing again.
        Me._manufacturer_ByModelGroupOrAssetModel = New GALROREN.Common.DAL.Silos.Manufacturer_ByModelGroupOrAssetModel.API(DBConnection.AppDbCredentials)

      End If

      _manufacturer_ByModelGroupOrAssetModel_IsInstantiated = True

      Return Me._manufacturer_ByModelGroupOrAssetModel
    End Get
  End Property


  '	XXX Manufacturer_InclUnknown
  ''' <summary>
  ''' True after a read of Manufacturer_InclUnknown completes construction.
  ''' </summary>
  Public ReadOnly Property Manufacturer_InclUnknown_IsInstantiated() As Boolean
    Get
      Return _manufacturer_InclUnknown_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property Manufacturer_InclUnknown As GALROREN.Common.DAL.Silos.Manufacturer_InclUnknown.API
    Get
      If Me._manufacturer_InclUnknown Is Nothing Then

        ' Separate from the Manufacturer API, even though both are read through this class.
        Me._manufacturer_InclUnknown = New GALROREN.Common.DAL.Silos.Manufacturer_InclUnknown.API(DBConnection.AppDbCredentials)

      End If

      _manufacturer_InclUnknown_IsInstantiated = True

      Return Me._manufacturer_InclUnknown
    End Get
  End Property


  '	XXX ManufacturerModel
  ''' <summary>
  ''' Records whether ManufacturerModel has been read.
  ''' </summary>
  Public ReadOnly Property ManufacturerModel_IsInstantiated() As Boolean
    Get
      Return _manufacturerModel_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property ManufacturerModel As GALROREN.Common.DAL.Silos.ManufacturerModel.API
    Get
      If Me._manufacturerModel Is Nothing Then

        ' Created at most once per AppDBService, unless the constructor throws.
        Me._manufacturerModel = New GALROREN.Common.DAL.Silos.ManufacturerModel.API(DBConnection.AppDbCredentials)

      End If

      _manufacturerModel_IsInstantiated = True

      Return Me._manufacturerModel
    End Get
  End Property


  '	XXX ManufactureYear
  ''' <summary>
  ''' Reading this does not build the ManufactureYear API.
  ''' </summary>
  Public ReadOnly Property ManufactureYear_IsInstantiated() As Boolean
    Get
      Return _manufactureYear_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property ManufactureYear As GALROREN.Common.DAL.Silos.ManufactureYear.API
    Get
      If Me._manufactureYear Is Nothing Then

        ' AppDbCredentials is read only here, on first access.
        Me._manufactureYear = New GALROREN.Common.DAL.Silos.ManufactureYear.API(DBConnection.AppDbCredentials)

      End If

      _manufactureYear_IsInstantiated = True

      Return Me._manufactureYear
    End Get
  End Property


  '	XXX ModelGroup
  ''' <summary>
  ''' True once ModelGroup has been read. It is never cleared in this class.
  ''' </summary>
  Public ReadOnly Property ModelGroup_IsInstantiated() As Boolean
    Get
      Return _modelGroup_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property ModelGroup As GALROREN.Common.DAL.Silos.ModelGroup.API
    Get
      If Me._modelGroup Is Nothing Then

        ' ModelGroup, ModelGroup_SimpleList and ModelGroupItem each own a separate API object.
        Me._modelGroup = New GALROREN.Common.DAL.Silos.ModelGroup.API(DBConnection.AppDbCredentials)

      End If

      _modelGroup_IsInstantiated = True

      Return Me._modelGroup
    End Get
  End Property


  '	XXX ModelGroup_SimpleList
  ''' <summary>
  ''' Tracks reads of ModelGroup_SimpleList only.
  ''' </summary>
  Public ReadOnly Property ModelGroup_SimpleList_IsInstantiated() As Boolean
    Get
      Return _modelGroup_SimpleList_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property ModelGroup_SimpleList As GALROREN.Common.DAL.Silos.ModelGroup_SimpleList.API
    Get
      If Me._modelGroup_SimpleList Is Nothing Then

        ' Built on first read. A failed construction leaves the field Nothing and this flag
        ' False.
        Me._modelGroup_SimpleList = New GALROREN.Common.DAL.Silos.ModelGroup_SimpleList.API(DBConnection.AppDbCredentials)

      End If

      _modelGroup_SimpleList_IsInstantiated = True

      Return Me._modelGroup_SimpleList
    End Get
  End Property


  '	XXX ModelGroupItem
  ''' <summary>
  ''' Checking this flag has no side effect on ModelGroupItem.
  ''' </summary>
  Public ReadOnly Property ModelGroupItem_IsInstantiated() As Boolean
    Get
      Return _modelGroupItem_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property ModelGroupItem As GALROREN.Common.DAL.Silos.ModelGroupItem.API
    Get
      If Me._modelGroupItem Is Nothing Then

        ' Reused for every later read on this AppDBService.
        Me._modelGroupItem = New GALROREN.Common.DAL.Silos.ModelGroupItem.API(DBConnection.AppDbCredentials)

      End If

      _modelGroupItem_IsInstantiated = True

      Return Me._modelGroupItem
    End Get
  End Property


  '	XXX Movement_AssetList
  ''' <summary>
  ''' True after the first successful read of Movement_AssetList.
  ''' </summary>
  Public ReadOnly Property Movement_AssetList_IsInstantiated() As Boolean
    Get
      Return _movement_AssetList_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property Movement_AssetList As GALROREN.Common.DAL.Silos.Movement_AssetList.API
    Get
      If Me._movement_AssetList Is Nothing Then

        ' Each Movement_* property builds its own API, and reading one never creates another.
        Me._movement_AssetList = New GALROREN.Common.DAL.Silos.Movement_AssetList.API(DBConnection.AppDbCredentials)

      End If

      _movement_AssetList_IsInstantiated = True

      Return Me._movement_AssetList
    End Get
  End Property


  '	XXX Movement_CheckInMovedFromConveyorList
  ''' <summary>
  ''' Reports use of Movement_CheckInMovedFromConveyorList only.
  ''' </summary>
  Public ReadOnly Property Movement_CheckInMovedFromConveyorList_IsInstantiated() As Boolean
    Get
      Return _movement_CheckInMovedFromConveyorList_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property Movement_CheckInMovedFromConveyorList As GALROREN.Common.DAL.Silos.Movement_CheckInMovedFromConveyorList.API
    Get
      If Me._movement_CheckInMovedFromConveyorList Is Nothing Then

        ' Separate from the WebList variant below. Both may be created on the same AppDBService.
        Me._movement_CheckInMovedFromConveyorList = New GALROREN.Common.DAL.Silos.Movement_CheckInMovedFromConveyorList.API(DBConnection.AppDbCredentials)

      End If

      _movement_CheckInMovedFromConveyorList_IsInstantiated = True

      Return Me._movement_CheckInMovedFromConveyorList
    End Get
  End Property


  '	XXX Movement_CheckInMovedFromConveyorWebList
  ''' <summary>
  ''' Independent of the non-Web CheckIn flag above.
  ''' </summary>
  Public ReadOnly Property Movement_CheckInMovedFromConveyorWebList_IsInstantiated() As Boolean
    Get
      Return _movement_CheckInMovedFromConveyorWebList_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property Movement_CheckInMovedFromConveyorWebList As GALROREN.Common.DAL.Silos.Movement_CheckInMovedFromConveyorWebList.API
    Get
      If Me._movement_CheckInMovedFromConveyorWebList Is Nothing Then

        ' Built on first read from the current AppDbCredentials.
        Me._movement_CheckInMovedFromConveyorWebList = New GALROREN.Common.DAL.Silos.Movement_CheckInMovedFromConveyorWebList.API(DBConnection.AppDbCredentials)

      End If

      _movement_CheckInMovedFromConveyorWebList_IsInstantiated = True

      Return Me._movement_CheckInMovedFromConveyorWebList
    End Get
  End Property


  '	XXX Movement_DispatchOrderProcessedList
  ''' <summary>
  ''' True once Movement_DispatchOrderProcessedList has been read.
  ''' </summary>
  Public ReadOnly Property Movement_DispatchOrderProcessedList_IsInstantiated() As Boolean
    Get
      Return _movement_DispatchOrderProcessedList_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property Movement_DispatchOrderProcessedList As GALROREN.Common.DAL.Silos.Movement_DispatchOrderProcessedList.API
    Get
      If Me._movement_DispatchOrderProcessedList Is Nothing Then

        ' Later reads skip construction and return this object.
        Me._movement_DispatchOrderProcessedList = New GALROREN.Common.DAL.Silos.Movement_DispatchOrderProcessedList.API(DBConnection.AppDbCredentials)

      End If

      _movement_DispatchOrderProcessedList_IsInstantiated = True

      Return Me._movement_DispatchOrderProcessedList
    End Get
  End Property


  '	XXX Movement_DispatchOrderProcessedWebList
  ''' <summary>
  ''' Independent of Movement_DispatchOrderProcessedList_IsInstantiated.
  ''' </summary>
  Public ReadOnly Property Movement_DispatchOrderProcessedWebList_IsInstantiated() As Boolean
    Get
      Return _movement_DispatchOrderProcessedWebList_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property Movement_DispatchOrderProcessedWebList As GALROREN.Common.DAL.Silos.Movement_DispatchOrderProcessedWebList.API
    Get
      If Me._movement_DispatchOrderProcessedWebList Is Nothing Then

        ' Created lazily. A constructor exception leaves the field Nothing so the next read
        ' retries.
        Me._movement_DispatchOrderProcessedWebList = New GALROREN.Common.DAL.Silos.Movement_DispatchOrderProcessedWebList.API(DBConnection.AppDbCredentials)

      End If

      _movement_DispatchOrderProcessedWebList_IsInstantiated = True

      Return Me._movement_DispatchOrderProcessedWebList
    End Get
  End Property


  '	XXX Movement_DispatchPalletList
  ''' <summary>
  ''' Reading this flag does not create the Movement_DispatchPalletList API.
  ''' </summary>
  Public ReadOnly Property Movement_DispatchPalletList_IsInstantiated() As Boolean
    Get
      Return _movement_DispatchPalletList_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property Movement_DispatchPalletList As GALROREN.Common.DAL.Silos.Movement_DispatchPalletList.API
    Get
      If Me._movement_DispatchPalletList Is Nothing Then

        ' One instance per AppDBService, built on first read.
        Me._movement_DispatchPalletList = New GALROREN.Common.DAL.Silos.Movement_DispatchPalletList.API(DBConnection.AppDbCredentials)

      End If

      _movement_DispatchPalletList_IsInstantiated = True

      Return Me._movement_DispatchPalletList
    End Get
  End Property


  '	XXX Movement_List
  ''' <summary>
  ''' True after the first read of Movement_List.
  ''' </summary>
  Public ReadOnly Property Movement_List_IsInstantiated() As Boolean
    Get
      Return _movement_List_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property Movement_List As GALROREN.Common.DAL.Silos.Movement_List.API
    Get
      If Me._movement_List Is Nothing Then

        ' Credentials are read only for this first construction.
        Me._movement_List = New GALROREN.Common.DAL.Silos.Movement_List.API(DBConnection.AppDbCredentials)

      End If

      _movement_List_IsInstantiated = True

      Return Me._movement_List
    End Get
  End Property


  '	XXX Movement_ReportList
  ''' <summary>
  ''' Records reads of Movement_ReportList.
  ''' </summary>
  Public ReadOnly Property Movement_ReportList_IsInstantiated() As Boolean
    Get
      Return _movement_ReportList_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property Movement_ReportList As GALROREN.Common.DAL.Silos.Movement_ReportList.API
    Get
      If Me._movement_ReportList Is Nothing Then

        ' Reused by every later read of Movement_ReportList.
        Me._movement_ReportList = New GALROREN.Common.DAL.Silos.Movement_ReportList.API(DBConnection.AppDbCredentials)

      End If

      _movement_ReportList_IsInstantiated = True

      Return Me._movement_ReportList
    End Get
  End Property


  '	XXX Movement_StockCageAssetList
  ''' <summary>
  ''' Set only through the Movement_StockCageAssetList getter.
  ''' </summary>
  Public ReadOnly Property Movement_StockCageAssetList_IsInstantiated() As Boolean
    Get
      Return _movement_StockCageAssetList_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property Movement_StockCageAssetList As GALROREN.Common.DAL.Silos.Movement_StockCageAssetList.API
    Get
      If Me._movement_StockCageAssetList Is Nothing Then

        ' Built once. A failed construction is retried on the next read.
        Me._movement_StockCageAssetList = New GALROREN.Common.DAL.Silos.Movement_StockCageAssetList.API(DBConnection.AppDbCredentials)

      End If

      _movement_StockCageAssetList_IsInstantiated = True

      Return Me._movement_StockCageAssetList
    End Get
  End Property


  '	XXX Movement_StocktakeList
  ''' <summary>
  ''' Checking this does not instantiate Movement_StocktakeList.
  ''' </summary>
  Public ReadOnly Property Movement_StocktakeList_IsInstantiated() As Boolean
    Get
      Return _movement_StocktakeList_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property Movement_StocktakeList As GALROREN.Common.DAL.Silos.Movement_StocktakeList.API
    Get
      If Me._movement_StocktakeList Is Nothing Then

        ' Created from AppDbCredentials on first read only.
        Me._movement_StocktakeList = New GALROREN.Common.DAL.Silos.Movement_StocktakeList.API(DBConnection.AppDbCredentials)

      End If

      _movement_StocktakeList_IsInstantiated = True

      Return Me._movement_StocktakeList
    End Get
  End Property


  '	XXX MovementType_SimpleList
  ''' <summary>
  ''' True once MovementType_SimpleList has been read.
  ''' </summary>
  Public ReadOnly Property MovementType_SimpleList_IsInstantiated() As Boolean
    Get
      Return _movementType_SimpleList_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property MovementType_SimpleList As GALROREN.Common.DAL.Silos.MovementType_SimpleList.API
    Get
      If Me._movementType_SimpleList Is Nothing Then

        ' Later reads return this object instead of constructing another.
        Me._movementType_SimpleList = New GALROREN.Common.DAL.Silos.MovementType_SimpleList.API(DBConnection.AppDbCredentials)

      End If

      _movementType_SimpleList_IsInstantiated = True

      Return Me._movementType_SimpleList
    End Get
  End Property


  '	XXX NominalCode
  ''' <summary>
  ''' Reports use of NominalCode. Reading the flag has no side effect.
  ''' </summary>
  Public ReadOnly Property NominalCode_IsInstantiated() As Boolean
    Get
      Return _nominalCode_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property NominalCode As GALROREN.Common.DAL.Silos.NominalCode.API
    Get
      If Me._nominalCode Is Nothing Then

        ' One NominalCode API per AppDBService.
        Me._nominalCode = New GALROREN.Common.DAL.Silos.NominalCode.API(DBConnection.AppDbCredentials)

      End If

      _nominalCode_IsInstantiated = True

      Return Me._nominalCode
    End Get
  End Property


  '	XXX Overnight
  ''' <summary>
  ''' True after the first read of Overnight, independent of LoginSession_Overnight.
  ''' </summary>
  Public ReadOnly Property Overnight_IsInstantiated() As Boolean
    Get
      Return _overnight_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property Overnight As GALROREN.Common.DAL.Silos.Overnight.API
    Get
      If Me._overnight Is Nothing Then

        ' Separate object from the LoginSession_Overnight API.
        Me._overnight = New GALROREN.Common.DAL.Silos.Overnight.API(DBConnection.AppDbCredentials)

      End If

      _overnight_IsInstantiated = True

      Return Me._overnight
    End Get
  End Property


  '	XXX Permissions
  ''' <summary>
  ''' Tracks reads of Permissions only, not Permissions_Web or PermissionType.
  ''' </summary>
  Public ReadOnly Property Permissions_IsInstantiated() As Boolean
    Get
      Return _permissions_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property Permissions As GALROREN.Common.DAL.Silos.Permissions.API
    Get
      If Me._permissions Is Nothing Then

        ' Permissions, Permissions_Web and PermissionType each get their own API on first read.
        Me._permissions = New GALROREN.Common.DAL.Silos.Permissions.API(DBConnection.AppDbCredentials)

      End If

      _permissions_IsInstantiated = True

      Return Me._permissions
    End Get
  End Property


  '	XXX Permissions_Web
  ''' <summary>
  ''' Independent of the Permissions flag.
  ''' </summary>
  Public ReadOnly Property Permissions_Web_IsInstantiated() As Boolean
    Get
      Return _permissions_Web_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property Permissions_Web As GALROREN.Common.DAL.Silos.Permissions_Web.API
    Get
      If Me._permissions_Web Is Nothing Then

        ' Built lazily from the current AppDbCredentials.
        Me._permissions_Web = New GALROREN.Common.DAL.Silos.Permissions_Web.API(DBConnection.AppDbCredentials)

      End If

      _permissions_Web_IsInstantiated = True

      Return Me._permissions_Web
    End Get
  End Property


  '	XXX PermissionType
  ''' <summary>
  ''' Reading this never creates the PermissionType API.
  ''' </summary>
  Public ReadOnly Property PermissionType_IsInstantiated() As Boolean
    Get
      Return _permissionType_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property PermissionType As GALROREN.Common.DAL.Silos.PermissionType.API
    Get
      If Me._permissionType Is Nothing Then

        ' Reused for all later reads on this AppDBService.
        Me._permissionType = New GALROREN.Common.DAL.Silos.PermissionType.API(DBConnection.AppDbCredentials)

      End If

      _permissionType_IsInstantiated = True

      Return Me._permissionType
    End Get
  End Property


  '	XXX PickList
  ''' <summary>
  ''' Reflects reads of PickList only, not of the PickList_* variants.
  ''' </summary>
  Public ReadOnly Property PickList_IsInstantiated() As Boolean
    Get
      Return _pickList_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property PickList As GALROREN.Common.DAL.Silos.PickList.API
    Get
      If Me._pickList Is Nothing Then

        ' Each PickList variant below is a separate API object created on its own first read.
        Me._pickList = New GALROREN.Common.DAL.Silos.PickList.API(DBConnection.AppDbCredentials)

      End If

      _pickList_IsInstantiated = True

      Return Me._pickList
    End Get
  End Property


  '	XXX PickList_Abort
  ''' <summary>
  ''' True once PickList_Abort has been read.
  ''' </summary>
  Public ReadOnly Property PickList_Abort_IsInstantiated() As Boolean
    Get
      Return _pickList_Abort_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property PickList_Abort As GALROREN.Common.DAL.Silos.PickList_Abort.API
    Get
      If Me._pickList_Abort Is Nothing Then

        ' A constructor failure leaves this Nothing, and the next read tries again.
        Me._pickList_Abort = New GALROREN.Common.DAL.Silos.PickList_Abort.API(DBConnection.AppDbCredentials)

      End If

      _pickList_Abort_IsInstantiated = True

      Return Me._pickList_Abort
    End Get
  End Property


  '	XXX PickList_Cancel
  ''' <summary>
  ''' Records reads of PickList_Cancel.
  ''' </summary>
  Public ReadOnly Property PickList_Cancel_IsInstantiated() As Boolean
    Get
      Return _pickList_Cancel_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property PickList_Cancel As GALROREN.Common.DAL.Silos.PickList_Cancel.API
    Get
      If Me._pickList_Cancel Is Nothing Then

        ' Created once per AppDBService and returned on every later read.
        Me._pickList_Cancel = New GALROREN.Common.DAL.Silos.PickList_Cancel.API(DBConnection.AppDbCredentials)

      End If

      _pickList_Cancel_IsInstantiated = True

      Return Me._pickList_Cancel
    End Get
  End Property


  '	XXX PickList_Complete
  ''' <summary>
  ''' Checking this flag does not create PickList_Complete.
  ''' </summary>
  Public ReadOnly Property PickList_Complete_IsInstantiated() As Boolean
    Get
      Return _pickList_Complete_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property PickList_Complete As GALROREN.Common.DAL.Silos.PickList_Complete.API
    Get
      If Me._pickList_Complete Is Nothing Then

        ' Credentials are read only at this first construction.
        Me._pickList_Complete = New GALROREN.Common.DAL.Silos.PickList_Complete.API(DBConnection.AppDbCredentials)

      End If

      _pickList_Complete_IsInstantiated = True

      Return Me._pickList_Complete
    End Get
  End Property


  '	XXX PickList_Confirm
  ''' <summary>
  ''' True after the first read of PickList_Confirm.
  ''' </summary>
  Public ReadOnly Property PickList_Confirm_IsInstantiated() As Boolean
    Get
      Return _pickList_Confirm_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property PickList_Confirm As GALROREN.Common.DAL.Silos.PickList_Confirm.API
    Get
      If Me._pickList_Confirm Is Nothing Then

        ' Later reads skip this constructor.
        Me._pickList_Confirm = New GALROREN.Common.DAL.Silos.PickList_Confirm.API(DBConnection.AppDbCredentials)

      End If

      _pickList_Confirm_IsInstantiated = True

      Return Me._pickList_Confirm
    End Get
  End Property


  '	XXX PickList_List
  ''' <summary>
  ''' Tracks PickList_List only.
  ''' </summary>
  Public ReadOnly Property PickList_List_IsInstantiated() As Boolean
    Get
      Return _pickList_List_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property PickList_List As GALROREN.Common.DAL.Silos.PickList_List.API
    Get
      If Me._pickList_List Is Nothing Then

        ' Built lazily. It is independent of the PickList API above.
        Me._pickList_List = New GALROREN.Common.DAL.Silos.PickList_List.API(DBConnection.AppDbCredentials)

      End If

      _pickList_List_IsInstantiated = True

      Return Me._pickList_List
    End Get
  End Property


  '	XXX PickListItem
  ''' <summary>
  ''' Reflects reads of PickListItem, not of the PickListItem_* variants.
  ''' </summary>
  Public ReadOnly Property PickListItem_IsInstantiated() As Boolean
    Get
      Return _pickListItem_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property PickListItem As GALROREN.Common.DAL.Silos.PickListItem.API
    Get
      If Me._pickListItem Is Nothing Then

        ' One PickListItem API per AppDBService, separate from each PickListItem_* object.
        Me._pickListItem = New GALROREN.Common.DAL.Silos.PickListItem.API(DBConnection.AppDbCredentials)

      End If

      _pickListItem_IsInstantiated = True

      Return Me._pickListItem
    End Get
  End Property


  '	XXX PickListItem_Abort
  ''' <summary>
  ''' True once PickListItem_Abort has been read.
  ''' </summary>
  Public ReadOnly Property PickListItem_Abort_IsInstantiated() As Boolean
    Get
      Return _pickListItem_Abort_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property PickListItem_Abort As GALROREN.Common.DAL.Silos.PickListItem_Abort.API
    Get
      If Me._pickListItem_Abort Is Nothing Then

        ' Created on first read. A failed construction is retried next time.
        Me._pickListItem_Abort = New GALROREN.Common.DAL.Silos.PickListItem_Abort.API(DBConnection.AppDbCredentials)

      End If

      _pickListItem_Abort_IsInstantiated = True

      Return Me._pickListItem_Abort
    End Get
  End Property


  '	XXX PickListItem_DispatchOrderStockLocation
  ''' <summary>
  ''' Reading this does not build PickListItem_DispatchOrderStockLocation.
  ''' </summary>
  Public ReadOnly Property PickListItem_DispatchOrderStockLocation_IsInstantiated() As Boolean
    Get
      Return _pickListItem_DispatchOrderStockLocation_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property PickListItem_DispatchOrderStockLocation As GALROREN.Common.DAL.Silos.PickListItem_DispatchOrderStockLocation.API
    Get
      If Me._pickListItem_DispatchOrderStockLocation Is Nothing Then

        ' Constructed from AppDbCredentials as they stand at the first read.
        Me._pickListItem_DispatchOrderStockLocation = New GALROREN.Common.DAL.Silos.PickListItem_DispatchOrderStockLocation.API(DBConnection.AppDbCredentials)

      End If

      _pickListItem_DispatchOrderStockLocation_IsInstantiated = True

      Return Me._pickListItem_DispatchOrderStockLocation
    End Get
  End Property


  '	XXX PickListItem_List
  ''' <summary>
  ''' Records reads of PickListItem_List.
  ''' </summary>
  Public ReadOnly Property PickListItem_List_IsInstantiated() As Boolean
    Get
      Return _pickListItem_List_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property PickListItem_List As GALROREN.Common.DAL.Silos.PickListItem_List.API
    Get
      If Me._pickListItem_List Is Nothing Then

        ' Reused for every later read on this AppDBService.
        Me._pickListItem_List = New GALROREN.Common.DAL.Silos.PickListItem_List.API(DBConnection.AppDbCredentials)

      End If

      _pickListItem_List_IsInstantiated = True

      Return Me._pickListItem_List
    End Get
  End Property


  '	XXX PickListItem_Missing
  ''' <summary>
  ''' True after the first read of PickListItem_Missing.
  ''' </summary>
  Public ReadOnly Property PickListItem_Missing_IsInstantiated() As Boolean
    Get
      Return _pickListItem_Missing_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property PickListItem_Missing As GALROREN.Common.DAL.Silos.PickListItem_Missing.API
    Get
      If Me._pickListItem_Missing Is Nothing Then

        ' Built once unless the constructor throws.
        Me._pickListItem_Missing = New GALROREN.Common.DAL.Silos.PickListItem_Missing.API(DBConnection.AppDbCredentials)

      End If

      _pickListItem_Missing_IsInstantiated = True

      Return Me._pickListItem_Missing
    End Get
  End Property


  '	XXX PickListItem_Received
  ''' <summary>
  ''' Tracks reads of PickListItem_Received only.
  ''' </summary>
  Public ReadOnly Property PickListItem_Received_IsInstantiated() As Boolean
    Get
      Return _pickListItem_Received_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property PickListItem_Received As GALROREN.Common.DAL.Silos.PickListItem_Received.API
    Get
      If Me._pickListItem_Received Is Nothing Then

        ' Later reads return this object without constructing again.
        Me._pickListItem_Received = New GALROREN.Common.DAL.Silos.PickListItem_Received.API(DBConnection.AppDbCredentials)

      End If

      _pickListItem_Received_IsInstantiated = True

      Return Me._pickListItem_Received
    End Get
  End Property


  '	XXX PickListItemStatus
  ''' <summary>
  ''' Independent of the PickListStatus flag.
  ''' </summary>
  Public ReadOnly Property PickListItemStatus_IsInstantiated() As Boolean
    Get
      Return _pickListItemStatus_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property PickListItemStatus As GALROREN.Common.DAL.Silos.PickListItemStatus.API
    Get
      If Me._pickListItemStatus Is Nothing Then

        ' Created lazily on first read.
        Me._pickListItemStatus = New GALROREN.Common.DAL.Silos.PickListItemStatus.API(DBConnection.AppDbCredentials)

      End If

      _pickListItemStatus_IsInstantiated = True

      Return Me._pickListItemStatus
    End Get
  End Property


  '	XXX PickListStatus
  ''' <summary>
  ''' True once PickListStatus has been read.
  ''' </summary>
  Public ReadOnly Property PickListStatus_IsInstantiated() As Boolean
    Get
      Return _pickListStatus_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property PickListStatus As GALROREN.Common.DAL.Silos.PickListStatus.API
    Get
      If Me._pickListStatus Is Nothing Then

        ' One instance per AppDBService.
        Me._pickListStatus = New GALROREN.Common.DAL.Silos.PickListStatus.API(DBConnection.AppDbCredentials)

      End If

      _pickListStatus_IsInstantiated = True

      Return Me._pickListStatus
    End Get
  End Property


  '	XXX RefreshIndexes
  ''' <summary>
  ''' Reading this flag does not create the RefreshIndexes API.
  ''' </summary>
  Public ReadOnly Property RefreshIndexes_IsInstantiated() As Boolean
    Get
      Return _refreshIndexes_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property RefreshIndexes As GALROREN.Common.DAL.Silos.RefreshIndexes.API
    Get
      If Me._refreshIndexes Is Nothing Then

        ' Built on first read from the current AppDbCredentials.
        Me._refreshIndexes = New GALROREN.Common.DAL.Silos.RefreshIndexes.API(DBConnection.AppDbCredentials)

      End If

      _refreshIndexes_IsInstantiated = True

      Return Me._refreshIndexes
    End Get
  End Property


  '	XXX RefreshViews
  ''' <summary>
  ''' True after the first read of RefreshViews.
  ''' </summary>
  Public ReadOnly Property RefreshViews_IsInstantiated() As Boolean
    Get
      Return _refreshViews_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property RefreshViews As GALROREN.Common.DAL.Silos.RefreshViews.API
    Get
      If Me._refreshViews Is Nothing Then

        ' Reused for later reads. A constructor failure is retried on the next one.
        Me._refreshViews = New GALROREN.Common.DAL.Silos.RefreshViews.API(DBConnection.AppDbCredentials)

      End If

      _refreshViews_IsInstantiated = True

      Return Me._refreshViews
    End Get
  End Property


  '	XXX RemoteServer
  ''' <summary>
  ''' Tracks RemoteServer only, not RemoteServer_UpdateScript or RemoteServerType.
  ''' </summary>
  Public ReadOnly Property RemoteServer_IsInstantiated() As Boolean
    Get
      Return _remoteServer_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property RemoteServer As GALROREN.Common.DAL.Silos.RemoteServer.API
    Get
      If Me._remoteServer Is Nothing Then

        ' Each RemoteServer* property owns a separate API object.
        Me._remoteServer = New GALROREN.Common.DAL.Silos.RemoteServer.API(DBConnection.AppDbCredentials)

      End If

      _remoteServer_IsInstantiated = True

      Return Me._remoteServer
    End Get
  End Property


  '	XXX RemoteServer_UpdateScript
  ''' <summary>
  ''' Independent of the RemoteServer flag.
  ''' </summary>
  Public ReadOnly Property RemoteServer_UpdateScript_IsInstantiated() As Boolean
    Get
      Return _remoteServer_UpdateScript_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property RemoteServer_UpdateScript As GALROREN.Common.DAL.Silos.RemoteServer_UpdateScript.API
    Get
      If Me._remoteServer_UpdateScript Is Nothing Then

        ' Created once per AppDBService on first read.
        Me._remoteServer_UpdateScript = New GALROREN.Common.DAL.Silos.RemoteServer_UpdateScript.API(DBConnection.AppDbCredentials)

      End If

      _remoteServer_UpdateScript_IsInstantiated = True

      Return Me._remoteServer_UpdateScript
    End Get
  End Property


  '	XXX RemoteServerType
  ''' <summary>
  ''' Checking this does not instantiate RemoteServerType.
  ''' </summary>
  Public ReadOnly Property RemoteServerType_IsInstantiated() As Boolean
    Get
      Return _remoteServerType_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property RemoteServerType As GALROREN.Common.DAL.Silos.RemoteServerType.API
    Get
      If Me._remoteServerType Is Nothing Then

        ' Credentials are read only at this first construction.
        Me._remoteServerType = New GALROREN.Common.DAL.Silos.RemoteServerType.API(DBConnection.AppDbCredentials)

      End If

      _remoteServerType_IsInstantiated = True

      Return Me._remoteServerType
    End Get
  End Property


  '	XXX RepatAsset_SuggestedOwnerRecipientList
  ''' <summary>
  ''' True once RepatAsset_SuggestedOwnerRecipientList has been read.
  ''' </summary>
  Public ReadOnly Property RepatAsset_SuggestedOwnerRecipientList_IsInstantiated() As Boolean
    Get
      Return _repatAsset_SuggestedOwnerRecipientList_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property RepatAsset_SuggestedOwnerRecipientList As GALROREN.Common.DAL.Silos.RepatAsset_SuggestedOwnerRecipientList.API
    Get
      If Me._repatAsset_SuggestedOwnerRecipientList Is Nothing Then

        ' Built lazily and reused for all later reads.
        Me._repatAsset_SuggestedOwnerRecipientList = New GALROREN.Common.DAL.Silos.RepatAsset_SuggestedOwnerRecipientList.API(DBConnection.AppDbCredentials)

      End If

      _repatAsset_SuggestedOwnerRecipientList_IsInstantiated = True

      Return Me._repatAsset_SuggestedOwnerRecipientList
    End Get
  End Property


  '	XXX RepatAssetAction
  ''' <summary>
  ''' Reflects reads of RepatAssetAction only, not of its _Commit, _InvalidImport or _List
  ''' variants.
  ''' </summary>
  Public ReadOnly Property RepatAssetAction_IsInstantiated() As Boolean
    Get
      Return _repatAssetAction_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property RepatAssetAction As GALROREN.Common.DAL.Silos.RepatAssetAction.API
    Get
      If Me._repatAssetAction Is Nothing Then

        ' Separate from every RepatAssetAction_* API. Reading this one never creates them.
        Me._repatAssetAction = New GALROREN.Common.DAL.Silos.RepatAssetAction.API(DBConnection.AppDbCredentials)

      End If

      _repatAssetAction_IsInstantiated = True

      Return Me._repatAssetAction
    End Get
  End Property


  '	XXX RepatAssetAction_Commit
  ''' <summary>
  ''' True after the first read of RepatAssetAction_Commit.
  ''' </summary>
  Public ReadOnly Property RepatAssetAction_Commit_IsInstantiated() As Boolean
    Get
      Return _repatAssetAction_Commit_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property RepatAssetAction_Commit As GALROREN.Common.DAL.Silos.RepatAssetAction_Commit.API
    Get
      If Me._repatAssetAction_Commit Is Nothing Then

        ' Created on first read. A constructor exception leaves the field Nothing for a retry.
        Me._repatAssetAction_Commit = New GALROREN.Common.DAL.Silos.RepatAssetAction_Commit.API(DBConnection.AppDbCredentials)

      End If

      _repatAssetAction_Commit_IsInstantiated = True

      Return Me._repatAssetAction_Commit
    End Get
  End Property


  '	XXX RepatAssetAction_InvalidImport
  ''' <summary>
  ''' Tracks reads of RepatAssetAction_InvalidImport.
  ''' </summary>
  Public ReadOnly Property RepatAssetAction_InvalidImport_IsInstantiated() As Boolean
    Get
      Return _repatAssetAction_InvalidImport_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property RepatAssetAction_InvalidImport As GALROREN.Common.DAL.Silos.RepatAssetAction_InvalidImport.API
    Get
      If Me._repatAssetAction_InvalidImport Is Nothing Then

        ' One instance per AppDBService, built from AppDbCredentials on first read.
        Me._repatAssetAction_InvalidImport = New GALROREN.Common.DAL.Silos.RepatAssetAction_InvalidImport.API(DBConnection.AppDbCredentials)

      End If

      _repatAssetAction_InvalidImport_IsInstantiated = True

      Return Me._repatAssetAction_InvalidImport
    End Get
  End Property


  '	XXX RepatAssetAction_List
  ''' <summary>
  ''' Reading this flag does not create RepatAssetAction_List.
  ''' </summary>
  Public ReadOnly Property RepatAssetAction_List_IsInstantiated() As Boolean
    Get
      Return _repatAssetAction_List_IsInstantiated
    End Get
  End Property

  Public ReadOnly Property RepatAssetAction_List As GALROREN.Common.DAL.Silos.RepatAssetAction_List.API
    Get
      If Me._repatAssetAction_List Is Nothing Then

        ' Later reads return this object without constructing again.
        Me._repatAssetAction_List = New GALROREN.Common.DAL.Silos.RepatAssetAction_List.API(DBConnection.AppDbCredentials)

      End If

      _repatAssetAction_List_IsInstantiated = True

      Return Me._repatAssetAction_List
    End Get
  End Property


  '	XXX RepatAssetAction_ValidImport
  Public ReadOnly Property RepatAssetAction_ValidImport_IsInstantiated() As Boolean
    Get
      Return _repatAssetAction_ValidImport_IsInstantiated
    End Get
  End Property

#End Region



#Region "Silo Instances"

    ''' <summary>
    ''' Reading this property also marks the accessor as used through
    ''' _repatAssetAction_ValidImport_IsInstantiated, as the properties below do.
    ''' </summary>
    Public ReadOnly Property RepatAssetAction_ValidImport As GALROREN.Common.DAL.Silos.RepatAssetAction_ValidImport.API
        Get
            ' DBConnection.AppDbCredentials is read only here, while the field is still
            ' Nothing. Later reads return the cached accessor without reading the credentials
            ' again. If the constructor throws, the field stays Nothing and the next read
            ' tries again.
            If _repatAssetAction_ValidImport Is Nothing Then _repatAssetAction_ValidImport = New GALROREN.Common.DAL.Silos.RepatAssetAction_ValidImport.API(DBConnection.AppDbCredentials)
            ' The flag is set on every read, not only on the read that builds the accessor. It
            ' is set only after construction succeeded, so a failed constructor leaves it
            ' unchanged.
            _repatAssetAction_ValidImport_IsInstantiated = True
            Return _repatAssetAction_ValidImport
        End Get
    End Property

    ''' <summary>
    ''' This is an instance property over a Shared field, so every instance reports the same
    ''' value.
    ''' </summary>
    Public ReadOnly Property RepatAssetActionFile_IsInstantiated As Boolean
        Get
            Return _repatAssetActionFile_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property RepatAssetActionFile As GALROREN.Common.DAL.Silos.RepatAssetActionFile.API
        Get
            ' The accessor is built once per instance with the current
            ' DBConnection.AppDbCredentials.
            If _repatAssetActionFile Is Nothing Then _repatAssetActionFile = New GALROREN.Common.DAL.Silos.RepatAssetActionFile.API(DBConnection.AppDbCredentials)
            ' The flag is set after the accessor exists, so an exception from the constructor
            ' leaves it False.
            _repatAssetActionFile_IsInstantiated = True
            Return _repatAssetActionFile
        End Get
    End Property

    Public ReadOnly Property RepatAssetActionImport_Delete_IsInstantiated As Boolean
        Get
            Return _repatAssetActionImport_Delete_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property RepatAssetActionImport_Delete As GALROREN.Common.DAL.Silos.RepatAssetActionImport_Delete.API
        Get
            ' The accessor is created on first read only, and later reads reuse it.
            If _repatAssetActionImport_Delete Is Nothing Then _repatAssetActionImport_Delete = New GALROREN.Common.DAL.Silos.RepatAssetActionImport_Delete.API(DBConnection.AppDbCredentials)
            _repatAssetActionImport_Delete_IsInstantiated = True
            Return _repatAssetActionImport_Delete
        End Get
    End Property

    Public ReadOnly Property RepatAssetActionImport_DeleteInvalid_IsInstantiated As Boolean
        Get
            Return _repatAssetActionImport_DeleteInvalid_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property RepatAssetActionImport_DeleteInvalid As GALROREN.Common.DAL.Silos.RepatAssetActionImport_DeleteInvalid.API
        Get
            ' The same lazy build applies: credentials are taken when the field is Nothing and
            ' not again.
            If _repatAssetActionImport_DeleteInvalid Is Nothing Then _repatAssetActionImport_DeleteInvalid = New GALROREN.Common.DAL.Silos.RepatAssetActionImport_DeleteInvalid.API(DBConnection.AppDbCredentials)
            _repatAssetActionImport_DeleteInvalid_IsInstantiated = True
            Return _repatAssetActionImport_DeleteInvalid
        End Get
    End Property

    Public ReadOnly Property RepatAssetActionImport_Validate_IsInstantiated As Boolean
        Get
            Return _repatAssetActionImport_Validate_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property RepatAssetActionImport_Validate As GALROREN.Common.DAL.Silos.RepatAssetActionImport_Validate.API
        Get
            ' A thrown constructor leaves both this field and the flag unset, so the next read
            ' retries.
            If _repatAssetActionImport_Validate Is Nothing Then _repatAssetActionImport_Validate = New GALROREN.Common.DAL.Silos.RepatAssetActionImport_Validate.API(DBConnection.AppDbCredentials)
            _repatAssetActionImport_Validate_IsInstantiated = True
            Return _repatAssetActionImport_Validate
        End Get
    End Property

    Public ReadOnly Property RepatAssetAllOwner_RecipientList_IsInstantiated As Boolean
        Get
            Return _repatAssetAllOwner_RecipientList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property RepatAssetAllOwner_RecipientList As GALROREN.Common.DAL.Silos.RepatAssetAllOwner_RecipientList.API
        Get
            If _repatAssetAllOwner_RecipientList Is Nothing Then _repatAssetAllOwner_RecipientList = New GALROREN.Common.DAL.Silos.RepatAssetAllOwner_RecipientList.API(DBConnection.AppDbCredentials)
            _repatAssetAllOwner_RecipientList_IsInstantiated = True
            Return _repatAssetAllOwner_RecipientList
        End Get
    End Property

    Public ReadOnly Property RepatAssetDecision_IsInstantiated As Boolean
        Get
            Return _repatAssetDecision_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property RepatAssetDecision As GALROREN.Common.DAL.Silos.RepatAssetDecision.API
        Get
            If _repatAssetDecision Is Nothing Then _repatAssetDecision = New GALROREN.Common.DAL.Silos.RepatAssetDecision.API(DBConnection.AppDbCredentials)
            _repatAssetDecision_IsInstantiated = True
            Return _repatAssetDecision
        End Get
    End Property

    Public ReadOnly Property RepatAssetStatus_IsInstantiated As Boolean
        Get
            Return _repatAssetStatus_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property RepatAssetStatus As GALROREN.Common.DAL.Silos.RepatAssetStatus.API
        Get
            If _repatAssetStatus Is Nothing Then _repatAssetStatus = New GALROREN.Common.DAL.Silos.RepatAssetStatus.API(DBConnection.AppDbCredentials)
            _repatAssetStatus_IsInstantiated = True
            Return _repatAssetStatus
        End Get
    End Property

    Public ReadOnly Property ReportFile_IsInstantiated As Boolean
        Get
            Return _reportFile_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ReportFile As GALROREN.Common.DAL.Silos.ReportFile.API
        Get
            ' A cached ReportFile accessor is reused on every later read of this instance.
            If _reportFile Is Nothing Then _reportFile = New GALROREN.Common.DAL.Silos.ReportFile.API(DBConnection.AppDbCredentials)
            _reportFile_IsInstantiated = True
            Return _reportFile
        End Get
    End Property

    Public ReadOnly Property ReportFile_FileRefID_IsInstantiated As Boolean
        Get
            Return _reportFile_FileRefID_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ReportFile_FileRefID As GALROREN.Common.DAL.Silos.ReportFile_FileRefID.API
        Get
            If _reportFile_FileRefID Is Nothing Then _reportFile_FileRefID = New GALROREN.Common.DAL.Silos.ReportFile_FileRefID.API(DBConnection.AppDbCredentials)
            _reportFile_FileRefID_IsInstantiated = True
            Return _reportFile_FileRefID
        End Get
    End Property

    Public ReadOnly Property ReportFile_IsActive_IsInstantiated As Boolean
        Get
            Return _reportFile_IsActive_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ReportFile_IsActive As GALROREN.Common.DAL.Silos.ReportFile_IsActive.API
        Get
            If _reportFile_IsActive Is Nothing Then _reportFile_IsActive = New GALROREN.Common.DAL.Silos.ReportFile_IsActive.API(DBConnection.AppDbCredentials)
            _reportFile_IsActive_IsInstantiated = True
            Return _reportFile_IsActive
        End Get
    End Property

    Public ReadOnly Property ReportFile_Pending_IsInstantiated As Boolean
        Get
            Return _reportFile_Pending_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ReportFile_Pending As GALROREN.Common.DAL.Silos.ReportFile_Pending.API
        Get
            If _reportFile_Pending Is Nothing Then _reportFile_Pending = New GALROREN.Common.DAL.Silos.ReportFile_Pending.API(DBConnection.AppDbCredentials)
            _reportFile_Pending_IsInstantiated = True
            Return _reportFile_Pending
        End Get
    End Property

    Public ReadOnly Property ReportFile_Refresh_IsInstantiated As Boolean
        Get
            Return _reportFile_Refresh_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ReportFile_Refresh As GALROREN.Common.DAL.Silos.ReportFile_Refresh.API
        Get
            If _reportFile_Refresh Is Nothing Then _reportFile_Refresh = New GALROREN.Common.DAL.Silos.ReportFile_Refresh.API(DBConnection.AppDbCredentials)
            _reportFile_Refresh_IsInstantiated = True
            Return _reportFile_Refresh
        End Get
    End Property

    Public ReadOnly Property ReportType_IsInstantiated As Boolean
        Get
            Return _reportType_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ReportType As GALROREN.Common.DAL.Silos.ReportType.API
        Get
            If _reportType Is Nothing Then _reportType = New GALROREN.Common.DAL.Silos.ReportType.API(DBConnection.AppDbCredentials)
            _reportType_IsInstantiated = True
            Return _reportType
        End Get
    End Property

    Public ReadOnly Property ReturnReason_IsInstantiated As Boolean
        Get
            Return _returnReason_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property ReturnReason As GALROREN.Common.DAL.Silos.ReturnReason.API
        Get
            If _returnReason Is Nothing Then _returnReason = New GALROREN.Common.DAL.Silos.ReturnReason.API(DBConnection.AppDbCredentials)
            _returnReason_IsInstantiated = True
            Return _returnReason
        End Get
    End Property

    Public ReadOnly Property RevokeAndGrant_IsInstantiated As Boolean
        Get
            Return _revokeAndGrant_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property RevokeAndGrant As GALROREN.Common.DAL.Silos.RevokeAndGrant.API
        Get
            If _revokeAndGrant Is Nothing Then _revokeAndGrant = New GALROREN.Common.DAL.Silos.RevokeAndGrant.API(DBConnection.AppDbCredentials)
            _revokeAndGrant_IsInstantiated = True
            Return _revokeAndGrant
        End Get
    End Property

    Public ReadOnly Property RowSecurity_IsInstantiated As Boolean
        Get
            Return _rowSecurity_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property RowSecurity As GALROREN.Common.DAL.Silos.RowSecurity.API
        Get
            If _rowSecurity Is Nothing Then _rowSecurity = New GALROREN.Common.DAL.Silos.RowSecurity.API(DBConnection.AppDbCredentials)
            _rowSecurity_IsInstantiated = True
            Return _rowSecurity
        End Get
    End Property

    Public ReadOnly Property SalesOrder_IsInstantiated As Boolean
        Get
            Return _salesOrder_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder As GALROREN.Common.DAL.Silos.SalesOrder.API
        Get
            ' SalesOrder and the SalesOrder_ accessors below are separate objects, each built
            ' from DBConnection.AppDbCredentials on its own first read.
            If _salesOrder Is Nothing Then _salesOrder = New GALROREN.Common.DAL.Silos.SalesOrder.API(DBConnection.AppDbCredentials)
            _salesOrder_IsInstantiated = True
            Return _salesOrder
        End Get
    End Property

    Public ReadOnly Property SalesOrder_Add_IsInstantiated As Boolean
        Get
            Return _salesOrder_Add_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_Add As GALROREN.Common.DAL.Silos.SalesOrder_Add.API
        Get
            If _salesOrder_Add Is Nothing Then _salesOrder_Add = New GALROREN.Common.DAL.Silos.SalesOrder_Add.API(DBConnection.AppDbCredentials)
            _salesOrder_Add_IsInstantiated = True
            Return _salesOrder_Add
        End Get
    End Property

    Public ReadOnly Property SalesOrder_CalcTotals_IsInstantiated As Boolean
        Get
            Return _salesOrder_CalcTotals_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_CalcTotals As GALROREN.Common.DAL.Silos.SalesOrder_CalcTotals.API
        Get
            If _salesOrder_CalcTotals Is Nothing Then _salesOrder_CalcTotals = New GALROREN.Common.DAL.Silos.SalesOrder_CalcTotals.API(DBConnection.AppDbCredentials)
            _salesOrder_CalcTotals_IsInstantiated = True
            Return _salesOrder_CalcTotals
        End Get
    End Property

    Public ReadOnly Property SalesOrder_Cancel_IsInstantiated As Boolean
        Get
            Return _salesOrder_Cancel_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_Cancel As GALROREN.Common.DAL.Silos.SalesOrder_Cancel.API
        Get
            If _salesOrder_Cancel Is Nothing Then _salesOrder_Cancel = New GALROREN.Common.DAL.Silos.SalesOrder_Cancel.API(DBConnection.AppDbCredentials)
            _salesOrder_Cancel_IsInstantiated = True
            Return _salesOrder_Cancel
        End Get
    End Property

    Public ReadOnly Property SalesOrder_CheckIn_IsInstantiated As Boolean
        Get
            Return _salesOrder_CheckIn_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_CheckIn As GALROREN.Common.DAL.Silos.SalesOrder_CheckIn.API
        Get
            If _salesOrder_CheckIn Is Nothing Then _salesOrder_CheckIn = New GALROREN.Common.DAL.Silos.SalesOrder_CheckIn.API(DBConnection.AppDbCredentials)
            _salesOrder_CheckIn_IsInstantiated = True
            Return _salesOrder_CheckIn
        End Get
    End Property

    Public ReadOnly Property SalesOrder_Confirm_IsInstantiated As Boolean
        Get
            Return _salesOrder_Confirm_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_Confirm As GALROREN.Common.DAL.Silos.SalesOrder_Confirm.API
        Get
            If _salesOrder_Confirm Is Nothing Then _salesOrder_Confirm = New GALROREN.Common.DAL.Silos.SalesOrder_Confirm.API(DBConnection.AppDbCredentials)
            _salesOrder_Confirm_IsInstantiated = True
            Return _salesOrder_Confirm
        End Get
    End Property

    Public ReadOnly Property SalesOrder_ConsignmentRecipientList_IsInstantiated As Boolean
        Get
            Return _salesOrder_ConsignmentRecipientList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_ConsignmentRecipientList As GALROREN.Common.DAL.Silos.SalesOrder_ConsignmentRecipientList.API
        Get
            If _salesOrder_ConsignmentRecipientList Is Nothing Then _salesOrder_ConsignmentRecipientList = New GALROREN.Common.DAL.Silos.SalesOrder_ConsignmentRecipientList.API(DBConnection.AppDbCredentials)
            _salesOrder_ConsignmentRecipientList_IsInstantiated = True
            Return _salesOrder_ConsignmentRecipientList
        End Get
    End Property

    Public ReadOnly Property SalesOrder_Delivery_IsInstantiated As Boolean
        Get
            Return _salesOrder_Delivery_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_Delivery As GALROREN.Common.DAL.Silos.SalesOrder_Delivery.API
        Get
            If _salesOrder_Delivery Is Nothing Then _salesOrder_Delivery = New GALROREN.Common.DAL.Silos.SalesOrder_Delivery.API(DBConnection.AppDbCredentials)
            _salesOrder_Delivery_IsInstantiated = True
            Return _salesOrder_Delivery
        End Get
    End Property

    Public ReadOnly Property SalesOrder_DisposalReportSent_IsInstantiated As Boolean
        Get
            Return _salesOrder_DisposalReportSent_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_DisposalReportSent As GALROREN.Common.DAL.Silos.SalesOrder_DisposalReportSent.API
        Get
            If _salesOrder_DisposalReportSent Is Nothing Then _salesOrder_DisposalReportSent = New GALROREN.Common.DAL.Silos.SalesOrder_DisposalReportSent.API(DBConnection.AppDbCredentials)
            _salesOrder_DisposalReportSent_IsInstantiated = True
            Return _salesOrder_DisposalReportSent
        End Get
    End Property

    Public ReadOnly Property SalesOrder_List_IsInstantiated As Boolean
        Get
            Return _salesOrder_List_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_List As GALROREN.Common.DAL.Silos.SalesOrder_List.API
        Get
            If _salesOrder_List Is Nothing Then _salesOrder_List = New GALROREN.Common.DAL.Silos.SalesOrder_List.API(DBConnection.AppDbCredentials)
            _salesOrder_List_IsInstantiated = True
            Return _salesOrder_List
        End Get
    End Property

    Public ReadOnly Property SalesOrder_OriginatorRecipientList_IsInstantiated As Boolean
        Get
            Return _salesOrder_OriginatorRecipientList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_OriginatorRecipientList As GALROREN.Common.DAL.Silos.SalesOrder_OriginatorRecipientList.API
        Get
            If _salesOrder_OriginatorRecipientList Is Nothing Then _salesOrder_OriginatorRecipientList = New GALROREN.Common.DAL.Silos.SalesOrder_OriginatorRecipientList.API(DBConnection.AppDbCredentials)
            _salesOrder_OriginatorRecipientList_IsInstantiated = True
            Return _salesOrder_OriginatorRecipientList
        End Get
    End Property

    Public ReadOnly Property SalesOrder_Overnight_IsInstantiated As Boolean
        Get
            Return _salesOrder_Overnight_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_Overnight As GALROREN.Common.DAL.Silos.SalesOrder_Overnight.API
        Get
            If _salesOrder_Overnight Is Nothing Then _salesOrder_Overnight = New GALROREN.Common.DAL.Silos.SalesOrder_Overnight.API(DBConnection.AppDbCredentials)
            _salesOrder_Overnight_IsInstantiated = True
            Return _salesOrder_Overnight
        End Get
    End Property

    Public ReadOnly Property SalesOrder_Refresh_IsInstantiated As Boolean
        Get
            Return _salesOrder_Refresh_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_Refresh As GALROREN.Common.DAL.Silos.SalesOrder_Refresh.API
        Get
            If _salesOrder_Refresh Is Nothing Then _salesOrder_Refresh = New GALROREN.Common.DAL.Silos.SalesOrder_Refresh.API(DBConnection.AppDbCredentials)
            _salesOrder_Refresh_IsInstantiated = True
            Return _salesOrder_Refresh
        End Get
    End Property

    Public ReadOnly Property SalesOrder_RepatriationReportSent_IsInstantiated As Boolean
        Get
            Return _salesOrder_RepatriationReportSent_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_RepatriationReportSent As GALROREN.Common.DAL.Silos.SalesOrder_RepatriationReportSent.API
        Get
            If _salesOrder_RepatriationReportSent Is Nothing Then _salesOrder_RepatriationReportSent = New GALROREN.Common.DAL.Silos.SalesOrder_RepatriationReportSent.API(DBConnection.AppDbCredentials)
            _salesOrder_RepatriationReportSent_IsInstantiated = True
            Return _salesOrder_RepatriationReportSent
        End Get
    End Property

    Public ReadOnly Property SalesOrder_Report_IsInstantiated As Boolean
        Get
            Return _salesOrder_Report_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_Report As GALROREN.Common.DAL.Silos.SalesOrder_Report.API
        Get
            If _salesOrder_Report Is Nothing Then _salesOrder_Report = New GALROREN.Common.DAL.Silos.SalesOrder_Report.API(DBConnection.AppDbCredentials)
            _salesOrder_Report_IsInstantiated = True
            Return _salesOrder_Report
        End Get
    End Property

    Public ReadOnly Property SalesOrder_SalesOrderLoadID_IsInstantiated As Boolean
        Get
            Return _salesOrder_SalesOrderLoadID_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_SalesOrderLoadID As GALROREN.Common.DAL.Silos.SalesOrder_SalesOrderLoadID.API
        Get
            If _salesOrder_SalesOrderLoadID Is Nothing Then _salesOrder_SalesOrderLoadID = New GALROREN.Common.DAL.Silos.SalesOrder_SalesOrderLoadID.API(DBConnection.AppDbCredentials)
            _salesOrder_SalesOrderLoadID_IsInstantiated = True
            Return _salesOrder_SalesOrderLoadID
        End Get
    End Property

    Public ReadOnly Property SalesOrder_SalesOrderLoadList_IsInstantiated As Boolean
        Get
            Return _salesOrder_SalesOrderLoadList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_SalesOrderLoadList As GALROREN.Common.DAL.Silos.SalesOrder_SalesOrderLoadList.API
        Get
            If _salesOrder_SalesOrderLoadList Is Nothing Then _salesOrder_SalesOrderLoadList = New GALROREN.Common.DAL.Silos.SalesOrder_SalesOrderLoadList.API(DBConnection.AppDbCredentials)
            _salesOrder_SalesOrderLoadList_IsInstantiated = True
            Return _salesOrder_SalesOrderLoadList
        End Get
    End Property

    Public ReadOnly Property SalesOrder_Search_IsInstantiated As Boolean
        Get
            Return _salesOrder_Search_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_Search As GALROREN.Common.DAL.Silos.SalesOrder_Search.API
        Get
            If _salesOrder_Search Is Nothing Then _salesOrder_Search = New GALROREN.Common.DAL.Silos.SalesOrder_Search.API(DBConnection.AppDbCredentials)
            _salesOrder_Search_IsInstantiated = True
            Return _salesOrder_Search
        End Get
    End Property

    Public ReadOnly Property SalesOrder_TriageConsignmentReportSent_IsInstantiated As Boolean
        Get
            Return _salesOrder_TriageConsignmentReportSent_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_TriageConsignmentReportSent As GALROREN.Common.DAL.Silos.SalesOrder_TriageConsignmentReportSent.API
        Get
            If _salesOrder_TriageConsignmentReportSent Is Nothing Then _salesOrder_TriageConsignmentReportSent = New GALROREN.Common.DAL.Silos.SalesOrder_TriageConsignmentReportSent.API(DBConnection.AppDbCredentials)
            _salesOrder_TriageConsignmentReportSent_IsInstantiated = True
            Return _salesOrder_TriageConsignmentReportSent
        End Get
    End Property

    Public ReadOnly Property SalesOrder_TriageOriginatorReportSent_IsInstantiated As Boolean
        Get
            Return _salesOrder_TriageOriginatorReportSent_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrder_TriageOriginatorReportSent As GALROREN.Common.DAL.Silos.SalesOrder_TriageOriginatorReportSent.API
        Get
            If _salesOrder_TriageOriginatorReportSent Is Nothing Then _salesOrder_TriageOriginatorReportSent = New GALROREN.Common.DAL.Silos.SalesOrder_TriageOriginatorReportSent.API(DBConnection.AppDbCredentials)
            _salesOrder_TriageOriginatorReportSent_IsInstantiated = True
            Return _salesOrder_TriageOriginatorReportSent
        End Get
    End Property

    Public ReadOnly Property SalesOrderAssetType_IsInstantiated As Boolean
        Get
            Return _salesOrderAssetType_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderAssetType As GALROREN.Common.DAL.Silos.SalesOrderAssetType.API
        Get
            If _salesOrderAssetType Is Nothing Then _salesOrderAssetType = New GALROREN.Common.DAL.Silos.SalesOrderAssetType.API(DBConnection.AppDbCredentials)
            _salesOrderAssetType_IsInstantiated = True
            Return _salesOrderAssetType
        End Get
    End Property

    Public ReadOnly Property SalesOrderAssetType_List_IsInstantiated As Boolean
        Get
            Return _salesOrderAssetType_List_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderAssetType_List As GALROREN.Common.DAL.Silos.SalesOrderAssetType_List.API
        Get
            If _salesOrderAssetType_List Is Nothing Then _salesOrderAssetType_List = New GALROREN.Common.DAL.Silos.SalesOrderAssetType_List.API(DBConnection.AppDbCredentials)
            _salesOrderAssetType_List_IsInstantiated = True
            Return _salesOrderAssetType_List
        End Get
    End Property

    Public ReadOnly Property SalesOrderFile_IsInstantiated As Boolean
        Get
            Return _salesOrderFile_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderFile As GALROREN.Common.DAL.Silos.SalesOrderFile.API
        Get
            If _salesOrderFile Is Nothing Then _salesOrderFile = New GALROREN.Common.DAL.Silos.SalesOrderFile.API(DBConnection.AppDbCredentials)
            _salesOrderFile_IsInstantiated = True
            Return _salesOrderFile
        End Get
    End Property

    Public ReadOnly Property SalesOrderLine_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine As GALROREN.Common.DAL.Silos.SalesOrderLine.API
        Get
            ' SalesOrderLine and the SalesOrderLine_ accessors are separate objects, and
            ' reading one never builds another.
            If _salesOrderLine Is Nothing Then _salesOrderLine = New GALROREN.Common.DAL.Silos.SalesOrderLine.API(DBConnection.AppDbCredentials)
            _salesOrderLine_IsInstantiated = True
            Return _salesOrderLine
        End Get
    End Property

    Public ReadOnly Property SalesOrderLine_AdditionalAsset_ReportList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_AdditionalAsset_ReportList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_AdditionalAsset_ReportList As GALROREN.Common.DAL.Silos.SalesOrderLine_AdditionalAsset_ReportList.API
        Get
            If _salesOrderLine_AdditionalAsset_ReportList Is Nothing Then _salesOrderLine_AdditionalAsset_ReportList = New GALROREN.Common.DAL.Silos.SalesOrderLine_AdditionalAsset_ReportList.API(DBConnection.AppDbCredentials)
            _salesOrderLine_AdditionalAsset_ReportList_IsInstantiated = True
            Return _salesOrderLine_AdditionalAsset_ReportList
        End Get
    End Property

    Public ReadOnly Property SalesOrderLine_ApproveAllForDestruction_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ApproveAllForDestruction_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_ApproveAllForDestruction As GALROREN.Common.DAL.Silos.SalesOrderLine_ApproveAllForDestruction.API
        Get
            If _salesOrderLine_ApproveAllForDestruction Is Nothing Then _salesOrderLine_ApproveAllForDestruction = New GALROREN.Common.DAL.Silos.SalesOrderLine_ApproveAllForDestruction.API(DBConnection.AppDbCredentials)
            _salesOrderLine_ApproveAllForDestruction_IsInstantiated = True
            Return _salesOrderLine_ApproveAllForDestruction
        End Get
    End Property

    Public ReadOnly Property SalesOrderLine_ApproveAllForDispatch_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ApproveAllForDispatch_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_ApproveAllForDispatch As GALROREN.Common.DAL.Silos.SalesOrderLine_ApproveAllForDispatch.API
        Get
            If _salesOrderLine_ApproveAllForDispatch Is Nothing Then _salesOrderLine_ApproveAllForDispatch = New GALROREN.Common.DAL.Silos.SalesOrderLine_ApproveAllForDispatch.API(DBConnection.AppDbCredentials)
            _salesOrderLine_ApproveAllForDispatch_IsInstantiated = True
            Return _salesOrderLine_ApproveAllForDispatch
        End Get
    End Property

    Public ReadOnly Property SalesOrderLine_ApproveDispatch_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ApproveDispatch_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_ApproveDispatch As GALROREN.Common.DAL.Silos.SalesOrderLine_ApproveDispatch.API
        Get
            If _salesOrderLine_ApproveDispatch Is Nothing Then _salesOrderLine_ApproveDispatch = New GALROREN.Common.DAL.Silos.SalesOrderLine_ApproveDispatch.API(DBConnection.AppDbCredentials)
            _salesOrderLine_ApproveDispatch_IsInstantiated = True
            Return _salesOrderLine_ApproveDispatch
        End Get
    End Property

    Public ReadOnly Property SalesOrderLine_AssetMatchTypeID_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_AssetMatchTypeID_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_AssetMatchTypeID As GALROREN.Common.DAL.Silos.SalesOrderLine_AssetMatchTypeID.API
        Get
            If _salesOrderLine_AssetMatchTypeID Is Nothing Then _salesOrderLine_AssetMatchTypeID = New GALROREN.Common.DAL.Silos.SalesOrderLine_AssetMatchTypeID.API(DBConnection.AppDbCredentials)
            _salesOrderLine_AssetMatchTypeID_IsInstantiated = True
            Return _salesOrderLine_AssetMatchTypeID
        End Get
    End Property

    Public ReadOnly Property SalesOrderLine_AssetReportStatusID_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_AssetReportStatusID_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_AssetReportStatusID As GALROREN.Common.DAL.Silos.SalesOrderLine_AssetReportStatusID.API
        Get
            If _salesOrderLine_AssetReportStatusID Is Nothing Then _salesOrderLine_AssetReportStatusID = New GALROREN.Common.DAL.Silos.SalesOrderLine_AssetReportStatusID.API(DBConnection.AppDbCredentials)
            _salesOrderLine_AssetReportStatusID_IsInstantiated = True
            Return _salesOrderLine_AssetReportStatusID
        End Get
    End Property

    Public ReadOnly Property SalesOrderLine_AssetSerialNo_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_AssetSerialNo_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_AssetSerialNo As GALROREN.Common.DAL.Silos.SalesOrderLine_AssetSerialNo.API
        Get
            If _salesOrderLine_AssetSerialNo Is Nothing Then _salesOrderLine_AssetSerialNo = New GALROREN.Common.DAL.Silos.SalesOrderLine_AssetSerialNo.API(DBConnection.AppDbCredentials)
            _salesOrderLine_AssetSerialNo_IsInstantiated = True
            Return _salesOrderLine_AssetSerialNo
        End Get
    End Property

    Public ReadOnly Property SalesOrderLine_AssetSerialNoList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_AssetSerialNoList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_AssetSerialNoList As GALROREN.Common.DAL.Silos.SalesOrderLine_AssetSerialNoList.API
        Get
            If _salesOrderLine_AssetSerialNoList Is Nothing Then _salesOrderLine_AssetSerialNoList = New GALROREN.Common.DAL.Silos.SalesOrderLine_AssetSerialNoList.API(DBConnection.AppDbCredentials)
            _salesOrderLine_AssetSerialNoList_IsInstantiated = True
            Return _salesOrderLine_AssetSerialNoList
        End Get
    End Property

    Public ReadOnly Property SalesOrderLine_AssetServiceItem_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_AssetServiceItem_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_AssetServiceItem As GALROREN.Common.DAL.Silos.SalesOrderLine_AssetServiceItem.API
        Get
            If _salesOrderLine_AssetServiceItem Is Nothing Then _salesOrderLine_AssetServiceItem = New GALROREN.Common.DAL.Silos.SalesOrderLine_AssetServiceItem.API(DBConnection.AppDbCredentials)
            _salesOrderLine_AssetServiceItem_IsInstantiated = True
            Return _salesOrderLine_AssetServiceItem
        End Get
    End Property

    Public ReadOnly Property SalesOrderLine_AssetServiceItemCalcTotals_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_AssetServiceItemCalcTotals_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_AssetServiceItemCalcTotals As GALROREN.Common.DAL.Silos.SalesOrderLine_AssetServiceItemCalcTotals.API
        Get
            If _salesOrderLine_AssetServiceItemCalcTotals Is Nothing Then _salesOrderLine_AssetServiceItemCalcTotals = New GALROREN.Common.DAL.Silos.SalesOrderLine_AssetServiceItemCalcTotals.API(DBConnection.AppDbCredentials)
            _salesOrderLine_AssetServiceItemCalcTotals_IsInstantiated = True
            Return _salesOrderLine_AssetServiceItemCalcTotals
        End Get
    End Property

    Public ReadOnly Property SalesOrderLine_AuditTrail_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_AuditTrail_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_AuditTrail As GALROREN.Common.DAL.Silos.SalesOrderLine_AuditTrail.API
        Get
            If _salesOrderLine_AuditTrail Is Nothing Then _salesOrderLine_AuditTrail = New GALROREN.Common.DAL.Silos.SalesOrderLine_AuditTrail.API(DBConnection.AppDbCredentials)
            _salesOrderLine_AuditTrail_IsInstantiated = True
            Return _salesOrderLine_AuditTrail
        End Get
    End Property

    Public ReadOnly Property SalesOrderLine_ByAssetID_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ByAssetID_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_ByAssetID As GALROREN.Common.DAL.Silos.SalesOrderLine_ByAssetID.API
        Get
            ' As with every accessor here, the credentials are read only on the first Get per
            ' instance, and the cached object is returned after that.
            If _salesOrderLine_ByAssetID Is Nothing Then _salesOrderLine_ByAssetID = New GALROREN.Common.DAL.Silos.SalesOrderLine_ByAssetID.API(DBConnection.AppDbCredentials)
            _salesOrderLine_ByAssetID_IsInstantiated = True
            Return _salesOrderLine_ByAssetID
        End Get
    End Property

#End Region




#Region " SalesOrderLine_ByDispatchLoadID "

    ''' <summary>
    ''' Lets a caller check whether the handler exists without creating it, because reading
    ''' SalesOrderLine_ByDispatchLoadID itself builds one. A True result means the backing field
    ''' holds a handler, since the flag is only set after construction has succeeded.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ByDispatchLoadID_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ByDispatchLoadID_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built on the first read and kept for the life of this service object, so every later
    ''' read returns the same instance.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ByDispatchLoadID As SalesOrderLine_ByDispatchLoadID.API
        Get
            If _salesOrderLine_ByDispatchLoadID Is Nothing Then
                ' The credentials are read from DBConnection.AppDbCredentials only at this
                ' moment, so a later change there does not reach a handler that already
                ' exists. If the constructor throws, the field stays Nothing and the flag
                ' stays False, and the next read tries again.
                _salesOrderLine_ByDispatchLoadID = New SalesOrderLine_ByDispatchLoadID.API(DBConnection.AppDbCredentials)
            End If
            ' This sits after the Nothing check so that every successful read sets it, not
            ' only the read that built the handler. Moved above the construction, it would
            ' report True even when the constructor threw.
            _salesOrderLine_ByDispatchLoadID_IsInstantiated = True
            Return _salesOrderLine_ByDispatchLoadID
        End Get
    End Property

#End Region


#Region " SalesOrderLine_ByDispatchOrderID "

    ''' <summary>
    ''' Reading this does not create the handler. Reading SalesOrderLine_ByDispatchOrderID does.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ByDispatchOrderID_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ByDispatchOrderID_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Created on first read with the credentials current at that moment, then reused on every
    ''' later read.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ByDispatchOrderID As SalesOrderLine_ByDispatchOrderID.API
        Get
            If _salesOrderLine_ByDispatchOrderID Is Nothing Then
                _salesOrderLine_ByDispatchOrderID = New SalesOrderLine_ByDispatchOrderID.API(DBConnection.AppDbCredentials)
            End If
            ' Reached only after a handler exists, so True always comes with a non-Nothing
            ' field.
            _salesOrderLine_ByDispatchOrderID_IsInstantiated = True
            Return _salesOrderLine_ByDispatchOrderID
        End Get
    End Property

#End Region


#Region " SalesOrderLine_CalcSuggestedServiceContractID "

    ''' <summary>
    ''' Stays False until SalesOrderLine_CalcSuggestedServiceContractID is first read without
    ''' throwing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_CalcSuggestedServiceContractID_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_CalcSuggestedServiceContractID_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' One instance per service object. A failed construction leaves the field Nothing, so the
    ''' next read retries.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_CalcSuggestedServiceContractID As SalesOrderLine_CalcSuggestedServiceContractID.API
        Get
            If _salesOrderLine_CalcSuggestedServiceContractID Is Nothing Then
                _salesOrderLine_CalcSuggestedServiceContractID = New SalesOrderLine_CalcSuggestedServiceContractID.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_CalcSuggestedServiceContractID_IsInstantiated = True
            Return _salesOrderLine_CalcSuggestedServiceContractID
        End Get
    End Property

#End Region


#Region " SalesOrderLine_CalcTotals "

    ''' <summary>
    ''' Use this rather than the handler property when checking existence, because the handler
    ''' property builds on read.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_CalcTotals_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_CalcTotals_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Credentials are taken once, when the first read constructs the handler. Later reads
    ''' reuse it unchanged.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_CalcTotals As SalesOrderLine_CalcTotals.API
        Get
            If _salesOrderLine_CalcTotals Is Nothing Then
                _salesOrderLine_CalcTotals = New SalesOrderLine_CalcTotals.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_CalcTotals_IsInstantiated = True
            Return _salesOrderLine_CalcTotals
        End Get
    End Property

#End Region


#Region " SalesOrderLine_CheckedInList "

    ''' <summary>
    ''' False until the first successful read of SalesOrderLine_CheckedInList, and never reset
    ''' here.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_CheckedInList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_CheckedInList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Builds the handler on first read and returns the cached instance after that.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_CheckedInList As SalesOrderLine_CheckedInList.API
        Get
            If _salesOrderLine_CheckedInList Is Nothing Then
                _salesOrderLine_CheckedInList = New SalesOrderLine_CheckedInList.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_CheckedInList_IsInstantiated = True
            Return _salesOrderLine_CheckedInList
        End Get
    End Property

#End Region


#Region " SalesOrderLine_CheckedInRefresh "

    ''' <summary>
    ''' Checking this never constructs the refresh handler.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_CheckedInRefresh_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_CheckedInRefresh_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Credentials are captured only at construction, and later reads return the same handler.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_CheckedInRefresh As SalesOrderLine_CheckedInRefresh.API
        Get
            If _salesOrderLine_CheckedInRefresh Is Nothing Then
                _salesOrderLine_CheckedInRefresh = New SalesOrderLine_CheckedInRefresh.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_CheckedInRefresh_IsInstantiated = True
            Return _salesOrderLine_CheckedInRefresh
        End Get
    End Property

#End Region


#Region " SalesOrderLine_CheckedInWebList "

    ''' <summary>
    ''' Becomes True on the first read of SalesOrderLine_CheckedInWebList that does not throw.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_CheckedInWebList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_CheckedInWebList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Created once per service object, with a retry on the next read if the constructor
    ''' failed.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_CheckedInWebList As SalesOrderLine_CheckedInWebList.API
        Get
            If _salesOrderLine_CheckedInWebList Is Nothing Then
                _salesOrderLine_CheckedInWebList = New SalesOrderLine_CheckedInWebList.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_CheckedInWebList_IsInstantiated = True
            Return _salesOrderLine_CheckedInWebList
        End Get
    End Property

#End Region


#Region " SalesOrderLine_CheckIn "

    ''' <summary>
    ''' Reports existence without the side effect of building the handler.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_CheckIn_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_CheckIn_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built on the first read from the current DBConnection.AppDbCredentials and cached after
    ''' that.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_CheckIn As SalesOrderLine_CheckIn.API
        Get
            If _salesOrderLine_CheckIn Is Nothing Then
                _salesOrderLine_CheckIn = New SalesOrderLine_CheckIn.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_CheckIn_IsInstantiated = True
            Return _salesOrderLine_CheckIn
        End Get
    End Property

#End Region


#Region " SalesOrderLine_CheckInChangeList "

    ''' <summary>
    ''' Stays False until the handler below has been read successfully.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_CheckInChangeList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_CheckInChangeList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily built and then shared by every caller of this service object.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_CheckInChangeList As SalesOrderLine_CheckInChangeList.API
        Get
            If _salesOrderLine_CheckInChangeList Is Nothing Then
                _salesOrderLine_CheckInChangeList = New SalesOrderLine_CheckInChangeList.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_CheckInChangeList_IsInstantiated = True
            Return _salesOrderLine_CheckInChangeList
        End Get
    End Property

#End Region


#Region " SalesOrderLine_CheckInEditor "

    ''' <summary>
    ''' Safe to query before first use, because reading it does not create the editor handler.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_CheckInEditor_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_CheckInEditor_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The first read constructs the handler, and every later read returns that same instance.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_CheckInEditor As SalesOrderLine_CheckInEditor.API
        Get
            If _salesOrderLine_CheckInEditor Is Nothing Then
                _salesOrderLine_CheckInEditor = New SalesOrderLine_CheckInEditor.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_CheckInEditor_IsInstantiated = True
            Return _salesOrderLine_CheckInEditor
        End Get
    End Property

#End Region


#Region " SalesOrderLine_CheckInPhoto "

    ''' <summary>
    ''' True only once SalesOrderLine_CheckInPhoto has been read and the construction succeeded.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_CheckInPhoto_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_CheckInPhoto_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Credentials are fixed at first construction. A change to DBConnection.AppDbCredentials
    ''' afterwards does not affect this instance.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_CheckInPhoto As SalesOrderLine_CheckInPhoto.API
        Get
            If _salesOrderLine_CheckInPhoto Is Nothing Then
                _salesOrderLine_CheckInPhoto = New SalesOrderLine_CheckInPhoto.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_CheckInPhoto_IsInstantiated = True
            Return _salesOrderLine_CheckInPhoto
        End Get
    End Property

#End Region


#Region " SalesOrderLine_ClearConveyor "

    ''' <summary>
    ''' Querying this does not build the handler.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ClearConveyor_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ClearConveyor_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Constructed on first read and reused after that. A constructor exception leaves nothing
    ''' cached.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ClearConveyor As SalesOrderLine_ClearConveyor.API
        Get
            If _salesOrderLine_ClearConveyor Is Nothing Then
                _salesOrderLine_ClearConveyor = New SalesOrderLine_ClearConveyor.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_ClearConveyor_IsInstantiated = True
            Return _salesOrderLine_ClearConveyor
        End Get
    End Property

#End Region


#Region " SalesOrderLine_ClearLastForeignAssetDecisionByUID "

    ''' <summary>
    ''' False until the first successful read of the handler below.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ClearLastForeignAssetDecisionByUID_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ClearLastForeignAssetDecisionByUID_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' One cached handler per service object, created from the credentials current at the first
    ''' read.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ClearLastForeignAssetDecisionByUID As SalesOrderLine_ClearLastForeignAssetDecisionByUID.API
        Get
            If _salesOrderLine_ClearLastForeignAssetDecisionByUID Is Nothing Then
                _salesOrderLine_ClearLastForeignAssetDecisionByUID = New SalesOrderLine_ClearLastForeignAssetDecisionByUID.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_ClearLastForeignAssetDecisionByUID_IsInstantiated = True
            Return _salesOrderLine_ClearLastForeignAssetDecisionByUID
        End Get
    End Property

#End Region


#Region " SalesOrderLine_ClearLastRepatAssetDecisionByUID "

    ''' <summary>
    ''' Reading this leaves the handler uncreated.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ClearLastRepatAssetDecisionByUID_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ClearLastRepatAssetDecisionByUID_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily constructed, and the same instance is returned on each later read.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ClearLastRepatAssetDecisionByUID As SalesOrderLine_ClearLastRepatAssetDecisionByUID.API
        Get
            If _salesOrderLine_ClearLastRepatAssetDecisionByUID Is Nothing Then
                _salesOrderLine_ClearLastRepatAssetDecisionByUID = New SalesOrderLine_ClearLastRepatAssetDecisionByUID.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_ClearLastRepatAssetDecisionByUID_IsInstantiated = True
            Return _salesOrderLine_ClearLastRepatAssetDecisionByUID
        End Get
    End Property

#End Region


#Region " SalesOrderLine_Commit "

    ''' <summary>
    ''' Becomes True on the first successful read of SalesOrderLine_Commit and is not reset
    ''' here.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_Commit_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_Commit_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built once from DBConnection.AppDbCredentials and cached. If the build fails, the next
    ''' read tries again.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_Commit As SalesOrderLine_Commit.API
        Get
            If _salesOrderLine_Commit Is Nothing Then
                _salesOrderLine_Commit = New SalesOrderLine_Commit.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_Commit_IsInstantiated = True
            Return _salesOrderLine_Commit
        End Get
    End Property

#End Region


#Region " SalesOrderLine_ConveyorList "

    ''' <summary>
    ''' Check this, not the handler property, to avoid creating the handler.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ConveyorList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ConveyorList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The first read creates the handler, and later reads return it.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ConveyorList As SalesOrderLine_ConveyorList.API
        Get
            If _salesOrderLine_ConveyorList Is Nothing Then
                _salesOrderLine_ConveyorList = New SalesOrderLine_ConveyorList.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_ConveyorList_IsInstantiated = True
            Return _salesOrderLine_ConveyorList
        End Get
    End Property

#End Region


#Region " SalesOrderLine_DeleteIncorrectCheckIn "

    ''' <summary>
    ''' Stays False until the handler below has been read without an exception.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_DeleteIncorrectCheckIn_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_DeleteIncorrectCheckIn_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Credentials are taken at first construction only, and the instance is reused after that.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_DeleteIncorrectCheckIn As SalesOrderLine_DeleteIncorrectCheckIn.API
        Get
            If _salesOrderLine_DeleteIncorrectCheckIn Is Nothing Then
                _salesOrderLine_DeleteIncorrectCheckIn = New SalesOrderLine_DeleteIncorrectCheckIn.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_DeleteIncorrectCheckIn_IsInstantiated = True
            Return _salesOrderLine_DeleteIncorrectCheckIn
        End Get
    End Property

#End Region


#Region " SalesOrderLine_Destroy "

    ''' <summary>
    ''' Reports existence with no side effect.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_Destroy_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_Destroy_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Created on first read and cached for this service object.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_Destroy As SalesOrderLine_Destroy.API
        Get
            If _salesOrderLine_Destroy Is Nothing Then
                _salesOrderLine_Destroy = New SalesOrderLine_Destroy.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_Destroy_IsInstantiated = True
            Return _salesOrderLine_Destroy
        End Get
    End Property

#End Region


#Region " SalesOrderLine_DestroyAll "

    ''' <summary>
    ''' True once SalesOrderLine_DestroyAll has been read successfully, and never reset here.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_DestroyAll_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_DestroyAll_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' One instance per service object, built lazily from the credentials current at that
    ''' moment.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_DestroyAll As SalesOrderLine_DestroyAll.API
        Get
            If _salesOrderLine_DestroyAll Is Nothing Then
                _salesOrderLine_DestroyAll = New SalesOrderLine_DestroyAll.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_DestroyAll_IsInstantiated = True
            Return _salesOrderLine_DestroyAll
        End Get
    End Property

#End Region


#Region " SalesOrderLine_Destroyed_ReportList "

    ''' <summary>
    ''' Reading this does not construct the report handler.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_Destroyed_ReportList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_Destroyed_ReportList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Constructed on the first read and returned unchanged on later reads.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_Destroyed_ReportList As SalesOrderLine_Destroyed_ReportList.API
        Get
            If _salesOrderLine_Destroyed_ReportList Is Nothing Then
                _salesOrderLine_Destroyed_ReportList = New SalesOrderLine_Destroyed_ReportList.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_Destroyed_ReportList_IsInstantiated = True
            Return _salesOrderLine_Destroyed_ReportList
        End Get
    End Property

#End Region


#Region " SalesOrderLine_DestructionApprovalList "

    ''' <summary>
    ''' False until the first successful read of the handler below.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_DestructionApprovalList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_DestructionApprovalList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily built, and a failed construction is retried on the next read.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_DestructionApprovalList As SalesOrderLine_DestructionApprovalList.API
        Get
            If _salesOrderLine_DestructionApprovalList Is Nothing Then
                _salesOrderLine_DestructionApprovalList = New SalesOrderLine_DestructionApprovalList.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_DestructionApprovalList_IsInstantiated = True
            Return _salesOrderLine_DestructionApprovalList
        End Get
    End Property

#End Region


#Region " SalesOrderLine_DestructionApproved_ReportList "

    ''' <summary>
    ''' Lets callers test for the handler without building it.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_DestructionApproved_ReportList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_DestructionApproved_ReportList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built from the credentials current at first read and cached after that.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_DestructionApproved_ReportList As SalesOrderLine_DestructionApproved_ReportList.API
        Get
            If _salesOrderLine_DestructionApproved_ReportList Is Nothing Then
                _salesOrderLine_DestructionApproved_ReportList = New SalesOrderLine_DestructionApproved_ReportList.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_DestructionApproved_ReportList_IsInstantiated = True
            Return _salesOrderLine_DestructionApproved_ReportList
        End Get
    End Property

#End Region


#Region " SalesOrderLine_DestructionList "

    ''' <summary>
    ''' Becomes True after the first read of SalesOrderLine_DestructionList that does not throw.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_DestructionList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_DestructionList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' First read constructs the handler, and later reads reuse it.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_DestructionList As SalesOrderLine_DestructionList.API
        Get
            If _salesOrderLine_DestructionList Is Nothing Then
                _salesOrderLine_DestructionList = New SalesOrderLine_DestructionList.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_DestructionList_IsInstantiated = True
            Return _salesOrderLine_DestructionList
        End Get
    End Property

#End Region


#Region " SalesOrderLine_DispatchApprovalList "

    ''' <summary>
    ''' Querying this never creates the handler.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_DispatchApprovalList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_DispatchApprovalList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Cached per service object after the first successful construction.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_DispatchApprovalList As SalesOrderLine_DispatchApprovalList.API
        Get
            If _salesOrderLine_DispatchApprovalList Is Nothing Then
                _salesOrderLine_DispatchApprovalList = New SalesOrderLine_DispatchApprovalList.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_DispatchApprovalList_IsInstantiated = True
            Return _salesOrderLine_DispatchApprovalList
        End Get
    End Property

#End Region


#Region " SalesOrderLine_DispatchApproved_ReportList "

    ''' <summary>
    ''' Stays False until the report handler below is read successfully.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_DispatchApproved_ReportList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_DispatchApproved_ReportList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Credentials are captured once, when this handler is first built.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_DispatchApproved_ReportList As SalesOrderLine_DispatchApproved_ReportList.API
        Get
            If _salesOrderLine_DispatchApproved_ReportList Is Nothing Then
                _salesOrderLine_DispatchApproved_ReportList = New SalesOrderLine_DispatchApproved_ReportList.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_DispatchApproved_ReportList_IsInstantiated = True
            Return _salesOrderLine_DispatchApproved_ReportList
        End Get
    End Property

#End Region


#Region " SalesOrderLine_Dispatched_ReportList "

    ''' <summary>
    ''' Reading this has no side effect on the handler.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_Dispatched_ReportList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_Dispatched_ReportList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily created, then the same instance is returned each time.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_Dispatched_ReportList As SalesOrderLine_Dispatched_ReportList.API
        Get
            If _salesOrderLine_Dispatched_ReportList Is Nothing Then
                _salesOrderLine_Dispatched_ReportList = New SalesOrderLine_Dispatched_ReportList.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_Dispatched_ReportList_IsInstantiated = True
            Return _salesOrderLine_Dispatched_ReportList
        End Get
    End Property

#End Region


#Region " SalesOrderLine_DispatchLayerStockLocationID "

    ''' <summary>
    ''' True only after SalesOrderLine_DispatchLayerStockLocationID has been read without an
    ''' exception.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_DispatchLayerStockLocationID_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_DispatchLayerStockLocationID_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built on first read from DBConnection.AppDbCredentials and reused after that.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_DispatchLayerStockLocationID As SalesOrderLine_DispatchLayerStockLocationID.API
        Get
            If _salesOrderLine_DispatchLayerStockLocationID Is Nothing Then
                _salesOrderLine_DispatchLayerStockLocationID = New SalesOrderLine_DispatchLayerStockLocationID.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_DispatchLayerStockLocationID_IsInstantiated = True
            Return _salesOrderLine_DispatchLayerStockLocationID
        End Get
    End Property

#End Region


#Region " SalesOrderLine_DispatchPalletStockLocationID "

    ''' <summary>
    ''' Check existence here to avoid building the handler.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_DispatchPalletStockLocationID_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_DispatchPalletStockLocationID_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' One cached instance per service object. A failed constructor leaves the field Nothing,
    ''' so the next read retries.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_DispatchPalletStockLocationID As SalesOrderLine_DispatchPalletStockLocationID.API
        Get
            If _salesOrderLine_DispatchPalletStockLocationID Is Nothing Then
                _salesOrderLine_DispatchPalletStockLocationID = New SalesOrderLine_DispatchPalletStockLocationID.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_DispatchPalletStockLocationID_IsInstantiated = True
            Return _salesOrderLine_DispatchPalletStockLocationID
        End Get
    End Property

#End Region


#Region " SalesOrderLine_ExpectedAsset_ReportList "

    ''' <summary>
    ''' False until the first successful read of the handler below, and not reset here.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ExpectedAsset_ReportList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ExpectedAsset_ReportList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Constructed lazily on first read and reused on every later read.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ExpectedAsset_ReportList As SalesOrderLine_ExpectedAsset_ReportList.API
        Get
            If _salesOrderLine_ExpectedAsset_ReportList Is Nothing Then
                _salesOrderLine_ExpectedAsset_ReportList = New SalesOrderLine_ExpectedAsset_ReportList.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_ExpectedAsset_ReportList_IsInstantiated = True
            Return _salesOrderLine_ExpectedAsset_ReportList
        End Get
    End Property

#End Region


#Region " SalesOrderLine_FailedInWarranty_ReportList "

    ''' <summary>
    ''' Reading this does not construct the handler.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_FailedInWarranty_ReportList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_FailedInWarranty_ReportList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Credentials are fixed when the first read builds the handler.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_FailedInWarranty_ReportList As SalesOrderLine_FailedInWarranty_ReportList.API
        Get
            If _salesOrderLine_FailedInWarranty_ReportList Is Nothing Then
                _salesOrderLine_FailedInWarranty_ReportList = New SalesOrderLine_FailedInWarranty_ReportList.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_FailedInWarranty_ReportList_IsInstantiated = True
            Return _salesOrderLine_FailedInWarranty_ReportList
        End Get
    End Property

#End Region


#Region " SalesOrderLine_FailedNonWarranty_ReportList "

    ''' <summary>
    ''' Becomes True on the first read of the handler below that does not throw.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_FailedNonWarranty_ReportList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_FailedNonWarranty_ReportList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built once and cached for this service object.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_FailedNonWarranty_ReportList As SalesOrderLine_FailedNonWarranty_ReportList.API
        Get
            If _salesOrderLine_FailedNonWarranty_ReportList Is Nothing Then
                _salesOrderLine_FailedNonWarranty_ReportList = New SalesOrderLine_FailedNonWarranty_ReportList.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_FailedNonWarranty_ReportList_IsInstantiated = True
            Return _salesOrderLine_FailedNonWarranty_ReportList
        End Get
    End Property

#End Region


#Region " SalesOrderLine_FailedOutWarranty_ReportList "

    ''' <summary>
    ''' Reports existence without the side effect of building the handler.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_FailedOutWarranty_ReportList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_FailedOutWarranty_ReportList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The first read creates the handler, and subsequent reads return that same instance.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_FailedOutWarranty_ReportList As SalesOrderLine_FailedOutWarranty_ReportList.API
        Get
            If _salesOrderLine_FailedOutWarranty_ReportList Is Nothing Then
                _salesOrderLine_FailedOutWarranty_ReportList = New SalesOrderLine_FailedOutWarranty_ReportList.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_FailedOutWarranty_ReportList_IsInstantiated = True
            Return _salesOrderLine_FailedOutWarranty_ReportList
        End Get
    End Property

#End Region


#Region " SalesOrderLine_FailedUnknownWarranty_ReportList "

    ''' <summary>
    ''' Stays False until SalesOrderLine_FailedUnknownWarranty_ReportList is first read
    ''' successfully.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_FailedUnknownWarranty_ReportList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_FailedUnknownWarranty_ReportList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily built from the credentials current at first read, then cached.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_FailedUnknownWarranty_ReportList As SalesOrderLine_FailedUnknownWarranty_ReportList.API
        Get
            If _salesOrderLine_FailedUnknownWarranty_ReportList Is Nothing Then
                _salesOrderLine_FailedUnknownWarranty_ReportList = New SalesOrderLine_FailedUnknownWarranty_ReportList.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_FailedUnknownWarranty_ReportList_IsInstantiated = True
            Return _salesOrderLine_FailedUnknownWarranty_ReportList
        End Get
    End Property

#End Region


#Region " SalesOrderLine_ForeignAssetActionText "

    ''' <summary>
    ''' Querying this does not create the handler.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ForeignAssetActionText_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ForeignAssetActionText_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Created on first read and reused after that. A failure leaves nothing cached.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ForeignAssetActionText As SalesOrderLine_ForeignAssetActionText.API
        Get
            If _salesOrderLine_ForeignAssetActionText Is Nothing Then
                _salesOrderLine_ForeignAssetActionText = New SalesOrderLine_ForeignAssetActionText.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_ForeignAssetActionText_IsInstantiated = True
            Return _salesOrderLine_ForeignAssetActionText
        End Get
    End Property

#End Region


#Region " SalesOrderLine_ForeignAssetConfirmedList "

    ''' <summary>
    ''' False until the handler below has been read without an exception.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ForeignAssetConfirmedList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ForeignAssetConfirmedList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' One instance per service object, built on first read.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ForeignAssetConfirmedList As SalesOrderLine_ForeignAssetConfirmedList.API
        Get
            If _salesOrderLine_ForeignAssetConfirmedList Is Nothing Then
                _salesOrderLine_ForeignAssetConfirmedList = New SalesOrderLine_ForeignAssetConfirmedList.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_ForeignAssetConfirmedList_IsInstantiated = True
            Return _salesOrderLine_ForeignAssetConfirmedList
        End Get
    End Property

#End Region


#Region " SalesOrderLine_ForeignAssetConfirmedSummaryList "

    ''' <summary>
    ''' Checking this never builds the summary handler.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ForeignAssetConfirmedSummaryList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ForeignAssetConfirmedSummaryList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Credentials are captured only at first construction, and later reads reuse the handler.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ForeignAssetConfirmedSummaryList As SalesOrderLine_ForeignAssetConfirmedSummaryList.API
        Get
            If _salesOrderLine_ForeignAssetConfirmedSummaryList Is Nothing Then
                _salesOrderLine_ForeignAssetConfirmedSummaryList = New SalesOrderLine_ForeignAssetConfirmedSummaryList.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_ForeignAssetConfirmedSummaryList_IsInstantiated = True
            Return _salesOrderLine_ForeignAssetConfirmedSummaryList
        End Get
    End Property

#End Region


#Region " SalesOrderLine_ForeignAssetConsignmentClientEmailSent "

    ''' <summary>
    ''' True once the handler below has been read successfully, and never reset here.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ForeignAssetConsignmentClientEmailSent_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ForeignAssetConsignmentClientEmailSent_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily constructed and then shared by every caller of this service object.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ForeignAssetConsignmentClientEmailSent As SalesOrderLine_ForeignAssetConsignmentClientEmailSent.API
        Get
            If _salesOrderLine_ForeignAssetConsignmentClientEmailSent Is Nothing Then
                _salesOrderLine_ForeignAssetConsignmentClientEmailSent = New SalesOrderLine_ForeignAssetConsignmentClientEmailSent.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_ForeignAssetConsignmentClientEmailSent_IsInstantiated = True
            Return _salesOrderLine_ForeignAssetConsignmentClientEmailSent
        End Get
    End Property

#End Region


#Region " SalesOrderLine_ForeignAssetDecision "

    ''' <summary>
    ''' Reading this leaves the handler uncreated.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ForeignAssetDecision_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ForeignAssetDecision_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built on the first read from DBConnection.AppDbCredentials and returned unchanged after
    ''' that.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ForeignAssetDecision As SalesOrderLine_ForeignAssetDecision.API
        Get
            If _salesOrderLine_ForeignAssetDecision Is Nothing Then
                _salesOrderLine_ForeignAssetDecision = New SalesOrderLine_ForeignAssetDecision.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_ForeignAssetDecision_IsInstantiated = True
            Return _salesOrderLine_ForeignAssetDecision
        End Get
    End Property

#End Region


#Region " SalesOrderLine_ForeignAssetDecisionInProgressList "

    ''' <summary>
    ''' Stays False until the first successful read of the handler below.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ForeignAssetDecisionInProgressList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ForeignAssetDecisionInProgressList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Constructed once per service object, with a retry on the next read if construction
    ''' threw.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ForeignAssetDecisionInProgressList As SalesOrderLine_ForeignAssetDecisionInProgressList.API
        Get
            If _salesOrderLine_ForeignAssetDecisionInProgressList Is Nothing Then
                _salesOrderLine_ForeignAssetDecisionInProgressList = New SalesOrderLine_ForeignAssetDecisionInProgressList.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_ForeignAssetDecisionInProgressList_IsInstantiated = True
            Return _salesOrderLine_ForeignAssetDecisionInProgressList
        End Get
    End Property

#End Region


#Region " SalesOrderLine_ForeignAssetDecisionReviewList "

    ''' <summary>
    ''' Reports existence with no side effect.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ForeignAssetDecisionReviewList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ForeignAssetDecisionReviewList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The first read builds the handler, and later reads return it.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ForeignAssetDecisionReviewList As SalesOrderLine_ForeignAssetDecisionReviewList.API
        Get
            If _salesOrderLine_ForeignAssetDecisionReviewList Is Nothing Then
                _salesOrderLine_ForeignAssetDecisionReviewList = New SalesOrderLine_ForeignAssetDecisionReviewList.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_ForeignAssetDecisionReviewList_IsInstantiated = True
            Return _salesOrderLine_ForeignAssetDecisionReviewList
        End Get
    End Property

#End Region


#Region " SalesOrderLine_ForeignAssetDispatchDestructionList "

    ''' <summary>
    ''' Becomes True after the first read of the handler below that does not throw.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ForeignAssetDispatchDestructionList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ForeignAssetDispatchDestructionList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Cached after first construction. Credentials changed later do not reach this instance.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ForeignAssetDispatchDestructionList As SalesOrderLine_ForeignAssetDispatchDestructionList.API
        Get
            If _salesOrderLine_ForeignAssetDispatchDestructionList Is Nothing Then
                _salesOrderLine_ForeignAssetDispatchDestructionList = New SalesOrderLine_ForeignAssetDispatchDestructionList.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_ForeignAssetDispatchDestructionList_IsInstantiated = True
            Return _salesOrderLine_ForeignAssetDispatchDestructionList
        End Get
    End Property

#End Region


#Region " SalesOrderLine_ForeignAssetOriginatorClientEmailSent "

    ''' <summary>
    ''' Querying this does not create the handler.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ForeignAssetOriginatorClientEmailSent_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ForeignAssetOriginatorClientEmailSent_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily built on first read and reused for the life of this service object.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ForeignAssetOriginatorClientEmailSent As SalesOrderLine_ForeignAssetOriginatorClientEmailSent.API
        Get
            If _salesOrderLine_ForeignAssetOriginatorClientEmailSent Is Nothing Then
                _salesOrderLine_ForeignAssetOriginatorClientEmailSent = New SalesOrderLine_ForeignAssetOriginatorClientEmailSent.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_ForeignAssetOriginatorClientEmailSent_IsInstantiated = True
            Return _salesOrderLine_ForeignAssetOriginatorClientEmailSent
        End Get
    End Property

#End Region


#Region " SalesOrderLine_ForeignAssetPendingList "

    ''' <summary>
    ''' Returns the backing flag, which starts False like every Boolean field.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ForeignAssetPendingList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ForeignAssetPendingList_IsInstantiated
        End Get
    End Property

#End Region





#Region " Silo Initialisation "

#Region "SalesOrderLine_ForeignAssetPendingList"

    ''' <summary>
    ''' The credentials are passed in only on the first read. Later reads return the cached
    ''' instance, so a change to AppDbCredentials after that point does not reach this helper.
    ''' Me.DBConnection must be set before the first read, or the credential lookup throws a
    ''' NullReferenceException.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ForeignAssetPendingList As GALROREN.Common.DAL.Silos.SalesOrderLine_ForeignAssetPendingList.API
        Get
            ' The single-line If guards only the construction. The flag assignment on the next
            ' line sits outside it and runs on every read. If the constructor throws, the field
            ' stays Nothing and the next read tries again.
            If _salesOrderLine_ForeignAssetPendingList Is Nothing Then _salesOrderLine_ForeignAssetPendingList = New GALROREN.Common.DAL.Silos.SalesOrderLine_ForeignAssetPendingList.API(Me.DBConnection.AppDbCredentials)
            ' This runs after construction, so a failed constructor leaves the flag False. Reading
            ' a cached helper sets the flag to True again, which changes nothing.
            _salesOrderLine_ForeignAssetPendingList_IsInstantiated = True
            Return _salesOrderLine_ForeignAssetPendingList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_ForeignAssetPendingSummaryList helper, declared in
    ''' the next region. Reading it never builds a helper. Check usage through this property,
    ''' because reading the helper property would set the flag itself.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ForeignAssetPendingSummaryList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ForeignAssetPendingSummaryList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_ForeignAssetPendingSummaryList"

    Public ReadOnly Property SalesOrderLine_ForeignAssetPendingSummaryList As GALROREN.Common.DAL.Silos.SalesOrderLine_ForeignAssetPendingSummaryList.API
        Get
            If _salesOrderLine_ForeignAssetPendingSummaryList Is Nothing Then _salesOrderLine_ForeignAssetPendingSummaryList = New GALROREN.Common.DAL.Silos.SalesOrderLine_ForeignAssetPendingSummaryList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_ForeignAssetPendingSummaryList_IsInstantiated = True
            Return _salesOrderLine_ForeignAssetPendingSummaryList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_InvalidImport helper in the next region. Reading it
    ''' builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_InvalidImport_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_InvalidImport_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_InvalidImport"

    Public ReadOnly Property SalesOrderLine_InvalidImport As GALROREN.Common.DAL.Silos.SalesOrderLine_InvalidImport.API
        Get
            If _salesOrderLine_InvalidImport Is Nothing Then _salesOrderLine_InvalidImport = New GALROREN.Common.DAL.Silos.SalesOrderLine_InvalidImport.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_InvalidImport_IsInstantiated = True
            Return _salesOrderLine_InvalidImport
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_InvalidServiceContractList helper in the next region.
    ''' Reading it leaves that helper unbuilt.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_InvalidServiceContractList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_InvalidServiceContractList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_InvalidServiceContractList"

    Public ReadOnly Property SalesOrderLine_InvalidServiceContractList As GALROREN.Common.DAL.Silos.SalesOrderLine_InvalidServiceContractList.API
        Get
            If _salesOrderLine_InvalidServiceContractList Is Nothing Then _salesOrderLine_InvalidServiceContractList = New GALROREN.Common.DAL.Silos.SalesOrderLine_InvalidServiceContractList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_InvalidServiceContractList_IsInstantiated = True
            Return _salesOrderLine_InvalidServiceContractList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_IsCheckedInServiceContractReq helper in the next
    ''' region. Reading it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_IsCheckedInServiceContractReq_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_IsCheckedInServiceContractReq_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_IsCheckedInServiceContractReq"

    Public ReadOnly Property SalesOrderLine_IsCheckedInServiceContractReq As GALROREN.Common.DAL.Silos.SalesOrderLine_IsCheckedInServiceContractReq.API
        Get
            If _salesOrderLine_IsCheckedInServiceContractReq Is Nothing Then _salesOrderLine_IsCheckedInServiceContractReq = New GALROREN.Common.DAL.Silos.SalesOrderLine_IsCheckedInServiceContractReq.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_IsCheckedInServiceContractReq_IsInstantiated = True
            Return _salesOrderLine_IsCheckedInServiceContractReq
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_IsCheckedInServiceContractReqSummary helper in the
    ''' next region. Reading it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_IsCheckedInServiceContractReqSummary_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_IsCheckedInServiceContractReqSummary_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_IsCheckedInServiceContractReqSummary"

    Public ReadOnly Property SalesOrderLine_IsCheckedInServiceContractReqSummary As GALROREN.Common.DAL.Silos.SalesOrderLine_IsCheckedInServiceContractReqSummary.API
        Get
            If _salesOrderLine_IsCheckedInServiceContractReqSummary Is Nothing Then _salesOrderLine_IsCheckedInServiceContractReqSummary = New GALROREN.Common.DAL.Silos.SalesOrderLine_IsCheckedInServiceContractReqSummary.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_IsCheckedInServiceContractReqSummary_IsInstantiated = True
            Return _salesOrderLine_IsCheckedInServiceContractReqSummary
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_LastCheckedIn helper in the next region. Reading it
    ''' does not construct that helper.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_LastCheckedIn_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_LastCheckedIn_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_LastCheckedIn"

    Public ReadOnly Property SalesOrderLine_LastCheckedIn As GALROREN.Common.DAL.Silos.SalesOrderLine_LastCheckedIn.API
        Get
            If _salesOrderLine_LastCheckedIn Is Nothing Then _salesOrderLine_LastCheckedIn = New GALROREN.Common.DAL.Silos.SalesOrderLine_LastCheckedIn.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_LastCheckedIn_IsInstantiated = True
            Return _salesOrderLine_LastCheckedIn
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_List helper in the next region. Reading it builds
    ''' nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_List_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_List_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_List"

    Public ReadOnly Property SalesOrderLine_List As GALROREN.Common.DAL.Silos.SalesOrderLine_List.API
        Get
            If _salesOrderLine_List Is Nothing Then _salesOrderLine_List = New GALROREN.Common.DAL.Silos.SalesOrderLine_List.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_List_IsInstantiated = True
            Return _salesOrderLine_List
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_MissingFileRefID helper in the next region. Reading
    ''' it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_MissingFileRefID_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_MissingFileRefID_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_MissingFileRefID"

    Public ReadOnly Property SalesOrderLine_MissingFileRefID As GALROREN.Common.DAL.Silos.SalesOrderLine_MissingFileRefID.API
        Get
            If _salesOrderLine_MissingFileRefID Is Nothing Then _salesOrderLine_MissingFileRefID = New GALROREN.Common.DAL.Silos.SalesOrderLine_MissingFileRefID.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_MissingFileRefID_IsInstantiated = True
            Return _salesOrderLine_MissingFileRefID
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_MoreWorkReq helper in the next region. Reading it
    ''' does not construct that helper.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_MoreWorkReq_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_MoreWorkReq_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_MoreWorkReq"

    Public ReadOnly Property SalesOrderLine_MoreWorkReq As GALROREN.Common.DAL.Silos.SalesOrderLine_MoreWorkReq.API
        Get
            If _salesOrderLine_MoreWorkReq Is Nothing Then _salesOrderLine_MoreWorkReq = New GALROREN.Common.DAL.Silos.SalesOrderLine_MoreWorkReq.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_MoreWorkReq_IsInstantiated = True
            Return _salesOrderLine_MoreWorkReq
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_OperativeDestructionList helper in the next region.
    ''' Reading it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_OperativeDestructionList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_OperativeDestructionList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_OperativeDestructionList"

    Public ReadOnly Property SalesOrderLine_OperativeDestructionList As GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeDestructionList.API
        Get
            If _salesOrderLine_OperativeDestructionList Is Nothing Then _salesOrderLine_OperativeDestructionList = New GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeDestructionList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_OperativeDestructionList_IsInstantiated = True
            Return _salesOrderLine_OperativeDestructionList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_OperativeProcessingCalc helper in the next region.
    ''' Reading it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_OperativeProcessingCalc_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_OperativeProcessingCalc_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_OperativeProcessingCalc"

    Public ReadOnly Property SalesOrderLine_OperativeProcessingCalc As GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeProcessingCalc.API
        Get
            If _salesOrderLine_OperativeProcessingCalc Is Nothing Then _salesOrderLine_OperativeProcessingCalc = New GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeProcessingCalc.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_OperativeProcessingCalc_IsInstantiated = True
            Return _salesOrderLine_OperativeProcessingCalc
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_OperativeProcessingList helper in the next region.
    ''' Reading it does not construct that helper.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_OperativeProcessingList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_OperativeProcessingList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_OperativeProcessingList"

    Public ReadOnly Property SalesOrderLine_OperativeProcessingList As GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeProcessingList.API
        Get
            If _salesOrderLine_OperativeProcessingList Is Nothing Then _salesOrderLine_OperativeProcessingList = New GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeProcessingList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_OperativeProcessingList_IsInstantiated = True
            Return _salesOrderLine_OperativeProcessingList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_OperativeProcessingRefresh helper in the next region.
    ''' Reading it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_OperativeProcessingRefresh_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_OperativeProcessingRefresh_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_OperativeProcessingRefresh"

    Public ReadOnly Property SalesOrderLine_OperativeProcessingRefresh As GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeProcessingRefresh.API
        Get
            If _salesOrderLine_OperativeProcessingRefresh Is Nothing Then _salesOrderLine_OperativeProcessingRefresh = New GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeProcessingRefresh.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_OperativeProcessingRefresh_IsInstantiated = True
            Return _salesOrderLine_OperativeProcessingRefresh
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_OperativeSummarySubTotalList helper in the next
    ''' region. Reading it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_OperativeSummarySubTotalList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_OperativeSummarySubTotalList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_OperativeSummarySubTotalList"

    Public ReadOnly Property SalesOrderLine_OperativeSummarySubTotalList As GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeSummarySubTotalList.API
        Get
            If _salesOrderLine_OperativeSummarySubTotalList Is Nothing Then _salesOrderLine_OperativeSummarySubTotalList = New GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeSummarySubTotalList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_OperativeSummarySubTotalList_IsInstantiated = True
            Return _salesOrderLine_OperativeSummarySubTotalList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_OperativeSummaryTotalList helper in the next region.
    ''' Reading it does not construct that helper.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_OperativeSummaryTotalList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_OperativeSummaryTotalList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_OperativeSummaryTotalList"

    Public ReadOnly Property SalesOrderLine_OperativeSummaryTotalList As GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeSummaryTotalList.API
        Get
            If _salesOrderLine_OperativeSummaryTotalList Is Nothing Then _salesOrderLine_OperativeSummaryTotalList = New GALROREN.Common.DAL.Silos.SalesOrderLine_OperativeSummaryTotalList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_OperativeSummaryTotalList_IsInstantiated = True
            Return _salesOrderLine_OperativeSummaryTotalList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_OriginalServiceContractID helper in the next region.
    ''' Reading it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_OriginalServiceContractID_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_OriginalServiceContractID_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_OriginalServiceContractID"

    Public ReadOnly Property SalesOrderLine_OriginalServiceContractID As GALROREN.Common.DAL.Silos.SalesOrderLine_OriginalServiceContractID.API
        Get
            If _salesOrderLine_OriginalServiceContractID Is Nothing Then _salesOrderLine_OriginalServiceContractID = New GALROREN.Common.DAL.Silos.SalesOrderLine_OriginalServiceContractID.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_OriginalServiceContractID_IsInstantiated = True
            Return _salesOrderLine_OriginalServiceContractID
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_OriginalServiceContractList helper in the next
    ''' region. Reading it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_OriginalServiceContractList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_OriginalServiceContractList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_OriginalServiceContractList"

    Public ReadOnly Property SalesOrderLine_OriginalServiceContractList As GALROREN.Common.DAL.Silos.SalesOrderLine_OriginalServiceContractList.API
        Get
            If _salesOrderLine_OriginalServiceContractList Is Nothing Then _salesOrderLine_OriginalServiceContractList = New GALROREN.Common.DAL.Silos.SalesOrderLine_OriginalServiceContractList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_OriginalServiceContractList_IsInstantiated = True
            Return _salesOrderLine_OriginalServiceContractList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_Overnight helper in the next region. Reading it does
    ''' not construct that helper.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_Overnight_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_Overnight_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_Overnight"

    Public ReadOnly Property SalesOrderLine_Overnight As GALROREN.Common.DAL.Silos.SalesOrderLine_Overnight.API
        Get
            If _salesOrderLine_Overnight Is Nothing Then _salesOrderLine_Overnight = New GALROREN.Common.DAL.Silos.SalesOrderLine_Overnight.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_Overnight_IsInstantiated = True
            Return _salesOrderLine_Overnight
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_ProcessingCheckedInList helper in the next region.
    ''' Reading it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ProcessingCheckedInList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ProcessingCheckedInList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_ProcessingCheckedInList"

    Public ReadOnly Property SalesOrderLine_ProcessingCheckedInList As GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingCheckedInList.API
        Get
            If _salesOrderLine_ProcessingCheckedInList Is Nothing Then _salesOrderLine_ProcessingCheckedInList = New GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingCheckedInList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_ProcessingCheckedInList_IsInstantiated = True
            Return _salesOrderLine_ProcessingCheckedInList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_ProcessingCheckInPhotoList helper in the next region.
    ''' Reading it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ProcessingCheckInPhotoList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ProcessingCheckInPhotoList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_ProcessingCheckInPhotoList"

    Public ReadOnly Property SalesOrderLine_ProcessingCheckInPhotoList As GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingCheckInPhotoList.API
        Get
            If _salesOrderLine_ProcessingCheckInPhotoList Is Nothing Then _salesOrderLine_ProcessingCheckInPhotoList = New GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingCheckInPhotoList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_ProcessingCheckInPhotoList_IsInstantiated = True
            Return _salesOrderLine_ProcessingCheckInPhotoList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_ProcessingComplete_ReportList helper in the next
    ''' region. Reading it does not construct that helper.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ProcessingComplete_ReportList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ProcessingComplete_ReportList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_ProcessingComplete_ReportList"

    Public ReadOnly Property SalesOrderLine_ProcessingComplete_ReportList As GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingComplete_ReportList.API
        Get
            If _salesOrderLine_ProcessingComplete_ReportList Is Nothing Then _salesOrderLine_ProcessingComplete_ReportList = New GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingComplete_ReportList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_ProcessingComplete_ReportList_IsInstantiated = True
            Return _salesOrderLine_ProcessingComplete_ReportList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_ProcessingDestructionList helper in the next region.
    ''' Reading it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ProcessingDestructionList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ProcessingDestructionList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_ProcessingDestructionList"

    Public ReadOnly Property SalesOrderLine_ProcessingDestructionList As GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingDestructionList.API
        Get
            If _salesOrderLine_ProcessingDestructionList Is Nothing Then _salesOrderLine_ProcessingDestructionList = New GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingDestructionList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_ProcessingDestructionList_IsInstantiated = True
            Return _salesOrderLine_ProcessingDestructionList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_ProcessingForeignAssetDecisionList helper in the next
    ''' region. Reading it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ProcessingForeignAssetDecisionList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ProcessingForeignAssetDecisionList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_ProcessingForeignAssetDecisionList"

    Public ReadOnly Property SalesOrderLine_ProcessingForeignAssetDecisionList As GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingForeignAssetDecisionList.API
        Get
            If _salesOrderLine_ProcessingForeignAssetDecisionList Is Nothing Then _salesOrderLine_ProcessingForeignAssetDecisionList = New GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingForeignAssetDecisionList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_ProcessingForeignAssetDecisionList_IsInstantiated = True
            Return _salesOrderLine_ProcessingForeignAssetDecisionList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_ProcessingList helper in the next region. Reading it
    ''' does not construct that helper.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ProcessingList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ProcessingList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_ProcessingList"

    Public ReadOnly Property SalesOrderLine_ProcessingList As GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingList.API
        Get
            If _salesOrderLine_ProcessingList Is Nothing Then _salesOrderLine_ProcessingList = New GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_ProcessingList_IsInstantiated = True
            Return _salesOrderLine_ProcessingList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_ProcessingRefresh helper in the next region. Reading
    ''' it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ProcessingRefresh_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ProcessingRefresh_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_ProcessingRefresh"

    Public ReadOnly Property SalesOrderLine_ProcessingRefresh As GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingRefresh.API
        Get
            If _salesOrderLine_ProcessingRefresh Is Nothing Then _salesOrderLine_ProcessingRefresh = New GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingRefresh.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_ProcessingRefresh_IsInstantiated = True
            Return _salesOrderLine_ProcessingRefresh
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_ProcessingSearch helper in the next region. Reading
    ''' it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ProcessingSearch_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ProcessingSearch_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_ProcessingSearch"

    Public ReadOnly Property SalesOrderLine_ProcessingSearch As GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingSearch.API
        Get
            If _salesOrderLine_ProcessingSearch Is Nothing Then _salesOrderLine_ProcessingSearch = New GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingSearch.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_ProcessingSearch_IsInstantiated = True
            Return _salesOrderLine_ProcessingSearch
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_ProcessingStocktakeAssetList helper in the next
    ''' region. Reading it does not construct that helper.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ProcessingStocktakeAssetList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ProcessingStocktakeAssetList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_ProcessingStocktakeAssetList"

    Public ReadOnly Property SalesOrderLine_ProcessingStocktakeAssetList As GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingStocktakeAssetList.API
        Get
            If _salesOrderLine_ProcessingStocktakeAssetList Is Nothing Then _salesOrderLine_ProcessingStocktakeAssetList = New GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingStocktakeAssetList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_ProcessingStocktakeAssetList_IsInstantiated = True
            Return _salesOrderLine_ProcessingStocktakeAssetList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_ProcessingSummaryList helper in the next region.
    ''' Reading it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ProcessingSummaryList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ProcessingSummaryList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_ProcessingSummaryList"

    Public ReadOnly Property SalesOrderLine_ProcessingSummaryList As GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingSummaryList.API
        Get
            If _salesOrderLine_ProcessingSummaryList Is Nothing Then _salesOrderLine_ProcessingSummaryList = New GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingSummaryList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_ProcessingSummaryList_IsInstantiated = True
            Return _salesOrderLine_ProcessingSummaryList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_QuarantineList helper in the next region. Reading it
    ''' builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_QuarantineList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_QuarantineList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_QuarantineList"

    Public ReadOnly Property SalesOrderLine_QuarantineList As GALROREN.Common.DAL.Silos.SalesOrderLine_QuarantineList.API
        Get
            If _salesOrderLine_QuarantineList Is Nothing Then _salesOrderLine_QuarantineList = New GALROREN.Common.DAL.Silos.SalesOrderLine_QuarantineList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_QuarantineList_IsInstantiated = True
            Return _salesOrderLine_QuarantineList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_ReceivedAsset_ReportList helper in the next region.
    ''' Reading it does not construct that helper.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ReceivedAsset_ReportList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ReceivedAsset_ReportList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_ReceivedAsset_ReportList"

    Public ReadOnly Property SalesOrderLine_ReceivedAsset_ReportList As GALROREN.Common.DAL.Silos.SalesOrderLine_ReceivedAsset_ReportList.API
        Get
            If _salesOrderLine_ReceivedAsset_ReportList Is Nothing Then _salesOrderLine_ReceivedAsset_ReportList = New GALROREN.Common.DAL.Silos.SalesOrderLine_ReceivedAsset_ReportList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_ReceivedAsset_ReportList_IsInstantiated = True
            Return _salesOrderLine_ReceivedAsset_ReportList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_RepatAllOwnerEmailList helper in the next region.
    ''' Reading it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_RepatAllOwnerEmailList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_RepatAllOwnerEmailList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_RepatAllOwnerEmailList"

    Public ReadOnly Property SalesOrderLine_RepatAllOwnerEmailList As GALROREN.Common.DAL.Silos.SalesOrderLine_RepatAllOwnerEmailList.API
        Get
            If _salesOrderLine_RepatAllOwnerEmailList Is Nothing Then _salesOrderLine_RepatAllOwnerEmailList = New GALROREN.Common.DAL.Silos.SalesOrderLine_RepatAllOwnerEmailList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_RepatAllOwnerEmailList_IsInstantiated = True
            Return _salesOrderLine_RepatAllOwnerEmailList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_RepatAllOwnerEmailSent helper in the next region.
    ''' Reading it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_RepatAllOwnerEmailSent_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_RepatAllOwnerEmailSent_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_RepatAllOwnerEmailSent"

    Public ReadOnly Property SalesOrderLine_RepatAllOwnerEmailSent As GALROREN.Common.DAL.Silos.SalesOrderLine_RepatAllOwnerEmailSent.API
        Get
            If _salesOrderLine_RepatAllOwnerEmailSent Is Nothing Then _salesOrderLine_RepatAllOwnerEmailSent = New GALROREN.Common.DAL.Silos.SalesOrderLine_RepatAllOwnerEmailSent.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_RepatAllOwnerEmailSent_IsInstantiated = True
            Return _salesOrderLine_RepatAllOwnerEmailSent
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_RepatAssetActionList helper in the next region.
    ''' Reading it does not construct that helper.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_RepatAssetActionList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_RepatAssetActionList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_RepatAssetActionList"

    Public ReadOnly Property SalesOrderLine_RepatAssetActionList As GALROREN.Common.DAL.Silos.SalesOrderLine_RepatAssetActionList.API
        Get
            If _salesOrderLine_RepatAssetActionList Is Nothing Then _salesOrderLine_RepatAssetActionList = New GALROREN.Common.DAL.Silos.SalesOrderLine_RepatAssetActionList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_RepatAssetActionList_IsInstantiated = True
            Return _salesOrderLine_RepatAssetActionList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_RepatAssetActionText helper in the next region.
    ''' Reading it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_RepatAssetActionText_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_RepatAssetActionText_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_RepatAssetActionText"

    Public ReadOnly Property SalesOrderLine_RepatAssetActionText As GALROREN.Common.DAL.Silos.SalesOrderLine_RepatAssetActionText.API
        Get
            If _salesOrderLine_RepatAssetActionText Is Nothing Then _salesOrderLine_RepatAssetActionText = New GALROREN.Common.DAL.Silos.SalesOrderLine_RepatAssetActionText.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_RepatAssetActionText_IsInstantiated = True
            Return _salesOrderLine_RepatAssetActionText
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_RepatAssetDecision helper in the next region. Reading
    ''' it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_RepatAssetDecision_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_RepatAssetDecision_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_RepatAssetDecision"

    Public ReadOnly Property SalesOrderLine_RepatAssetDecision As GALROREN.Common.DAL.Silos.SalesOrderLine_RepatAssetDecision.API
        Get
            If _salesOrderLine_RepatAssetDecision Is Nothing Then _salesOrderLine_RepatAssetDecision = New GALROREN.Common.DAL.Silos.SalesOrderLine_RepatAssetDecision.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_RepatAssetDecision_IsInstantiated = True
            Return _salesOrderLine_RepatAssetDecision
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_RepatAssetDecisionInProgressList helper in the next
    ''' region. Reading it does not construct that helper.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_RepatAssetDecisionInProgressList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_RepatAssetDecisionInProgressList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_RepatAssetDecisionInProgressList"

    Public ReadOnly Property SalesOrderLine_RepatAssetDecisionInProgressList As GALROREN.Common.DAL.Silos.SalesOrderLine_RepatAssetDecisionInProgressList.API
        Get
            If _salesOrderLine_RepatAssetDecisionInProgressList Is Nothing Then _salesOrderLine_RepatAssetDecisionInProgressList = New GALROREN.Common.DAL.Silos.SalesOrderLine_RepatAssetDecisionInProgressList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_RepatAssetDecisionInProgressList_IsInstantiated = True
            Return _salesOrderLine_RepatAssetDecisionInProgressList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_RepatAssetDecisionReviewList helper in the next
    ''' region. Reading it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_RepatAssetDecisionReviewList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_RepatAssetDecisionReviewList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_RepatAssetDecisionReviewList"

    Public ReadOnly Property SalesOrderLine_RepatAssetDecisionReviewList As GALROREN.Common.DAL.Silos.SalesOrderLine_RepatAssetDecisionReviewList.API
        Get
            If _salesOrderLine_RepatAssetDecisionReviewList Is Nothing Then _salesOrderLine_RepatAssetDecisionReviewList = New GALROREN.Common.DAL.Silos.SalesOrderLine_RepatAssetDecisionReviewList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_RepatAssetDecisionReviewList_IsInstantiated = True
            Return _salesOrderLine_RepatAssetDecisionReviewList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_RepatAssetDispatchDestructionList helper in the next
    ''' region. Reading it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_RepatAssetDispatchDestructionList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_RepatAssetDispatchDestructionList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_RepatAssetDispatchDestructionList"

    Public ReadOnly Property SalesOrderLine_RepatAssetDispatchDestructionList As GALROREN.Common.DAL.Silos.SalesOrderLine_RepatAssetDispatchDestructionList.API
        Get
            If _salesOrderLine_RepatAssetDispatchDestructionList Is Nothing Then _salesOrderLine_RepatAssetDispatchDestructionList = New GALROREN.Common.DAL.Silos.SalesOrderLine_RepatAssetDispatchDestructionList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_RepatAssetDispatchDestructionList_IsInstantiated = True
            Return _salesOrderLine_RepatAssetDispatchDestructionList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_RepatList helper in the next region. Reading it does
    ''' not construct that helper.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_RepatList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_RepatList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_RepatList"

    Public ReadOnly Property SalesOrderLine_RepatList As GALROREN.Common.DAL.Silos.SalesOrderLine_RepatList.API
        Get
            If _salesOrderLine_RepatList Is Nothing Then _salesOrderLine_RepatList = New GALROREN.Common.DAL.Silos.SalesOrderLine_RepatList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_RepatList_IsInstantiated = True
            Return _salesOrderLine_RepatList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_Repatriated_ReportList helper in the next region.
    ''' Reading it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_Repatriated_ReportList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_Repatriated_ReportList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_Repatriated_ReportList"

    Public ReadOnly Property SalesOrderLine_Repatriated_ReportList As GALROREN.Common.DAL.Silos.SalesOrderLine_Repatriated_ReportList.API
        Get
            If _salesOrderLine_Repatriated_ReportList Is Nothing Then _salesOrderLine_Repatriated_ReportList = New GALROREN.Common.DAL.Silos.SalesOrderLine_Repatriated_ReportList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_Repatriated_ReportList_IsInstantiated = True
            Return _salesOrderLine_Repatriated_ReportList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_RepatriationTransferList helper in the next region.
    ''' Reading it builds nothing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_RepatriationTransferList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_RepatriationTransferList_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_RepatriationTransferList"

    Public ReadOnly Property SalesOrderLine_RepatriationTransferList As GALROREN.Common.DAL.Silos.SalesOrderLine_RepatriationTransferList.API
        Get
            If _salesOrderLine_RepatriationTransferList Is Nothing Then _salesOrderLine_RepatriationTransferList = New GALROREN.Common.DAL.Silos.SalesOrderLine_RepatriationTransferList.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_RepatriationTransferList_IsInstantiated = True
            Return _salesOrderLine_RepatriationTransferList
        End Get
    End Property

    ''' <summary>
    ''' Reports the flag of the SalesOrderLine_RepatSuggestedOwnerEmailSent helper, declared in the
    ''' last region. Reading it does not construct that helper.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_RepatSuggestedOwnerEmailSent_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_RepatSuggestedOwnerEmailSent_IsInstantiated
        End Get
    End Property

#End Region

#Region "SalesOrderLine_RepatSuggestedOwnerEmailSent"

    Public ReadOnly Property SalesOrderLine_RepatSuggestedOwnerEmailSent As GALROREN.Common.DAL.Silos.SalesOrderLine_RepatSuggestedOwnerEmailSent.API
        Get
            If _salesOrderLine_RepatSuggestedOwnerEmailSent Is Nothing Then _salesOrderLine_RepatSuggestedOwnerEmailSent = New GALROREN.Common.DAL.Silos.SalesOrderLine_RepatSuggestedOwnerEmailSent.API(Me.DBConnection.AppDbCredentials)
            _salesOrderLine_RepatSuggestedOwnerEmailSent_IsInstantiated = True
            Return _salesOrderLine_RepatSuggestedOwnerEmailSent
        End Get
    End Property

#End Region

#End Region



    ''' <summary>
    ''' Each operation below comes as a pair: a flag property and a lazily built API property. The
    ''' API object is built on the first read and kept in a field, so later reads on the same
    ''' AppDBService return that one object. The flag shows whether a given API was ever opened,
    ''' without building it.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_RepatSummaryList_IsInstantiated As Boolean
        Get
            ' This returns the stored field only. Unlike the API property, it never constructs
            ' anything, so checking it has no side effect.
            Return _salesOrderLine_RepatSummaryList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' The first read builds the API with the credentials DBConnection.AppDbCredentials holds at
    ''' that moment. Later reads reuse that instance, so credentials changed afterwards do not reach
    ''' an API that is already built.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_RepatSummaryList As GALROREN.Common.DAL.Silos.SalesOrderLine_RepatSummaryList.API
        Get
            ' If the constructor throws, the exception leaves the getter before the flag is set.
            ' The field then stays Nothing and the next read tries again.
            If _salesOrderLine_RepatSummaryList Is Nothing Then _salesOrderLine_RepatSummaryList = New GALROREN.Common.DAL.Silos.SalesOrderLine_RepatSummaryList.API(DBConnection.AppDbCredentials)
            ' This runs on every read, not only the first, so the flag is True from the first
            ' successful read onward. Nothing in this class sets it back to False.
            _salesOrderLine_RepatSummaryList_IsInstantiated = True
            ' Callers may keep this reference, since each read returns the same object.
            Return _salesOrderLine_RepatSummaryList
        End Get
    End Property
    ''' <summary>
    ''' False until SalesOrderLine_ReportList has been read once. Checking it does not open that
    ''' API.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ReportList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ReportList_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' This follows the same pattern: the API is built once from the current app credentials and
    ''' then shared.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ReportList As GALROREN.Common.DAL.Silos.SalesOrderLine_ReportList.API
        Get
            If _salesOrderLine_ReportList Is Nothing Then _salesOrderLine_ReportList = New GALROREN.Common.DAL.Silos.SalesOrderLine_ReportList.API(DBConnection.AppDbCredentials)
            _salesOrderLine_ReportList_IsInstantiated = True
            Return _salesOrderLine_ReportList
        End Get
    End Property
    ''' <summary>
    ''' Shows whether SalesOrderLine_SalesOrderLineInvoiceStatusID has been read. Reading the flag
    ''' leaves that API unbuilt.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_SalesOrderLineInvoiceStatusID_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_SalesOrderLineInvoiceStatusID_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_SalesOrderLineInvoiceStatusID As GALROREN.Common.DAL.Silos.SalesOrderLine_SalesOrderLineInvoiceStatusID.API
        Get
            If _salesOrderLine_SalesOrderLineInvoiceStatusID Is Nothing Then _salesOrderLine_SalesOrderLineInvoiceStatusID = New GALROREN.Common.DAL.Silos.SalesOrderLine_SalesOrderLineInvoiceStatusID.API(DBConnection.AppDbCredentials)
            _salesOrderLine_SalesOrderLineInvoiceStatusID_IsInstantiated = True
            Return _salesOrderLine_SalesOrderLineInvoiceStatusID
        End Get
    End Property
    ''' <summary>
    ''' True only after a read of SalesOrderLine_ServiceContractID has finished without a
    ''' constructor exception.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ServiceContractID_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ServiceContractID_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_ServiceContractID As GALROREN.Common.DAL.Silos.SalesOrderLine_ServiceContractID.API
        Get
            If _salesOrderLine_ServiceContractID Is Nothing Then _salesOrderLine_ServiceContractID = New GALROREN.Common.DAL.Silos.SalesOrderLine_ServiceContractID.API(DBConnection.AppDbCredentials)
            _salesOrderLine_ServiceContractID_IsInstantiated = True
            Return _salesOrderLine_ServiceContractID
        End Get
    End Property
    ''' <summary>
    ''' Stays False while SalesOrderLine_ServiceContractTransferList is never read, even if other
    ''' APIs here are open.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ServiceContractTransferList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ServiceContractTransferList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_ServiceContractTransferList As GALROREN.Common.DAL.Silos.SalesOrderLine_ServiceContractTransferList.API
        Get
            If _salesOrderLine_ServiceContractTransferList Is Nothing Then _salesOrderLine_ServiceContractTransferList = New GALROREN.Common.DAL.Silos.SalesOrderLine_ServiceContractTransferList.API(DBConnection.AppDbCredentials)
            _salesOrderLine_ServiceContractTransferList_IsInstantiated = True
            Return _salesOrderLine_ServiceContractTransferList
        End Get
    End Property
    ''' <summary>
    ''' Each API keeps its own flag, so SalesOrderLine_SimpleList being open says nothing about the
    ''' other lists.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_SimpleList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_SimpleList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_SimpleList As GALROREN.Common.DAL.Silos.SalesOrderLine_SimpleList.API
        Get
            If _salesOrderLine_SimpleList Is Nothing Then _salesOrderLine_SimpleList = New GALROREN.Common.DAL.Silos.SalesOrderLine_SimpleList.API(DBConnection.AppDbCredentials)
            _salesOrderLine_SimpleList_IsInstantiated = True
            Return _salesOrderLine_SimpleList
        End Get
    End Property
    ''' <summary>
    ''' Checking this does not create the SalesOrderLine_StockLayerStockLocationEditor API.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_StockLayerStockLocationEditor_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_StockLayerStockLocationEditor_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_StockLayerStockLocationEditor As GALROREN.Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.API
        Get
            If _salesOrderLine_StockLayerStockLocationEditor Is Nothing Then _salesOrderLine_StockLayerStockLocationEditor = New GALROREN.Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationEditor.API(DBConnection.AppDbCredentials)
            _salesOrderLine_StockLayerStockLocationEditor_IsInstantiated = True
            Return _salesOrderLine_StockLayerStockLocationEditor
        End Get
    End Property
    ''' <summary>
    ''' Becomes True on the first read of SalesOrderLine_StockLayerStockLocationID and is never
    ''' cleared here.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_StockLayerStockLocationID_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_StockLayerStockLocationID_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_StockLayerStockLocationID As GALROREN.Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationID.API
        Get
            If _salesOrderLine_StockLayerStockLocationID Is Nothing Then _salesOrderLine_StockLayerStockLocationID = New GALROREN.Common.DAL.Silos.SalesOrderLine_StockLayerStockLocationID.API(DBConnection.AppDbCredentials)
            _salesOrderLine_StockLayerStockLocationID_IsInstantiated = True
            Return _salesOrderLine_StockLayerStockLocationID
        End Get
    End Property
    ''' <summary>
    ''' SalesOrderLine_Stored_ReportList and SalesOrderLine_ReportList are separate APIs with
    ''' separate flags.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_Stored_ReportList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_Stored_ReportList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_Stored_ReportList As GALROREN.Common.DAL.Silos.SalesOrderLine_Stored_ReportList.API
        Get
            If _salesOrderLine_Stored_ReportList Is Nothing Then _salesOrderLine_Stored_ReportList = New GALROREN.Common.DAL.Silos.SalesOrderLine_Stored_ReportList.API(DBConnection.AppDbCredentials)
            _salesOrderLine_Stored_ReportList_IsInstantiated = True
            Return _salesOrderLine_Stored_ReportList
        End Get
    End Property
    ''' <summary>
    ''' False until SalesOrderLine_Summary_ReportList is first read on this service instance.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_Summary_ReportList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_Summary_ReportList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_Summary_ReportList As GALROREN.Common.DAL.Silos.SalesOrderLine_Summary_ReportList.API
        Get
            If _salesOrderLine_Summary_ReportList Is Nothing Then _salesOrderLine_Summary_ReportList = New GALROREN.Common.DAL.Silos.SalesOrderLine_Summary_ReportList.API(DBConnection.AppDbCredentials)
            _salesOrderLine_Summary_ReportList_IsInstantiated = True
            Return _salesOrderLine_Summary_ReportList
        End Get
    End Property
    ''' <summary>
    ''' Shows whether SalesOrderLine_TriageAsset_ReportList has been opened, without opening it.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_TriageAsset_ReportList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_TriageAsset_ReportList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_TriageAsset_ReportList As GALROREN.Common.DAL.Silos.SalesOrderLine_TriageAsset_ReportList.API
        Get
            If _salesOrderLine_TriageAsset_ReportList Is Nothing Then _salesOrderLine_TriageAsset_ReportList = New GALROREN.Common.DAL.Silos.SalesOrderLine_TriageAsset_ReportList.API(DBConnection.AppDbCredentials)
            _salesOrderLine_TriageAsset_ReportList_IsInstantiated = True
            Return _salesOrderLine_TriageAsset_ReportList
        End Get
    End Property
    ''' <summary>
    ''' True from the first read of SalesOrderLine_UndoApproveAllForDispatch onward.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_UndoApproveAllForDispatch_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_UndoApproveAllForDispatch_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_UndoApproveAllForDispatch As GALROREN.Common.DAL.Silos.SalesOrderLine_UndoApproveAllForDispatch.API
        Get
            If _salesOrderLine_UndoApproveAllForDispatch Is Nothing Then _salesOrderLine_UndoApproveAllForDispatch = New GALROREN.Common.DAL.Silos.SalesOrderLine_UndoApproveAllForDispatch.API(DBConnection.AppDbCredentials)
            _salesOrderLine_UndoApproveAllForDispatch_IsInstantiated = True
            Return _salesOrderLine_UndoApproveAllForDispatch
        End Get
    End Property
    ''' <summary>
    ''' Checking this leaves the SalesOrderLine_UndoDestructionApproval API unbuilt.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_UndoDestructionApproval_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_UndoDestructionApproval_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_UndoDestructionApproval As GALROREN.Common.DAL.Silos.SalesOrderLine_UndoDestructionApproval.API
        Get
            If _salesOrderLine_UndoDestructionApproval Is Nothing Then _salesOrderLine_UndoDestructionApproval = New GALROREN.Common.DAL.Silos.SalesOrderLine_UndoDestructionApproval.API(DBConnection.AppDbCredentials)
            _salesOrderLine_UndoDestructionApproval_IsInstantiated = True
            Return _salesOrderLine_UndoDestructionApproval
        End Get
    End Property
    ''' <summary>
    ''' Stays False if the SalesOrderLine_UndoDispatchApprovalList constructor has only ever thrown.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_UndoDispatchApprovalList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_UndoDispatchApprovalList_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_UndoDispatchApprovalList As GALROREN.Common.DAL.Silos.SalesOrderLine_UndoDispatchApprovalList.API
        Get
            If _salesOrderLine_UndoDispatchApprovalList Is Nothing Then _salesOrderLine_UndoDispatchApprovalList = New GALROREN.Common.DAL.Silos.SalesOrderLine_UndoDispatchApprovalList.API(DBConnection.AppDbCredentials)
            _salesOrderLine_UndoDispatchApprovalList_IsInstantiated = True
            Return _salesOrderLine_UndoDispatchApprovalList
        End Get
    End Property
    ''' <summary>
    ''' Shows whether SalesOrderLine_UndoForeignAssetDecision has been read at least once.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_UndoForeignAssetDecision_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_UndoForeignAssetDecision_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_UndoForeignAssetDecision As GALROREN.Common.DAL.Silos.SalesOrderLine_UndoForeignAssetDecision.API
        Get
            If _salesOrderLine_UndoForeignAssetDecision Is Nothing Then _salesOrderLine_UndoForeignAssetDecision = New GALROREN.Common.DAL.Silos.SalesOrderLine_UndoForeignAssetDecision.API(DBConnection.AppDbCredentials)
            _salesOrderLine_UndoForeignAssetDecision_IsInstantiated = True
            Return _salesOrderLine_UndoForeignAssetDecision
        End Get
    End Property
    ''' <summary>
    ''' Reading this does not build SalesOrderLine_UndoIncorrectlyDestroyedAsset.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_UndoIncorrectlyDestroyedAsset_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_UndoIncorrectlyDestroyedAsset_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_UndoIncorrectlyDestroyedAsset As GALROREN.Common.DAL.Silos.SalesOrderLine_UndoIncorrectlyDestroyedAsset.API
        Get
            If _salesOrderLine_UndoIncorrectlyDestroyedAsset Is Nothing Then _salesOrderLine_UndoIncorrectlyDestroyedAsset = New GALROREN.Common.DAL.Silos.SalesOrderLine_UndoIncorrectlyDestroyedAsset.API(DBConnection.AppDbCredentials)
            _salesOrderLine_UndoIncorrectlyDestroyedAsset_IsInstantiated = True
            Return _salesOrderLine_UndoIncorrectlyDestroyedAsset
        End Get
    End Property
    ''' <summary>
    ''' True only once SalesOrderLine_UndoRepatAssetDecision holds a constructed API.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_UndoRepatAssetDecision_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_UndoRepatAssetDecision_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_UndoRepatAssetDecision As GALROREN.Common.DAL.Silos.SalesOrderLine_UndoRepatAssetDecision.API
        Get
            If _salesOrderLine_UndoRepatAssetDecision Is Nothing Then _salesOrderLine_UndoRepatAssetDecision = New GALROREN.Common.DAL.Silos.SalesOrderLine_UndoRepatAssetDecision.API(DBConnection.AppDbCredentials)
            _salesOrderLine_UndoRepatAssetDecision_IsInstantiated = True
            Return _salesOrderLine_UndoRepatAssetDecision
        End Get
    End Property
    ''' <summary>
    ''' False until SalesOrderLine_UpdateOwnerClient is first read. It is never reset in this class.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_UpdateOwnerClient_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_UpdateOwnerClient_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_UpdateOwnerClient As GALROREN.Common.DAL.Silos.SalesOrderLine_UpdateOwnerClient.API
        Get
            If _salesOrderLine_UpdateOwnerClient Is Nothing Then _salesOrderLine_UpdateOwnerClient = New GALROREN.Common.DAL.Silos.SalesOrderLine_UpdateOwnerClient.API(DBConnection.AppDbCredentials)
            _salesOrderLine_UpdateOwnerClient_IsInstantiated = True
            Return _salesOrderLine_UpdateOwnerClient
        End Get
    End Property
    ''' <summary>
    ''' Checking this has no effect on whether SalesOrderLine_UpdateServiceContract gets built.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_UpdateServiceContract_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_UpdateServiceContract_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_UpdateServiceContract As GALROREN.Common.DAL.Silos.SalesOrderLine_UpdateServiceContract.API
        Get
            If _salesOrderLine_UpdateServiceContract Is Nothing Then _salesOrderLine_UpdateServiceContract = New GALROREN.Common.DAL.Silos.SalesOrderLine_UpdateServiceContract.API(DBConnection.AppDbCredentials)
            _salesOrderLine_UpdateServiceContract_IsInstantiated = True
            Return _salesOrderLine_UpdateServiceContract
        End Get
    End Property
    ''' <summary>
    ''' SalesOrderLine_Validate and SalesOrderLineImport_Validate are tracked by different flags.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_Validate_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_Validate_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_Validate As GALROREN.Common.DAL.Silos.SalesOrderLine_Validate.API
        Get
            If _salesOrderLine_Validate Is Nothing Then _salesOrderLine_Validate = New GALROREN.Common.DAL.Silos.SalesOrderLine_Validate.API(DBConnection.AppDbCredentials)
            _salesOrderLine_Validate_IsInstantiated = True
            Return _salesOrderLine_Validate
        End Get
    End Property
    ''' <summary>
    ''' Shows whether SalesOrderLine_ValidImport has been opened on this service instance.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ValidImport_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ValidImport_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_ValidImport As GALROREN.Common.DAL.Silos.SalesOrderLine_ValidImport.API
        Get
            If _salesOrderLine_ValidImport Is Nothing Then _salesOrderLine_ValidImport = New GALROREN.Common.DAL.Silos.SalesOrderLine_ValidImport.API(DBConnection.AppDbCredentials)
            _salesOrderLine_ValidImport_IsInstantiated = True
            Return _salesOrderLine_ValidImport
        End Get
    End Property
    ''' <summary>
    ''' Reading this leaves SalesOrderLine_WebAuditTrail unbuilt if it was never read.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_WebAuditTrail_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_WebAuditTrail_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLine_WebAuditTrail As GALROREN.Common.DAL.Silos.SalesOrderLine_WebAuditTrail.API
        Get
            If _salesOrderLine_WebAuditTrail Is Nothing Then _salesOrderLine_WebAuditTrail = New GALROREN.Common.DAL.Silos.SalesOrderLine_WebAuditTrail.API(DBConnection.AppDbCredentials)
            _salesOrderLine_WebAuditTrail_IsInstantiated = True
            Return _salesOrderLine_WebAuditTrail
        End Get
    End Property
    ''' <summary>
    ''' Tracks only SalesOrderLineFile itself, not SalesOrderLineFile_Import.
    ''' </summary>
    Public ReadOnly Property SalesOrderLineFile_IsInstantiated As Boolean
        Get
            Return _salesOrderLineFile_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' SalesOrderLineFile and SalesOrderLineFile_Import each hold their own API object.
    ''' </summary>
    Public ReadOnly Property SalesOrderLineFile As GALROREN.Common.DAL.Silos.SalesOrderLineFile.API
        Get
            If _salesOrderLineFile Is Nothing Then _salesOrderLineFile = New GALROREN.Common.DAL.Silos.SalesOrderLineFile.API(DBConnection.AppDbCredentials)
            _salesOrderLineFile_IsInstantiated = True
            Return _salesOrderLineFile
        End Get
    End Property
    ''' <summary>
    ''' False until SalesOrderLineFile_Import is first read successfully.
    ''' </summary>
    Public ReadOnly Property SalesOrderLineFile_Import_IsInstantiated As Boolean
        Get
            Return _salesOrderLineFile_Import_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLineFile_Import As GALROREN.Common.DAL.Silos.SalesOrderLineFile_Import.API
        Get
            If _salesOrderLineFile_Import Is Nothing Then _salesOrderLineFile_Import = New GALROREN.Common.DAL.Silos.SalesOrderLineFile_Import.API(DBConnection.AppDbCredentials)
            _salesOrderLineFile_Import_IsInstantiated = True
            Return _salesOrderLineFile_Import
        End Get
    End Property
    ''' <summary>
    ''' Shows whether SalesOrderLineImport_Delete has been opened, without opening it.
    ''' </summary>
    Public ReadOnly Property SalesOrderLineImport_Delete_IsInstantiated As Boolean
        Get
            Return _salesOrderLineImport_Delete_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLineImport_Delete As GALROREN.Common.DAL.Silos.SalesOrderLineImport_Delete.API
        Get
            If _salesOrderLineImport_Delete Is Nothing Then _salesOrderLineImport_Delete = New GALROREN.Common.DAL.Silos.SalesOrderLineImport_Delete.API(DBConnection.AppDbCredentials)
            _salesOrderLineImport_Delete_IsInstantiated = True
            Return _salesOrderLineImport_Delete
        End Get
    End Property
    ''' <summary>
    ''' Separate from the SalesOrderLineImport_Delete flag, even though the names are close.
    ''' </summary>
    Public ReadOnly Property SalesOrderLineImport_DeleteInvalid_IsInstantiated As Boolean
        Get
            Return _salesOrderLineImport_DeleteInvalid_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLineImport_DeleteInvalid As GALROREN.Common.DAL.Silos.SalesOrderLineImport_DeleteInvalid.API
        Get
            If _salesOrderLineImport_DeleteInvalid Is Nothing Then _salesOrderLineImport_DeleteInvalid = New GALROREN.Common.DAL.Silos.SalesOrderLineImport_DeleteInvalid.API(DBConnection.AppDbCredentials)
            _salesOrderLineImport_DeleteInvalid_IsInstantiated = True
            Return _salesOrderLineImport_DeleteInvalid
        End Get
    End Property
    ''' <summary>
    ''' True from the first successful read of SalesOrderLineImport_Validate onward.
    ''' </summary>
    Public ReadOnly Property SalesOrderLineImport_Validate_IsInstantiated As Boolean
        Get
            Return _salesOrderLineImport_Validate_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLineImport_Validate As GALROREN.Common.DAL.Silos.SalesOrderLineImport_Validate.API
        Get
            If _salesOrderLineImport_Validate Is Nothing Then _salesOrderLineImport_Validate = New GALROREN.Common.DAL.Silos.SalesOrderLineImport_Validate.API(DBConnection.AppDbCredentials)
            _salesOrderLineImport_Validate_IsInstantiated = True
            Return _salesOrderLineImport_Validate
        End Get
    End Property
    ''' <summary>
    ''' Tracks the plain SalesOrderLoad API only, not the _Cancel, _List or _Search ones.
    ''' </summary>
    Public ReadOnly Property SalesOrderLoad_IsInstantiated As Boolean
        Get
            Return _salesOrderLoad_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' SalesOrderLoad and its _Cancel, _List and _Search variants are built independently, and each
    ''' uses the credentials current at its own first read.
    ''' </summary>
    Public ReadOnly Property SalesOrderLoad As GALROREN.Common.DAL.Silos.SalesOrderLoad.API
        Get
            If _salesOrderLoad Is Nothing Then _salesOrderLoad = New GALROREN.Common.DAL.Silos.SalesOrderLoad.API(DBConnection.AppDbCredentials)
            _salesOrderLoad_IsInstantiated = True
            Return _salesOrderLoad
        End Get
    End Property
    ''' <summary>
    ''' Checking this does not build SalesOrderLoad_Cancel.
    ''' </summary>
    Public ReadOnly Property SalesOrderLoad_Cancel_IsInstantiated As Boolean
        Get
            Return _salesOrderLoad_Cancel_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLoad_Cancel As GALROREN.Common.DAL.Silos.SalesOrderLoad_Cancel.API
        Get
            If _salesOrderLoad_Cancel Is Nothing Then _salesOrderLoad_Cancel = New GALROREN.Common.DAL.Silos.SalesOrderLoad_Cancel.API(DBConnection.AppDbCredentials)
            _salesOrderLoad_Cancel_IsInstantiated = True
            Return _salesOrderLoad_Cancel
        End Get
    End Property
    ''' <summary>
    ''' False until SalesOrderLoad_List has been read on this service instance.
    ''' </summary>
    Public ReadOnly Property SalesOrderLoad_List_IsInstantiated As Boolean
        Get
            Return _salesOrderLoad_List_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLoad_List As GALROREN.Common.DAL.Silos.SalesOrderLoad_List.API
        Get
            If _salesOrderLoad_List Is Nothing Then _salesOrderLoad_List = New GALROREN.Common.DAL.Silos.SalesOrderLoad_List.API(DBConnection.AppDbCredentials)
            _salesOrderLoad_List_IsInstantiated = True
            Return _salesOrderLoad_List
        End Get
    End Property
    ''' <summary>
    ''' Shows whether SalesOrderLoad_Search has been opened at least once.
    ''' </summary>
    Public ReadOnly Property SalesOrderLoad_Search_IsInstantiated As Boolean
        Get
            Return _salesOrderLoad_Search_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLoad_Search As GALROREN.Common.DAL.Silos.SalesOrderLoad_Search.API
        Get
            If _salesOrderLoad_Search Is Nothing Then _salesOrderLoad_Search = New GALROREN.Common.DAL.Silos.SalesOrderLoad_Search.API(DBConnection.AppDbCredentials)
            _salesOrderLoad_Search_IsInstantiated = True
            Return _salesOrderLoad_Search
        End Get
    End Property
    ''' <summary>
    ''' Stays False while SalesOrderLoadStatus is never read through this service.
    ''' </summary>
    Public ReadOnly Property SalesOrderLoadStatus_IsInstantiated As Boolean
        Get
            Return _salesOrderLoadStatus_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderLoadStatus As GALROREN.Common.DAL.Silos.SalesOrderLoadStatus.API
        Get
            If _salesOrderLoadStatus Is Nothing Then _salesOrderLoadStatus = New GALROREN.Common.DAL.Silos.SalesOrderLoadStatus.API(DBConnection.AppDbCredentials)
            _salesOrderLoadStatus_IsInstantiated = True
            Return _salesOrderLoadStatus
        End Get
    End Property
    ''' <summary>
    ''' Checking this leaves SalesOrderMode_Overnight unbuilt.
    ''' </summary>
    Public ReadOnly Property SalesOrderMode_Overnight_IsInstantiated As Boolean
        Get
            Return _salesOrderMode_Overnight_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderMode_Overnight As GALROREN.Common.DAL.Silos.SalesOrderMode_Overnight.API
        Get
            If _salesOrderMode_Overnight Is Nothing Then _salesOrderMode_Overnight = New GALROREN.Common.DAL.Silos.SalesOrderMode_Overnight.API(DBConnection.AppDbCredentials)
            _salesOrderMode_Overnight_IsInstantiated = True
            Return _salesOrderMode_Overnight
        End Get
    End Property
    ''' <summary>
    ''' True only after SalesOrderMode_Update has been constructed without an exception.
    ''' </summary>
    Public ReadOnly Property SalesOrderMode_Update_IsInstantiated As Boolean
        Get
            Return _salesOrderMode_Update_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderMode_Update As GALROREN.Common.DAL.Silos.SalesOrderMode_Update.API
        Get
            If _salesOrderMode_Update Is Nothing Then _salesOrderMode_Update = New GALROREN.Common.DAL.Silos.SalesOrderMode_Update.API(DBConnection.AppDbCredentials)
            _salesOrderMode_Update_IsInstantiated = True
            Return _salesOrderMode_Update
        End Get
    End Property
    ''' <summary>
    ''' Shows whether SalesOrderStatus has been read, independent of SalesOrderLoadStatus.
    ''' </summary>
    Public ReadOnly Property SalesOrderStatus_IsInstantiated As Boolean
        Get
            Return _salesOrderStatus_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderStatus As GALROREN.Common.DAL.Silos.SalesOrderStatus.API
        Get
            If _salesOrderStatus Is Nothing Then _salesOrderStatus = New GALROREN.Common.DAL.Silos.SalesOrderStatus.API(DBConnection.AppDbCredentials)
            _salesOrderStatus_IsInstantiated = True
            Return _salesOrderStatus
        End Get
    End Property
    ''' <summary>
    ''' Tracks the plain SalesOrderTransferLine API only, not its suffixed variants.
    ''' </summary>
    Public ReadOnly Property SalesOrderTransferLine_IsInstantiated As Boolean
        Get
            Return _salesOrderTransferLine_IsInstantiated
        End Get
    End Property
    ''' <summary>
    ''' Each SalesOrderTransferLine variant below is a separate API with its own field and flag.
    ''' </summary>
    Public ReadOnly Property SalesOrderTransferLine As GALROREN.Common.DAL.Silos.SalesOrderTransferLine.API
        Get
            If _salesOrderTransferLine Is Nothing Then _salesOrderTransferLine = New GALROREN.Common.DAL.Silos.SalesOrderTransferLine.API(DBConnection.AppDbCredentials)
            _salesOrderTransferLine_IsInstantiated = True
            Return _salesOrderTransferLine
        End Get
    End Property
    ''' <summary>
    ''' False until SalesOrderTransferLine_Add is first read.
    ''' </summary>
    Public ReadOnly Property SalesOrderTransferLine_Add_IsInstantiated As Boolean
        Get
            Return _salesOrderTransferLine_Add_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderTransferLine_Add As GALROREN.Common.DAL.Silos.SalesOrderTransferLine_Add.API
        Get
            If _salesOrderTransferLine_Add Is Nothing Then _salesOrderTransferLine_Add = New GALROREN.Common.DAL.Silos.SalesOrderTransferLine_Add.API(DBConnection.AppDbCredentials)
            _salesOrderTransferLine_Add_IsInstantiated = True
            Return _salesOrderTransferLine_Add
        End Get
    End Property
    ''' <summary>
    ''' Checking this does not build SalesOrderTransferLine_AddAllRepatriation.
    ''' </summary>
    Public ReadOnly Property SalesOrderTransferLine_AddAllRepatriation_IsInstantiated As Boolean
        Get
            Return _salesOrderTransferLine_AddAllRepatriation_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderTransferLine_AddAllRepatriation As GALROREN.Common.DAL.Silos.SalesOrderTransferLine_AddAllRepatriation.API
        Get
            If _salesOrderTransferLine_AddAllRepatriation Is Nothing Then _salesOrderTransferLine_AddAllRepatriation = New GALROREN.Common.DAL.Silos.SalesOrderTransferLine_AddAllRepatriation.API(DBConnection.AppDbCredentials)
            _salesOrderTransferLine_AddAllRepatriation_IsInstantiated = True
            Return _salesOrderTransferLine_AddAllRepatriation
        End Get
    End Property
    ''' <summary>
    ''' Shows whether SalesOrderTransferLine_AddAllServiceContract has been opened on this instance.
    ''' </summary>
    Public ReadOnly Property SalesOrderTransferLine_AddAllServiceContract_IsInstantiated As Boolean
        Get
            Return _salesOrderTransferLine_AddAllServiceContract_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderTransferLine_AddAllServiceContract As GALROREN.Common.DAL.Silos.SalesOrderTransferLine_AddAllServiceContract.API
        Get
            If _salesOrderTransferLine_AddAllServiceContract Is Nothing Then _salesOrderTransferLine_AddAllServiceContract = New GALROREN.Common.DAL.Silos.SalesOrderTransferLine_AddAllServiceContract.API(DBConnection.AppDbCredentials)
            _salesOrderTransferLine_AddAllServiceContract_IsInstantiated = True
            Return _salesOrderTransferLine_AddAllServiceContract
        End Get
    End Property
    ''' <summary>
    ''' True from the first successful read of SalesOrderTransferLine_Commit onward, and never
    ''' cleared here.
    ''' </summary>
    Public ReadOnly Property SalesOrderTransferLine_Commit_IsInstantiated As Boolean
        Get
            Return _salesOrderTransferLine_Commit_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderTransferLine_Commit As GALROREN.Common.DAL.Silos.SalesOrderTransferLine_Commit.API
        Get
            If _salesOrderTransferLine_Commit Is Nothing Then _salesOrderTransferLine_Commit = New GALROREN.Common.DAL.Silos.SalesOrderTransferLine_Commit.API(DBConnection.AppDbCredentials)
            _salesOrderTransferLine_Commit_IsInstantiated = True
            Return _salesOrderTransferLine_Commit
        End Get
    End Property
    ''' <summary>
    ''' Separate from the SalesOrderTransferLineImport_Delete flag.
    ''' </summary>
    Public ReadOnly Property SalesOrderTransferLine_Delete_IsInstantiated As Boolean
        Get
            Return _salesOrderTransferLine_Delete_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderTransferLine_Delete As GALROREN.Common.DAL.Silos.SalesOrderTransferLine_Delete.API
        Get
            If _salesOrderTransferLine_Delete Is Nothing Then _salesOrderTransferLine_Delete = New GALROREN.Common.DAL.Silos.SalesOrderTransferLine_Delete.API(DBConnection.AppDbCredentials)
            _salesOrderTransferLine_Delete_IsInstantiated = True
            Return _salesOrderTransferLine_Delete
        End Get
    End Property
    ''' <summary>
    ''' Reading this leaves SalesOrderTransferLine_InvalidImport unbuilt if it was never read.
    ''' </summary>
    Public ReadOnly Property SalesOrderTransferLine_InvalidImport_IsInstantiated As Boolean
        Get
            Return _salesOrderTransferLine_InvalidImport_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderTransferLine_InvalidImport As GALROREN.Common.DAL.Silos.SalesOrderTransferLine_InvalidImport.API
        Get
            If _salesOrderTransferLine_InvalidImport Is Nothing Then _salesOrderTransferLine_InvalidImport = New GALROREN.Common.DAL.Silos.SalesOrderTransferLine_InvalidImport.API(DBConnection.AppDbCredentials)
            _salesOrderTransferLine_InvalidImport_IsInstantiated = True
            Return _salesOrderTransferLine_InvalidImport
        End Get
    End Property
    ''' <summary>
    ''' Shows whether SalesOrderTransferLine_List has been read at least once.
    ''' </summary>
    Public ReadOnly Property SalesOrderTransferLine_List_IsInstantiated As Boolean
        Get
            Return _salesOrderTransferLine_List_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderTransferLine_List As GALROREN.Common.DAL.Silos.SalesOrderTransferLine_List.API
        Get
            If _salesOrderTransferLine_List Is Nothing Then _salesOrderTransferLine_List = New GALROREN.Common.DAL.Silos.SalesOrderTransferLine_List.API(DBConnection.AppDbCredentials)
            _salesOrderTransferLine_List_IsInstantiated = True
            Return _salesOrderTransferLine_List
        End Get
    End Property
    ''' <summary>
    ''' Tracked separately from SalesOrderLine_ServiceContractID.
    ''' </summary>
    Public ReadOnly Property SalesOrderTransferLine_ServiceContractID_IsInstantiated As Boolean
        Get
            Return _salesOrderTransferLine_ServiceContractID_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderTransferLine_ServiceContractID As GALROREN.Common.DAL.Silos.SalesOrderTransferLine_ServiceContractID.API
        Get
            If _salesOrderTransferLine_ServiceContractID Is Nothing Then _salesOrderTransferLine_ServiceContractID = New GALROREN.Common.DAL.Silos.SalesOrderTransferLine_ServiceContractID.API(DBConnection.AppDbCredentials)
            _salesOrderTransferLine_ServiceContractID_IsInstantiated = True
            Return _salesOrderTransferLine_ServiceContractID
        End Get
    End Property
    ''' <summary>
    ''' Tracked separately from SalesOrderLine_ValidImport, even though the names are alike.
    ''' </summary>
    Public ReadOnly Property SalesOrderTransferLine_ValidImport_IsInstantiated As Boolean
        Get
            Return _salesOrderTransferLine_ValidImport_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderTransferLine_ValidImport As GALROREN.Common.DAL.Silos.SalesOrderTransferLine_ValidImport.API
        Get
            If _salesOrderTransferLine_ValidImport Is Nothing Then _salesOrderTransferLine_ValidImport = New GALROREN.Common.DAL.Silos.SalesOrderTransferLine_ValidImport.API(DBConnection.AppDbCredentials)
            _salesOrderTransferLine_ValidImport_IsInstantiated = True
            Return _salesOrderTransferLine_ValidImport
        End Get
    End Property
    ''' <summary>
    ''' False until SalesOrderTransferLineImport_Delete is first read.
    ''' </summary>
    Public ReadOnly Property SalesOrderTransferLineImport_Delete_IsInstantiated As Boolean
        Get
            Return _salesOrderTransferLineImport_Delete_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderTransferLineImport_Delete As GALROREN.Common.DAL.Silos.SalesOrderTransferLineImport_Delete.API
        Get
            If _salesOrderTransferLineImport_Delete Is Nothing Then _salesOrderTransferLineImport_Delete = New GALROREN.Common.DAL.Silos.SalesOrderTransferLineImport_Delete.API(DBConnection.AppDbCredentials)
            _salesOrderTransferLineImport_Delete_IsInstantiated = True
            Return _salesOrderTransferLineImport_Delete
        End Get
    End Property
    ''' <summary>
    ''' Checking this does not build SalesOrderTransferLineImport_DeleteInvalid.
    ''' </summary>
    Public ReadOnly Property SalesOrderTransferLineImport_DeleteInvalid_IsInstantiated As Boolean
        Get
            Return _salesOrderTransferLineImport_DeleteInvalid_IsInstantiated
        End Get
    End Property
    Public ReadOnly Property SalesOrderTransferLineImport_DeleteInvalid As GALROREN.Common.DAL.Silos.SalesOrderTransferLineImport_DeleteInvalid.API
        Get
            If _salesOrderTransferLineImport_DeleteInvalid Is Nothing Then _salesOrderTransferLineImport_DeleteInvalid = New GALROREN.Common.DAL.Silos.SalesOrderTransferLineImport_DeleteInvalid.API(DBConnection.AppDbCredentials)
            _salesOrderTransferLineImport_DeleteInvalid_IsInstantiated = True
            Return _salesOrderTransferLineImport_DeleteInvalid
        End Get
    End Property


#Region " Silos "

#Region "        Private Members "

#End Region

#Region "        Public Properties "

    ''' <summary>
    ''' Reading this flag never creates the helper or touches DBConnection. A caller can use it to
    ''' check whether SalesOrderTransferLineImport_Validate has been used, without building it as a
    ''' side effect.
    ''' </summary>
    Public ReadOnly Property SalesOrderTransferLineImport_Validate_IsInstantiated As Boolean
        Get
            Return Me._salesOrderTransferLineImport_Validate_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Returns the same instance on every call for the life of this AppDBService. Callers share one
    ''' helper, so any state it holds is seen by every caller of this property.
    ''' </summary>
    Public ReadOnly Property SalesOrderTransferLineImport_Validate As GALROREN.Common.DAL.Silos.SalesOrderTransferLineImport_Validate.API
        Get
            ' Nothing means the helper has not been built yet. Construction can never yield
            ' Nothing, so this check runs the constructor at most once per successful build on
            ' this instance.
            If Me._salesOrderTransferLineImport_Validate Is Nothing Then
                ' The credentials are read only here, on first access. A helper that already
                ' exists keeps the credentials it was built with, even if
                ' DBConnection.AppDbCredentials changes later. Any later change reaches only
                ' helpers created after it.
                Me._salesOrderTransferLineImport_Validate = New GALROREN.Common.DAL.Silos.SalesOrderTransferLineImport_Validate.API(DBConnection.AppDbCredentials)
            End If
            ' The flag is set after construction. If the constructor throws, the field stays
            ' Nothing and the flag stays False, so the next access tries again. Setting it again
            ' on every later access does no harm, because it only ever moves from False to True.
            Me._salesOrderTransferLineImport_Validate_IsInstantiated = True
            ' Always non-null when reached, because the branch above either found an instance or
            ' built one.
            Return Me._salesOrderTransferLineImport_Validate
        End Get
    End Property

    ''' <summary>
    ''' False until SalesOrderType has been read successfully at least once. After that it stays
    ''' True, since nothing in this part of the class resets it.
    ''' </summary>
    Public ReadOnly Property SalesOrderType_IsInstantiated As Boolean
        Get
            Return Me._salesOrderType_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built on first use with the application credentials. Later reads return the cached helper
    ''' without building a new one.
    ''' </summary>
    Public ReadOnly Property SalesOrderType As GALROREN.Common.DAL.Silos.SalesOrderType.API
        Get
            If Me._salesOrderType Is Nothing Then
                Me._salesOrderType = New GALROREN.Common.DAL.Silos.SalesOrderType.API(DBConnection.AppDbCredentials)
            End If
            Me._salesOrderType_IsInstantiated = True
            Return Me._salesOrderType
        End Get
    End Property

    Public ReadOnly Property ServerEdition_IsInstantiated As Boolean
        Get
            Return Me._serverEdition_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built with the same application credentials as every other helper here. The ServerEdition
    ''' helper does not receive separate connection settings.
    ''' </summary>
    Public ReadOnly Property ServerEdition As GALROREN.Common.DAL.Silos.ServerEdition.API
        Get
            If Me._serverEdition Is Nothing Then
                Me._serverEdition = New GALROREN.Common.DAL.Silos.ServerEdition.API(DBConnection.AppDbCredentials)
            End If
            Me._serverEdition_IsInstantiated = True
            Return Me._serverEdition
        End Get
    End Property

    Public ReadOnly Property ServiceContract_IsInstantiated As Boolean
        Get
            Return Me._serviceContract_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built on first read, then cached. If the constructor fails, the field stays Nothing and the
    ''' next read tries again.
    ''' </summary>
    Public ReadOnly Property ServiceContract As GALROREN.Common.DAL.Silos.ServiceContract.API
        Get
            If Me._serviceContract Is Nothing Then
                Me._serviceContract = New GALROREN.Common.DAL.Silos.ServiceContract.API(DBConnection.AppDbCredentials)
            End If
            ' Set only after a helper exists, so ServiceContract_IsInstantiated is never True
            ' while the field is Nothing.
            Me._serviceContract_IsInstantiated = True
            Return Me._serviceContract
        End Get
    End Property

    Public ReadOnly Property ServiceContract_BySalesOrderID_IsInstantiated As Boolean
        Get
            Return Me._serviceContract_BySalesOrderID_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Cached separately from ServiceContract. Reading one of these properties never builds the
    ''' other.
    ''' </summary>
    Public ReadOnly Property ServiceContract_BySalesOrderID As GALROREN.Common.DAL.Silos.ServiceContract_BySalesOrderID.API
        Get
            If Me._serviceContract_BySalesOrderID Is Nothing Then
                Me._serviceContract_BySalesOrderID = New GALROREN.Common.DAL.Silos.ServiceContract_BySalesOrderID.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceContract_BySalesOrderID_IsInstantiated = True
            Return Me._serviceContract_BySalesOrderID
        End Get
    End Property

    Public ReadOnly Property ServiceContract_CheckIn_IsInstantiated As Boolean
        Get
            Return Me._serviceContract_CheckIn_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The same lazy pattern applies: the helper is built once and then reused by every caller of
    ''' this AppDBService.
    ''' </summary>
    Public ReadOnly Property ServiceContract_CheckIn As GALROREN.Common.DAL.Silos.ServiceContract_CheckIn.API
        Get
            If Me._serviceContract_CheckIn Is Nothing Then
                Me._serviceContract_CheckIn = New GALROREN.Common.DAL.Silos.ServiceContract_CheckIn.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceContract_CheckIn_IsInstantiated = True
            Return Me._serviceContract_CheckIn
        End Get
    End Property

    Public ReadOnly Property ServiceContract_Confirm_IsInstantiated As Boolean
        Get
            Return Me._serviceContract_Confirm_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Constructed on first read with DBConnection.AppDbCredentials as they are at that moment.
    ''' </summary>
    Public ReadOnly Property ServiceContract_Confirm As GALROREN.Common.DAL.Silos.ServiceContract_Confirm.API
        Get
            If Me._serviceContract_Confirm Is Nothing Then
                Me._serviceContract_Confirm = New GALROREN.Common.DAL.Silos.ServiceContract_Confirm.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceContract_Confirm_IsInstantiated = True
            Return Me._serviceContract_Confirm
        End Get
    End Property

    Public ReadOnly Property ServiceContract_List_IsInstantiated As Boolean
        Get
            Return Me._serviceContract_List_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built the first time it is read. Later reads skip construction and only set the flag again.
    ''' </summary>
    Public ReadOnly Property ServiceContract_List As GALROREN.Common.DAL.Silos.ServiceContract_List.API
        Get
            If Me._serviceContract_List Is Nothing Then
                Me._serviceContract_List = New GALROREN.Common.DAL.Silos.ServiceContract_List.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceContract_List_IsInstantiated = True
            Return Me._serviceContract_List
        End Get
    End Property

    Public ReadOnly Property ServiceContract_SimpleList_IsInstantiated As Boolean
        Get
            Return Me._serviceContract_SimpleList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The helper is separate from ServiceContract_List, with its own cached field and flag.
    ''' </summary>
    Public ReadOnly Property ServiceContract_SimpleList As GALROREN.Common.DAL.Silos.ServiceContract_SimpleList.API
        Get
            If Me._serviceContract_SimpleList Is Nothing Then
                Me._serviceContract_SimpleList = New GALROREN.Common.DAL.Silos.ServiceContract_SimpleList.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceContract_SimpleList_IsInstantiated = True
            Return Me._serviceContract_SimpleList
        End Get
    End Property

    Public ReadOnly Property ServiceContract_UpdateAssetType_IsInstantiated As Boolean
        Get
            Return Me._serviceContract_UpdateAssetType_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily created and then shared. Repeated reads never create a second instance in sequential
    ''' use.
    ''' </summary>
    Public ReadOnly Property ServiceContract_UpdateAssetType As GALROREN.Common.DAL.Silos.ServiceContract_UpdateAssetType.API
        Get
            If Me._serviceContract_UpdateAssetType Is Nothing Then
                Me._serviceContract_UpdateAssetType = New GALROREN.Common.DAL.Silos.ServiceContract_UpdateAssetType.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceContract_UpdateAssetType_IsInstantiated = True
            Return Me._serviceContract_UpdateAssetType
        End Get
    End Property

    Public ReadOnly Property ServiceContractAssignment_IsInstantiated As Boolean
        Get
            Return Me._serviceContractAssignment_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built once per AppDBService instance. A new AppDBService starts with every helper unbuilt.
    ''' </summary>
    Public ReadOnly Property ServiceContractAssignment As GALROREN.Common.DAL.Silos.ServiceContractAssignment.API
        Get
            If Me._serviceContractAssignment Is Nothing Then
                Me._serviceContractAssignment = New GALROREN.Common.DAL.Silos.ServiceContractAssignment.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceContractAssignment_IsInstantiated = True
            Return Me._serviceContractAssignment
        End Get
    End Property

    Public ReadOnly Property ServiceContractAssignment_List_IsInstantiated As Boolean
        Get
            Return Me._serviceContractAssignment_List_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Cached independently of ServiceContractAssignment, with its own flag.
    ''' </summary>
    Public ReadOnly Property ServiceContractAssignment_List As GALROREN.Common.DAL.Silos.ServiceContractAssignment_List.API
        Get
            If Me._serviceContractAssignment_List Is Nothing Then
                Me._serviceContractAssignment_List = New GALROREN.Common.DAL.Silos.ServiceContractAssignment_List.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceContractAssignment_List_IsInstantiated = True
            Return Me._serviceContractAssignment_List
        End Get
    End Property

    Public ReadOnly Property ServiceContractFile_IsInstantiated As Boolean
        Get
            Return Me._serviceContractFile_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Created on first access with the application credentials, then reused.
    ''' </summary>
    Public ReadOnly Property ServiceContractFile As GALROREN.Common.DAL.Silos.ServiceContractFile.API
        Get
            If Me._serviceContractFile Is Nothing Then
                Me._serviceContractFile = New GALROREN.Common.DAL.Silos.ServiceContractFile.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceContractFile_IsInstantiated = True
            Return Me._serviceContractFile
        End Get
    End Property

    Public ReadOnly Property ServiceContractItem_Commit_IsInstantiated As Boolean
        Get
            Return Me._serviceContractItem_Commit_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built on demand. A failed construction leaves both the field and the flag unset, so the next
    ''' read tries again.
    ''' </summary>
    Public ReadOnly Property ServiceContractItem_Commit As GALROREN.Common.DAL.Silos.ServiceContractItem_Commit.API
        Get
            If Me._serviceContractItem_Commit Is Nothing Then
                Me._serviceContractItem_Commit = New GALROREN.Common.DAL.Silos.ServiceContractItem_Commit.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceContractItem_Commit_IsInstantiated = True
            Return Me._serviceContractItem_Commit
        End Get
    End Property

    Public ReadOnly Property ServiceContractItem_InvalidImport_IsInstantiated As Boolean
        Get
            Return Me._serviceContractItem_InvalidImport_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The same lazy getter: construct if Nothing, mark as created, return the cached helper.
    ''' </summary>
    Public ReadOnly Property ServiceContractItem_InvalidImport As GALROREN.Common.DAL.Silos.ServiceContractItem_InvalidImport.API
        Get
            If Me._serviceContractItem_InvalidImport Is Nothing Then
                Me._serviceContractItem_InvalidImport = New GALROREN.Common.DAL.Silos.ServiceContractItem_InvalidImport.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceContractItem_InvalidImport_IsInstantiated = True
            Return Me._serviceContractItem_InvalidImport
        End Get
    End Property

    Public ReadOnly Property ServiceContractItem_List_IsInstantiated As Boolean
        Get
            Return Me._serviceContractItem_List_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Created on first read. Every later read returns that instance.
    ''' </summary>
    Public ReadOnly Property ServiceContractItem_List As GALROREN.Common.DAL.Silos.ServiceContractItem_List.API
        Get
            If Me._serviceContractItem_List Is Nothing Then
                Me._serviceContractItem_List = New GALROREN.Common.DAL.Silos.ServiceContractItem_List.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceContractItem_List_IsInstantiated = True
            Return Me._serviceContractItem_List
        End Get
    End Property

    Public ReadOnly Property ServiceContractItem_ValidImport_IsInstantiated As Boolean
        Get
            Return Me._serviceContractItem_ValidImport_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Its field and flag are separate from ServiceContractItem_InvalidImport's, so each must be
    ''' read to be created.
    ''' </summary>
    Public ReadOnly Property ServiceContractItem_ValidImport As GALROREN.Common.DAL.Silos.ServiceContractItem_ValidImport.API
        Get
            If Me._serviceContractItem_ValidImport Is Nothing Then
                Me._serviceContractItem_ValidImport = New GALROREN.Common.DAL.Silos.ServiceContractItem_ValidImport.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceContractItem_ValidImport_IsInstantiated = True
            Return Me._serviceContractItem_ValidImport
        End Get
    End Property

    Public ReadOnly Property ServiceContractItemImport_Delete_IsInstantiated As Boolean
        Get
            Return Me._serviceContractItemImport_Delete_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Constructed at most once per successful build, using the credentials current at first
    ''' access.
    ''' </summary>
    Public ReadOnly Property ServiceContractItemImport_Delete As GALROREN.Common.DAL.Silos.ServiceContractItemImport_Delete.API
        Get
            If Me._serviceContractItemImport_Delete Is Nothing Then
                Me._serviceContractItemImport_Delete = New GALROREN.Common.DAL.Silos.ServiceContractItemImport_Delete.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceContractItemImport_Delete_IsInstantiated = True
            Return Me._serviceContractItemImport_Delete
        End Get
    End Property

    Public ReadOnly Property ServiceContractItemImport_DeleteInvalid_IsInstantiated As Boolean
        Get
            Return Me._serviceContractItemImport_DeleteInvalid_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Its own cached field, distinct from ServiceContractItemImport_Delete.
    ''' </summary>
    Public ReadOnly Property ServiceContractItemImport_DeleteInvalid As GALROREN.Common.DAL.Silos.ServiceContractItemImport_DeleteInvalid.API
        Get
            If Me._serviceContractItemImport_DeleteInvalid Is Nothing Then
                Me._serviceContractItemImport_DeleteInvalid = New GALROREN.Common.DAL.Silos.ServiceContractItemImport_DeleteInvalid.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceContractItemImport_DeleteInvalid_IsInstantiated = True
            Return Me._serviceContractItemImport_DeleteInvalid
        End Get
    End Property

    Public ReadOnly Property ServiceContractItemImport_Validate_IsInstantiated As Boolean
        Get
            Return Me._serviceContractItemImport_Validate_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built lazily with the application credentials and shared by all callers of this
    ''' AppDBService.
    ''' </summary>
    Public ReadOnly Property ServiceContractItemImport_Validate As GALROREN.Common.DAL.Silos.ServiceContractItemImport_Validate.API
        Get
            If Me._serviceContractItemImport_Validate Is Nothing Then
                Me._serviceContractItemImport_Validate = New GALROREN.Common.DAL.Silos.ServiceContractItemImport_Validate.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceContractItemImport_Validate_IsInstantiated = True
            Return Me._serviceContractItemImport_Validate
        End Get
    End Property

    Public ReadOnly Property ServiceContractModel_IsInstantiated As Boolean
        Get
            Return Me._serviceContractModel_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Created on first read. The flag is set only after the constructor returns.
    ''' </summary>
    Public ReadOnly Property ServiceContractModel As GALROREN.Common.DAL.Silos.ServiceContractModel.API
        Get
            If Me._serviceContractModel Is Nothing Then
                Me._serviceContractModel = New GALROREN.Common.DAL.Silos.ServiceContractModel.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceContractModel_IsInstantiated = True
            Return Me._serviceContractModel
        End Get
    End Property

    Public ReadOnly Property ServiceItem_IsInstantiated As Boolean
        Get
            Return Me._serviceItem_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Reading ServiceItem does not build any of the ServiceItem_ helpers below, since each has its
    ''' own field.
    ''' </summary>
    Public ReadOnly Property ServiceItem As GALROREN.Common.DAL.Silos.ServiceItem.API
        Get
            If Me._serviceItem Is Nothing Then
                Me._serviceItem = New GALROREN.Common.DAL.Silos.ServiceItem.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceItem_IsInstantiated = True
            Return Me._serviceItem
        End Get
    End Property

    Public ReadOnly Property ServiceItem_Copy_IsInstantiated As Boolean
        Get
            Return Me._serviceItem_Copy_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built once, then reused.
    ''' </summary>
    Public ReadOnly Property ServiceItem_Copy As GALROREN.Common.DAL.Silos.ServiceItem_Copy.API
        Get
            If Me._serviceItem_Copy Is Nothing Then
                Me._serviceItem_Copy = New GALROREN.Common.DAL.Silos.ServiceItem_Copy.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceItem_Copy_IsInstantiated = True
            Return Me._serviceItem_Copy
        End Get
    End Property

    Public ReadOnly Property ServiceItem_List_IsInstantiated As Boolean
        Get
            Return Me._serviceItem_List_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Constructed on first access, with the credentials captured at that point.
    ''' </summary>
    Public ReadOnly Property ServiceItem_List As GALROREN.Common.DAL.Silos.ServiceItem_List.API
        Get
            If Me._serviceItem_List Is Nothing Then
                Me._serviceItem_List = New GALROREN.Common.DAL.Silos.ServiceItem_List.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceItem_List_IsInstantiated = True
            Return Me._serviceItem_List
        End Get
    End Property

    Public ReadOnly Property ServiceItem_SortOrder_IsInstantiated As Boolean
        Get
            Return Me._serviceItem_SortOrder_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily created with the application credentials. The cached instance is returned on every
    ''' later read.
    ''' </summary>
    Public ReadOnly Property ServiceItem_SortOrder As GALROREN.Common.DAL.Silos.ServiceItem_SortOrder.API
        Get
            If Me._serviceItem_SortOrder Is Nothing Then
                Me._serviceItem_SortOrder = New GALROREN.Common.DAL.Silos.ServiceItem_SortOrder.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceItem_SortOrder_IsInstantiated = True
            Return Me._serviceItem_SortOrder
        End Get
    End Property

    Public ReadOnly Property ServiceItemFailureCategory_IsInstantiated As Boolean
        Get
            Return Me._serviceItemFailureCategory_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built the first time it is read. ServiceItemFailureCategory_List is cached separately.
    ''' </summary>
    Public ReadOnly Property ServiceItemFailureCategory As GALROREN.Common.DAL.Silos.ServiceItemFailureCategory.API
        Get
            If Me._serviceItemFailureCategory Is Nothing Then
                Me._serviceItemFailureCategory = New GALROREN.Common.DAL.Silos.ServiceItemFailureCategory.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceItemFailureCategory_IsInstantiated = True
            Return Me._serviceItemFailureCategory
        End Get
    End Property

    Public ReadOnly Property ServiceItemFailureCategory_List_IsInstantiated As Boolean
        Get
            Return Me._serviceItemFailureCategory_List_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Its own cached field and flag, filled on first read.
    ''' </summary>
    Public ReadOnly Property ServiceItemFailureCategory_List As GALROREN.Common.DAL.Silos.ServiceItemFailureCategory_List.API
        Get
            If Me._serviceItemFailureCategory_List Is Nothing Then
                Me._serviceItemFailureCategory_List = New GALROREN.Common.DAL.Silos.ServiceItemFailureCategory_List.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceItemFailureCategory_List_IsInstantiated = True
            Return Me._serviceItemFailureCategory_List
        End Get
    End Property

    Public ReadOnly Property ServiceItemType_IsInstantiated As Boolean
        Get
            Return Me._serviceItemType_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Created on demand and then shared.
    ''' </summary>
    Public ReadOnly Property ServiceItemType As GALROREN.Common.DAL.Silos.ServiceItemType.API
        Get
            If Me._serviceItemType Is Nothing Then
                Me._serviceItemType = New GALROREN.Common.DAL.Silos.ServiceItemType.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceItemType_IsInstantiated = True
            Return Me._serviceItemType
        End Get
    End Property

    Public ReadOnly Property ServiceType_IsInstantiated As Boolean
        Get
            Return Me._serviceType_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built lazily. It is separate from ServiceType_All, which has its own field.
    ''' </summary>
    Public ReadOnly Property ServiceType As GALROREN.Common.DAL.Silos.ServiceType.API
        Get
            If Me._serviceType Is Nothing Then
                Me._serviceType = New GALROREN.Common.DAL.Silos.ServiceType.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceType_IsInstantiated = True
            Return Me._serviceType
        End Get
    End Property

    Public ReadOnly Property ServiceType_All_IsInstantiated As Boolean
        Get
            Return Me._serviceType_All_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Constructed on first read, with the credentials current at that moment.
    ''' </summary>
    Public ReadOnly Property ServiceType_All As GALROREN.Common.DAL.Silos.ServiceType_All.API
        Get
            If Me._serviceType_All Is Nothing Then
                Me._serviceType_All = New GALROREN.Common.DAL.Silos.ServiceType_All.API(DBConnection.AppDbCredentials)
            End If
            Me._serviceType_All_IsInstantiated = True
            Return Me._serviceType_All
        End Get
    End Property

    ''' <summary>
    ''' The flag is read from _sIMIMEI_RecoveryList_IsInstantiated. The field keeps the name as it
    ''' stands, with its first letter lowered.
    ''' </summary>
    Public ReadOnly Property SIMIMEI_RecoveryList_IsInstantiated As Boolean
        Get
            Return Me._sIMIMEI_RecoveryList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built once with the application credentials, then cached.
    ''' </summary>
    Public ReadOnly Property SIMIMEI_RecoveryList As GALROREN.Common.DAL.Silos.SIMIMEI_RecoveryList.API
        Get
            If Me._sIMIMEI_RecoveryList Is Nothing Then
                Me._sIMIMEI_RecoveryList = New GALROREN.Common.DAL.Silos.SIMIMEI_RecoveryList.API(DBConnection.AppDbCredentials)
            End If
            Me._sIMIMEI_RecoveryList_IsInstantiated = True
            Return Me._sIMIMEI_RecoveryList
        End Get
    End Property

    Public ReadOnly Property SmartMeterGroup_IsInstantiated As Boolean
        Get
            Return Me._smartMeterGroup_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Created on first access and reused for the life of this AppDBService.
    ''' </summary>
    Public ReadOnly Property SmartMeterGroup As GALROREN.Common.DAL.Silos.SmartMeterGroup.API
        Get
            If Me._smartMeterGroup Is Nothing Then
                Me._smartMeterGroup = New GALROREN.Common.DAL.Silos.SmartMeterGroup.API(DBConnection.AppDbCredentials)
            End If
            Me._smartMeterGroup_IsInstantiated = True
            Return Me._smartMeterGroup
        End Get
    End Property

    ''' <summary>
    ''' The flag field uses a lowered first letter: _sQLRoleMember_AddAll_IsInstantiated.
    ''' </summary>
    Public ReadOnly Property SQLRoleMember_AddAll_IsInstantiated As Boolean
        Get
            Return Me._sQLRoleMember_AddAll_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built lazily with the same application credentials as every other helper, and with no
    ''' separate connection settings.
    ''' </summary>
    Public ReadOnly Property SQLRoleMember_AddAll As GALROREN.Common.DAL.Silos.SQLRoleMember_AddAll.API
        Get
            If Me._sQLRoleMember_AddAll Is Nothing Then
                Me._sQLRoleMember_AddAll = New GALROREN.Common.DAL.Silos.SQLRoleMember_AddAll.API(DBConnection.AppDbCredentials)
            End If
            Me._sQLRoleMember_AddAll_IsInstantiated = True
            Return Me._sQLRoleMember_AddAll
        End Get
    End Property

    Public ReadOnly Property SQLRoleMember_DropAll_IsInstantiated As Boolean
        Get
            Return Me._sQLRoleMember_DropAll_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Cached independently of SQLRoleMember_AddAll. Reading one does not create the other.
    ''' </summary>
    Public ReadOnly Property SQLRoleMember_DropAll As GALROREN.Common.DAL.Silos.SQLRoleMember_DropAll.API
        Get
            If Me._sQLRoleMember_DropAll Is Nothing Then
                Me._sQLRoleMember_DropAll = New GALROREN.Common.DAL.Silos.SQLRoleMember_DropAll.API(DBConnection.AppDbCredentials)
            End If
            Me._sQLRoleMember_DropAll_IsInstantiated = True
            Return Me._sQLRoleMember_DropAll
        End Get
    End Property

    Public ReadOnly Property SQLUser_Invalid_IsInstantiated As Boolean
        Get
            Return Me._sQLUser_Invalid_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Constructed on first read. A constructor failure leaves this property able to try again.
    ''' </summary>
    Public ReadOnly Property SQLUser_Invalid As GALROREN.Common.DAL.Silos.SQLUser_Invalid.API
        Get
            If Me._sQLUser_Invalid Is Nothing Then
                Me._sQLUser_Invalid = New GALROREN.Common.DAL.Silos.SQLUser_Invalid.API(DBConnection.AppDbCredentials)
            End If
            Me._sQLUser_Invalid_IsInstantiated = True
            Return Me._sQLUser_Invalid
        End Get
    End Property

    Public ReadOnly Property SQLUser_Missing_IsInstantiated As Boolean
        Get
            Return Me._sQLUser_Missing_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Its own cached field, separate from SQLUser_Invalid.
    ''' </summary>
    Public ReadOnly Property SQLUser_Missing As GALROREN.Common.DAL.Silos.SQLUser_Missing.API
        Get
            If Me._sQLUser_Missing Is Nothing Then
                Me._sQLUser_Missing = New GALROREN.Common.DAL.Silos.SQLUser_Missing.API(DBConnection.AppDbCredentials)
            End If
            Me._sQLUser_Missing_IsInstantiated = True
            Return Me._sQLUser_Missing
        End Get
    End Property

    Public ReadOnly Property StockLocation_IsInstantiated As Boolean
        Get
            Return Me._stockLocation_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Reading StockLocation does not build any StockLocation_ helper, because each one is cached
    ''' on its own.
    ''' </summary>
    Public ReadOnly Property StockLocation As GALROREN.Common.DAL.Silos.StockLocation.API
        Get
            If Me._stockLocation Is Nothing Then
                Me._stockLocation = New GALROREN.Common.DAL.Silos.StockLocation.API(DBConnection.AppDbCredentials)
            End If
            Me._stockLocation_IsInstantiated = True
            Return Me._stockLocation
        End Get
    End Property

    Public ReadOnly Property StockLocation_AddDispatchPallet_IsInstantiated As Boolean
        Get
            Return Me._stockLocation_AddDispatchPallet_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Created on first access with the application credentials, then shared.
    ''' </summary>
    Public ReadOnly Property StockLocation_AddDispatchPallet As GALROREN.Common.DAL.Silos.StockLocation_AddDispatchPallet.API
        Get
            If Me._stockLocation_AddDispatchPallet Is Nothing Then
                Me._stockLocation_AddDispatchPallet = New GALROREN.Common.DAL.Silos.StockLocation_AddDispatchPallet.API(DBConnection.AppDbCredentials)
            End If
            Me._stockLocation_AddDispatchPallet_IsInstantiated = True
            Return Me._stockLocation_AddDispatchPallet
        End Get
    End Property

    Public ReadOnly Property StockLocation_AddStockCage_IsInstantiated As Boolean
        Get
            Return Me._stockLocation_AddStockCage_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built once, then reused by every caller of this AppDBService.
    ''' </summary>
    Public ReadOnly Property StockLocation_AddStockCage As GALROREN.Common.DAL.Silos.StockLocation_AddStockCage.API
        Get
            If Me._stockLocation_AddStockCage Is Nothing Then
                Me._stockLocation_AddStockCage = New GALROREN.Common.DAL.Silos.StockLocation_AddStockCage.API(DBConnection.AppDbCredentials)
            End If
            Me._stockLocation_AddStockCage_IsInstantiated = True
            Return Me._stockLocation_AddStockCage
        End Get
    End Property

    Public ReadOnly Property StockLocation_AssignAllDispatchPalletDispatchLoadID_IsInstantiated As Boolean
        Get
            Return Me._stockLocation_AssignAllDispatchPalletDispatchLoadID_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' This helper is distinct from StockLocation_AssignDispatchPalletDispatchLoadID and has a
    ''' separate field and flag.
    ''' </summary>
    Public ReadOnly Property StockLocation_AssignAllDispatchPalletDispatchLoadID As GALROREN.Common.DAL.Silos.StockLocation_AssignAllDispatchPalletDispatchLoadID.API
        Get
            If Me._stockLocation_AssignAllDispatchPalletDispatchLoadID Is Nothing Then
                Me._stockLocation_AssignAllDispatchPalletDispatchLoadID = New GALROREN.Common.DAL.Silos.StockLocation_AssignAllDispatchPalletDispatchLoadID.API(DBConnection.AppDbCredentials)
            End If
            Me._stockLocation_AssignAllDispatchPalletDispatchLoadID_IsInstantiated = True
            Return Me._stockLocation_AssignAllDispatchPalletDispatchLoadID
        End Get
    End Property

    Public ReadOnly Property StockLocation_AssignDispatchPalletDispatchLoadID_IsInstantiated As Boolean
        Get
            Return Me._stockLocation_AssignDispatchPalletDispatchLoadID_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Constructed lazily. The flag is set only after the helper exists.
    ''' </summary>
    Public ReadOnly Property StockLocation_AssignDispatchPalletDispatchLoadID As GALROREN.Common.DAL.Silos.StockLocation_AssignDispatchPalletDispatchLoadID.API
        Get
            If Me._stockLocation_AssignDispatchPalletDispatchLoadID Is Nothing Then
                Me._stockLocation_AssignDispatchPalletDispatchLoadID = New GALROREN.Common.DAL.Silos.StockLocation_AssignDispatchPalletDispatchLoadID.API(DBConnection.AppDbCredentials)
            End If
            Me._stockLocation_AssignDispatchPalletDispatchLoadID_IsInstantiated = True
            Return Me._stockLocation_AssignDispatchPalletDispatchLoadID
        End Get
    End Property

    Public ReadOnly Property StockLocation_BatchAddHandlingUnit_IsInstantiated As Boolean
        Get
            Return Me._stockLocation_BatchAddHandlingUnit_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built on first read with the credentials current at that moment.
    ''' </summary>
    Public ReadOnly Property StockLocation_BatchAddHandlingUnit As GALROREN.Common.DAL.Silos.StockLocation_BatchAddHandlingUnit.API
        Get
            If Me._stockLocation_BatchAddHandlingUnit Is Nothing Then
                Me._stockLocation_BatchAddHandlingUnit = New GALROREN.Common.DAL.Silos.StockLocation_BatchAddHandlingUnit.API(DBConnection.AppDbCredentials)
            End If
            Me._stockLocation_BatchAddHandlingUnit_IsInstantiated = True
            Return Me._stockLocation_BatchAddHandlingUnit
        End Get
    End Property

    Public ReadOnly Property StockLocation_CheckInArea_IsInstantiated As Boolean
        Get
            Return Me._stockLocation_CheckInArea_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Created on demand and then cached.
    ''' </summary>
    Public ReadOnly Property StockLocation_CheckInArea As GALROREN.Common.DAL.Silos.StockLocation_CheckInArea.API
        Get
            If Me._stockLocation_CheckInArea Is Nothing Then
                Me._stockLocation_CheckInArea = New GALROREN.Common.DAL.Silos.StockLocation_CheckInArea.API(DBConnection.AppDbCredentials)
            End If
            Me._stockLocation_CheckInArea_IsInstantiated = True
            Return Me._stockLocation_CheckInArea
        End Get
    End Property

    Public ReadOnly Property StockLocation_CloseDispatchPallet_IsInstantiated As Boolean
        Get
            Return Me._stockLocation_CloseDispatchPallet_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Its own lazy field. It is not shared with StockLocation_CloseStockCage.
    ''' </summary>
    Public ReadOnly Property StockLocation_CloseDispatchPallet As GALROREN.Common.DAL.Silos.StockLocation_CloseDispatchPallet.API
        Get
            If Me._stockLocation_CloseDispatchPallet Is Nothing Then
                Me._stockLocation_CloseDispatchPallet = New GALROREN.Common.DAL.Silos.StockLocation_CloseDispatchPallet.API(DBConnection.AppDbCredentials)
            End If
            Me._stockLocation_CloseDispatchPallet_IsInstantiated = True
            Return Me._stockLocation_CloseDispatchPallet
        End Get
    End Property

    Public ReadOnly Property StockLocation_CloseStockCage_IsInstantiated As Boolean
        Get
            Return Me._stockLocation_CloseStockCage_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built once per successful construction, then returned on every later read.
    ''' </summary>
    Public ReadOnly Property StockLocation_CloseStockCage As GALROREN.Common.DAL.Silos.StockLocation_CloseStockCage.API
        Get
            If Me._stockLocation_CloseStockCage Is Nothing Then
                Me._stockLocation_CloseStockCage = New GALROREN.Common.DAL.Silos.StockLocation_CloseStockCage.API(DBConnection.AppDbCredentials)
            End If
            Me._stockLocation_CloseStockCage_IsInstantiated = True
            Return Me._stockLocation_CloseStockCage
        End Get
    End Property

    Public ReadOnly Property StockLocation_CompleteDispatchLayer_IsInstantiated As Boolean
        Get
            Return Me._stockLocation_CompleteDispatchLayer_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily created with the application credentials.
    ''' </summary>
    Public ReadOnly Property StockLocation_CompleteDispatchLayer As GALROREN.Common.DAL.Silos.StockLocation_CompleteDispatchLayer.API
        Get
            If Me._stockLocation_CompleteDispatchLayer Is Nothing Then
                Me._stockLocation_CompleteDispatchLayer = New GALROREN.Common.DAL.Silos.StockLocation_CompleteDispatchLayer.API(DBConnection.AppDbCredentials)
            End If
            Me._stockLocation_CompleteDispatchLayer_IsInstantiated = True
            Return Me._stockLocation_CompleteDispatchLayer
        End Get
    End Property

    Public ReadOnly Property StockLocation_CompleteDispatchPallet_IsInstantiated As Boolean
        Get
            Return Me._stockLocation_CompleteDispatchPallet_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Cached separately from StockLocation_CompleteDispatchLayer.
    ''' </summary>
    Public ReadOnly Property StockLocation_CompleteDispatchPallet As GALROREN.Common.DAL.Silos.StockLocation_CompleteDispatchPallet.API
        Get
            If Me._stockLocation_CompleteDispatchPallet Is Nothing Then
                Me._stockLocation_CompleteDispatchPallet = New GALROREN.Common.DAL.Silos.StockLocation_CompleteDispatchPallet.API(DBConnection.AppDbCredentials)
            End If
            Me._stockLocation_CompleteDispatchPallet_IsInstantiated = True
            Return Me._stockLocation_CompleteDispatchPallet
        End Get
    End Property

    Public ReadOnly Property StockLocation_CompleteStockCage_IsInstantiated As Boolean
        Get
            Return Me._stockLocation_CompleteStockCage_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Constructed on first access, then shared.
    ''' </summary>
    Public ReadOnly Property StockLocation_CompleteStockCage As GALROREN.Common.DAL.Silos.StockLocation_CompleteStockCage.API
        Get
            If Me._stockLocation_CompleteStockCage Is Nothing Then
                Me._stockLocation_CompleteStockCage = New GALROREN.Common.DAL.Silos.StockLocation_CompleteStockCage.API(DBConnection.AppDbCredentials)
            End If
            Me._stockLocation_CompleteStockCage_IsInstantiated = True
            Return Me._stockLocation_CompleteStockCage
        End Get
    End Property

    Public ReadOnly Property StockLocation_CompleteStockLayer_IsInstantiated As Boolean
        Get
            Return Me._stockLocation_CompleteStockLayer_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built on demand. Later reads return the cached instance.
    ''' </summary>
    Public ReadOnly Property StockLocation_CompleteStockLayer As GALROREN.Common.DAL.Silos.StockLocation_CompleteStockLayer.API
        Get
            If Me._stockLocation_CompleteStockLayer Is Nothing Then
                Me._stockLocation_CompleteStockLayer = New GALROREN.Common.DAL.Silos.StockLocation_CompleteStockLayer.API(DBConnection.AppDbCredentials)
            End If
            Me._stockLocation_CompleteStockLayer_IsInstantiated = True
            Return Me._stockLocation_CompleteStockLayer
        End Get
    End Property

    Public ReadOnly Property StockLocation_DeliveryPalletCheckIn_IsInstantiated As Boolean
        Get
            Return Me._stockLocation_DeliveryPalletCheckIn_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Created the first time it is read, with the credentials current at that moment.
    ''' </summary>
    Public ReadOnly Property StockLocation_DeliveryPalletCheckIn As GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletCheckIn.API
        Get
            If Me._stockLocation_DeliveryPalletCheckIn Is Nothing Then
                Me._stockLocation_DeliveryPalletCheckIn = New GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletCheckIn.API(DBConnection.AppDbCredentials)
            End If
            Me._stockLocation_DeliveryPalletCheckIn_IsInstantiated = True
            Return Me._stockLocation_DeliveryPalletCheckIn
        End Get
    End Property

    Public ReadOnly Property StockLocation_DeliveryPalletLabel_IsInstantiated As Boolean
        Get
            Return Me._stockLocation_DeliveryPalletLabel_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built once and then reused.
    ''' </summary>
    Public ReadOnly Property StockLocation_DeliveryPalletLabel As GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletLabel.API
        Get
            If Me._stockLocation_DeliveryPalletLabel Is Nothing Then
                Me._stockLocation_DeliveryPalletLabel = New GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletLabel.API(DBConnection.AppDbCredentials)
            End If
            Me._stockLocation_DeliveryPalletLabel_IsInstantiated = True
            Return Me._stockLocation_DeliveryPalletLabel
        End Get
    End Property

    Public ReadOnly Property StockLocation_DeliveryPalletList_IsInstantiated As Boolean
        Get
            Return Me._stockLocation_DeliveryPalletList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily constructed and shared by every caller of this AppDBService.
    ''' </summary>
    Public ReadOnly Property StockLocation_DeliveryPalletList As GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletList.API
        Get
            If Me._stockLocation_DeliveryPalletList Is Nothing Then
                Me._stockLocation_DeliveryPalletList = New GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletList.API(DBConnection.AppDbCredentials)
            End If
            Me._stockLocation_DeliveryPalletList_IsInstantiated = True
            Return Me._stockLocation_DeliveryPalletList
        End Get
    End Property

    Public ReadOnly Property StockLocation_DeliveryPalletParentStockLocationID_IsInstantiated As Boolean
        Get
            Return Me._stockLocation_DeliveryPalletParentStockLocationID_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Its own cached field and flag, filled on first read with the application credentials.
    ''' </summary>
    Public ReadOnly Property StockLocation_DeliveryPalletParentStockLocationID As GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletParentStockLocationID.API
        Get
            If Me._stockLocation_DeliveryPalletParentStockLocationID Is Nothing Then
                Me._stockLocation_DeliveryPalletParentStockLocationID = New GALROREN.Common.DAL.Silos.StockLocation_DeliveryPalletParentStockLocationID.API(DBConnection.AppDbCredentials)
            End If
            Me._stockLocation_DeliveryPalletParentStockLocationID_IsInstantiated = True
            Return Me._stockLocation_DeliveryPalletParentStockLocationID
        End Get
    End Property

    Public ReadOnly Property StockLocation_DispatchLayerList_IsInstantiated As Boolean
        Get
            Return Me._stockLocation_DispatchLayerList_IsInstantiated
        End Get
    End Property

#End Region

#End Region



#Region "Silos"


  'StockLocation_DispatchLayerList
  Public ReadOnly Property StockLocation_DispatchLayerList() As Silos.StockLocation_DispatchLayerList.API
    Get
      ' The accessor is built on the first read of this property, and the same instance is
      ' returned on every later read. These getters assign the field only while it is Nothing.
      ' Reading the property is enough to create the accessor, so code that only needs to know
      ' whether it was used should read the matching _IsInstantiated property instead.
      If _stockLocation_DispatchLayerList Is Nothing Then
        ' The credentials are read from DBConnection.AppDbCredentials once, when the accessor is
        ' built. An accessor that already exists keeps what it was given and is not rebuilt if
        ' AppDbCredentials later returns a different value.
        _stockLocation_DispatchLayerList = New Silos.StockLocation_DispatchLayerList.API(DBConnection.AppDbCredentials)
      End If
      ' The flag is set only after construction returns. If the API constructor throws, the
      ' field and the flag both stay unset, and the next read tries construction again. The flag
      ' is also set again on every later read, which has no effect once it is True.
      _stockLocation_DispatchLayerList_IsInstantiated = True
      ' The caller gets the shared instance, so any state it keeps carries over to every other
      ' caller of this service.
      Return _stockLocation_DispatchLayerList
    End Get
  End Property
  ''' <summary>
  ''' Reading this flag never builds the accessor, so it can be checked without side effects. It
  ''' is False until StockLocation_DispatchLayerSimpleList has been read through to the end at
  ''' least once.
  ''' </summary>
  Public ReadOnly Property StockLocation_DispatchLayerSimpleList_IsInstantiated() As Boolean
    Get
      Return _stockLocation_DispatchLayerSimpleList_IsInstantiated
    End Get
  End Property
  'StockLocation_DispatchLayerSimpleList
  Public ReadOnly Property StockLocation_DispatchLayerSimpleList() As Silos.StockLocation_DispatchLayerSimpleList.API
    Get
      ' This is the same pattern as StockLocation_DispatchLayerList: build on the first read,
      ' then reuse. Every accessor in this region follows it, so a new one must keep the Nothing
      ' check, the construction, the flag assignment and the return in this order.
      If _stockLocation_DispatchLayerSimpleList Is Nothing Then
        _stockLocation_DispatchLayerSimpleList = New Silos.StockLocation_DispatchLayerSimpleList.API(DBConnection.AppDbCredentials)
      End If
      ' If this line moved above the construction, a throwing constructor would leave the flag
      ' True while the field stayed Nothing.
      _stockLocation_DispatchLayerSimpleList_IsInstantiated = True
      Return _stockLocation_DispatchLayerSimpleList
    End Get
  End Property
  ''' <summary>
  ''' The flag only reports use. It says nothing about whether any database work through the
  ''' accessor succeeded.
  ''' </summary>
  Public ReadOnly Property StockLocation_DispatchPallet_IsInstantiated() As Boolean
    Get
      Return _stockLocation_DispatchPallet_IsInstantiated
    End Get
  End Property
  'StockLocation_DispatchPallet
  Public ReadOnly Property StockLocation_DispatchPallet() As Silos.StockLocation_DispatchPallet.API
    Get
      ' The check is on the field rather than the flag, so the flag's value never decides
      ' whether construction happens.
      If _stockLocation_DispatchPallet Is Nothing Then
        _stockLocation_DispatchPallet = New Silos.StockLocation_DispatchPallet.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_DispatchPallet_IsInstantiated = True
      Return _stockLocation_DispatchPallet
    End Get
  End Property
  ''' <summary>
  ''' The flag is False until StockLocation_DispatchPalletIsCompleteOrClosedList has been read
  ''' once, and stays True after that for as long as this service lives.
  ''' </summary>
  Public ReadOnly Property StockLocation_DispatchPalletIsCompleteOrClosedList_IsInstantiated() As Boolean
    Get
      Return _stockLocation_DispatchPalletIsCompleteOrClosedList_IsInstantiated
    End Get
  End Property
  'StockLocation_DispatchPalletIsCompleteOrClosedList
  Public ReadOnly Property StockLocation_DispatchPalletIsCompleteOrClosedList() As Silos.StockLocation_DispatchPalletIsCompleteOrClosedList.API
    Get
      ' The accessor is only built after the first read, so the service costs nothing for
      ' accessors that are never used.
      If _stockLocation_DispatchPalletIsCompleteOrClosedList Is Nothing Then
        _stockLocation_DispatchPalletIsCompleteOrClosedList = New Silos.StockLocation_DispatchPalletIsCompleteOrClosedList.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_DispatchPalletIsCompleteOrClosedList_IsInstantiated = True
      Return _stockLocation_DispatchPalletIsCompleteOrClosedList
    End Get
  End Property
  Public ReadOnly Property StockLocation_DispatchPalletLabel_IsInstantiated() As Boolean
    Get
      Return _stockLocation_DispatchPalletLabel_IsInstantiated
    End Get
  End Property
  'StockLocation_DispatchPalletLabel
  Public ReadOnly Property StockLocation_DispatchPalletLabel() As Silos.StockLocation_DispatchPalletLabel.API
    Get
      ' This label accessor and the other label accessors (StockLocation_HandlingUnitLabel,
      ' StockLocation_StockCageLabel) are separate instances with separate flags. Using one does
      ' not mark the others as used.
      If _stockLocation_DispatchPalletLabel Is Nothing Then
        _stockLocation_DispatchPalletLabel = New Silos.StockLocation_DispatchPalletLabel.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_DispatchPalletLabel_IsInstantiated = True
      Return _stockLocation_DispatchPalletLabel
    End Get
  End Property
  Public ReadOnly Property StockLocation_DispatchPalletList_IsInstantiated() As Boolean
    Get
      Return _stockLocation_DispatchPalletList_IsInstantiated
    End Get
  End Property
  'StockLocation_DispatchPalletList
  Public ReadOnly Property StockLocation_DispatchPalletList() As Silos.StockLocation_DispatchPalletList.API
    Get
      ' The list and the single-item accessor for dispatch pallets are built independently.
      ' Reading StockLocation_DispatchPalletList does not create StockLocation_DispatchPallet.
      If _stockLocation_DispatchPalletList Is Nothing Then
        _stockLocation_DispatchPalletList = New Silos.StockLocation_DispatchPalletList.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_DispatchPalletList_IsInstantiated = True
      Return _stockLocation_DispatchPalletList
    End Get
  End Property
  Public ReadOnly Property StockLocation_DispatchPalletParentStockLocationID_IsInstantiated() As Boolean
    Get
      Return _stockLocation_DispatchPalletParentStockLocationID_IsInstantiated
    End Get
  End Property
  'StockLocation_DispatchPalletParentStockLocationID
  Public ReadOnly Property StockLocation_DispatchPalletParentStockLocationID() As Silos.StockLocation_DispatchPalletParentStockLocationID.API
    Get
      ' The accessor is created with the same DBConnection.AppDbCredentials as its siblings.
      ' Accessors created at different times may still hold different credentials if that value
      ' changed in between.
      If _stockLocation_DispatchPalletParentStockLocationID Is Nothing Then
        _stockLocation_DispatchPalletParentStockLocationID = New Silos.StockLocation_DispatchPalletParentStockLocationID.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_DispatchPalletParentStockLocationID_IsInstantiated = True
      Return _stockLocation_DispatchPalletParentStockLocationID
    End Get
  End Property
  ''' <summary>
  ''' The flag reads False until the first successful read of StockLocation_EmptyStockCage.
  ''' </summary>
  Public ReadOnly Property StockLocation_EmptyStockCage_IsInstantiated() As Boolean
    Get
      Return _stockLocation_EmptyStockCage_IsInstantiated
    End Get
  End Property
  'StockLocation_EmptyStockCage
  Public ReadOnly Property StockLocation_EmptyStockCage() As Silos.StockLocation_EmptyStockCage.API
    Get
      ' Build on the first read, then reuse the instance.
      If _stockLocation_EmptyStockCage Is Nothing Then
        _stockLocation_EmptyStockCage = New Silos.StockLocation_EmptyStockCage.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_EmptyStockCage_IsInstantiated = True
      Return _stockLocation_EmptyStockCage
    End Get
  End Property
  Public ReadOnly Property StockLocation_GenerateStockCage_IsInstantiated() As Boolean
    Get
      Return _stockLocation_GenerateStockCage_IsInstantiated
    End Get
  End Property
  'StockLocation_GenerateStockCage
  Public ReadOnly Property StockLocation_GenerateStockCage() As Silos.StockLocation_GenerateStockCage.API
    Get
      ' A failed construction here leaves _stockLocation_GenerateStockCage as Nothing, so the
      ' next read attempts construction again.
      If _stockLocation_GenerateStockCage Is Nothing Then
        _stockLocation_GenerateStockCage = New Silos.StockLocation_GenerateStockCage.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_GenerateStockCage_IsInstantiated = True
      Return _stockLocation_GenerateStockCage
    End Get
  End Property
  Public ReadOnly Property StockLocation_HandlingUnit_IsInstantiated() As Boolean
    Get
      Return _stockLocation_HandlingUnit_IsInstantiated
    End Get
  End Property
  'StockLocation_HandlingUnit
  Public ReadOnly Property StockLocation_HandlingUnit() As Silos.StockLocation_HandlingUnit.API
    Get
      ' There is one StockLocation_HandlingUnit instance per AppDBService. A separate service
      ' instance has its own field and builds its own accessor.
      If _stockLocation_HandlingUnit Is Nothing Then
        _stockLocation_HandlingUnit = New Silos.StockLocation_HandlingUnit.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_HandlingUnit_IsInstantiated = True
      Return _stockLocation_HandlingUnit
    End Get
  End Property
  Public ReadOnly Property StockLocation_HandlingUnitLabel_IsInstantiated() As Boolean
    Get
      Return _stockLocation_HandlingUnitLabel_IsInstantiated
    End Get
  End Property
  'StockLocation_HandlingUnitLabel
  Public ReadOnly Property StockLocation_HandlingUnitLabel() As Silos.StockLocation_HandlingUnitLabel.API
    Get
      If _stockLocation_HandlingUnitLabel Is Nothing Then
        _stockLocation_HandlingUnitLabel = New Silos.StockLocation_HandlingUnitLabel.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_HandlingUnitLabel_IsInstantiated = True
      Return _stockLocation_HandlingUnitLabel
    End Get
  End Property
  Public ReadOnly Property StockLocation_HandlingUnitList_IsInstantiated() As Boolean
    Get
      Return _stockLocation_HandlingUnitList_IsInstantiated
    End Get
  End Property
  'StockLocation_HandlingUnitList
  Public ReadOnly Property StockLocation_HandlingUnitList() As Silos.StockLocation_HandlingUnitList.API
    Get
      ' The same build-once pattern applies. The handling-unit list accessor is independent of
      ' StockLocation_HandlingUnit.
      If _stockLocation_HandlingUnitList Is Nothing Then
        _stockLocation_HandlingUnitList = New Silos.StockLocation_HandlingUnitList.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_HandlingUnitList_IsInstantiated = True
      Return _stockLocation_HandlingUnitList
    End Get
  End Property
  Public ReadOnly Property StockLocation_HandlingUnitParentStockLocationID_IsInstantiated() As Boolean
    Get
      Return _stockLocation_HandlingUnitParentStockLocationID_IsInstantiated
    End Get
  End Property
  'StockLocation_HandlingUnitParentStockLocationID
  Public ReadOnly Property StockLocation_HandlingUnitParentStockLocationID() As Silos.StockLocation_HandlingUnitParentStockLocationID.API
    Get
      ' The flag below is set only when this getter finishes without an exception.
      If _stockLocation_HandlingUnitParentStockLocationID Is Nothing Then
        _stockLocation_HandlingUnitParentStockLocationID = New Silos.StockLocation_HandlingUnitParentStockLocationID.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_HandlingUnitParentStockLocationID_IsInstantiated = True
      Return _stockLocation_HandlingUnitParentStockLocationID
    End Get
  End Property
  Public ReadOnly Property StockLocation_ItemList_IsInstantiated() As Boolean
    Get
      Return _stockLocation_ItemList_IsInstantiated
    End Get
  End Property
  'StockLocation_ItemList
  Public ReadOnly Property StockLocation_ItemList() As Silos.StockLocation_ItemList.API
    Get
      ' Reading StockLocation_ItemList does not create StockLocation_ItemReportList. Each
      ' accessor has its own field and flag.
      If _stockLocation_ItemList Is Nothing Then
        _stockLocation_ItemList = New Silos.StockLocation_ItemList.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_ItemList_IsInstantiated = True
      Return _stockLocation_ItemList
    End Get
  End Property
  Public ReadOnly Property StockLocation_ItemReportList_IsInstantiated() As Boolean
    Get
      Return _stockLocation_ItemReportList_IsInstantiated
    End Get
  End Property
  'StockLocation_ItemReportList
  Public ReadOnly Property StockLocation_ItemReportList() As Silos.StockLocation_ItemReportList.API
    Get
      If _stockLocation_ItemReportList Is Nothing Then
        _stockLocation_ItemReportList = New Silos.StockLocation_ItemReportList.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_ItemReportList_IsInstantiated = True
      Return _stockLocation_ItemReportList
    End Get
  End Property
  Public ReadOnly Property StockLocation_Overnight_IsInstantiated() As Boolean
    Get
      Return _stockLocation_Overnight_IsInstantiated
    End Get
  End Property
  'StockLocation_Overnight
  Public ReadOnly Property StockLocation_Overnight() As Silos.StockLocation_Overnight.API
    Get
      ' Build on the first read, then reuse the instance.
      If _stockLocation_Overnight Is Nothing Then
        _stockLocation_Overnight = New Silos.StockLocation_Overnight.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_Overnight_IsInstantiated = True
      Return _stockLocation_Overnight
    End Get
  End Property
  Public ReadOnly Property StockLocation_SimpleList_IsInstantiated() As Boolean
    Get
      Return _stockLocation_SimpleList_IsInstantiated
    End Get
  End Property
  'StockLocation_SimpleList
  Public ReadOnly Property StockLocation_SimpleList() As Silos.StockLocation_SimpleList.API
    Get
      If _stockLocation_SimpleList Is Nothing Then
        _stockLocation_SimpleList = New Silos.StockLocation_SimpleList.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_SimpleList_IsInstantiated = True
      Return _stockLocation_SimpleList
    End Get
  End Property
  Public ReadOnly Property StockLocation_StockCage_IsInstantiated() As Boolean
    Get
      Return _stockLocation_StockCage_IsInstantiated
    End Get
  End Property
  'StockLocation_StockCage
  Public ReadOnly Property StockLocation_StockCage() As Silos.StockLocation_StockCage.API
    Get
      ' The single stock cage accessor is kept apart from the list, count, search, label and
      ' mixed-asset accessors below. Each one is built only when it is read.
      If _stockLocation_StockCage Is Nothing Then
        _stockLocation_StockCage = New Silos.StockLocation_StockCage.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_StockCage_IsInstantiated = True
      Return _stockLocation_StockCage
    End Get
  End Property
  Public ReadOnly Property StockLocation_StockCageByHandlingUnitList_IsInstantiated() As Boolean
    Get
      Return _stockLocation_StockCageByHandlingUnitList_IsInstantiated
    End Get
  End Property
  'StockLocation_StockCageByHandlingUnitList
  Public ReadOnly Property StockLocation_StockCageByHandlingUnitList() As Silos.StockLocation_StockCageByHandlingUnitList.API
    Get
      If _stockLocation_StockCageByHandlingUnitList Is Nothing Then
        _stockLocation_StockCageByHandlingUnitList = New Silos.StockLocation_StockCageByHandlingUnitList.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_StockCageByHandlingUnitList_IsInstantiated = True
      Return _stockLocation_StockCageByHandlingUnitList
    End Get
  End Property
  Public ReadOnly Property StockLocation_StockCageCount_IsInstantiated() As Boolean
    Get
      Return _stockLocation_StockCageCount_IsInstantiated
    End Get
  End Property
  'StockLocation_StockCageCount
  Public ReadOnly Property StockLocation_StockCageCount() As Silos.StockLocation_StockCageCount.API
    Get
      ' The count accessor is built on the first read, like the others. Checking
      ' StockLocation_StockCageCount_IsInstantiated does not build it.
      If _stockLocation_StockCageCount Is Nothing Then
        _stockLocation_StockCageCount = New Silos.StockLocation_StockCageCount.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_StockCageCount_IsInstantiated = True
      Return _stockLocation_StockCageCount
    End Get
  End Property
  Public ReadOnly Property StockLocation_StockCageLabel_IsInstantiated() As Boolean
    Get
      Return _stockLocation_StockCageLabel_IsInstantiated
    End Get
  End Property
  'StockLocation_StockCageLabel
  Public ReadOnly Property StockLocation_StockCageLabel() As Silos.StockLocation_StockCageLabel.API
    Get
      If _stockLocation_StockCageLabel Is Nothing Then
        _stockLocation_StockCageLabel = New Silos.StockLocation_StockCageLabel.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_StockCageLabel_IsInstantiated = True
      Return _stockLocation_StockCageLabel
    End Get
  End Property
  Public ReadOnly Property StockLocation_StockCageList_IsInstantiated() As Boolean
    Get
      Return _stockLocation_StockCageList_IsInstantiated
    End Get
  End Property
  'StockLocation_StockCageList
  Public ReadOnly Property StockLocation_StockCageList() As Silos.StockLocation_StockCageList.API
    Get
      If _stockLocation_StockCageList Is Nothing Then
        _stockLocation_StockCageList = New Silos.StockLocation_StockCageList.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_StockCageList_IsInstantiated = True
      Return _stockLocation_StockCageList
    End Get
  End Property
  Public ReadOnly Property StockLocation_StockCageMixedAsset_IsInstantiated() As Boolean
    Get
      Return _stockLocation_StockCageMixedAsset_IsInstantiated
    End Get
  End Property
  'StockLocation_StockCageMixedAsset
  Public ReadOnly Property StockLocation_StockCageMixedAsset() As Silos.StockLocation_StockCageMixedAsset.API
    Get
      ' StockLocation_StockCageMixedAsset and StockLocation_StockCageMixedAssetList each hold
      ' their own accessor. Neither is created by reading the other.
      If _stockLocation_StockCageMixedAsset Is Nothing Then
        _stockLocation_StockCageMixedAsset = New Silos.StockLocation_StockCageMixedAsset.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_StockCageMixedAsset_IsInstantiated = True
      Return _stockLocation_StockCageMixedAsset
    End Get
  End Property
  Public ReadOnly Property StockLocation_StockCageMixedAssetList_IsInstantiated() As Boolean
    Get
      Return _stockLocation_StockCageMixedAssetList_IsInstantiated
    End Get
  End Property
  'StockLocation_StockCageMixedAssetList
  Public ReadOnly Property StockLocation_StockCageMixedAssetList() As Silos.StockLocation_StockCageMixedAssetList.API
    Get
      If _stockLocation_StockCageMixedAssetList Is Nothing Then
        _stockLocation_StockCageMixedAssetList = New Silos.StockLocation_StockCageMixedAssetList.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_StockCageMixedAssetList_IsInstantiated = True
      Return _stockLocation_StockCageMixedAssetList
    End Get
  End Property
  Public ReadOnly Property StockLocation_StockCageParentStockLocationID_IsInstantiated() As Boolean
    Get
      Return _stockLocation_StockCageParentStockLocationID_IsInstantiated
    End Get
  End Property
  'StockLocation_StockCageParentStockLocationID
  Public ReadOnly Property StockLocation_StockCageParentStockLocationID() As Silos.StockLocation_StockCageParentStockLocationID.API
    Get
      If _stockLocation_StockCageParentStockLocationID Is Nothing Then
        _stockLocation_StockCageParentStockLocationID = New Silos.StockLocation_StockCageParentStockLocationID.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_StockCageParentStockLocationID_IsInstantiated = True
      Return _stockLocation_StockCageParentStockLocationID
    End Get
  End Property
  Public ReadOnly Property StockLocation_StockCageSearch_IsInstantiated() As Boolean
    Get
      Return _stockLocation_StockCageSearch_IsInstantiated
    End Get
  End Property
  'StockLocation_StockCageSearch
  Public ReadOnly Property StockLocation_StockCageSearch() As Silos.StockLocation_StockCageSearch.API
    Get
      ' Build on the first read, then reuse the instance.
      If _stockLocation_StockCageSearch Is Nothing Then
        _stockLocation_StockCageSearch = New Silos.StockLocation_StockCageSearch.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_StockCageSearch_IsInstantiated = True
      Return _stockLocation_StockCageSearch
    End Get
  End Property
  Public ReadOnly Property StockLocation_StockCageSimpleList_IsInstantiated() As Boolean
    Get
      Return _stockLocation_StockCageSimpleList_IsInstantiated
    End Get
  End Property
  'StockLocation_StockCageSimpleList
  Public ReadOnly Property StockLocation_StockCageSimpleList() As Silos.StockLocation_StockCageSimpleList.API
    Get
      If _stockLocation_StockCageSimpleList Is Nothing Then
        _stockLocation_StockCageSimpleList = New Silos.StockLocation_StockCageSimpleList.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_StockCageSimpleList_IsInstantiated = True
      Return _stockLocation_StockCageSimpleList
    End Get
  End Property
  Public ReadOnly Property StockLocation_StockLayerList_IsInstantiated() As Boolean
    Get
      Return _stockLocation_StockLayerList_IsInstantiated
    End Get
  End Property
  'StockLocation_StockLayerList
  Public ReadOnly Property StockLocation_StockLayerList() As Silos.StockLocation_StockLayerList.API
    Get
      ' Stock layers and dispatch layers each have a full list and a simple list, and each of
      ' those is a separate accessor.
      If _stockLocation_StockLayerList Is Nothing Then
        _stockLocation_StockLayerList = New Silos.StockLocation_StockLayerList.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_StockLayerList_IsInstantiated = True
      Return _stockLocation_StockLayerList
    End Get
  End Property
  Public ReadOnly Property StockLocation_StockLayerSimpleList_IsInstantiated() As Boolean
    Get
      Return _stockLocation_StockLayerSimpleList_IsInstantiated
    End Get
  End Property
  'StockLocation_StockLayerSimpleList
  Public ReadOnly Property StockLocation_StockLayerSimpleList() As Silos.StockLocation_StockLayerSimpleList.API
    Get
      If _stockLocation_StockLayerSimpleList Is Nothing Then
        _stockLocation_StockLayerSimpleList = New Silos.StockLocation_StockLayerSimpleList.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_StockLayerSimpleList_IsInstantiated = True
      Return _stockLocation_StockLayerSimpleList
    End Get
  End Property
  Public ReadOnly Property StockLocation_StockLocation_IsInstantiated() As Boolean
    Get
      Return _stockLocation_StockLocation_IsInstantiated
    End Get
  End Property
  'StockLocation_StockLocation
  Public ReadOnly Property StockLocation_StockLocation() As Silos.StockLocation_StockLocation.API
    Get
      ' There is one instance for the life of this service. Later reads return it without
      ' checking the credentials again.
      If _stockLocation_StockLocation Is Nothing Then
        _stockLocation_StockLocation = New Silos.StockLocation_StockLocation.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_StockLocation_IsInstantiated = True
      Return _stockLocation_StockLocation
    End Get
  End Property
  Public ReadOnly Property StockLocation_StockLocationList_IsInstantiated() As Boolean
    Get
      Return _stockLocation_StockLocationList_IsInstantiated
    End Get
  End Property
  'StockLocation_StockLocationList
  Public ReadOnly Property StockLocation_StockLocationList() As Silos.StockLocation_StockLocationList.API
    Get
      If _stockLocation_StockLocationList Is Nothing Then
        _stockLocation_StockLocationList = New Silos.StockLocation_StockLocationList.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_StockLocationList_IsInstantiated = True
      Return _stockLocation_StockLocationList
    End Get
  End Property
  Public ReadOnly Property StockLocation_StockTakeSearch_IsInstantiated() As Boolean
    Get
      Return _stockLocation_StockTakeSearch_IsInstantiated
    End Get
  End Property
  'StockLocation_StockTakeSearch
  Public ReadOnly Property StockLocation_StockTakeSearch() As Silos.StockLocation_StockTakeSearch.API
    Get
      ' This accessor is separate from the StockTake group further down. Reading it does not
      ' create StockTake or any of the Stocktake_ accessors.
      If _stockLocation_StockTakeSearch Is Nothing Then
        _stockLocation_StockTakeSearch = New Silos.StockLocation_StockTakeSearch.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_StockTakeSearch_IsInstantiated = True
      Return _stockLocation_StockTakeSearch
    End Get
  End Property
  Public ReadOnly Property StockLocation_SuggestedDispatchPallet_IsInstantiated() As Boolean
    Get
      Return _stockLocation_SuggestedDispatchPallet_IsInstantiated
    End Get
  End Property
  'StockLocation_SuggestedDispatchPallet
  Public ReadOnly Property StockLocation_SuggestedDispatchPallet() As Silos.StockLocation_SuggestedDispatchPallet.API
    Get
      ' The suggestion accessors (dispatch pallet, stock cage by asset ID, stock cage check-in)
      ' are created independently of one another.
      If _stockLocation_SuggestedDispatchPallet Is Nothing Then
        _stockLocation_SuggestedDispatchPallet = New Silos.StockLocation_SuggestedDispatchPallet.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_SuggestedDispatchPallet_IsInstantiated = True
      Return _stockLocation_SuggestedDispatchPallet
    End Get
  End Property
  Public ReadOnly Property StockLocation_SuggestedStockCageByAssetID_IsInstantiated() As Boolean
    Get
      Return _stockLocation_SuggestedStockCageByAssetID_IsInstantiated
    End Get
  End Property
  'StockLocation_SuggestedStockCageByAssetID
  Public ReadOnly Property StockLocation_SuggestedStockCageByAssetID() As Silos.StockLocation_SuggestedStockCageByAssetID.API
    Get
      If _stockLocation_SuggestedStockCageByAssetID Is Nothing Then
        _stockLocation_SuggestedStockCageByAssetID = New Silos.StockLocation_SuggestedStockCageByAssetID.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_SuggestedStockCageByAssetID_IsInstantiated = True
      Return _stockLocation_SuggestedStockCageByAssetID
    End Get
  End Property
  Public ReadOnly Property StockLocation_SuggestedStockCageCheckIn_IsInstantiated() As Boolean
    Get
      Return _stockLocation_SuggestedStockCageCheckIn_IsInstantiated
    End Get
  End Property
  'StockLocation_SuggestedStockCageCheckIn
  Public ReadOnly Property StockLocation_SuggestedStockCageCheckIn() As Silos.StockLocation_SuggestedStockCageCheckIn.API
    Get
      If _stockLocation_SuggestedStockCageCheckIn Is Nothing Then
        _stockLocation_SuggestedStockCageCheckIn = New Silos.StockLocation_SuggestedStockCageCheckIn.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_SuggestedStockCageCheckIn_IsInstantiated = True
      Return _stockLocation_SuggestedStockCageCheckIn
    End Get
  End Property
  Public ReadOnly Property StockLocation_Summary_IsInstantiated() As Boolean
    Get
      Return _stockLocation_Summary_IsInstantiated
    End Get
  End Property
  'StockLocation_Summary
  Public ReadOnly Property StockLocation_Summary() As Silos.StockLocation_Summary.API
    Get
      ' Build on the first read, then reuse the instance.
      If _stockLocation_Summary Is Nothing Then
        _stockLocation_Summary = New Silos.StockLocation_Summary.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_Summary_IsInstantiated = True
      Return _stockLocation_Summary
    End Get
  End Property
  Public ReadOnly Property StockLocation_Validate_IsInstantiated() As Boolean
    Get
      Return _stockLocation_Validate_IsInstantiated
    End Get
  End Property
  'StockLocation_Validate
  Public ReadOnly Property StockLocation_Validate() As Silos.StockLocation_Validate.API
    Get
      ' A throwing constructor leaves both _stockLocation_Validate and its flag unset, so the
      ' next read retries.
      If _stockLocation_Validate Is Nothing Then
        _stockLocation_Validate = New Silos.StockLocation_Validate.API(DBConnection.AppDbCredentials)
      End If
      _stockLocation_Validate_IsInstantiated = True
      Return _stockLocation_Validate
    End Get
  End Property
  ''' <summary>
  ''' The StockLocationMovement flags follow the same rule as the StockLocation ones. They are
  ''' True only after their own getter has finished once.
  ''' </summary>
  Public ReadOnly Property StockLocationMovement_HandlingUnitStockCageList_IsInstantiated() As Boolean
    Get
      Return _stockLocationMovement_HandlingUnitStockCageList_IsInstantiated
    End Get
  End Property
  'StockLocationMovement_HandlingUnitStockCageList
  Public ReadOnly Property StockLocationMovement_HandlingUnitStockCageList() As Silos.StockLocationMovement_HandlingUnitStockCageList.API
    Get
      ' Build on the first read, then reuse the instance.
      If _stockLocationMovement_HandlingUnitStockCageList Is Nothing Then
        _stockLocationMovement_HandlingUnitStockCageList = New Silos.StockLocationMovement_HandlingUnitStockCageList.API(DBConnection.AppDbCredentials)
      End If
      _stockLocationMovement_HandlingUnitStockCageList_IsInstantiated = True
      Return _stockLocationMovement_HandlingUnitStockCageList
    End Get
  End Property
  Public ReadOnly Property StockLocationMovement_ItemStockLocationList_IsInstantiated() As Boolean
    Get
      Return _stockLocationMovement_ItemStockLocationList_IsInstantiated
    End Get
  End Property
  'StockLocationMovement_ItemStockLocationList
  Public ReadOnly Property StockLocationMovement_ItemStockLocationList() As Silos.StockLocationMovement_ItemStockLocationList.API
    Get
      If _stockLocationMovement_ItemStockLocationList Is Nothing Then
        _stockLocationMovement_ItemStockLocationList = New Silos.StockLocationMovement_ItemStockLocationList.API(DBConnection.AppDbCredentials)
      End If
      _stockLocationMovement_ItemStockLocationList_IsInstantiated = True
      Return _stockLocationMovement_ItemStockLocationList
    End Get
  End Property
  Public ReadOnly Property StockLocationMovement_List_IsInstantiated() As Boolean
    Get
      Return _stockLocationMovement_List_IsInstantiated
    End Get
  End Property
  'StockLocationMovement_List
  Public ReadOnly Property StockLocationMovement_List() As Silos.StockLocationMovement_List.API
    Get
      ' StockLocationMovement_List is created independently of the report, pick list and
      ' stocktake movement lists below.
      If _stockLocationMovement_List Is Nothing Then
        _stockLocationMovement_List = New Silos.StockLocationMovement_List.API(DBConnection.AppDbCredentials)
      End If
      _stockLocationMovement_List_IsInstantiated = True
      Return _stockLocationMovement_List
    End Get
  End Property
  Public ReadOnly Property StockLocationMovement_PickListList_IsInstantiated() As Boolean
    Get
      Return _stockLocationMovement_PickListList_IsInstantiated
    End Get
  End Property
  'StockLocationMovement_PickListList
  Public ReadOnly Property StockLocationMovement_PickListList() As Silos.StockLocationMovement_PickListList.API
    Get
      If _stockLocationMovement_PickListList Is Nothing Then
        _stockLocationMovement_PickListList = New Silos.StockLocationMovement_PickListList.API(DBConnection.AppDbCredentials)
      End If
      _stockLocationMovement_PickListList_IsInstantiated = True
      Return _stockLocationMovement_PickListList
    End Get
  End Property
  Public ReadOnly Property StockLocationMovement_ReportList_IsInstantiated() As Boolean
    Get
      Return _stockLocationMovement_ReportList_IsInstantiated
    End Get
  End Property
  'StockLocationMovement_ReportList
  Public ReadOnly Property StockLocationMovement_ReportList() As Silos.StockLocationMovement_ReportList.API
    Get
      If _stockLocationMovement_ReportList Is Nothing Then
        _stockLocationMovement_ReportList = New Silos.StockLocationMovement_ReportList.API(DBConnection.AppDbCredentials)
      End If
      _stockLocationMovement_ReportList_IsInstantiated = True
      Return _stockLocationMovement_ReportList
    End Get
  End Property
  Public ReadOnly Property StockLocationMovement_StocktakeList_IsInstantiated() As Boolean
    Get
      Return _stockLocationMovement_StocktakeList_IsInstantiated
    End Get
  End Property
  'StockLocationMovement_StocktakeList
  Public ReadOnly Property StockLocationMovement_StocktakeList() As Silos.StockLocationMovement_StocktakeList.API
    Get
      ' The stocktake movement list is separate from Stocktake_List. Reading one does not create
      ' the other.
      If _stockLocationMovement_StocktakeList Is Nothing Then
        _stockLocationMovement_StocktakeList = New Silos.StockLocationMovement_StocktakeList.API(DBConnection.AppDbCredentials)
      End If
      _stockLocationMovement_StocktakeList_IsInstantiated = True
      Return _stockLocationMovement_StocktakeList
    End Get
  End Property
  Public ReadOnly Property StockLocationStatus_IsInstantiated() As Boolean
    Get
      Return _stockLocationStatus_IsInstantiated
    End Get
  End Property
  'StockLocationStatus
  Public ReadOnly Property StockLocationStatus() As Silos.StockLocationStatus.API
    Get
      ' Build on the first read, then reuse the instance.
      If _stockLocationStatus Is Nothing Then
        _stockLocationStatus = New Silos.StockLocationStatus.API(DBConnection.AppDbCredentials)
      End If
      _stockLocationStatus_IsInstantiated = True
      Return _stockLocationStatus
    End Get
  End Property
  Public ReadOnly Property StockLocationType_SimpleList_IsInstantiated() As Boolean
    Get
      Return _stockLocationType_SimpleList_IsInstantiated
    End Get
  End Property
  'StockLocationType_SimpleList
  Public ReadOnly Property StockLocationType_SimpleList() As Silos.StockLocationType_SimpleList.API
    Get
      If _stockLocationType_SimpleList Is Nothing Then
        _stockLocationType_SimpleList = New Silos.StockLocationType_SimpleList.API(DBConnection.AppDbCredentials)
      End If
      _stockLocationType_SimpleList_IsInstantiated = True
      Return _stockLocationType_SimpleList
    End Get
  End Property
  ''' <summary>
  ''' Visual Basic names ignore case, so StockTake and the Stocktake_ members below differ only by
  ''' their suffixes. A new member named plainly Stocktake would clash with StockTake.
  ''' </summary>
  Public ReadOnly Property StockTake_IsInstantiated() As Boolean
    Get
      Return _stockTake_IsInstantiated
    End Get
  End Property
  'StockTake
  Public ReadOnly Property StockTake() As Silos.StockTake.API
    Get
      ' Build on the first read, then reuse the instance. Reading Stocktake_CalcTotals,
      ' Stocktake_Cancel or Stocktake_Complete does not create this accessor.
      If _stockTake Is Nothing Then
        _stockTake = New Silos.StockTake.API(DBConnection.AppDbCredentials)
      End If
      _stockTake_IsInstantiated = True
      Return _stockTake
    End Get
  End Property
  Public ReadOnly Property Stocktake_CalcTotals_IsInstantiated() As Boolean
    Get
      Return _stocktake_CalcTotals_IsInstantiated
    End Get
  End Property
  'Stocktake_CalcTotals
  Public ReadOnly Property Stocktake_CalcTotals() As Silos.Stocktake_CalcTotals.API
    Get
      ' The field name differs from _stockTake only by case and suffix. Because Visual Basic
      ' ignores case, keeping the suffix is what keeps the two apart.
      If _stocktake_CalcTotals Is Nothing Then
        _stocktake_CalcTotals = New Silos.Stocktake_CalcTotals.API(DBConnection.AppDbCredentials)
      End If
      _stocktake_CalcTotals_IsInstantiated = True
      Return _stocktake_CalcTotals
    End Get
  End Property
  Public ReadOnly Property Stocktake_Cancel_IsInstantiated() As Boolean
    Get
      Return _stocktake_Cancel_IsInstantiated
    End Get
  End Property
  'Stocktake_Cancel
  Public ReadOnly Property Stocktake_Cancel() As Silos.Stocktake_Cancel.API
    Get
      ' Each stocktake action accessor is built only when it is read. Reading it also marks it
      ' as used.
      If _stocktake_Cancel Is Nothing Then
        _stocktake_Cancel = New Silos.Stocktake_Cancel.API(DBConnection.AppDbCredentials)
      End If
      _stocktake_Cancel_IsInstantiated = True
      Return _stocktake_Cancel
    End Get
  End Property
  Public ReadOnly Property Stocktake_Complete_IsInstantiated() As Boolean
    Get
      Return _stocktake_Complete_IsInstantiated
    End Get
  End Property
  'Stocktake_Complete
  Public ReadOnly Property Stocktake_Complete() As Silos.Stocktake_Complete.API
    Get
      ' Build on the first read, then reuse the instance.
      If _stocktake_Complete Is Nothing Then
        _stocktake_Complete = New Silos.Stocktake_Complete.API(DBConnection.AppDbCredentials)
      End If
      _stocktake_Complete_IsInstantiated = True
      Return _stocktake_Complete
    End Get
  End Property
  Public ReadOnly Property Stocktake_List_IsInstantiated() As Boolean
    Get
      Return _stocktake_List_IsInstantiated
    End Get
  End Property
  'Stocktake_List
  Public ReadOnly Property Stocktake_List() As Silos.Stocktake_List.API
    Get
      ' Build on the first read, then reuse the instance.
      If _stocktake_List Is Nothing Then
        _stocktake_List = New Silos.Stocktake_List.API(DBConnection.AppDbCredentials)
      End If
      _stocktake_List_IsInstantiated = True
      Return _stocktake_List
    End Get
  End Property
  Public ReadOnly Property StockTake_Simple_IsInstantiated() As Boolean
    Get
      Return _stockTake_Simple_IsInstantiated
    End Get
  End Property
  'StockTake_Simple
  Public ReadOnly Property StockTake_Simple() As Silos.StockTake_Simple.API
    Get
      ' StockTake_Simple and StockTake keep separate fields and flags, so each has its own
      ' instance.
      If _stockTake_Simple Is Nothing Then
        _stockTake_Simple = New Silos.StockTake_Simple.API(DBConnection.AppDbCredentials)
      End If
      _stockTake_Simple_IsInstantiated = True
      Return _stockTake_Simple
    End Get
  End Property
#End Region



#Region "AppDBService - GALRORENNet_HOME"

 
#Region "Stocktake_SimpleList"

    ''' <summary>
    ''' Reading this flag never builds the service. It is False until the StocktakeSimpleList getter
    ''' below has run at least once and its construction succeeded. Callers can ask which services
    ''' were used without creating the unused ones.
    ''' </summary>
    Public ReadOnly Property Stocktake_SimpleList_IsInstantiated As Boolean
        Get
            Return _stocktake_SimpleList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The service is created on first use. Each later read returns the same API object for the
    ''' life of this AppDBService, and no second instance is made.
    ''' </summary>
    Public ReadOnly Property Stocktake_SimpleList As DAL.Silos.Stocktake_SimpleList.API
        Get
            ' The test is on the field itself, not the flag. The service is built here only when
            ' no instance has been stored yet.
            If _stocktake_SimpleList Is Nothing Then
                ' DBConnection.AppDbCredentials is read once, when the service is built. Changing
                ' the credentials later does not reach a service that already exists. It only
                ' affects services whose getter is first read after the change.
                _stocktake_SimpleList = New DAL.Silos.Stocktake_SimpleList.API(DBConnection.AppDbCredentials)
            End If
            ' The flag is set after construction. If the constructor throws, the field stays
            ' Nothing and the flag stays False, so the next read tries to build the service again.
            ' The flag is also set on every later read, which is harmless. It means "handed out at
            ' least once", not "created by this call".
            _stocktake_SimpleList_IsInstantiated = True
            ' When the flag is True, this returns the same stored instance that the flag refers
            ' to.
            Return _stocktake_SimpleList
        End Get
    End Property

#End Region

#Region "StocktakeAsset"

    ''' <summary>
    ''' Same rules as Stocktake_SimpleList. The flag only turns True once StocktakeAsset has been
    ''' read and its service built without an exception.
    ''' </summary>
    Public ReadOnly Property StocktakeAsset_IsInstantiated As Boolean
        Get
            Return _stocktakeAsset_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeAsset As DAL.Silos.StocktakeAsset.API
        Get
            If _stocktakeAsset Is Nothing Then
                _stocktakeAsset = New DAL.Silos.StocktakeAsset.API(DBConnection.AppDbCredentials)
            End If
            _stocktakeAsset_IsInstantiated = True
            Return _stocktakeAsset
        End Get
    End Property

#End Region

#Region "StocktakeAsset_FullList"

    ''' <summary>
    ''' StocktakeAsset_FullList has its own field and flag. Reading StocktakeAsset does not create
    ''' or flag this service, and reading this one does not touch StocktakeAsset.
    ''' </summary>
    Public ReadOnly Property StocktakeAsset_FullList_IsInstantiated As Boolean
        Get
            Return _stocktakeAsset_FullList_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeAsset_FullList As DAL.Silos.StocktakeAsset_FullList.API
        Get
            If _stocktakeAsset_FullList Is Nothing Then
                _stocktakeAsset_FullList = New DAL.Silos.StocktakeAsset_FullList.API(DBConnection.AppDbCredentials)
            End If
            _stocktakeAsset_FullList_IsInstantiated = True
            Return _stocktakeAsset_FullList
        End Get
    End Property

#End Region

#Region "StocktakeAsset_WebList"

    ''' <summary>
    ''' StocktakeAsset_WebList has its own field and flag, separate from the other StocktakeAsset
    ''' services.
    ''' </summary>
    Public ReadOnly Property StocktakeAsset_WebList_IsInstantiated As Boolean
        Get
            Return _stocktakeAsset_WebList_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeAsset_WebList As DAL.Silos.StocktakeAsset_WebList.API
        Get
            If _stocktakeAsset_WebList Is Nothing Then
                _stocktakeAsset_WebList = New DAL.Silos.StocktakeAsset_WebList.API(DBConnection.AppDbCredentials)
            End If
            _stocktakeAsset_WebList_IsInstantiated = True
            Return _stocktakeAsset_WebList
        End Get
    End Property

#End Region

#Region "StocktakeAssetAudit"

    ''' <summary>
    ''' Each StocktakeAssetAudit service in the regions below has its own field and flag. A caller
    ''' that reads only one of them leaves the flags of the others False.
    ''' </summary>
    Public ReadOnly Property StocktakeAssetAudit_IsInstantiated As Boolean
        Get
            Return _stocktakeAssetAudit_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeAssetAudit As DAL.Silos.StocktakeAssetAudit.API
        Get
            If _stocktakeAssetAudit Is Nothing Then
                _stocktakeAssetAudit = New DAL.Silos.StocktakeAssetAudit.API(DBConnection.AppDbCredentials)
            End If
            _stocktakeAssetAudit_IsInstantiated = True
            Return _stocktakeAssetAudit
        End Get
    End Property

#End Region

#Region "StocktakeAssetAudit_Commit"

    ''' <summary>
    ''' Reading the Commit service does not build the import or validate services. Each one is
    ''' created only when its own getter is read.
    ''' </summary>
    Public ReadOnly Property StocktakeAssetAudit_Commit_IsInstantiated As Boolean
        Get
            Return _stocktakeAssetAudit_Commit_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeAssetAudit_Commit As DAL.Silos.StocktakeAssetAudit_Commit.API
        Get
            If _stocktakeAssetAudit_Commit Is Nothing Then
                _stocktakeAssetAudit_Commit = New DAL.Silos.StocktakeAssetAudit_Commit.API(DBConnection.AppDbCredentials)
            End If
            _stocktakeAssetAudit_Commit_IsInstantiated = True
            Return _stocktakeAssetAudit_Commit
        End Get
    End Property

#End Region

#Region "StocktakeAssetAudit_InvalidImport"

    ''' <summary>
    ''' InvalidImport and ValidImport are separate services. Using one leaves the other unbuilt and
    ''' its flag False.
    ''' </summary>
    Public ReadOnly Property StocktakeAssetAudit_InvalidImport_IsInstantiated As Boolean
        Get
            Return _stocktakeAssetAudit_InvalidImport_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeAssetAudit_InvalidImport As DAL.Silos.StocktakeAssetAudit_InvalidImport.API
        Get
            If _stocktakeAssetAudit_InvalidImport Is Nothing Then
                _stocktakeAssetAudit_InvalidImport = New DAL.Silos.StocktakeAssetAudit_InvalidImport.API(DBConnection.AppDbCredentials)
            End If
            _stocktakeAssetAudit_InvalidImport_IsInstantiated = True
            Return _stocktakeAssetAudit_InvalidImport
        End Get
    End Property

#End Region

#Region "StocktakeAssetAudit_ValidImport"

    Public ReadOnly Property StocktakeAssetAudit_ValidImport_IsInstantiated As Boolean
        Get
            Return _stocktakeAssetAudit_ValidImport_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeAssetAudit_ValidImport As DAL.Silos.StocktakeAssetAudit_ValidImport.API
        Get
            If _stocktakeAssetAudit_ValidImport Is Nothing Then
                _stocktakeAssetAudit_ValidImport = New DAL.Silos.StocktakeAssetAudit_ValidImport.API(DBConnection.AppDbCredentials)
            End If
            _stocktakeAssetAudit_ValidImport_IsInstantiated = True
            Return _stocktakeAssetAudit_ValidImport
        End Get
    End Property

#End Region

#Region "StocktakeAssetAuditImport_Delete"

    ''' <summary>
    ''' The two delete services, StocktakeAssetAuditImport_Delete and
    ''' StocktakeAssetAuditImport_DeleteInvalid, are independent. Reading one does not build or flag
    ''' the other.
    ''' </summary>
    Public ReadOnly Property StocktakeAssetAuditImport_Delete_IsInstantiated As Boolean
        Get
            Return _stocktakeAssetAuditImport_Delete_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeAssetAuditImport_Delete As DAL.Silos.StocktakeAssetAuditImport_Delete.API
        Get
            If _stocktakeAssetAuditImport_Delete Is Nothing Then
                _stocktakeAssetAuditImport_Delete = New DAL.Silos.StocktakeAssetAuditImport_Delete.API(DBConnection.AppDbCredentials)
            End If
            _stocktakeAssetAuditImport_Delete_IsInstantiated = True
            Return _stocktakeAssetAuditImport_Delete
        End Get
    End Property

#End Region

#Region "StocktakeAssetAuditImport_DeleteInvalid"

    Public ReadOnly Property StocktakeAssetAuditImport_DeleteInvalid_IsInstantiated As Boolean
        Get
            Return _stocktakeAssetAuditImport_DeleteInvalid_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeAssetAuditImport_DeleteInvalid As DAL.Silos.StocktakeAssetAuditImport_DeleteInvalid.API
        Get
            If _stocktakeAssetAuditImport_DeleteInvalid Is Nothing Then
                _stocktakeAssetAuditImport_DeleteInvalid = New DAL.Silos.StocktakeAssetAuditImport_DeleteInvalid.API(DBConnection.AppDbCredentials)
            End If
            _stocktakeAssetAuditImport_DeleteInvalid_IsInstantiated = True
            Return _stocktakeAssetAuditImport_DeleteInvalid
        End Get
    End Property

#End Region

#Region "StocktakeAssetAuditImport_Validate"

    ''' <summary>
    ''' The Validate service is built on its own first read. It shares no instance with the Commit
    ''' or import services above.
    ''' </summary>
    Public ReadOnly Property StocktakeAssetAuditImport_Validate_IsInstantiated As Boolean
        Get
            Return _stocktakeAssetAuditImport_Validate_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeAssetAuditImport_Validate As DAL.Silos.StocktakeAssetAuditImport_Validate.API
        Get
            If _stocktakeAssetAuditImport_Validate Is Nothing Then
                _stocktakeAssetAuditImport_Validate = New DAL.Silos.StocktakeAssetAuditImport_Validate.API(DBConnection.AppDbCredentials)
            End If
            _stocktakeAssetAuditImport_Validate_IsInstantiated = True
            Return _stocktakeAssetAuditImport_Validate
        End Get
    End Property

#End Region

#Region "StocktakeItem"

    ''' <summary>
    ''' StocktakeItem and StocktakeItem_FullList are separate services, each with its own field and
    ''' flag.
    ''' </summary>
    Public ReadOnly Property StocktakeItem_IsInstantiated As Boolean
        Get
            Return _stocktakeItem_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeItem As DAL.Silos.StocktakeItem.API
        Get
            If _stocktakeItem Is Nothing Then
                _stocktakeItem = New DAL.Silos.StocktakeItem.API(DBConnection.AppDbCredentials)
            End If
            _stocktakeItem_IsInstantiated = True
            Return _stocktakeItem
        End Get
    End Property

#End Region

#Region "StocktakeItem_FullList"

    Public ReadOnly Property StocktakeItem_FullList_IsInstantiated As Boolean
        Get
            Return _stocktakeItem_FullList_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeItem_FullList As DAL.Silos.StocktakeItem_FullList.API
        Get
            If _stocktakeItem_FullList Is Nothing Then
                _stocktakeItem_FullList = New DAL.Silos.StocktakeItem_FullList.API(DBConnection.AppDbCredentials)
            End If
            _stocktakeItem_FullList_IsInstantiated = True
            Return _stocktakeItem_FullList
        End Get
    End Property

#End Region

#Region "StocktakeItemStatus"

    ''' <summary>
    ''' StocktakeItemStatus and StocktakeStatus keep separate instances, so reading one never sets
    ''' the other's flag.
    ''' </summary>
    Public ReadOnly Property StocktakeItemStatus_IsInstantiated As Boolean
        Get
            Return _stocktakeItemStatus_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeItemStatus As DAL.Silos.StocktakeItemStatus.API
        Get
            If _stocktakeItemStatus Is Nothing Then
                _stocktakeItemStatus = New DAL.Silos.StocktakeItemStatus.API(DBConnection.AppDbCredentials)
            End If
            _stocktakeItemStatus_IsInstantiated = True
            Return _stocktakeItemStatus
        End Get
    End Property

#End Region

#Region "StocktakeStatus"

    Public ReadOnly Property StocktakeStatus_IsInstantiated As Boolean
        Get
            Return _stocktakeStatus_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeStatus As DAL.Silos.StocktakeStatus.API
        Get
            If _stocktakeStatus Is Nothing Then
                _stocktakeStatus = New DAL.Silos.StocktakeStatus.API(DBConnection.AppDbCredentials)
            End If
            _stocktakeStatus_IsInstantiated = True
            Return _stocktakeStatus
        End Get
    End Property

#End Region

#Region "StocktakeStockLocation"

    ''' <summary>
    ''' Each StocktakeStockLocation service in the regions below has its own field and flag. Reading
    ''' the base StocktakeStockLocation service builds none of the others.
    ''' </summary>
    Public ReadOnly Property StocktakeStockLocation_IsInstantiated As Boolean
        Get
            Return _stocktakeStockLocation_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeStockLocation As DAL.Silos.StocktakeStockLocation.API
        Get
            If _stocktakeStockLocation Is Nothing Then
                _stocktakeStockLocation = New DAL.Silos.StocktakeStockLocation.API(DBConnection.AppDbCredentials)
            End If
            _stocktakeStockLocation_IsInstantiated = True
            Return _stocktakeStockLocation
        End Get
    End Property

#End Region

#Region "StocktakeStockLocation_Complete"

    ''' <summary>
    ''' This flag is False until StocktakeStockLocation_Complete has been read once and its
    ''' construction succeeded.
    ''' </summary>
    Public ReadOnly Property StocktakeStockLocation_Complete_IsInstantiated As Boolean
        Get
            Return _stocktakeStockLocation_Complete_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeStockLocation_Complete As DAL.Silos.StocktakeStockLocation_Complete.API
        Get
            If _stocktakeStockLocation_Complete Is Nothing Then
                _stocktakeStockLocation_Complete = New DAL.Silos.StocktakeStockLocation_Complete.API(DBConnection.AppDbCredentials)
            End If
            _stocktakeStockLocation_Complete_IsInstantiated = True
            Return _stocktakeStockLocation_Complete
        End Get
    End Property

#End Region

#Region "StocktakeStockLocation_DispatchPallet"

    ''' <summary>
    ''' The single pallet service and the pallet list service are separate instances. Each is
    ''' created only when its own getter is read.
    ''' </summary>
    Public ReadOnly Property StocktakeStockLocation_DispatchPallet_IsInstantiated As Boolean
        Get
            Return _stocktakeStockLocation_DispatchPallet_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeStockLocation_DispatchPallet As DAL.Silos.StocktakeStockLocation_DispatchPallet.API
        Get
            If _stocktakeStockLocation_DispatchPallet Is Nothing Then
                _stocktakeStockLocation_DispatchPallet = New DAL.Silos.StocktakeStockLocation_DispatchPallet.API(DBConnection.AppDbCredentials)
            End If
            _stocktakeStockLocation_DispatchPallet_IsInstantiated = True
            Return _stocktakeStockLocation_DispatchPallet
        End Get
    End Property

#End Region

#Region "StocktakeStockLocation_DispatchPalletList"

    Public ReadOnly Property StocktakeStockLocation_DispatchPalletList_IsInstantiated As Boolean
        Get
            Return _stocktakeStockLocation_DispatchPalletList_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeStockLocation_DispatchPalletList As DAL.Silos.StocktakeStockLocation_DispatchPalletList.API
        Get
            If _stocktakeStockLocation_DispatchPalletList Is Nothing Then
                _stocktakeStockLocation_DispatchPalletList = New DAL.Silos.StocktakeStockLocation_DispatchPalletList.API(DBConnection.AppDbCredentials)
            End If
            _stocktakeStockLocation_DispatchPalletList_IsInstantiated = True
            Return _stocktakeStockLocation_DispatchPalletList
        End Get
    End Property

#End Region

#Region "StocktakeStockLocation_HandlingUnit"

    Public ReadOnly Property StocktakeStockLocation_HandlingUnit_IsInstantiated As Boolean
        Get
            Return _stocktakeStockLocation_HandlingUnit_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeStockLocation_HandlingUnit As DAL.Silos.StocktakeStockLocation_HandlingUnit.API
        Get
            If _stocktakeStockLocation_HandlingUnit Is Nothing Then
                _stocktakeStockLocation_HandlingUnit = New DAL.Silos.StocktakeStockLocation_HandlingUnit.API(DBConnection.AppDbCredentials)
            End If
            _stocktakeStockLocation_HandlingUnit_IsInstantiated = True
            Return _stocktakeStockLocation_HandlingUnit
        End Get
    End Property

#End Region

#Region "StocktakeStockLocation_SimpleList"

    ''' <summary>
    ''' This flag follows the same rules as the other flags: False until this getter has run and the
    ''' service was built without an exception.
    ''' </summary>
    Public ReadOnly Property StocktakeStockLocation_SimpleList_IsInstantiated As Boolean
        Get
            Return _stocktakeStockLocation_SimpleList_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeStockLocation_SimpleList As DAL.Silos.StocktakeStockLocation_SimpleList.API
        Get
            If _stocktakeStockLocation_SimpleList Is Nothing Then
                _stocktakeStockLocation_SimpleList = New DAL.Silos.StocktakeStockLocation_SimpleList.API(DBConnection.AppDbCredentials)
            End If
            _stocktakeStockLocation_SimpleList_IsInstantiated = True
            Return _stocktakeStockLocation_SimpleList
        End Get
    End Property

#End Region

#Region "StocktakeStockLocation_StockCage"

    ''' <summary>
    ''' The stock cage service and the stock cage list service are independent. Reading one leaves
    ''' the other's flag False.
    ''' </summary>
    Public ReadOnly Property StocktakeStockLocation_StockCage_IsInstantiated As Boolean
        Get
            Return _stocktakeStockLocation_StockCage_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeStockLocation_StockCage As DAL.Silos.StocktakeStockLocation_StockCage.API
        Get
            If _stocktakeStockLocation_StockCage Is Nothing Then
                _stocktakeStockLocation_StockCage = New DAL.Silos.StocktakeStockLocation_StockCage.API(DBConnection.AppDbCredentials)
            End If
            _stocktakeStockLocation_StockCage_IsInstantiated = True
            Return _stocktakeStockLocation_StockCage
        End Get
    End Property

#End Region

#Region "StocktakeStockLocation_StockCageList"

    Public ReadOnly Property StocktakeStockLocation_StockCageList_IsInstantiated As Boolean
        Get
            Return _stocktakeStockLocation_StockCageList_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeStockLocation_StockCageList As DAL.Silos.StocktakeStockLocation_StockCageList.API
        Get
            If _stocktakeStockLocation_StockCageList Is Nothing Then
                _stocktakeStockLocation_StockCageList = New DAL.Silos.StocktakeStockLocation_StockCageList.API(DBConnection.AppDbCredentials)
            End If
            _stocktakeStockLocation_StockCageList_IsInstantiated = True
            Return _stocktakeStockLocation_StockCageList
        End Get
    End Property

#End Region

#Region "StocktakeStockLocation_StockLocation"

    ''' <summary>
    ''' The stock location service and the stock location list service each hold their own instance
    ''' and flag.
    ''' </summary>
    Public ReadOnly Property StocktakeStockLocation_StockLocation_IsInstantiated As Boolean
        Get
            Return _stocktakeStockLocation_StockLocation_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeStockLocation_StockLocation As DAL.Silos.StocktakeStockLocation_StockLocation.API
        Get
            If _stocktakeStockLocation_StockLocation Is Nothing Then
                _stocktakeStockLocation_StockLocation = New DAL.Silos.StocktakeStockLocation_StockLocation.API(DBConnection.AppDbCredentials)
            End If
            _stocktakeStockLocation_StockLocation_IsInstantiated = True
            Return _stocktakeStockLocation_StockLocation
        End Get
    End Property

#End Region

#Region "StocktakeStockLocation_StockLocationList"

    Public ReadOnly Property StocktakeStockLocation_StockLocationList_IsInstantiated As Boolean
        Get
            Return _stocktakeStockLocation_StockLocationList_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeStockLocation_StockLocationList As DAL.Silos.StocktakeStockLocation_StockLocationList.API
        Get
            If _stocktakeStockLocation_StockLocationList Is Nothing Then
                _stocktakeStockLocation_StockLocationList = New DAL.Silos.StocktakeStockLocation_StockLocationList.API(DBConnection.AppDbCredentials)
            End If
            _stocktakeStockLocation_StockLocationList_IsInstantiated = True
            Return _stocktakeStockLocation_StockLocationList
        End Get
    End Property

#End Region

#Region "StocktakeStockLocation_StocktakeAssetCount"

    ''' <summary>
    ''' The asset count and item count services are separate. Reading one does not create the other.
    ''' </summary>
    Public ReadOnly Property StocktakeStockLocation_StocktakeAssetCount_IsInstantiated As Boolean
        Get
            Return _stocktakeStockLocation_StocktakeAssetCount_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeStockLocation_StocktakeAssetCount As DAL.Silos.StocktakeStockLocation_StocktakeAssetCount.API
        Get
            If _stocktakeStockLocation_StocktakeAssetCount Is Nothing Then
                _stocktakeStockLocation_StocktakeAssetCount = New DAL.Silos.StocktakeStockLocation_StocktakeAssetCount.API(DBConnection.AppDbCredentials)
            End If
            _stocktakeStockLocation_StocktakeAssetCount_IsInstantiated = True
            Return _stocktakeStockLocation_StocktakeAssetCount
        End Get
    End Property

#End Region

#Region "StocktakeStockLocation_StocktakeItemCount"

    Public ReadOnly Property StocktakeStockLocation_StocktakeItemCount_IsInstantiated As Boolean
        Get
            Return _stocktakeStockLocation_StocktakeItemCount_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeStockLocation_StocktakeItemCount As DAL.Silos.StocktakeStockLocation_StocktakeItemCount.API
        Get
            If _stocktakeStockLocation_StocktakeItemCount Is Nothing Then
                _stocktakeStockLocation_StocktakeItemCount = New DAL.Silos.StocktakeStockLocation_StocktakeItemCount.API(DBConnection.AppDbCredentials)
            End If
            _stocktakeStockLocation_StocktakeItemCount_IsInstantiated = True
            Return _stocktakeStockLocation_StocktakeItemCount
        End Get
    End Property

#End Region

#Region "StocktakeStockLocation_TempStockCageStockLocationID"

    ''' <summary>
    ''' This name is used exactly as it appears. The service follows the same create-on-first-read
    ''' rules as the rest of this class.
    ''' </summary>
    Public ReadOnly Property StocktakeStockLocation_TempStockCageStockLocationID_IsInstantiated As Boolean
        Get
            Return _stocktakeStockLocation_TempStockCageStockLocationID_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeStockLocation_TempStockCageStockLocationID As DAL.Silos.StocktakeStockLocation_TempStockCageStockLocationID.API
        Get
            If _stocktakeStockLocation_TempStockCageStockLocationID Is Nothing Then
                _stocktakeStockLocation_TempStockCageStockLocationID = New DAL.Silos.StocktakeStockLocation_TempStockCageStockLocationID.API(DBConnection.AppDbCredentials)
            End If
            _stocktakeStockLocation_TempStockCageStockLocationID_IsInstantiated = True
            Return _stocktakeStockLocation_TempStockCageStockLocationID
        End Get
    End Property

#End Region

#Region "StocktakeType"

    Public ReadOnly Property StocktakeType_IsInstantiated As Boolean
        Get
            Return _stocktakeType_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StocktakeType As DAL.Silos.StocktakeType.API
        Get
            If _stocktakeType Is Nothing Then
                _stocktakeType = New DAL.Silos.StocktakeType.API(DBConnection.AppDbCredentials)
            End If
            _stocktakeType_IsInstantiated = True
            Return _stocktakeType
        End Get
    End Property

#End Region

#Region "SysDate"

    ''' <summary>
    ''' SysDate and SysDateTime are separate services. Reading one does not create or flag the
    ''' other.
    ''' </summary>
    Public ReadOnly Property SysDate_IsInstantiated As Boolean
        Get
            Return _sysDate_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The API object is kept and reused once created. Whatever it reads from the database is
    ''' fetched through this single instance on every later access.
    ''' </summary>
    Public ReadOnly Property SysDate As DAL.Silos.SysDate.API
        Get
            If _sysDate Is Nothing Then
                _sysDate = New DAL.Silos.SysDate.API(DBConnection.AppDbCredentials)
            End If
            _sysDate_IsInstantiated = True
            Return _sysDate
        End Get
    End Property

#End Region

#Region "SysDateTime"

    Public ReadOnly Property SysDateTime_IsInstantiated As Boolean
        Get
            Return _sysDateTime_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property SysDateTime As DAL.Silos.SysDateTime.API
        Get
            If _sysDateTime Is Nothing Then
                _sysDateTime = New DAL.Silos.SysDateTime.API(DBConnection.AppDbCredentials)
            End If
            _sysDateTime_IsInstantiated = True
            Return _sysDateTime
        End Get
    End Property

#End Region

#Region "TemplateFile"

    ''' <summary>
    ''' TemplateFile follows the same lazy rules. Its credentials are taken when the service is
    ''' first read, not when AppDBService is constructed.
    ''' </summary>
    Public ReadOnly Property TemplateFile_IsInstantiated As Boolean
        Get
            Return _templateFile_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TemplateFile As DAL.Silos.TemplateFile.API
        Get
            If _templateFile Is Nothing Then
                _templateFile = New DAL.Silos.TemplateFile.API(DBConnection.AppDbCredentials)
            End If
            _templateFile_IsInstantiated = True
            Return _templateFile
        End Get
    End Property

#End Region

#Region "Title"

    Public ReadOnly Property Title_IsInstantiated As Boolean
        Get
            Return _title_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property Title As DAL.Silos.Title.API
        Get
            If _title Is Nothing Then
                _title = New DAL.Silos.Title.API(DBConnection.AppDbCredentials)
            End If
            _title_IsInstantiated = True
            Return _title
        End Get
    End Property

#End Region

#Region "TrafficLight"

    Public ReadOnly Property TrafficLight_IsInstantiated As Boolean
        Get
            Return _trafficLight_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TrafficLight As DAL.Silos.TrafficLight.API
        Get
            If _trafficLight Is Nothing Then
                _trafficLight = New DAL.Silos.TrafficLight.API(DBConnection.AppDbCredentials)
            End If
            _trafficLight_IsInstantiated = True
            Return _trafficLight
        End Get
    End Property

#End Region

#Region "TwoFactorDevice"

    ''' <summary>
    ''' TwoFactorDevice, TwoFactorDevice_Overnight and TwoFactorType are three separate services,
    ''' each with its own field and flag.
    ''' </summary>
    Public ReadOnly Property TwoFactorDevice_IsInstantiated As Boolean
        Get
            Return _twoFactorDevice_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TwoFactorDevice As DAL.Silos.TwoFactorDevice.API
        Get
            If _twoFactorDevice Is Nothing Then
                _twoFactorDevice = New DAL.Silos.TwoFactorDevice.API(DBConnection.AppDbCredentials)
            End If
            _twoFactorDevice_IsInstantiated = True
            Return _twoFactorDevice
        End Get
    End Property

#End Region

#Region "TwoFactorDevice_Overnight"

    ''' <summary>
    ''' The Overnight service is built only when its own getter is read. Using TwoFactorDevice alone
    ''' leaves this flag False.
    ''' </summary>
    Public ReadOnly Property TwoFactorDevice_Overnight_IsInstantiated As Boolean
        Get
            Return _twoFactorDevice_Overnight_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TwoFactorDevice_Overnight As DAL.Silos.TwoFactorDevice_Overnight.API
        Get
            If _twoFactorDevice_Overnight Is Nothing Then
                _twoFactorDevice_Overnight = New DAL.Silos.TwoFactorDevice_Overnight.API(DBConnection.AppDbCredentials)
            End If
            _twoFactorDevice_Overnight_IsInstantiated = True
            Return _twoFactorDevice_Overnight
        End Get
    End Property

#End Region

#Region "TwoFactorType"

    Public ReadOnly Property TwoFactorType_IsInstantiated As Boolean
        Get
            Return _twoFactorType_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property TwoFactorType As DAL.Silos.TwoFactorType.API
        Get
            If _twoFactorType Is Nothing Then
                _twoFactorType = New DAL.Silos.TwoFactorType.API(DBConnection.AppDbCredentials)
            End If
            _twoFactorType_IsInstantiated = True
            Return _twoFactorType
        End Get
    End Property

#End Region

#Region "UnauthorisedSession"

    ''' <summary>
    ''' This flag is False until UnauthorisedSession has been read once and its construction
    ''' succeeded.
    ''' </summary>
    Public ReadOnly Property UnauthorisedSession_IsInstantiated As Boolean
        Get
            Return _unauthorisedSession_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property UnauthorisedSession As DAL.Silos.UnauthorisedSession.API
        Get
            If _unauthorisedSession Is Nothing Then
                _unauthorisedSession = New DAL.Silos.UnauthorisedSession.API(DBConnection.AppDbCredentials)
            End If
            _unauthorisedSession_IsInstantiated = True
            Return _unauthorisedSession
        End Get
    End Property

#End Region

#Region "UndoDispatchApproval_Commit"

    ''' <summary>
    ''' Each undo-dispatch-approval service has its own field and flag, as the stocktake audit
    ''' services do. Reading Commit builds none of the import, delete or validate services.
    ''' </summary>
    Public ReadOnly Property UndoDispatchApproval_Commit_IsInstantiated As Boolean
        Get
            Return _undoDispatchApproval_Commit_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property UndoDispatchApproval_Commit As DAL.Silos.UndoDispatchApproval_Commit.API
        Get
            If _undoDispatchApproval_Commit Is Nothing Then
                _undoDispatchApproval_Commit = New DAL.Silos.UndoDispatchApproval_Commit.API(DBConnection.AppDbCredentials)
            End If
            _undoDispatchApproval_Commit_IsInstantiated = True
            Return _undoDispatchApproval_Commit
        End Get
    End Property

#End Region

#Region "UndoDispatchApproval_InvalidImport"

    ''' <summary>
    ''' InvalidImport and ValidImport for undo dispatch approval are separate instances. Using one
    ''' leaves the other unbuilt.
    ''' </summary>
    Public ReadOnly Property UndoDispatchApproval_InvalidImport_IsInstantiated As Boolean
        Get
            Return _undoDispatchApproval_InvalidImport_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property UndoDispatchApproval_InvalidImport As DAL.Silos.UndoDispatchApproval_InvalidImport.API
        Get
            If _undoDispatchApproval_InvalidImport Is Nothing Then
                _undoDispatchApproval_InvalidImport = New DAL.Silos.UndoDispatchApproval_InvalidImport.API(DBConnection.AppDbCredentials)
            End If
            _undoDispatchApproval_InvalidImport_IsInstantiated = True
            Return _undoDispatchApproval_InvalidImport
        End Get
    End Property

#End Region

#Region "UndoDispatchApproval_ValidImport"

    Public ReadOnly Property UndoDispatchApproval_ValidImport_IsInstantiated As Boolean
        Get
            Return _undoDispatchApproval_ValidImport_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property UndoDispatchApproval_ValidImport As DAL.Silos.UndoDispatchApproval_ValidImport.API
        Get
            If _undoDispatchApproval_ValidImport Is Nothing Then
                _undoDispatchApproval_ValidImport = New DAL.Silos.UndoDispatchApproval_ValidImport.API(DBConnection.AppDbCredentials)
            End If
            _undoDispatchApproval_ValidImport_IsInstantiated = True
            Return _undoDispatchApproval_ValidImport
        End Get
    End Property

#End Region

#Region "UndoDispatchApprovalImport_Delete"

    ''' <summary>
    ''' The Delete and DeleteInvalid services are independent, and each is created on its own first
    ''' read.
    ''' </summary>
    Public ReadOnly Property UndoDispatchApprovalImport_Delete_IsInstantiated As Boolean
        Get
            Return _undoDispatchApprovalImport_Delete_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property UndoDispatchApprovalImport_Delete As DAL.Silos.UndoDispatchApprovalImport_Delete.API
        Get
            If _undoDispatchApprovalImport_Delete Is Nothing Then
                _undoDispatchApprovalImport_Delete = New DAL.Silos.UndoDispatchApprovalImport_Delete.API(DBConnection.AppDbCredentials)
            End If
            _undoDispatchApprovalImport_Delete_IsInstantiated = True
            Return _undoDispatchApprovalImport_Delete
        End Get
    End Property

#End Region

#Region "UndoDispatchApprovalImport_DeleteInvalid"

    Public ReadOnly Property UndoDispatchApprovalImport_DeleteInvalid_IsInstantiated As Boolean
        Get
            Return _undoDispatchApprovalImport_DeleteInvalid_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property UndoDispatchApprovalImport_DeleteInvalid As DAL.Silos.UndoDispatchApprovalImport_DeleteInvalid.API
        Get
            If _undoDispatchApprovalImport_DeleteInvalid Is Nothing Then
                _undoDispatchApprovalImport_DeleteInvalid = New DAL.Silos.UndoDispatchApprovalImport_DeleteInvalid.API(DBConnection.AppDbCredentials)
            End If
            _undoDispatchApprovalImport_DeleteInvalid_IsInstantiated = True
            Return _undoDispatchApprovalImport_DeleteInvalid
        End Get
    End Property

#End Region

#Region "UndoDispatchApprovalImport_Validate"

    Public ReadOnly Property UndoDispatchApprovalImport_Validate_IsInstantiated As Boolean
        Get
            Return _undoDispatchApprovalImport_Validate_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property UndoDispatchApprovalImport_Validate As DAL.Silos.UndoDispatchApprovalImport_Validate.API
        Get
            If _undoDispatchApprovalImport_Validate Is Nothing Then
                _undoDispatchApprovalImport_Validate = New DAL.Silos.UndoDispatchApprovalImport_Validate.API(DBConnection.AppDbCredentials)
            End If
            _undoDispatchApprovalImport_Validate_IsInstantiated = True
            Return _undoDispatchApprovalImport_Validate
        End Get
    End Property

#End Region

#Region "UndoRepatAssetAction_Commit"

    ''' <summary>
    ''' The undo repat asset action services follow the same split. Commit, both import services,
    ''' both delete services and Validate each keep a separate field and flag.
    ''' </summary>
    Public ReadOnly Property UndoRepatAssetAction_Commit_IsInstantiated As Boolean
        Get
            Return _undoRepatAssetAction_Commit_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property UndoRepatAssetAction_Commit As DAL.Silos.UndoRepatAssetAction_Commit.API
        Get
            If _undoRepatAssetAction_Commit Is Nothing Then
                _undoRepatAssetAction_Commit = New DAL.Silos.UndoRepatAssetAction_Commit.API(DBConnection.AppDbCredentials)
            End If
            _undoRepatAssetAction_Commit_IsInstantiated = True
            Return _undoRepatAssetAction_Commit
        End Get
    End Property

#End Region

#Region "UndoRepatAssetAction_InvalidImport"

    Public ReadOnly Property UndoRepatAssetAction_InvalidImport_IsInstantiated As Boolean
        Get
            Return _undoRepatAssetAction_InvalidImport_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property UndoRepatAssetAction_InvalidImport As DAL.Silos.UndoRepatAssetAction_InvalidImport.API
        Get
            If _undoRepatAssetAction_InvalidImport Is Nothing Then
                _undoRepatAssetAction_InvalidImport = New DAL.Silos.UndoRepatAssetAction_InvalidImport.API(DBConnection.AppDbCredentials)
            End If
            _undoRepatAssetAction_InvalidImport_IsInstantiated = True
            Return _undoRepatAssetAction_InvalidImport
        End Get
    End Property

#End Region

#Region "UndoRepatAssetAction_ValidImport"

    Public ReadOnly Property UndoRepatAssetAction_ValidImport_IsInstantiated As Boolean
        Get
            Return _undoRepatAssetAction_ValidImport_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property UndoRepatAssetAction_ValidImport As DAL.Silos.UndoRepatAssetAction_ValidImport.API
        Get
            If _undoRepatAssetAction_ValidImport Is Nothing Then
                _undoRepatAssetAction_ValidImport = New DAL.Silos.UndoRepatAssetAction_ValidImport.API(DBConnection.AppDbCredentials)
            End If
            _undoRepatAssetAction_ValidImport_IsInstantiated = True
            Return _undoRepatAssetAction_ValidImport
        End Get
    End Property

#End Region

#Region "UndoRepatAssetActionImport_Delete"

    ''' <summary>
    ''' Reading the Delete service does not build DeleteInvalid, and reading DeleteInvalid does not
    ''' build Delete.
    ''' </summary>
    Public ReadOnly Property UndoRepatAssetActionImport_Delete_IsInstantiated As Boolean
        Get
            Return _undoRepatAssetActionImport_Delete_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property UndoRepatAssetActionImport_Delete As DAL.Silos.UndoRepatAssetActionImport_Delete.API
        Get
            If _undoRepatAssetActionImport_Delete Is Nothing Then
                _undoRepatAssetActionImport_Delete = New DAL.Silos.UndoRepatAssetActionImport_Delete.API(DBConnection.AppDbCredentials)
            End If
            _undoRepatAssetActionImport_Delete_IsInstantiated = True
            Return _undoRepatAssetActionImport_Delete
        End Get
    End Property

#End Region

#Region "UndoRepatAssetActionImport_DeleteInvalid"

    Public ReadOnly Property UndoRepatAssetActionImport_DeleteInvalid_IsInstantiated As Boolean
        Get
            Return _undoRepatAssetActionImport_DeleteInvalid_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property UndoRepatAssetActionImport_DeleteInvalid As DAL.Silos.UndoRepatAssetActionImport_DeleteInvalid.API
        Get
            If _undoRepatAssetActionImport_DeleteInvalid Is Nothing Then
                _undoRepatAssetActionImport_DeleteInvalid = New DAL.Silos.UndoRepatAssetActionImport_DeleteInvalid.API(DBConnection.AppDbCredentials)
            End If
            _undoRepatAssetActionImport_DeleteInvalid_IsInstantiated = True
            Return _undoRepatAssetActionImport_DeleteInvalid
        End Get
    End Property

#End Region

#Region "UndoRepatAssetActionImport_Validate"

    Public ReadOnly Property UndoRepatAssetActionImport_Validate_IsInstantiated As Boolean
        Get
            Return _undoRepatAssetActionImport_Validate_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property UndoRepatAssetActionImport_Validate As DAL.Silos.UndoRepatAssetActionImport_Validate.API
        Get
            If _undoRepatAssetActionImport_Validate Is Nothing Then
                _undoRepatAssetActionImport_Validate = New DAL.Silos.UndoRepatAssetActionImport_Validate.API(DBConnection.AppDbCredentials)
            End If
            _undoRepatAssetActionImport_Validate_IsInstantiated = True
            Return _undoRepatAssetActionImport_Validate
        End Get
    End Property

#End Region

#Region "VATRate"

    Public ReadOnly Property VATRate_IsInstantiated As Boolean
        Get
            ' The backing field name _vATRate is used exactly as declared. This property only
            ' reports whether VATRate has been read.
            Return _vATRate_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property VATRate As DAL.Silos.VATRate.API
        Get
            ' As in the other regions, the instance is built here only once, and a failed build is
            ' retried on the next read because the field is still Nothing.
            If _vATRate Is Nothing Then
                _vATRate = New DAL.Silos.VATRate.API(DBConnection.AppDbCredentials)
            End If
            _vATRate_IsInstantiated = True
            Return _vATRate
        End Get
    End Property

#End Region


#End Region



  Public ReadOnly Property VATType_IsInstantiated As Boolean
    Get
      Return _vATType_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property VATType() As Silos.VATType.API
    Get
      If _vATType Is Nothing Then
        _vATType = New Silos.VATType.API(DBConnection.AppDbCredentials)
      End If
      _vATType_IsInstantiated = True
      Return _vATType
    End Get
  End Property
  Public ReadOnly Property WebsiteAction_IsInstantiated As Boolean
    Get
      Return _websiteAction_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property WebsiteAction() As Silos.WebsiteAction.API
    Get
      If _websiteAction Is Nothing Then
        _websiteAction = New Silos.WebsiteAction.API(DBConnection.AppDbCredentials)
      End If
      _websiteAction_IsInstantiated = True
      Return _websiteAction
    End Get
  End Property
  Public ReadOnly Property WorkflowType_IsInstantiated As Boolean
    Get
      Return _workflowType_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property WorkflowType() As Silos.WorkflowType.API
    Get
      If _workflowType Is Nothing Then
        _workflowType = New Silos.WorkflowType.API(DBConnection.AppDbCredentials)
      End If
      _workflowType_IsInstantiated = True
      Return _workflowType
    End Get
  End Property
  Public ReadOnly Property YNAnswer_PassFail_IsInstantiated As Boolean
    Get
      Return _yNAnswer_PassFail_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property YNAnswer_PassFail() As Silos.YNAnswer_PassFail.API
    Get
      If _yNAnswer_PassFail Is Nothing Then
        _yNAnswer_PassFail = New Silos.YNAnswer_PassFail.API(DBConnection.AppDbCredentials)
      End If
      _yNAnswer_PassFail_IsInstantiated = True
      Return _yNAnswer_PassFail
    End Get
  End Property
  Public ReadOnly Property YNAnswer_YesNo_IsInstantiated As Boolean
    Get
      Return _yNAnswer_YesNo_IsInstantiated
    End Get
  End Property
  Public ReadOnly Property YNAnswer_YesNo() As Silos.YNAnswer_YesNo.API
    Get
      If _yNAnswer_YesNo Is Nothing Then
        _yNAnswer_YesNo = New Silos.YNAnswer_YesNo.API(DBConnection.AppDbCredentials)
      End If
      _yNAnswer_YesNo_IsInstantiated = True
      Return _yNAnswer_YesNo
    End Get
  End Property
End Class
