' Cache entry for pick list reads, holding the requested pick list ID and building the stored
' procedure's parameters from it.
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Interfaces.DAL
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Interfaces
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Helpers

Namespace Silos.PickList

  Public Class CacheItem
    Inherits Framework.CacheItem

    #Region "Category: Constructors"

    Sub New()

    End Sub

    ''' <summary>
    ''' Stores the ID that Get compares against cached entries and that SQLParameters sends to the
    ''' procedure.
    ''' </summary>
    Sub New(PickListID? As Integer)
      Me.PickListID = PickListID
    End Sub

    #End Region

    #Region "Category: Properties"

    Public Property PickListID As Integer?

    #End Region

    #Region "Category: SQL Parameters"

    ''' <summary>
    ''' Builds a new list on each read with one Input parameter carrying PickListID, which may be
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get

        Return New List(Of SqlClient.SqlParameter) From {ParameterHelper.CreateParameter("PickListID", SqlDbType.Int, ParameterDirection.Input, PickListID)}

      End Get
    End Property

    ''' <summary>
    ''' A fresh list holding the same parameters as SQLParameters, so changing it does not touch the
    ''' SQL list.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get

        Dim x As New List(Of SqlClient.SqlParameter) From {}
        x.AddRange(SQLParameters)
        Return x

      End Get
    End Property

    #End Region

  End Class

End Namespace
