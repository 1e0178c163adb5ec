Option Explicit On
Option Strict On

Imports GALROREN.Common.DAL.Framework

Namespace Silos.PickList_Confirm
''' <summary>
''' Data Access Layer (DAL) for the process [usp_ProcessPickList_Confirm]
''' </summary>
Partial Public Class API

    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' Returns True only when exactly one entry has this ID. No match and duplicate IDs
            ' both give False.
            Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
        End Get
    End Property

End Class

End Namespace
