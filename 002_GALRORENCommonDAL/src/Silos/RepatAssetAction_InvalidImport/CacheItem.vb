' Cache entry for the invalid-import query, adding a nullable repat asset action ID that forms the
' only stored procedure parameter.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.RepatAssetAction_InvalidImport
	Public Class CacheItem
		Inherits GALROREN.Common.DAL.Framework.CacheItem

    Property RepatAssetActionID As Integer?
    ''' <summary>
    ''' Builds a fresh list on each read, so changing a returned list leaves the entry untouched;
    ''' LinqParameters returns a copy of it.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Return New List(Of SqlParameter) From {
          ParameterHelper.CreateParameter("RepatAssetActionID", SqlDbType.[Int], ParameterDirection.Input, RepatAssetActionID)
        }
      End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim result As New List(Of SqlParameter)

        result.AddRange(SQLParameters)

        Return result
      End Get
    End Property

    Sub New()

    End Sub

    Sub New(RepatAssetActionID As Integer?)
      Me.RepatAssetActionID = RepatAssetActionID
    End Sub

	End Class

End Namespace
