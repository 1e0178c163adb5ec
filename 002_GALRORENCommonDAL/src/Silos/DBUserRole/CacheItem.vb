' Holds a cached user-role table along with three filter values, and builds narrower cache items
' from it in memory. SQLParameters turns the current filter values into input parameters, and
' LinqParameters copies that list. ApplyLinq makes a new item that carries the caller's filters
' and this item's base settings. It then fills the new item's MasterData with only the rows of
' this item's MasterData that pass those filters.
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.DBUserRole

    Public Class CacheItem
        Inherits DAL.Framework.CacheItem

#Region " Declarations "

        ''' <summary>
        ''' When true, ApplyLinq keeps only rows whose ISNOTSYSTEM column is true. When false, it
        ''' adds no condition.
        ''' </summary>
        Public Property IsNotSystem As Boolean

        ''' <summary>
        ''' Nothing means no role filter: it is sent as the parameter value, and in ApplyLinq it
        ''' lets every row through.
        ''' </summary>
        Public Property UserRoleID As Integer?

        Public Property IsNotAdmin As Boolean

#End Region

#Region " Properties "

        ''' <summary>
        ''' Builds a new list from the current property values on each read, so a change to a filter
        ''' shows up in the next read.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("IsNotSystem", SqlDbType.Bit, ParameterDirection.Input, Me.IsNotSystem),
                    ParameterHelper.CreateParameter("UserRoleID", SqlDbType.Int, ParameterDirection.Input, Me.UserRoleID),
                    ParameterHelper.CreateParameter("IsNotAdmin", SqlDbType.Bit, ParameterDirection.Input, Me.IsNotAdmin)
                }
            End Get
        End Property

        ''' <summary>
        ''' Holds the same three parameters as SQLParameters in a separate list. ApplyLinq only
        ''' checks that this list is non-empty.
        ''' </summary>
        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim Params As New List(Of SqlParameter)
                Params.AddRange(SQLParameters)
                Return Params
            End Get
        End Property

#End Region

#Region " Methods "

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(IsNotSystem As Boolean, UserRoleID As Integer?, IsNotAdmin As Boolean)
            Me.IsNotSystem = IsNotSystem
            Me.UserRoleID = UserRoleID
            Me.IsNotAdmin = IsNotAdmin
        End Sub

        ''' <summary>
        ''' Returns a new item and leaves this one unchanged. The arguments, not this item's own
        ''' filter values, decide which rows are kept, and this item's MasterData must be set.
        ''' </summary>
        Public Function ApplyLinq(IsNotSystem As Boolean, UserRoleID As Integer?, IsNotAdmin As Boolean) As CacheItem
            Dim CacheItemInstance As New CacheItem(Me.IsNotSystem, Me.UserRoleID, Me.IsNotAdmin)

            ' Clone filtering parameters
            CacheItemInstance.IsNotSystem = IsNotSystem
            CacheItemInstance.UserRoleID = UserRoleID
            CacheItemInstance.IsNotAdmin = IsNotAdmin

            ' Base Properties
            CacheItemInstance.CacheItemID = Me.CacheItemID
            CacheItemInstance.CacheExpiryMins = Me.CacheExpiryMins
            CacheItemInstance.ExpiryDateTime = Me.ExpiryDateTime
            CacheItemInstance.ProcName = Me.ProcName
            CacheItemInstance.RootName = Me.RootName
            CacheItemInstance.RootDisplayName = Me.RootDisplayName
            CacheItemInstance.IsMaxRows = Me.IsMaxRows

            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
                ' Filter rows based on supplied Linq parameters
                Dim filteredRows As IEnumerable(Of DataRow)
                ' ToList forces the query to run inside the Try. Example: IsNotSystem True,
                ' UserRoleID 7 and IsNotAdmin False keep only rows with ISNOTSYSTEM true and
                ' USERROLEID 7, whatever ISNOTADMIN holds. A DBNull in a Boolean column being
                ' tested makes Field(Of Boolean) throw, and that error is rewrapped below.
                Try
                    filteredRows = (From row In Me.MasterData
                                   Where (Not CacheItemInstance.IsNotSystem OrElse (CacheItemInstance.IsNotSystem AndAlso row.Field(Of Boolean)(Fields.ISNOTSYSTEM))) _
                                   AndAlso (If(CacheItemInstance.UserRoleID IsNot Nothing, If(CacheItemInstance.UserRoleID Is Nothing, False, row.Field(Of Integer?)(Fields.USERROLEID) = CacheItemInstance.UserRoleID), True)) _
                                   AndAlso (Not CacheItemInstance.IsNotAdmin OrElse (CacheItemInstance.IsNotAdmin AndAlso row.Field(Of Boolean)(Fields.ISNOTADMIN)))
                                   Select row).ToList()
                Catch Ex As Exception
                    Throw New Exception("Linq filtering exception for DBUserRole", Ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so when nothing matches, an empty
                ' table with the same columns is used instead.
                If filteredRows IsNot Nothing AndAlso filteredRows.Count > 0 Then
                    CacheItemInstance.MasterData = filteredRows.CopyToDataTable
                Else
                    CacheItemInstance.MasterData = Me.MasterData.Clone
                End If
            Else
                ' Make a copy of the master list to be used for processing
                CacheItemInstance.MasterData = Me.MasterData.Copy
            End If

            Return CacheItemInstance

        End Function

#End Region

    End Class

End Namespace
