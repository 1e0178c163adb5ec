' Holds the filter key and database parameters for one cached AssetPreCheckIn_List result, on top
' of the shared Framework.CacheItem state. The single ConsignmentClientID key is turned into a
' procedure parameter whenever SQLParameters is read.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers

Imports Microsoft.Data.SqlClient

Imports N = System.Net
Imports S = System
Imports SS = System.Security
Imports SM = System.ComponentModel
Imports SD = System.Drawing
Imports SDD = System.Data
Imports SDC = System.Data.Common

Namespace Silos.AssetPreCheckIn_List
Public Class CacheItem
  Inherits Framework.CacheItem

  ''' <summary>
  ''' Nothing is passed through to the parameter value unchanged.
  ''' </summary>
  Public Property ConsignmentClientID As Integer?

  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      ' A fresh list with one Int input parameter is built on every read, so callers may add to it
      ' without changing later reads.
      Return New List(Of SqlParameter) From {
        ParameterHelper.CreateParameter("ConsignmentClientID", SDD.SqlDbType.Int, SDD.ParameterDirection.Input, ConsignmentClientID)
      }
    End Get
  End Property

  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      ' Copies the SQL parameter list into a new list.
      Dim buffer As New List(Of SqlParameter)
      buffer.AddRange(SQLParameters)
      Return buffer
    End Get
  End Property

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(ConsignmentClientID As Integer?)
    MyBase.New()
    Me.ConsignmentClientID = ConsignmentClientID
  End Sub

End Class
End Namespace
