Option Explicit On
Option Strict On

Imports GALROREN.Common.DAL.Framework

Namespace Silos.PickList_List
''' <summary>
''' Data Access Layer (DAL) for the view [usp_GetPickList_List]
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
