Option Explicit On
Option Strict On
Imports GALROREN.Common
Imports GALROREN.Common.DAL.DBTools

Partial Public Class AppDBService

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

End Class
