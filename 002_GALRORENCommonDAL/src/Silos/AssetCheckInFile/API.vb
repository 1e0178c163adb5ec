' Saves an AssetCheckInFile record from a check-in ID and a file reference ID through
' usp_SaveAssetCheckInFile, and returns the ID the procedure writes back. Unlike the check-in
' save, it runs no web or role check, so UserName stays Nothing throughout. Once the procedure has
' been attempted, CacheExpiry clears the orphan file reference list cache whether or not it
' succeeded; this class's own cache is not cleared.
Imports GALROREN.Common.Helpers

Namespace Silos.AssetCheckInFile
    Public Class API

#Region "Constructor Logic"

        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of Framework.CacheItem)
        Friend Property CacheName As String = "AssetCheckInFile"
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

        ''' <summary>
        ''' True only when exactly one cached item carries this CacheItemID; zero or duplicate
        ''' matches give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials

        End Sub


#End Region

#Region "GET Logic"


#End Region

#Region "LIST Logic"


#End Region

#Region "SAVE Logic"

        ''' <summary>
        ''' ReturnValue on the result carries the AssetCheckInFileID output. Database and connection
        ''' failures are recorded on the result rather than thrown.
        ''' </summary>
        Public Function Save(ByVal AssetCheckInFileID As Integer?, ByVal AssetCheckInID As Integer?, ByVal FileRefID As Integer?) As Framework.ProcResult
            Dim parameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)
            Dim UserName As String = Nothing
            APSV.LastActivityDateTime = Date.Now

            Try

                ' InputOutput, so its value after execution becomes the return value.
                parameters.Add(Helpers.ParameterHelper.CreateParameter("AssetCheckInFileID", SqlDbType.Int, ParameterDirection.InputOutput, AssetCheckInFileID))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("AssetCheckInID", SqlDbType.Int, ParameterDirection.Input, AssetCheckInID))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("FileRefID", SqlDbType.Int, ParameterDirection.Input, FileRefID))
                Dim pr As New Framework.ProcResult With {.ProcName = "usp_SaveAssetCheckInFile", .RootName = "AssetCheckInFile", .Parameters = parameters, .ProcType = Constants.Enums.ProcType.SAVE}

                ' Shown before connecting; the outer Finally hides it on every exit.
                APSV.ShowDALHourGlass?.Invoke()

                Dim cn As New Framework.Connection
                Dim cmd As Microsoft.Data.SqlClient.SqlCommand
                Dim startTicks As Long = Date.Now.Ticks

                Try
                    If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(cn.ConnectionError)
                    End If

                    cmd = New Microsoft.Data.SqlClient.SqlCommand()
                    cmd.Connection = cn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveAssetCheckInFile)
                    cmd.CommandText = pr.ProcName
                    cmd.Parameters.AddRange(parameters.ToArray)

                    ' The output is then read back under the name "@AssetCheckInFileID", which
                    ' depends on CreateParameter adding that prefix.
                    cmd.ExecuteNonQuery()

                    'set the return value
                    If cmd.Parameters("@AssetCheckInFileID").Value Is DBNull.Value Then
                        ' A DBNull output turns into an exception, which the general catch records
                        ' as a failure.
                        Throw New Exception("No value was returned for AssetCheckInFileID")
                    Else
                        pr.ReturnValue = CType(cmd.Parameters("@AssetCheckInFileID").Value, Integer?)
                    End If

                    pr.Finalise(UserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch ex As Microsoft.Data.SqlClient.SqlException
                    pr.Finalise(UserName, startTicks, Nothing, Nothing, ex, False)

                Catch ex As Exception
                    pr.Finalise(UserName, startTicks, Nothing, ex, Nothing, False)

                Finally
                    ' Clears the orphan file reference cache even when the save failed.
                    CacheExpiry.ExpireSaveRelatedCache()
                    If cn IsNot Nothing Then cn.CloseConn()
                    cn.Dispose()
                End Try

                Return pr
            Finally
                'hide hourglass
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

#End Region

    End Class

End Namespace
