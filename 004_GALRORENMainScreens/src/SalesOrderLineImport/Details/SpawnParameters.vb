' Carries the optional sales order ID handed to this screen when it is spawned, and reports
' through the ISpawnParameters interface whether any spawn value was supplied.
Imports System
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Toolkit
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Connector
Imports GALROREN.Common.DAL.Silos
Namespace SalesOrderLineImport.Details
#Region "SpawnParameters"
Public Class SpawnParameters
  Implements RalnoRo.WinForms.Interfaces.ISpawnParameters
  ''' <summary>
  ''' Both flags start False; only the SalesOrderID setter changes this one.
  ''' </summary>
  Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
  Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

  Public Property SalesOrderID As Integer?
    Set(value As Integer?)
      _SalesOrderID = value
      ' A non-null ID marks a spawn value as present; assigning Nothing later leaves the flag
      ' True.
      If Not value Is Nothing Then HasSpawnCallValue = True
    End Set
    Get
      Return _SalesOrderID
    End Get
  End Property
  Private _SalesOrderID As Integer? = Nothing

End Class

#End Region

End Namespace
