' Holds the user name that identifies a permissions cache entry and turns it into the single
' VarChar input parameter used to load it, alongside the data and settings inherited from the base
' cache item.
Imports Microsoft.Data.SqlClient

Namespace Silos.DBUserPermission
Public Class CacheItem
  Inherits Framework.CacheItem

#Region "Constructors"
  Public Sub New()

  End Sub
  Public Sub New(UserName As String)

    Me.UserName = UserName

  End Sub
#End Region

#Region "Methods"

#End Region

#Region "Properties"

  Public Property UserName As String

  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      ' Builds a new one-element list on every read, so changes a caller makes to the list do not
      ' affect the item.
      Return New List(Of SqlParameter) From {Helpers.ParameterHelper.CreateParameter("UserName", SqlDbType.VarChar, ParameterDirection.Input, UserName)}
    End Get
  End Property

  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get

      Dim result As New List(Of SqlParameter)

      ' A separate list holding the same parameters as SQLParameters.
      result.AddRange(SQLParameters)

      Return result

    End Get
  End Property

#End Region

End Class
End Namespace
