Imports GALROREN.Common

Partial Public Class AppDBService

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

End Class
