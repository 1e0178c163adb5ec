' Cache entry for client asset model reads: it adds the ClientID filter to the framework cache
' item and turns it into parameters for the read procedure.
Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data.SqlClient

Namespace Silos.ClientAssetModel

  Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property ClientID As Integer?

    ''' <summary>
    ''' Builds fresh parameter objects on every access, so each command receives its own set and
    ''' does not clash with an earlier one.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Return New List(Of SqlParameter) From {
          GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID)
        }
      End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim parameters As New List(Of SqlParameter)
        parameters.AddRange(SQLParameters)
        Return parameters
      End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ClientID As Integer?)
      Me.ClientID = ClientID
    End Sub

  End Class

End Namespace
