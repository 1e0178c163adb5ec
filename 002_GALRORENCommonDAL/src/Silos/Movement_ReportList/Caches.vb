Option Strict On
Option Explicit On
Option Infer On

Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent

Namespace Silos.Movement_ReportList

''' <summary>
''' Cache expiry
''' </summary>
Partial Public Class CacheExpiry

End Class

''' <summary>
''' Cache item
''' </summary>
Partial Public Class CacheItem
  Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region " Properties "



#End Region


End Class

End Namespace
