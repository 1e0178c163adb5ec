' Cache entry for the parameterless pick list status read.
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Interfaces.DAL
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Interfaces
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Helpers

Namespace Silos.PickListStatus

  Public Class CacheItem
    Inherits Framework.CacheItem

    #Region "Category: SQL Parameters"

    ''' <summary>
    ''' Always an empty list, because the status procedure takes no arguments.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get

        Return New List(Of SqlClient.SqlParameter) From {}

      End Get
    End Property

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
