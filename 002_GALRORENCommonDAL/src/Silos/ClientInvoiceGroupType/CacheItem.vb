' Carries the group type ID and user option filter for client invoice group type queries, and
' narrows a cached result table to them. SQLParameters turns both values into stored procedure
' inputs. ApplyLinq returns a new item that copies the cache metadata and holds only the matching
' rows, leaving MasterData itself unchanged.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.ClientInvoiceGroupType
Partial Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    Public Property ClientInvoiceGroupTypeID As Integer?
    Public Property IsUserOption As Boolean?

    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From {DAL.Helpers.ParameterHelper.CreateParameter("ClientInvoiceGroupTypeID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceGroupTypeID),
                                                   DAL.Helpers.ParameterHelper.CreateParameter("IsUserOption", SqlDbType.Bit, ParameterDirection.Input, IsUserOption)}
        End Get
    End Property

    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            Dim listOfParameters As New List(Of SqlParameter)
            listOfParameters.AddRange(SQLParameters)
            Return listOfParameters
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ClientInvoiceGroupTypeID As Integer?,
                   IsUserOption As Boolean?)
        Me.ClientInvoiceGroupTypeID = ClientInvoiceGroupTypeID
        Me.IsUserOption = IsUserOption
    End Sub









    Public Function ApplyLinq(
        ClientInvoiceGroupTypeID As Integer?,
        IsUserOption As Boolean
      ) As CacheItem

      ' Me's values seed the constructor but are overwritten by the arguments right after, so the
      ' result reports the requested filter rather than the cached one.
      Dim cw As New CacheItem(
                               Me.ClientInvoiceGroupTypeID,
                               Me.IsUserOption
                             )
      cw.ClientInvoiceGroupTypeID = ClientInvoiceGroupTypeID
      cw.IsUserOption = IsUserOption

      cw.CacheItemID = Me.CacheItemID
      cw.CacheExpiryMins = Me.CacheExpiryMins
      cw.ExpiryDateTime = Me.ExpiryDateTime
      cw.ProcName = Me.ProcName
      cw.RootName = Me.RootName
      cw.RootDisplayName = Me.RootDisplayName
      cw.IsMaxRows = Me.IsMaxRows

      ' LinqParameters always holds two entries, so the filtering branch is the one taken.
      If Not Me.LinqParameters Is Nothing AndAlso Me.LinqParameters.Count > 0 Then

        Dim qr As IEnumerable(Of DataRow)
        Try
          ' With ID Nothing and IsUserOption False, every row is kept; with ID 3 and IsUserOption
          ' True, only rows whose group type is 3 and whose ISUSEROPTION is true are kept. ToList
          ' runs the query inside the Try, so cast errors are wrapped.
          qr = (From Row As DataRow In MasterData
               Where (cw.ClientInvoiceGroupTypeID Is Nothing OrElse (Not cw.ClientInvoiceGroupTypeID Is Nothing AndAlso Row.Field(Of Integer?)(Fields.CLIENTINVOICEGROUPTYPEID) = cw.ClientInvoiceGroupTypeID)) _
             AndAlso ((Not cw.IsUserOption OrElse (cw.IsUserOption AndAlso Row.Field(Of Boolean)(Fields.ISUSEROPTION))))
               Select Row).ToList()

        Catch ex As Exception
          Throw New Exception("Linq filtering exception for ClientInvoiceGroupType", ex)
        End Try

        ' CopyToDataTable throws on an empty sequence, so when nothing matches the result is an
        ' empty clone with the same columns.
        If Not qr Is Nothing AndAlso qr.Count > 0 Then
          cw.MasterData = qr.CopyToDataTable
        Else
          cw.MasterData = MasterData.Clone
        End If
      Else
        cw.MasterData = MasterData.Copy
      End If

      Return cw
    End Function

End Class

End Namespace
