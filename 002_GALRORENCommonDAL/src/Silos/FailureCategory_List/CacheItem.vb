''' <summary>
''' ID: 17078
''' </summary>
Namespace Silos.FailureCategory_List
Partial Public Class CacheItem
    Inherits Framework.CacheItem

    ''' <summary>
    ''' API.Get treats an entry cached with this unset as covering every category ID.
    ''' </summary>
    Public Property FailureCategoryID As Integer?
    ''' <summary>
    ''' A plain Boolean, so it always has a value. In API.Get, a cached False matches any requested
    ''' value.
    ''' </summary>
    Public Property IsActive As Boolean
    ''' <summary>
    ''' In API.Get, an entry cached with this unset covers every item type.
    ''' </summary>
    Public Property ServiceItemTypeID As Integer?
    ''' <summary>
    ''' API.Get compares this for equality even against complete entries.
    ''' </summary>
    Public Property DBSearchText As String

#Region " SQL Parameters "
    ''' <summary>
    ''' Each read builds four input parameters in a fixed order. IsActive is always sent as a bit
    ''' value.
    ''' </summary>
    Public Overloads ReadOnly Property SQLParameters As System.Collections.Generic.List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Dim params As New System.Collections.Generic.List(Of Microsoft.Data.SqlClient.SqlParameter)
            params.Add(Helpers.ParameterHelper.CreateParameter("FailureCategoryID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, FailureCategoryID))
            params.Add(Helpers.ParameterHelper.CreateParameter("IsActive", System.Data.SqlDbType.Bit, System.Data.ParameterDirection.Input, IsActive))
            params.Add(Helpers.ParameterHelper.CreateParameter("ServiceItemTypeID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, ServiceItemTypeID))
            params.Add(Helpers.ParameterHelper.CreateParameter("DBSearchText", System.Data.SqlDbType.VarChar, System.Data.ParameterDirection.Input, DBSearchText))
            Return params
        End Get
    End Property

    ''' <summary>
    ''' Holds the same four parameters as SQLParameters.
    ''' </summary>
    Public Overloads ReadOnly Property LinqParameters As System.Collections.Generic.List(Of Microsoft.Data.SqlClient.SqlParameter)
        Get
            Dim params As New System.Collections.Generic.List(Of Microsoft.Data.SqlClient.SqlParameter)
            params.AddRange(Me.SQLParameters)
            Return params
        End Get
    End Property
#End Region

    Public Sub New()
        ' Specify no parameters
    End Sub

    ''' <summary>
    ''' API.Get builds each request key through this constructor.
    ''' </summary>
    Public Sub New([FailureCategoryID] As Integer?, [IsActive] As Boolean, [ServiceItemTypeID] As Integer?, [DBSearchText] As String)
        Me.FailureCategoryID = [FailureCategoryID]
        Me.IsActive = [IsActive]
        Me.ServiceItemTypeID = [ServiceItemTypeID]
        Me.DBSearchText = [DBSearchText]
    End Sub
End Class
End Namespace
