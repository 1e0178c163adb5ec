' Cache entry for this silo that adds an owner-client filter to the framework CacheItem and turns
' it into the stored procedure's single input parameter.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers



Namespace Silos.UndoRepatAssetAction_InvalidImport
Public Class CacheItem
  Inherits Framework.CacheItem
  Public Overloads Property OwnerClientID As Integer?

  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      ' Rebuilt on every read, so API can assign one list to Parameters and add a separate one to
      ' the command.
      Return New List(Of SqlParameter) From {
        ParameterHelper.CreateParameter("OwnerClientID", SqlDbType.Int, ParameterDirection.Input, OwnerClientID)
        }
    End Get
  End Property

  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      Dim Params As New List(Of SqlParameter)
      Params.AddRange(SQLParameters)
      Return Params
    End Get
  End Property

  Public Sub New()

  End Sub

  Public Sub New(OwnerClientID As Integer?)
    Me.OwnerClientID = OwnerClientID
  End Sub


End Class

End Namespace
