Imports Microsoft.Data
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework

Namespace Silos.ServiceContractAssignment

   ''' <summary>
   ''' Cache entry for one assignment read, keyed by ServiceContractAssignmentID.
   ''' </summary>
   Partial Public Class CacheItem
      Inherits Framework.CacheItem

      ''' <summary>
      ''' Set only in the constructor, so an entry's key never changes after creation.
      ''' </summary>
      Public Overloads ReadOnly Property ServiceContractAssignmentID As Integer?

      ''' <summary>
      ''' Template configuration of Parameters for the Sql to execute against the database
      ''' </summary>
      ''' <returns></returns>
      Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
         Get
            ' A new list on each call, so adding to it never changes the item.
            Dim lParams As New List(Of SqlClient.SqlParameter)
            lParams.Add(ParameterHelper.CreateParameter("ServiceContractAssignmentID", SqlDbType.Int, ParameterDirection.Input, ServiceContractAssignmentID))
            Return lParams
         End Get
      End Property

      ''' <summary>
      ''' Template configuration of passing a list of Parameters for a LINQ Query
      ''' </summary>
      ''' <returns></returns>
      Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
         Get
            Dim lParams As New List(Of SqlClient.SqlParameter)
            lParams.AddRange(SQLParameters)
            Return lParams
         End Get
      End Property

      ''' <summary>
      ''' Initialise the Lookup Cache
      ''' </summary>
      ''' <remarks></remarks>
      Public Sub New(Optional ServiceContractAssignmentID As Integer? = Nothing)
         Me.ServiceContractAssignmentID = ServiceContractAssignmentID
      End Sub


    ' <summary>
    ' Cache entry for a single assignment ID, which is the only parameter sent to the procedure.
    ' </summary>




        Public Sub New()
            MyBase.New()
        End Sub


   End Class
End Namespace
