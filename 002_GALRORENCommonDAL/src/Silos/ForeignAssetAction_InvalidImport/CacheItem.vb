' Carries one cached result and its query filter, extending the framework cache item and turning
' the optional client ID into the stored procedure's only parameter.
Imports Microsoft.Data
Imports GALROREN.Common.Helpers

Namespace Silos.ForeignAssetAction_InvalidImport
Public Class CacheItem
  Inherits GALROREN.Common.DAL.Framework.CacheItem

  ''' <summary>
  ''' The API matches cached items on this filter and also passes it to the procedure.
  ''' </summary>
  Public Property ConsignmentClientID As Integer?

#Region "SQL Parameters"
  Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
    Get
      ' Calls CreateParameter again on every read and returns a new list each time.
      Return New List(Of SqlClient.SqlParameter) From {
        GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID)
      }
    End Get
  End Property

  Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
    Get
      ' Returns a copy of the list built by SQLParameters.
      Dim things_to_add_to_cachename As New List(Of SqlClient.SqlParameter)
      things_to_add_to_cachename.AddRange(SQLParameters)
      Return things_to_add_to_cachename
    End Get
  End Property

#End Region

  Public Sub New()
  End Sub

  Public Sub New(
  ConsignmentClientID As Integer?
  )

    Me.ConsignmentClientID = ConsignmentClientID

  End Sub

End Class
End Namespace
