Imports GALROREN.Common.DAL.Silos.ReturnReason
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.ReturnReason
Partial Public Class CacheItem : Inherits Framework.CacheItem

#Region "Parameters"

  ''' <summary>
  ''' Always empty, so usp_GetReturnReason runs without parameters and IsActive is never sent to the
  ''' database.
  ''' </summary>
  ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Dim output As List(Of SqlParameter) = New List(Of SqlParameter)

      Return output

    End Get
  End Property

  ''' <summary>
  ''' A new copy of SQLParameters with IsActive on each call, so changing one list leaves the other
  ''' untouched; IsActive is applied by ApplyLinq.
  ''' </summary>
  ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get

      Dim output As New List(Of SqlParameter)
      output.AddRange(SQLParameters)
      output.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))

      Return output

    End Get
  End Property

#End Region



#Region "EDMFields"

        ''' <summary>EDM Field Name "IsActive".</summary>
        Private _IsActive As Boolean

        ''' <summary>EDM Field Name "IsActive". Not Nullable.</summary>
        Public Property IsActive() As Boolean
            Get
                Return _IsActive
            End Get
            Set(value As Boolean)
                _IsActive = value
            End Set
        End Property
#End Region

#Region "SQL Related"


#End Region

#Region "Linq Related"
#End Region

#Region "Methods"
        ''' <summary>The constructor method to intialise the cache item.</summary>
        Public Sub New()

        End Sub

        Public Sub New(IsActive As Boolean)
            Me.IsActive = IsActive
        End Sub

        ''' <summary>Applies the Linq for proc parameters on the cache.</summary>
        ''' <returns>The Linq filtered cache item.</returns>
        Public Function ApplyLinq(IsActive As Boolean) As CacheItem
            'Build a new cache item
            Dim newItem As New CacheItem(Me.IsActive)

            'Apply the linq for each defined linq parameter.
            newItem.IsActive = IsActive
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
                         Where
                         Not newItem.IsActive OrElse (newItem.IsActive AndAlso
                         row.Field(Of Boolean)(Fields.ISACTIVE))
                         Select row).ToList()
                Catch ex As System.Exception
                    Throw New Exception("Linq filtering exception for ReturnReason", ex)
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
