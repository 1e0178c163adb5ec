' Cache entry for one ClientPrice read, extending the framework item with the optional
' ClientPriceID that becomes the lone procedure input.
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.ClientPrice

  Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property ClientPriceID As Integer?
    ''' <summary>
    ''' Builds new SqlParameter objects on every read, so each command gets parameters of its own.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Return New List(Of SqlParameter) From {
          ParameterHelper.CreateParameter("ClientPriceID", SqlDbType.Int, ParameterDirection.Input, ClientPriceID)
        }
      End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim ParameterList = New List(Of SqlParameter)
        ParameterList.AddRange(SQLParameters)
        Return ParameterList
      End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(ByVal ClientPriceID As Integer?)
      Me.ClientPriceID = ClientPriceID

    End Sub

  End Class
End Namespace
