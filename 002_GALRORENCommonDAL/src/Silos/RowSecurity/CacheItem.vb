Imports GALROREN.Common.DAL.Helpers

Namespace Silos.RowSecurity
    Public Class CacheItem
        Inherits Framework.CacheItem

#Region "EDMFields"

        ''' <summary>EDM Field Name "ClientID".</summary>
        Private _ClientID As Integer?

        ''' <summary>EDM Field Name "ClientID".</summary>
        Public Property ClientID() As Integer?
            Get
                Return _ClientID
            End Get
            Set(value As Integer?)
                _ClientID = value
            End Set
        End Property

        ''' <summary>EDM Field Name "DBUserID".</summary>
        Private _DBUserID As Integer?

        ''' <summary>EDM Field Name "DBUserID".</summary>
        Public Property DBUserID() As Integer?
            Get
                Return _DBUserID
            End Get
            Set(value As Integer?)
                _DBUserID = value
            End Set
        End Property

        ''' <summary>EDM Field Name "IsFullAccess".</summary>
        Private _IsFullAccess As Boolean

        ''' <summary>EDM Field Name "IsFullAccess". Not Nullable.</summary>
        Public Property IsFullAccess() As Boolean
            Get
                Return _IsFullAccess
            End Get
            Set(value As Boolean)
                _IsFullAccess = value
            End Set
        End Property

        ''' <summary>EDM Field Name "IsNotAccessDenied".</summary>
        Private _IsNotAccessDenied As Boolean

        ''' <summary>EDM Field Name "IsNotAccessDenied". Not Nullable.</summary>
        Public Property IsNotAccessDenied() As Boolean
            Get
                Return _IsNotAccessDenied
            End Get
            Set(value As Boolean)
                _IsNotAccessDenied = value
            End Set
        End Property
#End Region
#Region "SQL Related"

        ''' <summary>Returns a list of SQL Parameters to be passed to the SQL Proc.</summary>
        Public ReadOnly Property SQLParameters() As List(Of Microsoft.Data.SqlClient.SqlParameter)
            Get
                Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From {
                    ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID),
                    ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, DBUserID),
                    ParameterHelper.CreateParameter("IsFullAccess", SqlDbType.Bit, ParameterDirection.Input, IsFullAccess),
                    ParameterHelper.CreateParameter("IsNotAccessDenied", SqlDbType.Bit, ParameterDirection.Input, IsNotAccessDenied)
                }
            End Get
        End Property

#End Region

#Region "Linq Related"
        ''' <summary>Returns a list of Linq Procedure Parameters used for caching.</summary>
        Public ReadOnly Property LinqParameters() As List(Of Microsoft.Data.SqlClient.SqlParameter)
            Get
                Dim parameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)
                parameters.AddRange(SQLParameters)

                Return parameters
            End Get
        End Property
#End Region

#Region "Methods"
        ''' <summary>The constructor method to intialise the cache item.</summary>
        Public Sub New()

        End Sub

        ''' <summary>The secondary constructor method to intialise the cache.</summary>
        Public Sub New(ClientID As Integer?, DBUserID As Integer?,
                       IsFullAccess As Boolean, IsNotAccessDenied As Boolean)
            Me.ClientID = ClientID
            Me.DBUserID = DBUserID
            Me.IsFullAccess = IsFullAccess
            Me.IsNotAccessDenied = IsNotAccessDenied
        End Sub

        ''' <summary>Applies the Linq for proc parameters on the cache.</summary>
        ''' <returns>The Linq filtered cache item.</returns>
        Public Function ApplyLinq(ClientID As Integer?,
                                  IsFullAccess As Boolean, IsNotAccessDenied As Boolean) As CacheItem
            'Build a new cache item
            Dim newItem As New CacheItem(Me.ClientID, DBUserID, Me.IsFullAccess, Me.IsNotAccessDenied)

            'Apply the linq for each defined linq parameter.
            newItem.ClientID = ClientID
            newItem.IsFullAccess = IsFullAccess
            newItem.IsNotAccessDenied = IsNotAccessDenied
            'Copy across item properties
            newItem.CacheItemID = CacheItemID
            newItem.CacheExpiryMins = CacheExpiryMins
            newItem.ExpiryDateTime = ExpiryDateTime
            newItem.ProcName = ProcName
            newItem.RootName = RootName
            newItem.RootDisplayName = RootDisplayName
            newItem.IsMaxRows = IsMaxRows

            'Copy the item with the applied filters
            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

                'Return a filtered copy of the original cache item
                Dim result As IEnumerable(Of DataRow)

                Try
                    'Perform the Linq expansion to filter the results based on the provided parameters.
                    result = (From row In MasterData
                         Where (newItem.ClientID Is Nothing OrElse (newItem.ClientID IsNot Nothing AndAlso
                         row.Field(Of Integer?)(Fields.CLIENTID) = newItem.ClientID)) AndAlso
                         (Not newItem.IsFullAccess OrElse (newItem.IsFullAccess AndAlso
                         row.Field(Of Boolean)(Fields.ISFULLACCESS))) AndAlso
                         (Not newItem.IsNotAccessDenied OrElse (newItem.IsNotAccessDenied AndAlso
                         row.Field(Of Boolean)(Fields.ISNOTACCESSDENIED)))
                         Select row).ToList()
                Catch ex As System.Exception
                    Throw New Exception("Linq filtering exception for RowSecurity", ex)
                End Try

                'Only replace the master data where there is a valid result set.
                If result IsNot Nothing AndAlso result.Count > 0 Then
                    newItem.MasterData = result.CopyToDataTable()
                Else
                    newItem.MasterData = MasterData.Clone
                End If
            Else
                'No parameters passed through so simply copy the cache
                newItem.MasterData = MasterData.Copy
            End If

            Return newItem
        End Function

#End Region

    End Class

End Namespace
