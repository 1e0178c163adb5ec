' Carries the one request key, DestructionCertificateID, for an asset-list query and turns it into
' the stored procedure's parameters. The API matches cached entries on this key and binds
' SQLParameters to its command.
Imports Microsoft.Data.SqlClient

Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.DestructionCertificate_AssetList

  Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    Public Sub New()

    End Sub

    Public Sub New(DestructionCertificateID As Integer?)
      Me.DestructionCertificateID = DestructionCertificateID
    End Sub

    Public Property DestructionCertificateID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        ' A new parameter is built on each read, because an SqlParameter can belong to only one
        ' command's collection.
        Return New List(Of SqlParameter) From {
          ParameterHelper.CreateParameter("DestructionCertificateID", SqlDbType.Int, ParameterDirection.Input, DestructionCertificateID)
            }
      End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim l As New List(Of SqlParameter)
        l.AddRange(SQLParameters)
        Return l
      End Get
    End Property

  End Class

End Namespace
