' Holds one ManufacturerModel query result together with the three optional filter values it was
' fetched with, and turns those values into stored-procedure parameters. API.Get stores these
' items in its cache and, on each successful read, calls ApplyLinq to derive a new item whose rows
' match the caller's filters, leaving the cached table unchanged.
Option Strict On
Option Explicit On
Option Infer Off

Namespace Silos.ManufacturerModel

    Public Class CacheItem

        Inherits Framework.CacheItem

        ''' <summary>
        ''' Nothing means no filter on that column; API.Get's cache matching and ApplyLinq both rely
        ''' on this.
        ''' </summary>
        Public Property AssetModelID As Nullable(Of Integer)
        Public Property ManufacturerID As Nullable(Of Integer)
        Public Property AssetTypeID As Nullable(Of Integer)

        ''' <summary>
        ''' Builds new SqlParameter objects on every read, so no two callers share an instance.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
            Get
                Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From
                    {
                        Helpers.ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, Me.AssetModelID),
                        Helpers.ParameterHelper.CreateParameter("ManufacturerID", SqlDbType.Int, ParameterDirection.Input, Me.ManufacturerID),
                        Helpers.ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, Me.AssetTypeID)
                    }
            End Get
        End Property

        ''' <summary>
        ''' Another fresh list of the same three parameters; ApplyLinq only checks that it is not
        ''' empty.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
            Get
                Dim listOfParameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)
                listOfParameters.AddRange(Me.SQLParameters)
                Return listOfParameters
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(
            ByVal AssetModelID As Nullable(Of Integer),
            ByVal ManufacturerID As Nullable(Of Integer),
            ByVal AssetTypeID As Nullable(Of Integer)
            )
            MyBase.New()
            Me.AssetModelID = AssetModelID
            Me.ManufacturerID = ManufacturerID
            Me.AssetTypeID = AssetTypeID
        End Sub

        ''' <summary>
        ''' Builds the result for one request from this item's rows. The new item reports the
        ''' requested filter values, copies the standard cache properties and gets a new DataTable.
        ''' </summary>
        Public Function ApplyLinq(
            ByVal AssetModelID As Nullable(Of Integer),
            ByVal ManufacturerID As Nullable(Of Integer),
            ByVal AssetTypeID As Nullable(Of Integer)
            ) As CacheItem

            ' Starts from this item's filter values and then overwrites them with the request's
            ' values, so a result served from a broader cached item reports what was asked for.
            Dim filteredCacheItem As New CacheItem(Me.AssetModelID, Me.ManufacturerID, Me.AssetTypeID)

            ' .. required cache item will have same supplied properties
            filteredCacheItem.AssetModelID = AssetModelID
            filteredCacheItem.ManufacturerID = ManufacturerID
            filteredCacheItem.AssetTypeID = AssetTypeID

            ' .. all cache items have standard properties
            filteredCacheItem.CacheItemID = CacheItemID
            filteredCacheItem.CacheExpiryMins = CacheExpiryMins
            filteredCacheItem.ExpiryDateTime = ExpiryDateTime
            filteredCacheItem.ProcName = ProcName
            filteredCacheItem.RootName = RootName
            filteredCacheItem.RootDisplayName = RootDisplayName
            filteredCacheItem.IsMaxRows = IsMaxRows

            ' .. filter and assign specific properties to the new required cache item
            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

                ' ..apply filtering criteria making sure we take into account null values where not supplied
                Dim linqResult As IEnumerable(Of DataRow)

                ' Example: cached rows with AssetTypeID 1, 2 and 2, filtered with AssetTypeID 2
                ' and the other two arguments Nothing, keep the two rows that hold 2.
                Try

                    ' A null database value reads as Nothing, and the comparison then fails, so
                    ' such rows are excluded whenever that filter is supplied. ToList runs the
                    ' query here: errors raised while reading rows surface inside this Try,
                    ' not at Count and CopyToDataTable below.
                    linqResult = (From row In Me.MasterData
                                  Where
                                      ((Not AssetModelID.HasValue) OrElse
                                                (row.Field(Of Nullable(Of Integer))(Fields.ASSETMODELID) = AssetModelID)) AndAlso
                                      ((Not ManufacturerID.HasValue) OrElse
                                                (row.Field(Of Nullable(Of Integer))(Fields.MANUFACTURERID) = ManufacturerID)) AndAlso
                                      ((Not AssetTypeID.HasValue) OrElse
                                                (row.Field(Of Nullable(Of Integer))(Fields.ASSETTYPEID) = AssetTypeID))
                                  Select row).ToList()

                Catch ex As Exception

                    ' Wraps any query error with the silo name; API.Get does not catch it, so it
                    ' reaches the caller.
                    Throw New Exception("Linq filtering exception for ManufacturerModel", ex)

                End Try

                ' CopyToDataTable raises on an empty sequence, so when nothing matches the result
                ' uses Clone instead, which gives the same columns and zero rows.
                If linqResult IsNot Nothing AndAlso
                            linqResult.Count > 0 Then
                    filteredCacheItem.MasterData = linqResult.CopyToDataTable
                Else
                    filteredCacheItem.MasterData = Me.MasterData.Clone
                End If

            Else

                ' .. return them all
                filteredCacheItem.MasterData = Me.MasterData.Copy

            End If

            Return filteredCacheItem

        End Function

    End Class

End Namespace
