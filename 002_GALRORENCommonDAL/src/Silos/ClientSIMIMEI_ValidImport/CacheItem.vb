' Carries the ClientID filter for one cached query and turns it into that query's only SQL
' parameter, an Int input named ClientID.
Namespace Silos.ClientSIMIMEI_ValidImport
Public Class CacheItem
  Inherits Framework.CacheItem

  Public Property ClientID As Int32?

  ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
    Get
      Dim lst As New List(Of Microsoft.Data.SqlClient.SqlParameter)
      lst.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
      Return lst
    End Get
  End Property

  ''' <summary>
  ''' Rebuilt from SQLParameters on every read, so both lists always follow the current ClientID
  ''' value.
  ''' </summary>
  ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
    Get
      Dim lst As New List(Of Microsoft.Data.SqlClient.SqlParameter)
      lst.AddRange(SQLParameters)
      Return lst
    End Get
  End Property


  Public Sub New()
    MyBase.New()
  End Sub


  Public Sub New(ClientID As Int32?)
    Me.ClientID = ClientID
  End Sub

End Class
End Namespace
