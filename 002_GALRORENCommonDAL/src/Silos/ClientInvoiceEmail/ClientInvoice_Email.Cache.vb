' Defines the cache entry used by client invoice email reads and a shared routine that empties the
' client invoice read caches after a save. The entry is keyed only by its nullable client invoice
' id, and it builds the stored procedure parameter list from that id.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.ClientInvoiceEmail

#Region "Expire Cache related to this item"

  Public Class CacheExpiry

    ''' <summary>
    ''' Clears whole lists rather than matching entries, so every cached result in these eight sets
    ''' is queried again on its next read.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
      APSV.DataLayer.ClientInvoice.CacheItemList.Clear()
      APSV.DataLayer.ClientInvoice_EmailList.CacheItemList.Clear()
      APSV.DataLayer.ClientInvoice_InvoiceWebList.CacheItemList.Clear()
      APSV.DataLayer.ClientInvoice_List.CacheItemList.Clear()
      APSV.DataLayer.ClientInvoice_Search.CacheItemList.Clear()
      APSV.DataLayer.ClientInvoice_StatementWebList.CacheItemList.Clear()
      APSV.DataLayer.ClientInvoice_Web.CacheItemList.Clear()
      APSV.DataLayer.ClientInvoiceEmail.CacheItemList.Clear()
    End Sub

  End Class

#End Region

#Region "Cache Item"

  Public Class CacheItem

    Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region "Parent Parameters"

    ' these are the parameters expect by the related proc
    ' use exact case for property
    ' -------------------------------------------------------------------------------------------------
    Public Property ClientInvoiceID As Integer?

#End Region

    ''' <summary>
    ''' Built anew on each read, so the list stored in Parameters and the one added to the command
    ''' are separate objects; an SqlParameter can belong to only one command's collection.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Return New List(Of SqlParameter) From {
          ParameterHelper.CreateParameter("ClientInvoiceID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceID)
        }
      End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim p As New List(Of SqlParameter)
        p.AddRange(SQLParameters)
        Return p
      End Get
    End Property

    Public Sub New()
      ' parameterless contructor for crazy .net code!
      '
    End Sub

    Public Sub New(ClientInvoiceID As Integer?)
      Me.ClientInvoiceID = ClientInvoiceID
    End Sub

  End Class

#End Region

End Namespace
