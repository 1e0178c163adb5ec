' Carries a nullable ClientID that filters a cached result set and exposes it as one input Int
' parameter named ClientID; LinqParameters copies that same list.
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Framework

Namespace Silos.Client

  Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    Public Property ClientID As Integer?

    'Passing property values from object setter to SQLParameters.

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        ' A new list is built on every read, so each caller gets its own list.
        Return New List(Of SqlClient.SqlParameter) From {
            DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID)
            }
      End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim _result As New List(Of SqlClient.SqlParameter)
        _result.AddRange(SQLParameters)
        Return _result
      End Get
    End Property

    Public Sub New()
      MyBase.New()
    End Sub

    ''' <summary>
    ''' The parameterless base constructor still runs implicitly before ClientID is set.
    ''' </summary>
    Public Sub New(ClientID As Integer?)
      Me.ClientID = ClientID
    End Sub


  End Class

End Namespace
