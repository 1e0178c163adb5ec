' Provides cached reads, plus saves and deletes, of template-file rows through stored procedures.
' Get first drops expired entries from the shared CacheItemList. It then reuses the newest
' matching cached row-set, or loads one from the database and adds it to the list, and returns a
' filtered copy built by ApplyLinq. Save and Delete run their procedures directly and always clear
' this list and the FileRef_OrphanList list through CacheExpiry, so later Get calls reload.
' Connection and SQL failures are recorded on the returned result through Finalise instead of
' being thrown to the caller.
Imports Microsoft.Data.SqlClient
Imports System.ComponentModel
Imports GALROREN.Common

Namespace Silos.TemplateFile
Public Class API
    ''' <summary>
    ''' Used to open a new connection on every database call in this class.
    ''' </summary>
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Cache shared by every Get call on this instance and emptied by CacheExpiry after any save or
    ''' delete; a BlockingCollection allows concurrent TryTake and Add.
    ''' </summary>
    Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TemplateFile"

    ''' <summary>
    ''' True only when exactly one cached item has this ID, so a duplicated ID also gives False.
    ''' </summary>
    Public Overloads ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    ''' <summary>
    ''' A Nothing TemplateFileID asks for all rows.
    ''' </summary>
    Public Overloads Function [Get](Optional TemplateFileID As Integer? = Nothing) As CacheItem
        ' Starts with no MasterData, so if the cache search below finds nothing, the database
        ' branch runs with these settings.
        Dim proc As New CacheItem(TemplateFileID) With {
            .ProcName = "usp_GetTemplateFile",
            .RootName = "TemplateFile",
            .RootDisplayName = "TemplateFile"
        }
        ' Nothing means Finalise applies no sort.
        Dim sortExpression As String = Nothing ' eg "RegistrationDate desc"
        Common.Helpers.APSV.LastActivityDateTime = Date.Now
        Try
            'clear out items which have expired...
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                ' The loop count is fixed before the first pass, so each item present at the start
                ' is taken once from the front and put back at the end only if it has not expired.
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
            Next
            'look for nearest match in cache...
            For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                ' A truncated row-set lacks rows, so it can only serve the identical ID. A full
                ' row-set cached for all rows can serve any ID; for example, an item loaded with
                ' Nothing can answer a request for ID 5, and ApplyLinq then keeps only the rows
                ' for 5.
                If item.IsMaxRows Then
                    If Common.Helpers.GeneralHelpers.ExactMatch(item.TemplateFileID, TemplateFileID) Then
                        proc = item
                        Exit For
                    End If
                Else
                    If item.TemplateFileID Is Nothing OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.TemplateFileID, TemplateFileID) Then
                        proc = item
                        Exit For
                    End If
                End If
            Next
            'no nearest match in cache so hit database...
            If proc.MasterData Is Nothing Then
                ' Gives the new cache entry an ID taken from the current clock ticks.
                proc.CacheItemID = Date.Now.Ticks
                ' Timeout, cache lifetime and row limit all come from per-procedure settings held
                ' by the data layer.
                proc.QueryTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(DAL.Constants.Enums.DBProcData.usp_GetTemplateFile)
                proc.CacheExpiryMins = Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(DAL.Constants.Enums.DBProcData.usp_GetTemplateFile)
                proc.MaxRows = Common.Helpers.APSV.DataLayer.GetMaxRows(DAL.Constants.Enums.DBProcData.usp_GetTemplateFile)
                Dim oConn As New Framework.Connection
                Dim oCmd As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable
                Dim cacheItemID = Date.Now.Ticks
                ' Records the arguments the row-set was loaded with, so later searches can compare
                ' against them.
                proc.Parameters = proc.SQLParameters
                Try
                    Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
                    ' A failed open becomes an exception, which the Catch blocks below record on
                    ' proc.
                    If oConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        Throw New Exception(oConn.ConnectionError)
                    End If
                    oCmd = New SqlCommand() With {
                        .Connection = oConn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = proc.QueryTimeout,
                        .CommandText = proc.ProcName
                    }
                    oCmd.Parameters.AddRange(proc.SQLParameters.ToArray)
                    da.SelectCommand = oCmd
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()
                    Dim rowcount = dt.Rows.Count
                    ' With MaxRows 500 and 620 rows returned, only the first 500 are kept and
                    ' IsMaxRows is set, so this entry is later reused only for the same ID.
                    If rowcount > proc.MaxRows Then
                        proc.IsMaxRows = True
                        dt = dt.AsEnumerable().Take(proc.MaxRows).CopyToDataTable
                    End If
                    proc.MasterData = dt
                    'add the newly cached data to the cache...
                    CacheItemList.Add(proc)
                    proc.Finalise(sortExpression, cacheItemID)
                Catch sqlex As SqlException
                    proc.Finalise(sortExpression, cacheItemID, sqlException:=sqlex)
                Catch ex As Exception
                    proc.Finalise(sortExpression, cacheItemID, exception:=ex)
                Finally
                    ' Runs on success or failure so the connection and adapter are released.
                    If oConn IsNot Nothing Then oConn.CloseConn()
                    oConn.Dispose()
                    da.Dispose()
                End Try
                ' A failed load is returned unfiltered, skipping the max-rows callback and
                ' ApplyLinq.
                If proc.Success = False Then Return proc
            End If
            ' Fires for both freshly loaded and reused truncated row-sets.
            If proc.IsMaxRows Then Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(proc)
            ' ApplyLinq builds a new CacheItem holding a new DataTable, so the caller never shares
            ' the cached table.
            Return proc.ApplyLinq(TemplateFileID:=TemplateFileID)
        Finally
            ' Runs even on a cache hit, where the hour-glass was never shown.
            Common.Helpers.APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' Sends all four values to the save procedure; TemplateFileID travels both ways and the
    ''' procedure's value is returned in ReturnValue.
    ''' </summary>
    Public Function Save(FileRefID As Integer?, TemplateDesc As String, TemplateFileID As Integer?, TemplateName As String) As Framework.ProcResult
        Dim params As New List(Of SqlParameter)
        Dim sortExpression As String = Nothing ' eg "RegistrationDate desc"
        Common.Helpers.APSV.LastActivityDateTime = Date.Now
        Try
            params.Add(DAL.Helpers.ParameterHelper.CreateParameter("FileRefID", SqlDbType.Int, ParameterDirection.Input, FileRefID))
            params.Add(DAL.Helpers.ParameterHelper.CreateParameter("TemplateDesc", SqlDbType.VarChar, ParameterDirection.Input, TemplateDesc))
            ' InputOutput lets the procedure write an ID back into this parameter.
            params.Add(DAL.Helpers.ParameterHelper.CreateParameter("TemplateFileID", SqlDbType.Int, ParameterDirection.InputOutput, TemplateFileID))
            params.Add(DAL.Helpers.ParameterHelper.CreateParameter("TemplateName", SqlDbType.VarChar, ParameterDirection.Input, TemplateName))
            Dim proc As New Framework.ProcResult With {.ProcName = "usp_SaveTemplateFile", .RootName = "TemplateFile", .Parameters = params, .ProcType = DAL.Constants.Enums.ProcType.SAVE}
            Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
            Dim oConn As New Framework.Connection
            Dim oCmd As SqlCommand
            Dim cacheItemID = Date.Now.Ticks
            Try
                If oConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                    Throw New Exception(oConn.ConnectionError)
                End If
                oCmd = New SqlCommand With {
                    .Connection = oConn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(DAL.Constants.Enums.DBProcData.usp_SaveTemplateFile),
                    .CommandText = proc.ProcName
                }
                oCmd.Parameters.AddRange(params.ToArray)
                oCmd.ExecuteNonQuery()
                ' A missing returned ID is treated as a failure and recorded through Finalise.
                If oCmd.Parameters("@TemplateFileID").Value Is DBNull.Value Then
                    Throw New Exception(message:="No value was returned for TemplateFileID")
                Else
                    proc.ReturnValue = DirectCast(oCmd.Parameters("@TemplateFileID").Value, Integer?)
                End If
                proc.Finalise(sortExpression, cacheItemID)
            Catch sqlex As SqlException
                proc.Finalise(sortExpression, cacheItemID, sqlException:=sqlex)
            Catch ex As Exception
                proc.Finalise(sortExpression, cacheItemID, exception:=ex)
            Finally
                ' Clears the related caches whether the save succeeded or not, so the next Get
                ' reloads from the database.
                CacheExpiry.ExpireSaveRelatedCache()
                If oConn IsNot Nothing Then oConn.CloseConn()
                oConn.Dispose()
            End Try
            ' Callers must check the result for success, since errors are recorded on it rather
            ' than thrown.
            Return proc
        Finally
            Common.Helpers.APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' Deletes by ID through the delete procedure and reports the outcome on the returned result.
    ''' </summary>
    Public Function Delete(TemplateFileID As Integer?) As Framework.ProcResult
        Dim params As New List(Of SqlParameter)
        Dim sortExpression As String = Nothing ' eg "RegistrationDate desc"
        Common.Helpers.APSV.LastActivityDateTime = Date.Now
        Try
            params.Add(DAL.Helpers.ParameterHelper.CreateParameter("TemplateFileID", SqlDbType.Int, ParameterDirection.Input, TemplateFileID))
            Dim proc As New Framework.ProcResult With {.ProcName = "usp_DeleteTemplateFile", .RootName = "TemplateFile", .Parameters = params, .ProcType = DAL.Constants.Enums.ProcType.DELETE}
            Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
            Dim oConn As New Framework.Connection
            Dim oCmd As SqlCommand
            Dim cacheItemID = Date.Now.Ticks
            Try
                If oConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                    Throw New Exception(oConn.ConnectionError)
                End If
                oCmd = New SqlCommand With {
                    .Connection = oConn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(DAL.Constants.Enums.DBProcData.usp_DeleteTemplateFile),
                    .CommandText = proc.ProcName
                }
                oCmd.Parameters.AddRange(params.ToArray)
                oCmd.ExecuteNonQuery()
                proc.Finalise(sortExpression, cacheItemID)
            Catch sqlex As SqlException
                proc.Finalise(sortExpression, cacheItemID, sqlException:=sqlex)
            Catch ex As Exception
                proc.Finalise(sortExpression, cacheItemID, exception:=ex)
            Finally
                ' Related caches are cleared even when the delete fails.
                CacheExpiry.ExpireDeleteRelatedCache()
                If oConn IsNot Nothing Then oConn.CloseConn()
                oConn.Dispose()
            End Try
            Return proc
        Finally
            Common.Helpers.APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class
End Namespace
