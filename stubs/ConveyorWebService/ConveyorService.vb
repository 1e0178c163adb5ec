' Stand-in for the conveyor web service: the answers to each call. Login checks the password by opening a
' PostgreSQL connection as the user's own login role and hands out an authorisation key for the later
' calls; the conveyor mode, check-ins and re-sorts go through the database's usp_ functions (run as the
' trusted service login), so they are recorded where the Check In API Calls and Re-Sort API Calls screens
' list them. The conveyor mode is kept until ExpireAllCache, as the real service caches it.

Imports System.Collections.Concurrent
Imports System.Net
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Npgsql
Imports NpgsqlTypes

Namespace Global.ConveyorWebServiceStandIn

    ''' <summary>
    ''' Answers HTTP calls, matched by method and path, from a PostgreSQL database and sends each
    ''' answer as JSON. A refusal becomes a status code with an errorMessage, and any other
    ''' exception becomes a 500. Login proves the password by opening a connection as the user's own
    ''' login role, then issues a key held in an in-memory dictionary. ConveyorMode, AssetCheckIn
    ''' and ReSort refuse any call whose authorization header does not carry such a key. The
    ''' conveyor mode is read once and reused until an ExpireAllCache call clears it.
    ''' </summary>
    Public Class ServiceSettings
        Public Property PgHost As String
        Public Property PgPort As Integer
        Public Property Database As String
        Public Property ServiceUser As String
        Public Property ServicePassword As String

        ''' <summary>The SQL Server stand-in lower-cases login and database names; so does this one.</summary>
        Public Function ConnectionString(userName As String, password As String) As String
            Return New NpgsqlConnectionStringBuilder With {
                .Host = PgHost, .Port = PgPort, .Database = Database.ToLowerInvariant(),
                .Username = userName.ToLowerInvariant(), .Password = password, .Pooling = False, .Timeout = 5
            }.ConnectionString
        End Function
    End Class

    ''' <summary>A refusal: the HTTP status with {"errorMessage": ...}.</summary>
    Public Class ServiceError
        Inherits Exception
        Public ReadOnly Property StatusCode As Integer
        Public Sub New(message As String, Optional statusCode As Integer = 400)
            MyBase.New(message)
            Me.StatusCode = statusCode
        End Sub
    End Class

    Public Class ConveyorService

        Private ReadOnly _settings As ServiceSettings
        ''' <summary>Authorisation keys handed out by Login, with the DBUserID they stand for.</summary>
        Private ReadOnly _sessions As New ConcurrentDictionary(Of String, Integer)
        ''' <summary>The conveyor mode answer, kept until ExpireAllCache.</summary>
        Private _conveyorMode As JObject

        Public Sub New(settings As ServiceSettings)
            _settings = settings
        End Sub

        Public Sub Answer(context As HttpListenerContext)
            Dim status As Integer = 200
            Dim reply As JToken
            Dim request As HttpListenerRequest = context.Request
            Dim path As String = request.Url.AbsolutePath.Trim("/"c)
            Try
                reply = Handle(request.HttpMethod, path, request.QueryString, request.Headers("authorization"))
            Catch ex As ServiceError
                status = ex.StatusCode
                reply = New JObject From {{"errorMessage", ex.Message}}
            Catch ex As Exception
                status = 500
                reply = New JObject From {{"errorMessage", $"The conveyor web service failed: {ex.Message}"}}
            End Try
            Console.WriteLine($"{Date.Now:HH:mm:ss} {request.HttpMethod} /{path} -> {status}")
            Try
                Dim bytes As Byte() = Encoding.UTF8.GetBytes(reply.ToString(Formatting.None))
                context.Response.StatusCode = status
                context.Response.ContentType = "application/json; charset=utf-8"
                context.Response.ContentLength64 = bytes.Length
                context.Response.OutputStream.Write(bytes, 0, bytes.Length)
                context.Response.Close()
            Catch ex As Exception
                Console.Error.WriteLine($"ConveyorWebService: could not answer /{path}: {ex.Message}")
            End Try
        End Sub

        ''' <summary>Answers one call by its method and path, case-insensitively.</summary>
        Public Function Handle(method As String, path As String, args As Specialized.NameValueCollection, authorization As String) As JToken
            Select Case $"{method.ToUpperInvariant()} {path.ToLowerInvariant()}"
                Case "GET expireallcache"
                    _conveyorMode = Nothing
                    Return New JObject From {{"isExpired", True}}
                Case "POST login" : Return Login(args("Username"), args("Password"))
                Case "GET conveyormode"
                    SessionUser(authorization)
                    Return ConveyorMode()
                Case "POST assetcheckin" : Return AssetCheckIn(args, SessionUser(authorization))
                Case "POST resort" : Return ReSort(args, SessionUser(authorization))
                Case Else : Throw New ServiceError($"Unknown call {method} /{path}", 404)
            End Select
        End Function

        ''' <summary>The user's id, display name and a new authorisation key, when the password opens the user's login role.</summary>
        Private Function Login(userName As String, password As String) As JObject
            If String.IsNullOrWhiteSpace(userName) OrElse String.IsNullOrEmpty(password) Then Throw New ServiceError("Please enter your username and password")
            Dim prefix As String
            Using conn As NpgsqlConnection = OpenService()
                prefix = Query(conn, "SELECT * FROM dbo.usp_system_getconfig()").Rows(0).Field(Of String)("appnamespace") & "_"
            End Using
            Dim loginName As String = If(userName.StartsWith(prefix, StringComparison.OrdinalIgnoreCase), userName, prefix & userName)
            Using conn As New NpgsqlConnection(_settings.ConnectionString(loginName, password))
                Try
                    conn.Open()
                Catch ex As PostgresException When ex.SqlState = "28P01" OrElse ex.SqlState = "28000"
                    Throw New ServiceError("The username or password is incorrect", 401)
                End Try
                Dim users As DataTable = Query(conn, "SELECT * FROM dbo.usp_permissions_getdbuser_byusername(compositeusername => @u)", P("u", NpgsqlDbType.Text, userName))
                If users.Rows.Count <> 1 OrElse Not users.Rows(0).Field(Of Boolean)("isvalid") Then Throw New ServiceError("The username or password is incorrect", 401)
                Dim key As String = Guid.NewGuid().ToString("N")
                _sessions(key) = users.Rows(0).Field(Of Integer)("dbuserid")
                Return New JObject From {{"dbUserID", _sessions(key)}, {"displayName", users.Rows(0).Field(Of String)("displayname")}, {"authorisation", key}}
            End Using
        End Function

        Private Function SessionUser(authorization As String) As Integer
            Dim dbUserID As Integer
            If authorization Is Nothing OrElse Not _sessions.TryGetValue(authorization, dbUserID) Then Throw New ServiceError("Please log in first", 401)
            Return dbUserID
        End Function

        ''' <summary>The mode the conveyor settings are in (usp_GetConfig_ConveyorWebDetails).</summary>
        Private Function ConveyorMode() As JObject
            Dim mode As JObject = _conveyorMode
            If mode Is Nothing Then
                Using conn As NpgsqlConnection = OpenService()
                    Dim row As DataRow = Query(conn, "SELECT * FROM dbo.usp_getconfig_conveyorwebdetails()").Rows(0)
                    Dim modeID As Integer? = row.Field(Of Integer?)("conveyormodeid")
                    mode = New JObject From {{"conveyorModeID", If(modeID.HasValue, CType(modeID.Value, JToken), JValue.CreateNull())}, {"conveyorModeName", row.Field(Of String)("conveyormodename")}}
                End Using
                _conveyorMode = mode
            End If
            Return mode
        End Function

        ''' <summary>
        ''' Records the check-in (usp_SaveAssetCheckIn) and has the database check the asset in
        ''' (usp_ProcessAssetCheckIn_Complete). A UniqueIdentifier sent again gets the first call's answer.
        ''' </summary>
        Private Function AssetCheckIn(args As Specialized.NameValueCollection, dbUserID As Integer) As JObject
            Dim uid As String = Required(args, "UniqueIdentifier")
            Dim year As Integer? = Nothing
            If Not String.IsNullOrWhiteSpace(args("ManufactureYear")) Then
                Dim y As Integer
                If Not Integer.TryParse(args("ManufactureYear"), y) Then Throw New ServiceError("ManufactureYear must be a whole number")
                year = y
            End If
            Using conn As NpgsqlConnection = OpenService()
                Dim earlier As DataTable = Query(conn, "SELECT * FROM dbo.usp_getassetcheckin_byuniqueidentifier(uniqueidentifier => @uid)", P("uid", NpgsqlDbType.Text, uid))
                Dim id As Integer
                If earlier.Rows.Count > 0 Then
                    id = earlier.Rows(0).Field(Of Integer)("assetcheckinid")
                Else
                    id = CInt(Scalar(conn, "SELECT dbo.usp_saveassetcheckin(assetmodel => @model, assetserialno => @serial, badge => @badge, label => @label, manufacturer => @make, manufacturerserialno => @makeserial, manufactureyear => @year, moduleserialno => @module, uniqueidentifier => @uid, webuid => @webuid, hasattachedasset => @attached)",
                        P("model", NpgsqlDbType.Text, Blank(args("AssetModel"))), P("serial", NpgsqlDbType.Text, Blank(args("AssetSerialNo"))),
                        P("badge", NpgsqlDbType.Text, Blank(args("Badge"))), P("label", NpgsqlDbType.Text, Blank(args("Label"))),
                        P("make", NpgsqlDbType.Text, Blank(args("Manufacturer"))), P("makeserial", NpgsqlDbType.Text, Blank(args("ManufacturerSerialNo"))),
                        P("year", NpgsqlDbType.Integer, year), P("module", NpgsqlDbType.Text, Blank(args("ModuleSerialNo"))),
                        P("uid", NpgsqlDbType.Text, uid), P("webuid", NpgsqlDbType.Integer, dbUserID),
                        P("attached", NpgsqlDbType.Boolean, String.Equals(args("HasAttachedAsset"), "true", StringComparison.OrdinalIgnoreCase))))
                    Scalar(conn, "SELECT dbo.usp_processassetcheckin_complete(assetcheckinid => @id)", P("id", NpgsqlDbType.Integer, id))
                End If
                Return Result(Query(conn, "SELECT * FROM dbo.usp_getassetcheckin(assetcheckinid => @id)", P("id", NpgsqlDbType.Integer, id)).Rows(0), uid)
            End Using
        End Function

        ''' <summary>The lane an asset goes to now (usp_ProcessConveyorLane_ByAssetSerialNo), recorded as a conveyor asset.</summary>
        Private Function ReSort(args As Specialized.NameValueCollection, dbUserID As Integer) As JObject
            Dim uid As String = Required(args, "UniqueIdentifier")
            Dim serial As String = Required(args, "AssetSerialNo")
            Using conn As NpgsqlConnection = OpenService()
                Dim id As Integer = CInt(Scalar(conn, "SELECT dbo.usp_processconveyorlane_byassetserialno(assetserialno => @serial, uniqueidentifier => @uid)",
                                                P("serial", NpgsqlDbType.Text, serial), P("uid", NpgsqlDbType.Text, uid)))
                Return Result(Query(conn, "SELECT * FROM dbo.usp_getconveyorasset(conveyorassetid => @id)", P("id", NpgsqlDbType.Integer, id)).Rows(0), uid)
            End Using
        End Function

        ''' <summary>The conveyor's answer: the messages and the lane (conveyor number) the asset goes to.</summary>
        Private Shared Function Result(row As DataRow, uid As String) As JObject
            Dim lane As Integer
            Return New JObject From {
                {"errorMessage", row.Field(Of String)("errormessage")},
                {"warningMessage", row.Field(Of String)("warningmessage")},
                {"uniqueIdentifier", uid},
                {"conveyorNo", If(Integer.TryParse(row.Field(Of String)("laneno"), lane), CType(lane, JToken), JValue.CreateNull())}
            }
        End Function

        Private Shared Function Required(args As Specialized.NameValueCollection, name As String) As String
            Dim value As String = Blank(args(name))
            If value Is Nothing Then Throw New ServiceError($"{name} is required")
            Return value
        End Function

        Private Shared Function Blank(value As String) As String
            Return If(String.IsNullOrWhiteSpace(value), Nothing, value.Trim())
        End Function

        Private Function OpenService() As NpgsqlConnection
            Dim conn As New NpgsqlConnection(_settings.ConnectionString(_settings.ServiceUser, _settings.ServicePassword))
            conn.Open()
            Return conn
        End Function

        Private Shared Function P(name As String, type As NpgsqlDbType, value As Object) As NpgsqlParameter
            Return New NpgsqlParameter(name, type) With {.Value = If(value, DBNull.Value)}
        End Function

        Private Shared Function Query(conn As NpgsqlConnection, sql As String, ParamArray parameters As NpgsqlParameter()) As DataTable
            Using cmd As New NpgsqlCommand(sql, conn)
                cmd.Parameters.AddRange(parameters)
                Dim table As New DataTable()
                Using reader As NpgsqlDataReader = cmd.ExecuteReader()
                    table.Load(reader)
                End Using
                Return table
            End Using
        End Function

        Private Shared Function Scalar(conn As NpgsqlConnection, sql As String, ParamArray parameters As NpgsqlParameter()) As Object
            Using cmd As New NpgsqlCommand(sql, conn)
                cmd.Parameters.AddRange(parameters)
                Try
                    Return cmd.ExecuteScalar()
                Catch ex As PostgresException When ex.SqlState = "P0001"
                    ' RAISE EXCEPTION from a usp_ function: its text (validation marked by a leading '*') is for the caller.
                    Throw New ServiceError(ex.MessageText.TrimStart("*"c))
                End Try
            End Using
        End Function

    End Class

End Namespace
