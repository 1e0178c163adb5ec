#Region " Imports "

Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data

#End Region

Namespace Silos.ClientInvoice

Public Class API

#Region " Construction "

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region " Cache "

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ClientInvoice"

    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item In CacheItemList
                    Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Function [Get](Optional ClientInvoiceID As Integer? = Nothing) As CacheItem

        Dim ret As New CacheItem(ClientInvoiceID)
        ret.ProcName = "usp_GetClientInvoice"
        ret.RootName = "ClientInvoice"
        ret.RootDisplayName = "ClientInvoice"
        Dim WebUserName As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now

        Try
            ' Get the data
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
            Next
            For Each item In (From ci In CacheItemList Order By ci.ExpiryDateTime Descending)
                If item.IsMaxRows = True Then
                    If GeneralHelpers.ExactMatch(item.ClientInvoiceID, ClientInvoiceID) Then
                        ret = item
                        Exit For
                    End If
                    Continue For
                End If
                If GeneralHelpers.ExactMatch(item.ClientInvoiceID, ClientInvoiceID) Then
                    ret = item
                    Exit For
                End If
            Next

            If ret.MasterData Is Nothing Then
                ' Get the data
                ret.CacheItemID = Date.Now.Ticks
                ret.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientInvoice)
                ret.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientInvoice)
                ret.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientInvoice)

                Dim cnn As New Connection
                Dim cmd As SqlClient.SqlCommand
                Dim adp As New SqlClient.SqlDataAdapter
                Dim ds As New DataTable
                Dim dis As Long = Date.Now.Ticks

                ' Add the Parameters
                ret.Parameters = ret.SQLParameters

                Try

                    ' Show the hour glass
                    APSV.ShowDALHourGlass?.Invoke()

                    If Not cnn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(cnn.ConnectionError)

                    ' Setup the Command Object
                    cmd = New SqlClient.SqlCommand() With {
                        .Connection = cnn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = ret.QueryTimeout,
                        .CommandText = ret.ProcName
                    }
                    cmd.Parameters.AddRange(ret.SQLParameters.ToArray)

                    adp.SelectCommand = cmd

                    ' Get the Data into a collection
                    ds.BeginLoadData()
                    adp.Fill(ds)
                    ds.EndLoadData()

                    If ds.Rows.Count > ret.MaxRows Then
                        ret.IsMaxRows = True
                        ds = ds.AsEnumerable.Take(ret.MaxRows).CopyToDataTable
                    End If

                    ' Store the Data
                    ret.MasterData = ds

                    ' Write the Data to Cache
                    CacheItemList.Add(ret)

                    ' Finalise Object Data
                    ret.Finalise(WebUserName, dis)

                Catch ex As SqlClient.SqlException
                    ' Call the Data Access error handler
                    ret.Finalise(WebUserName, dis, Nothing, Nothing, ex)
                Catch ex As Exception
                    ' Call the Data Access error handler
                    ret.Finalise(WebUserName, dis, Nothing, ex)
                Finally
                    ' Call the Generic Data Access finalisation handler
                    cnn?.CloseConn()
                    cnn.Dispose()
                    adp.Dispose()
                End Try

                ' Moved here to handle no data rule condition as this function (Data Access Finalisation)
                ' performs validation
                If Not ret.Success Then Return ret

            End If

            ' Handle IsMaxRows
            If ret.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(ret)

            ' If we get to here, then we have what we need to return to the client
            Return ret

        Finally
            ' Hide the hour glass
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

#End Region

#Region "Save Data"

    Public Function Save(ClientInvoiceID As Integer?, ClientPORef As String, SageInvoiceNo As String, IsAccrueToActivityDates As Boolean, ClientID As Integer?, WebUID As Integer?) As ProcResult

        ' Setup the SP
        Dim params As New List(Of SqlClient.SqlParameter)
        Dim WebUserName As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now

        Try
            ' Add the Parameters
            params.Add(Helpers.ParameterHelper.CreateParameter("ClientInvoiceID", SqlDbType.Int, ParameterDirection.InputOutput, ClientInvoiceID))
            params.Add(Helpers.ParameterHelper.CreateParameter("ClientPORef", SqlDbType.VarChar, ParameterDirection.Input, ClientPORef))
            params.Add(Helpers.ParameterHelper.CreateParameter("SageInvoiceNo", SqlDbType.VarChar, ParameterDirection.Input, SageInvoiceNo))
            params.Add(Helpers.ParameterHelper.CreateParameter("IsAccrueToActivityDates", SqlDbType.Bit, ParameterDirection.Input, IsAccrueToActivityDates))
            params.Add(Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
            params.Add(Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            Dim ret As New ProcResult With {.ProcName = "usp_SaveClientInvoice", .RootName = "ClientInvoice", .Parameters = params, .ProcType = ProcType.SAVE}

            ' If we are running on the web and no WebUID is passed in then this is an error and the caller is not authorised to get data on this object
            If APSV.IsWeb AndAlso Not WebUID.HasValue Then
                ret.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return ret
            End If

            ' Security checking is performed whenever a WebUID is passed in
            If WebUID.HasValue Then

                ' Check that the user attempting to modify this data actually has permission according to their Role Security and Row Security configuration
                Dim res As Framework.CacheItem

                ' Role Security checking 
                res = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not res.Success Then
                    ret.Finalise(WebUserName, Nothing, res.ExtendedErrorMessage)
                    Return ret
                End If

                WebUserName = res.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.CompositeUserName)

                res = APSV.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(839, res.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.UserRoleID))
                If Not res.Success Then
                    ret.Finalise(WebUserName, Nothing, res.ExtendedErrorMessage)
                    Return ret
                End If

                If GeneralHelpers.IsEmpty(res.Data) Then
                    ret.Finalise(WebUserName, Nothing, "The current user does not have role security permission to edit this data")
                    Return ret
                End If

                ' Row Security checking 
                res = APSV.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                If Not res.Success Then
                    ret.Finalise(WebUserName, Nothing, res.ExtendedErrorMessage)
                    Return ret
                End If

                If GeneralHelpers.IsEmpty(res.Data) Then
                    ret.Finalise(WebUserName, Nothing, "The current user does not have row security permission to edit this data")
                    Return ret
                End If

            End If

            ' Show the hour glass
            APSV.ShowDALHourGlass?.Invoke()

            ' Make the Call
            Dim cnn As New Connection
            Dim dis As Long = Date.Now.Ticks

            Try

                If Not cnn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(cnn.ConnectionError)

                Dim cmd As New SqlClient.SqlCommand() With {
                    .Connection = cnn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveClientInvoice),
                    .CommandText = ret.ProcName
                }

                cmd.Parameters.AddRange(params.ToArray)
                cmd.ExecuteNonQuery()

                If cmd.Parameters("@ClientInvoiceID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for ClientInvoiceID")
                Else
                    ret.ReturnValue = cmd.Parameters("@ClientInvoiceID").Value
                End If

                ' Write the current Date / Time as the Last Cache Expiry to the Web service
                If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(21698)

                ret.Finalise(WebUserName, dis)

            Catch SqlEx As SqlClient.SqlException
                ' Call the Data Access error handler
                ret.Finalise(WebUserName, dis, Nothing, Nothing, SqlEx)
            Catch ex As Exception
                ' Call the Data Access error handler
                ret.Finalise(WebUserName, dis, Nothing, ex)
            Finally
                CacheExpiry.ExpireSaveRelatedCache()
                ' Call the Generic Data Access finalisation handler
                cnn?.CloseConn()
                cnn.Dispose()
            End Try

            Return ret

        Finally
            ' Hide the hour glass
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

#End Region

#Region "Delete Data"

    Public Function Delete(ClientInvoiceID As Integer?, Optional ClientID As Integer? = Nothing, Optional WebUID As Integer? = Nothing) As ProcResult

        Dim params As New List(Of SqlClient.SqlParameter)
        Dim WebUserName As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now

        Try
            params.Add(Helpers.ParameterHelper.CreateParameter("ClientInvoiceID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceID))

            Dim ret As New ProcResult With {.ProcName = "usp_DeleteClientInvoice", .RootName = "ClientInvoice", .Parameters = params, .ProcType = ProcType.DELETE}

            ' If we are running on the web and no WebUID is passed in then this is an error and the caller is not authorised to get data on this object
            If APSV.IsWeb AndAlso Not WebUID.HasValue Then
                ret.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return ret
            End If

            ' Security checking is performed whenever a WebUID is passed in
            If WebUID.HasValue Then

                ' Check that the user attempting to modify this data actually has permission according to their Role Security and Row Security configuration
                Dim res As Framework.CacheItem

                ' Role Security checking 
                res = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not res.Success Then
                    ret.Finalise(WebUserName, Nothing, res.ExtendedErrorMessage)
                    Return ret
                End If

                WebUserName = res.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.CompositeUserName)

                res = APSV.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(839, res.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.UserRoleID))
                If Not res.Success Then
                    ret.Finalise(WebUserName, Nothing, res.ExtendedErrorMessage)
                    Return ret
                End If

                If GeneralHelpers.IsEmpty(res.Data) Then
                    ret.Finalise(WebUserName, Nothing, "The current user does not have role security permission to edit this data")
                    Return ret
                End If

                ' Row Security checking 
                res = APSV.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
                If Not res.Success Then
                    ret.Finalise(WebUserName, Nothing, res.ExtendedErrorMessage)
                    Return ret
                End If

                If GeneralHelpers.IsEmpty(res.Data) Then
                    ret.Finalise(WebUserName, Nothing, "The current user does not have row security permission to edit this data")
                    Return ret
                End If

            End If

            ' Show the hour glass
            APSV.ShowDALHourGlass?.Invoke()

            ' Make the Call
            Dim cnn As New Connection
            Dim dis As Long = Date.Now.Ticks

            Try

                If Not cnn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(cnn.ConnectionError)

                Dim cmd As New SqlClient.SqlCommand() With {
                    .Connection = cnn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteClientInvoice),
                    .CommandText = ret.ProcName
                }

                cmd.Parameters.AddRange(params.ToArray)
                cmd.ExecuteNonQuery()

                ' Write the current Date / Time as the Last Cache Expiry to the Web service
                If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(22580)

                ret.Finalise(WebUserName, dis)

            Catch SqlEx As SqlClient.SqlException
                ' Call the Data Access error handler
                ret.Finalise(WebUserName, dis, Nothing, Nothing, SqlEx)
            Catch ex As Exception
                ' Call the Data Access error handler
                ret.Finalise(WebUserName, dis, Nothing, ex)
            Finally
                CacheExpiry.ExpireDeleteRelatedCache()
                ' Call the Generic Data Access finalisation handler
                cnn?.CloseConn()
                cnn.Dispose()
            End Try

            Return ret

        Finally
            ' Hide the hour glass
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

#End Region

End Class

End Namespace
