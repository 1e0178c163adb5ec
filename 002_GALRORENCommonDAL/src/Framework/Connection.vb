Option Infer Off
Option Explicit On
Option Strict On

Imports System.Data
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.Helpers

Namespace Framework
''' <summary>
''' Holds one SqlConnection built from AppDbCredentials: OpenConn stores the credentials and opens,
''' reporting problems through ConnectionError; Conn reopens on demand; Dispose and CloseConn close
''' and drop it.
''' </summary>
Public Class Connection
  Implements IDisposable

  Public Const AZURE_DOMAIN_NAME As String = "database.windows.net"
  ''' <summary>
  ''' Nothing until the first open, and set back to Nothing by CloseConn.
  ''' </summary>
  Private _connection As SqlConnection
  Public Sub New()
    Me.AppDbCredentials = New AppDBCredentials
  End Sub
  Public Property AppDbCredentials As AppDBCredentials
  Public Property ConnectionError As String
  Public Property SuppressFeedback As Boolean

  Public ReadOnly Property IsOpen As Boolean
    Get
      If _connection Is Nothing Then Return False
      Return _connection.State = ConnectionState.Open
    End Get
  End Property

  ''' <summary>
  ''' Rebuilt on every read from the current credentials, with pooling on and a 5-second connect
  ''' timeout.
  ''' </summary>
  Public ReadOnly Property ConnectionString As String
    Get
      Dim csb As New SqlConnectionStringBuilder
      With csb
        .WorkstationID = Environment.MachineName
        .ApplicationName = APSV.AppDisplayName
        .Pooling = True
        .IntegratedSecurity = False
        .ConnectTimeout = 5
        .DataSource = AppDbCredentials.Server
        .InitialCatalog = AppDbCredentials.Database
        .UserID = AppDbCredentials.UserName
        .Password = AppDbCredentials.Password
        .TrustServerCertificate = True
        ' A server name containing the Azure domain turns encryption on and certificate checking
        ' back on; other servers keep TrustServerCertificate on.
        If AppDbCredentials.Server.Contains(AZURE_DOMAIN_NAME) Then
          .Encrypt = True
          .TrustServerCertificate = False
        End If
      End With
      ' Returns the builder's spaced keyword in its single-word form.
      Return csb.ConnectionString.Replace("Trust Server Certificate", "TrustServerCertificate")
    End Get
  End Property
  Public ReadOnly Property Conn As SqlConnection
    Get
      ' Reconnects only when the connection isn't open and all four credentials are present;
      ' otherwise the current connection is returned, which may be Nothing or closed. Unlike
      ' OpenConn, this also requires Database, and an Open failure propagates from the getter.
      If ConnectionState <> ConnectionState.Open Then
        If String.IsNullOrEmpty(AppDbCredentials.Server) = False AndAlso
           String.IsNullOrEmpty(AppDbCredentials.Database) = False AndAlso
           String.IsNullOrEmpty(AppDbCredentials.UserName) = False AndAlso
           String.IsNullOrEmpty(AppDbCredentials.Password) = False Then
          ' The old connection is disposed before being replaced.
          If _connection IsNot Nothing Then _connection.Dispose()
          _connection = New SqlConnection(ConnectionString)
          ConnectionError = ""
          _connection.Open()
        End If
      End If
      Return _connection
    End Get
  End Property
  Public ReadOnly Property ConnectionState As ConnectionState
    Get
      If _connection Is Nothing Then Return ConnectionState.Closed
      Return _connection.State
    End Get
  End Property
  ''' <summary>
  ''' Returns True only when the connection ends up open; a missing server, user name or password
  ''' sets ConnectionError and returns False without trying.
  ''' </summary>
  Public Function OpenConn(dbServer As String, dbName As String, dbUser As String, dbUserPassword As String) As Boolean
    '...set the server details to the instance variables
    AppDbCredentials.Server = dbServer
    AppDbCredentials.Database = dbName
    AppDbCredentials.UserName = dbUser
    AppDbCredentials.Password = dbUserPassword
    ConnectionError = ""
    '...first, if necessary, close any existing connection
    If _connection Is Nothing = False AndAlso _connection.State = ConnectionState.Open Then CloseConn()
    '...now try connecting.
    '...default the ok variable to false
    Dim OK As Boolean = False
    '...is there a db server name (or ip address)?
    If String.IsNullOrEmpty(AppDbCredentials.Server) Then
      ConnectionError = "Database Server cannot be NULL"
    ElseIf String.IsNullOrEmpty(AppDbCredentials.UserName) Then
      ConnectionError = "Database UserName cannot be NULL"
    ElseIf String.IsNullOrEmpty(AppDbCredentials.Password) Then
      ConnectionError = "Database Password cannot be NULL"
    Else
      _connection = New SqlConnection(ConnectionString)
      Try
        _connection.Open()
        If ConnectionState = ConnectionState.Open Then OK = True
      Catch ex As SqlException
        ConnectionError = ex.Message
        Return False
      Catch ex As Exception
        ConnectionError = ex.Message
        If Me.SuppressFeedback = False AndAlso APSV.HandleError IsNot Nothing Then
          APSV.HandleError.Invoke(ex.Message)
        End If
        Return False
      End Try
    End If
    Return OK
  End Function
  ''' <summary>
  ''' Can be called repeatedly: a Nothing or already closed connection is simply dropped.
  ''' </summary>
  Public Sub CloseConn()
    If _connection Is Nothing = False AndAlso _connection.State = ConnectionState.Open Then _connection.Close()
    _connection = Nothing
  End Sub

#Region "IDisposable Support"
  Private _disposedValue As Boolean ' To detect redundant calls

  ' IDisposable
  Protected Overridable Sub Dispose(disposing As Boolean)
    ' The disposing flag isn't consulted; both paths just close the connection.
    If Not _disposedValue Then
      CloseConn()
    End If
    _disposedValue = True
  End Sub

  ' This code added by Visual Basic to correctly implement the disposable pattern.
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
#End Region

End Class
End Namespace
