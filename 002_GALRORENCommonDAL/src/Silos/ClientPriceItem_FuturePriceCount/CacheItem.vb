' Holds the four optional filters of a future price count request and turns them into stored
' procedure input parameters. API.Get compares these properties against cached items to find an
' exact match, and on a miss it passes SQLParameters to the procedure. Each read of SQLParameters
' builds new parameter objects.
Imports Microsoft.Data.SqlClient

Namespace Silos.ClientPriceItem_FuturePriceCount
''' <summary>
''' Items for cache
''' </summary>
''' <remarks>T4 generated</remarks>
Public Class CacheItem
    Inherits Framework.CacheItem

#Region "Parameters"
    Public Property AssetTypeID As Integer?
    Public Property ClientID As Integer?
    Public Property FromDate As Date?
    Public Property InvoiceLineTypeID As Integer?

    ''' <summary>
    ''' FromDate is sent as SqlDbType.Date while the three other filters are sent as Int.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {
                Helpers.ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
                Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID),
                Helpers.ParameterHelper.CreateParameter("FromDate", SqlDbType.Date, ParameterDirection.Input, FromDate),
                Helpers.ParameterHelper.CreateParameter("InvoiceLineTypeID", SqlDbType.Int, ParameterDirection.Input, InvoiceLineTypeID)
            }
        End Get
    End Property

    ''' <summary>
    ''' A new list on each read, holding the same four parameter objects that SQLParameters just
    ''' built.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim _LinqParameters As New List(Of SqlParameter)
            _LinqParameters.AddRange(SQLParameters)
            Return _LinqParameters
        End Get
    End Property
#End Region

#Region "Constructors"
    Public Sub New()

        MyBase.New()

    End Sub

    ''' <summary>
    ''' API.Get uses this constructor to build the item for each request before it searches the
    ''' cache.
    ''' </summary>
    Public Sub New(AssetTypeID As Integer?, ClientID As Integer?, FromDate As Date?, InvoiceLineTypeID As Integer?)

        MyBase.New()

        Me.AssetTypeID = AssetTypeID
        Me.ClientID = ClientID
        Me.FromDate = FromDate
        Me.InvoiceLineTypeID = InvoiceLineTypeID

    End Sub
#End Region

End Class
End Namespace
