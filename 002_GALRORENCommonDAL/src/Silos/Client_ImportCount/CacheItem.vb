' Carries a nullable ClientID for a cached result set and turns it into a single input Int
' parameter named ClientID; LinqParameters copies that list.
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Framework

Namespace Silos.Client_ImportCount

  Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    Public Property ClientID As Integer?

    'Passing property values from object setter to SQLParameters.

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        ' Each read builds a fresh list, so changes made by one caller stay out of the next.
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
    ''' The base parameterless constructor still runs implicitly before ClientID is assigned.
    ''' </summary>
    Public Sub New(ClientID As Integer?)
      Me.ClientID = ClientID
    End Sub


  End Class

End Namespace
