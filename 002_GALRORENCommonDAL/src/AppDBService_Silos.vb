Imports GALROREN.Common.DAL.Silos

''' <summary>
''' Exposes the Silos that callers reach through APSV.DataLayer but that no other part of
''' AppDBService exposes, the same way as the others: each API is built on first read and then
''' reused, and its _IsInstantiated flag tells whether it has been built.
''' </summary>
Partial Public Class AppDBService

#Region " Silos "

    ''' <summary>
    ''' Each silo API has a backing field, which stays Nothing until its property is first read, and
    ''' a flag that stays False until then. The pairs below all follow one pattern, so adding a silo
    ''' means adding a field, a flag and both properties.
    ''' </summary>
    Private _clientInvoiceFile_List As Silos.ClientInvoiceFile_List.API
    Private _clientInvoiceFile_List_IsInstantiated As Boolean = False
    Private _clientInvoiceLine_CalcAssetStorageWeekRefresh As Silos.ClientInvoiceLine_CalcAssetStorageWeekRefresh.API
    Private _clientInvoiceLine_CalcAssetStorageWeekRefresh_IsInstantiated As Boolean = False
    Private _clientInvoiceLine_ClientInvoiceSummary As Silos.ClientInvoiceLine_ClientInvoiceSummary.API
    Private _clientInvoiceLine_ClientInvoiceSummary_IsInstantiated As Boolean = False
    Private _stockLocation_Label As Silos.StockLocation_Label.API
    Private _stockLocation_Label_IsInstantiated As Boolean = False

    ''' <summary>
    ''' Reports only whether ClientInvoiceFile_List has been read, so checking it never builds the
    ''' API.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceFile_List_IsInstantiated As Boolean
        Get
            Return _clientInvoiceFile_List_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property ClientInvoiceFile_List As Silos.ClientInvoiceFile_List.API
        Get
            ' The API is built once, on the first read, with whatever
            ' DBConnection.AppDbCredentials returns at that moment; later reads return that same
            ' instance.
            If _clientInvoiceFile_List Is Nothing Then
                _clientInvoiceFile_List = New Silos.ClientInvoiceFile_List.API(DBConnection.AppDbCredentials)
            End If
            ' Set on every read, not only when building, so the flag means the property has been
            ' read at least once since this AppDBService was created.
            _clientInvoiceFile_List_IsInstantiated = True
            Return _clientInvoiceFile_List
        End Get
    End Property

    ''' <summary>
    ''' Like the other flag properties, reading this leaves the API unbuilt.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceLine_CalcAssetStorageWeekRefresh_IsInstantiated As Boolean
        Get
            Return _clientInvoiceLine_CalcAssetStorageWeekRefresh_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property ClientInvoiceLine_CalcAssetStorageWeekRefresh As Silos.ClientInvoiceLine_CalcAssetStorageWeekRefresh.API
        Get
            ' The same build-once rule as ClientInvoiceFile_List applies: a new instance is
            ' created only while the field is still Nothing.
            If _clientInvoiceLine_CalcAssetStorageWeekRefresh Is Nothing Then
                _clientInvoiceLine_CalcAssetStorageWeekRefresh = New Silos.ClientInvoiceLine_CalcAssetStorageWeekRefresh.API(DBConnection.AppDbCredentials)
            End If
            _clientInvoiceLine_CalcAssetStorageWeekRefresh_IsInstantiated = True
            Return _clientInvoiceLine_CalcAssetStorageWeekRefresh
        End Get
    End Property

    ''' <summary>
    ''' False until ClientInvoiceLine_ClientInvoiceSummary has been read once.
    ''' </summary>
    Public ReadOnly Property ClientInvoiceLine_ClientInvoiceSummary_IsInstantiated As Boolean
        Get
            Return _clientInvoiceLine_ClientInvoiceSummary_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property ClientInvoiceLine_ClientInvoiceSummary As Silos.ClientInvoiceLine_ClientInvoiceSummary.API
        Get
            If _clientInvoiceLine_ClientInvoiceSummary Is Nothing Then
                _clientInvoiceLine_ClientInvoiceSummary = New Silos.ClientInvoiceLine_ClientInvoiceSummary.API(DBConnection.AppDbCredentials)
            End If
            ' The flag is set before returning, so a caller that checks
            ' ClientInvoiceLine_ClientInvoiceSummary_IsInstantiated afterwards sees True.
            _clientInvoiceLine_ClientInvoiceSummary_IsInstantiated = True
            Return _clientInvoiceLine_ClientInvoiceSummary
        End Get
    End Property

    ''' <summary>
    ''' Callers can test this to learn whether StockLocation_Label was ever used, without creating
    ''' it.
    ''' </summary>
    Public ReadOnly Property StockLocation_Label_IsInstantiated As Boolean
        Get
            Return _stockLocation_Label_IsInstantiated
        End Get
    End Property

    Public ReadOnly Property StockLocation_Label As Silos.StockLocation_Label.API
        Get
            ' As with the other silos, the first read builds the API and every read marks it
            ' instantiated.
            If _stockLocation_Label Is Nothing Then
                _stockLocation_Label = New Silos.StockLocation_Label.API(DBConnection.AppDbCredentials)
            End If
            _stockLocation_Label_IsInstantiated = True
            Return _stockLocation_Label
        End Get
    End Property

#End Region

End Class
