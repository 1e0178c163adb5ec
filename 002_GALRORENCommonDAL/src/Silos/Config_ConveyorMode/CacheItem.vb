' Extends the framework cache item with a nullable ConfigID. That value is what API compares on
' cache lookups, and it is the only parameter sent to the stored procedure.
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data

Namespace Silos.Config_ConveyorMode
Public Class CacheItem
  Inherits GALROREN.Common.DAL.Framework.CacheItem

  Public Property ConfigID As Integer?

  Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
    Get
      ' Each read builds a new list holding a fresh Int input parameter for ConfigID.
      Return New List(Of SqlClient.SqlParameter) From {ParameterHelper.CreateParameter("ConfigID", SqlDbType.Int, ParameterDirection.Input, ConfigID)}
    End Get
  End Property

  Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim Params As New List(Of SqlClient.SqlParameter)
      ' Returns a separate list holding the same single ConfigID parameter that SQLParameters
      ' builds.
      Params.AddRange(SQLParameters)
      Return Params
    End Get
  End Property

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(
                ByVal ConfigID As Integer?
  )
    ' Runs the base setup first, then records the ConfigID used for matching and for the query.
    Me.New()
    Me.ConfigID = ConfigID

  End Sub

End Class
End Namespace
