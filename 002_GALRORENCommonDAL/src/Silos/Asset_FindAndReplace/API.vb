' Runs the usp_ProcessAsset_FindAndReplace stored procedure with nine optional inputs: four
' current IDs, four replacement IDs and a serial number. Execute builds the parameters and wraps
' them in a ProcResult. It opens a connection with the constructor's credentials and collects
' server info messages through Proc_InfoMessage into the shared _infoMessage builder. It records
' success or failure with Finalise. Whatever the outcome, it attaches the messages, expires
' process-related cache, closes the connection and hides the hourglass.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.Asset_FindAndReplace

    Public Class API

        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
        ''' <summary>
        ''' Recreated on each Execute and filled by Proc_InfoMessage; it is handed back on the
        ''' result's Information property.
        ''' </summary>
        Private _infoMessage As Text.StringBuilder

        Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)

            _appDbCredentials = appDbCredentials

        End Sub

        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of Framework.CacheItem)
        Friend Property CacheName As String = "Asset_FindAndReplace"

        ''' <summary>
        ''' True only when exactly one cached item has this id. For example, two items with id 5
        ''' give a count of 2, so the result is False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
            Get
                Return Linq.Enumerable.Count(Linq.Enumerable.Where(CacheItemList, Function(item As Framework.CacheItem) item.CacheItemID = id)) = 1
            End Get
        End Property
        ''' <summary>
        ''' Failures inside the inner Try are recorded on the returned ProcResult, not thrown. An
        ''' exception while building parameters has no Catch and reaches the caller.
        ''' </summary>
        Public Function Execute(Optional ByVal AssetModelID As Int32? = Nothing, Optional ByVal AssetTypeID As Int32? = Nothing, Optional ByVal BadgeClientID As Int32? = Nothing, Optional ByVal ManufacturerID As Int32? = Nothing, Optional ByVal NewAssetModelID As Int32? = Nothing, Optional ByVal NewAssetTypeID As Int32? = Nothing, Optional ByVal NewBadgeClientID As Int32? = Nothing, Optional ByVal NewManufacturerID As Int32? = Nothing, Optional ByVal AssetSerialNo As String = Nothing) As Framework.ProcResult

            Dim xArgs As New List(Of SqlParameter)
            Dim xRecCount As String = Nothing
            Common.Helpers.APSV.LastActivityDateTime = Now

            Try
                xArgs.Add(ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID))
                xArgs.Add(ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID))
                xArgs.Add(ParameterHelper.CreateParameter("BadgeClientID", SqlDbType.Int, ParameterDirection.Input, BadgeClientID))
                xArgs.Add(ParameterHelper.CreateParameter("ManufacturerID", SqlDbType.Int, ParameterDirection.Input, ManufacturerID))
                xArgs.Add(ParameterHelper.CreateParameter("NewAssetModelID", SqlDbType.Int, ParameterDirection.Input, NewAssetModelID))
                xArgs.Add(ParameterHelper.CreateParameter("NewAssetTypeID", SqlDbType.Int, ParameterDirection.Input, NewAssetTypeID))
                xArgs.Add(ParameterHelper.CreateParameter("NewBadgeClientID", SqlDbType.Int, ParameterDirection.Input, NewBadgeClientID))
                xArgs.Add(ParameterHelper.CreateParameter("NewManufacturerID", SqlDbType.Int, ParameterDirection.Input, NewManufacturerID))
                xArgs.Add(ParameterHelper.CreateParameter("AssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, AssetSerialNo))

                ' Parameters is the same list later added to the command, so the result carries
                ' the values actually sent.
                Dim xProcData As New Framework.ProcResult With {.ProcName = "usp_ProcessAsset_FindAndReplace", .RootName = "Asset_FindAndReplace", .Parameters = xArgs, .ProcType = Constants.Enums.ProcType.PROCESS}

                ' ?.Invoke does nothing when no callback is set. The outer Finally hides the
                ' hourglass however the call ends.
                Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                Dim xConn As New Framework.Connection
                Dim xCmd As New SqlCommand
                ' Taken before the connection opens, so the elapsed time given to Finalise
                ' includes connecting.
                Dim xStartTicks As Int64 = Now.Ticks

                Try

                    _infoMessage = New Text.StringBuilder

                    ' A failed open becomes an exception, which the general Catch below records
                    ' through Finalise.
                    If Not xConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(xConn.ConnectionError)
                    End If

                    xCmd.Connection = xConn.Conn
                    xCmd.CommandType = CommandType.StoredProcedure
                    xCmd.CommandTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessAsset_FindAndReplace)

                    xCmd.CommandText = xProcData.ProcName
                    xCmd.Parameters.AddRange(xArgs.ToArray)

                    ' Attached before execution so messages raised while the procedure runs are
                    ' captured.
                    AddHandler xCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    xCmd.ExecuteNonQuery()

                    ' Only non-web hosts save this cache expiry.
                    If Not Common.Helpers.APSV.IsWeb Then
                        Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(19351)
                    End If

                    xProcData.Finalise(xRecCount, xStartTicks, Nothing, Nothing, Nothing, False)

                Catch sqlex As SqlException

                    ' SQL errors go to a different Finalise argument than general exceptions.
                    xProcData.Finalise(xRecCount, xStartTicks, Nothing, Nothing, sqlex, False)

                Catch ex As Exception

                    xProcData.Finalise(xRecCount, xStartTicks, Nothing, ex, Nothing, False)

                Finally

                    ' Set in Finally so messages gathered before a failure still reach the caller.
                    xProcData.Information = _infoMessage

                    If xCmd.Connection IsNot Nothing Then
                        RemoveHandler xCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    ' Runs on success and failure alike.
                    CacheExpiry.ExpireProcessRelatedCache()

                    If xConn IsNot Nothing Then
                        xConn.CloseConn()
                    End If

                    xConn.Dispose()

                End Try

                Return xProcData

            Finally
                Common.Helpers.APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Appends each server message as its own line; it depends on _infoMessage being created
        ''' before the handler is attached.
        ''' </summary>
        Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)

            _infoMessage.AppendLine(e.Message)

        End Sub

    End Class
End Namespace
