' Serves error-log queries from a cached result table and filters it in memory, so a narrower
' query does not need another database round trip. CacheItem holds the query inputs, turns them
' into stored-procedure parameters through SQLParameters, and keeps the fetched rows in the
' inherited MasterData. ApplyLinq builds a new CacheItem from an existing one: it keeps the date
' range and search text, takes new values for the eight filter fields, and fills its MasterData
' with the matching rows of the source table. The Fields module supplies the column names that
' those row lookups use.
Option Explicit On
Option Strict On
Imports GALROREN.Common.Constants.Enums
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.ErrorLog

    ''' <summary>
    ''' Query inputs for one cached error-log result set; a Nothing value, or False for IsError,
    ''' means that input does not restrict the rows.
    ''' </summary>
    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

        ' Properties
        Public Property DateFrom() As Nullable(Of Date)
        Public Property DateTo() As Nullable(Of Date)
        Public Property DBSearchText() As String
        Public Property ErrorLogID() As Nullable(Of Integer)
        Public Property ErrorNo() As Nullable(Of Integer)
        Public Property ErrorTypeID() As Nullable(Of Integer)
        Public Property IsError() As Boolean
        Public Property MajorVersion() As Nullable(Of Integer)
        Public Property MinorVersion() As Nullable(Of Integer)
        Public Property UserName() As String
        Public Property WebUserName() As String

        ''' <summary>
        ''' Builds a new list on every read: eleven Input parameters, one for each property, in
        ''' alphabetical order. DateFrom and DateTo are sent as SqlDbType.Date, so only the date
        ''' part is typed.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Return New List(Of SqlClient.SqlParameter) From {
                ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, DateFrom),
                ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, DateTo),
                ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText),
                ParameterHelper.CreateParameter("ErrorLogID", SqlDbType.Int, ParameterDirection.Input, ErrorLogID),
                ParameterHelper.CreateParameter("ErrorNo", SqlDbType.Int, ParameterDirection.Input, ErrorNo),
                ParameterHelper.CreateParameter("ErrorTypeID", SqlDbType.Int, ParameterDirection.Input, ErrorTypeID),
                ParameterHelper.CreateParameter("IsError", SqlDbType.Bit, ParameterDirection.Input, IsError),
                ParameterHelper.CreateParameter("MajorVersion", SqlDbType.Int, ParameterDirection.Input, MajorVersion),
                ParameterHelper.CreateParameter("MinorVersion", SqlDbType.Int, ParameterDirection.Input, MinorVersion),
                ParameterHelper.CreateParameter("UserName", SqlDbType.VarChar, ParameterDirection.Input, UserName),
                ParameterHelper.CreateParameter("WebUserName", SqlDbType.VarChar, ParameterDirection.Input, WebUserName)}
            End Get
        End Property

        ''' <summary>
        ''' Returns a separate list that holds the same parameters as SQLParameters; ApplyLinq only
        ''' checks that this list is non-empty before it filters.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim _LinqParameters As New List(Of SqlClient.SqlParameter)
                _LinqParameters.AddRange(SQLParameters)

                Return _LinqParameters
            End Get
        End Property

        ' Standard constructor method - defaults all parameters to NULL.
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Sets every query input at once; IsError is a plain Boolean here, so it can never be
        ''' Nothing.
        ''' </summary>
        Public Sub New(ByVal DateFrom As Nullable(Of Date), ByVal DateTo As Nullable(Of Date), ByVal DBSearchText As String,
        ByVal ErrorLogID As Nullable(Of Integer), ByVal ErrorNo As Nullable(Of Integer), ByVal ErrorTypeID As Nullable(Of Integer),
        IsError As Boolean, ByVal MajorVersion As Nullable(Of Integer), ByVal MinorVersion As Nullable(Of Integer),
        ByVal UserName As String, ByVal WebUserName As String)

            Me.DateFrom = DateFrom
            Me.DateTo = DateTo
            Me.DBSearchText = DBSearchText

            Me.ErrorLogID = ErrorLogID
            Me.ErrorNo = ErrorNo
            Me.ErrorTypeID = ErrorTypeID
            Me.IsError = IsError
            Me.MajorVersion = MajorVersion
            Me.MinorVersion = MinorVersion
            Me.UserName = UserName
            Me.WebUserName = WebUserName

        End Sub

        ' This method accepts only the filterable parameters and implements logic to: 
        ' 1. Filter the master data. 
        ' 2. Copy the master data.
        ' 3. Return an instance of the class constructor with the filtered data.
        Public Function ApplyLinq(
        ByVal ErrorLogID As Nullable(Of Integer), ByVal ErrorNo As Nullable(Of Integer), ByVal ErrorTypeID As Nullable(Of Integer),
        IsError As Boolean, ByVal MajorVersion As Nullable(Of Integer), ByVal MinorVersion As Nullable(Of Integer),
        ByVal UserName As String, ByVal WebUserName As String) As CacheItem

            ' Seeded from this item so that DateFrom, DateTo and DBSearchText, which ApplyLinq
            ' cannot change, carry over; the With block then replaces the eight filterable values
            ' with the arguments.
            Dim LinqCacheItem As New CacheItem(DateFrom, DateTo, DBSearchText, Me.ErrorLogID, Me.ErrorNo, Me.ErrorTypeID, Me.IsError, Me.MajorVersion, Me.MinorVersion,
             Me.UserName, Me.WebUserName)

            With LinqCacheItem
                .ErrorLogID = ErrorLogID
                .ErrorNo = ErrorNo
                .ErrorTypeID = ErrorTypeID
                .IsError = IsError
                .MajorVersion = MajorVersion
                .MinorVersion = MinorVersion
                .UserName = UserName
                .WebUserName = WebUserName

                ' Copies the base-class bookkeeping so the filtered item reports the same cache
                ' ID, expiry, proc and root names as its source.
                .CacheItemID = Me.CacheItemID
                .CacheExpiryMins = Me.CacheExpiryMins
                .ExpiryDateTime = Me.ExpiryDateTime
                .ProcName = Me.ProcName
                .RootName = Me.RootName
                .RootDisplayName = Me.RootDisplayName
                .IsMaxRows = Me.IsMaxRows
            End With

            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

                Dim dr As IEnumerable(Of DataRow)

                Try
                    ' Each clause passes when its filter is unset. For example, ErrorNo = 5 with
                    ' every other filter Nothing and IsError False keeps only rows whose ERRORNO
                    ' is 5. A row whose column is null gives a null comparison, which the Where
                    ' treats as no match. IsError = False applies no filter on that column at all,
                    ' so it cannot select non-error rows. The name comparisons ignore case by
                    ' calling ToUpper on both sides, so "admin" matches "ADMIN". A null name
                    ' column is read as "", so it only matches an empty filter string.
                    dr = (From row In MasterData
                        Where _
                         (LinqCacheItem.ErrorLogID Is Nothing OrElse row.Field(Of Nullable(Of Integer))(Fields.ERRORLOGID) = LinqCacheItem.ErrorLogID) _
                    AndAlso (LinqCacheItem.ErrorNo Is Nothing OrElse row.Field(Of Nullable(Of Integer))(Fields.ERRORNO) = LinqCacheItem.ErrorNo) _
                    AndAlso (LinqCacheItem.ErrorTypeID Is Nothing OrElse row.Field(Of Nullable(Of Integer))(Fields.ERRORTYPEID) = LinqCacheItem.ErrorTypeID) _
                    AndAlso (Not LinqCacheItem.IsError OrElse row.Field(Of Boolean)(Fields.ISERROR) = LinqCacheItem.IsError) _
                    AndAlso (LinqCacheItem.MajorVersion Is Nothing OrElse row.Field(Of Nullable(Of Integer))(Fields.MAJORVERSION) = LinqCacheItem.MajorVersion) _
                    AndAlso (LinqCacheItem.MinorVersion Is Nothing OrElse row.Field(Of Nullable(Of Integer))(Fields.MINORVERSION) = LinqCacheItem.MinorVersion) _
                    AndAlso (LinqCacheItem.UserName Is Nothing OrElse If(row.Field(Of String)(Fields.USERNAME), "").ToUpper = LinqCacheItem.UserName.ToUpper) _
                    AndAlso (LinqCacheItem.WebUserName Is Nothing OrElse If(row.Field(Of String)(Fields.WEBUSERNAME), "").ToUpper = LinqCacheItem.WebUserName.ToUpper)
                     Select row).ToList()
                Catch ex As Exception
                    ' The original exception is kept as the inner exception. ToList runs the
                    ' query in the Try, so errors raised while rows are read are wrapped here,
                    ' not at the count below.
                    Throw New Exception("Linq filtering exception for ErrorLog", ex)
                End Try

                ' The query has already run once; Count and CopyToDataTable read the list.
                ' CopyToDataTable throws on an empty sequence, so that case is handled separately
                ' below.
                If dr IsNot Nothing AndAlso dr.Count > 0 Then
                    ' Makes a new table that holds only the matched rows, so the source item's
                    ' MasterData is left unchanged.
                    LinqCacheItem.MasterData = dr.CopyToDataTable
                Else
                    ' Clone copies the schema without any rows, so an empty result still has the
                    ' columns that callers read.
                    LinqCacheItem.MasterData = MasterData.Clone
                End If
            Else
                ' Copy duplicates both schema and rows, so the new item never shares its table
                ' with this one.
                LinqCacheItem.MasterData = MasterData.Copy
            End If

            ' The returned item is independent: changing its MasterData does not affect this
            ' item's cached table.
            Return LinqCacheItem

        End Function

    End Class

    ''' <summary>
    ''' Column names used as keys into MasterData rows; ApplyLinq reads the ERRORLOGID, ERRORNO,
    ''' ERRORTYPEID, ISERROR, MAJORVERSION, MINORVERSION, USERNAME and WEBUSERNAME entries.
    ''' </summary>
    Public Module Fields
        Public ERRORDATETIME As String = "ERRORDATETIME"
        Public ERRORLOGID As String = "ERRORLOGID"
        Public ERRORNO As String = "ERRORNO"
        Public ERRORTEXT As String = "ERRORTEXT"
        Public ERRORTYPEID As String = "ERRORTYPEID"
        Public ERRORTYPENAME As String = "ERRORTYPENAME"
        Public EVENTNAME As String = "EVENTNAME"
        Public EXECUTIONTIME As String = "EXECUTIONTIME"
        Public FULLUSERNAME As String = "FULLUSERNAME"
        Public FULLVERSIONNO As String = "FULLVERSIONNO"
        Public ISERROR As String = "ISERROR"
        Public MAJORVERSION As String = "MAJORVERSION"
        Public MINORVERSION As String = "MINORVERSION"
        Public PARAMETERTEXT As String = "PARAMETERTEXT"
        Public SHORTERRORTEXT As String = "SHORTERRORTEXT"
        Public USERNAME As String = "USERNAME"
        Public WEBUSERNAME As String = "WEBUSERNAME"
    End Module

End Namespace
