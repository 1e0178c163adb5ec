Option Explicit On
Option Strict On

Namespace Silos.PickList_List
''' <summary>
''' Data Access Layer (DAL) for the expiry of master data related to the view [usp_GetPickList_List]
''' NOTE:
''' 1. It is strongly recommended to override this class definition in the application layer for more specific control of cache expiry.
''' 2. To avoid breaking changes when regenerating code, do not change this file. Rather, create new file(s) and override instead.
''' </summary>
Public Class CacheExpiry

End Class

End Namespace
