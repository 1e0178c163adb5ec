' Cache entry for one line-type read, keyed by a nullable ID that becomes the procedure's single
' input parameter.
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.DebitCreditInvoiceLineType

  Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property DebitCreditInvoiceLineTypeID As Nullable(Of Integer)

    ''' <summary>
    ''' Builds new parameter objects on every read, so each returned list can be attached to a
    ''' different command.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        Return New List(Of SqlClient.SqlParameter) From {
          Helpers.ParameterHelper.CreateParameter("DebitCreditInvoiceLineTypeID", SqlDbType.Int, ParameterDirection.Input, DebitCreditInvoiceLineTypeID)
      }
      End Get
    End Property

    ''' <summary>
    ''' Returns a fresh copy of SQLParameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim Result As New List(Of SqlClient.SqlParameter)
        Result.AddRange(SQLParameters)
        Return Result
      End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(DebitCreditInvoiceLineTypeID As Nullable(Of Integer))
      Me.DebitCreditInvoiceLineTypeID = DebitCreditInvoiceLineTypeID
    End Sub

  End Class

End Namespace
