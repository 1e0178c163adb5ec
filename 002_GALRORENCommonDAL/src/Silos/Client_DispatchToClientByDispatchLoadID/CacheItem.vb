' Carries the nullable DispatchLoadID that filters a cached result set and exposes it as one input
' Int parameter named DispatchLoadID; LinqParameters returns a copy of that list.
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Framework

Namespace Silos.Client_DispatchToClientByDispatchLoadID

  Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    Public Property DispatchLoadID As Integer?

    'Passing property values from object setter to SQLParameters.

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        ' A new list is built on each read, so changing one caller's list affects neither
        ' DispatchLoadID nor other callers.
        Return New List(Of SqlClient.SqlParameter) From {
            DAL.Helpers.ParameterHelper.CreateParameter("DispatchLoadID", SqlDbType.Int, ParameterDirection.Input, DispatchLoadID)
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
    ''' The base parameterless constructor runs implicitly here too.
    ''' </summary>
    Public Sub New(DispatchLoadID As Integer?)
      Me.DispatchLoadID = DispatchLoadID
    End Sub


  End Class

End Namespace
