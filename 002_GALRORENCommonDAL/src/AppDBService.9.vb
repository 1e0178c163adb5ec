Imports GALROREN.Common


Partial Public Class AppDBService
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
    End Class
