'-------------------------------------------------------------------------
' CacheExpiry.vb
'
' Usage:
'  In the DAL API for a table, add a line in ExpireProcessRelatedCache
'  for all the tables you want to invalidate when a table leaves or enters
'  the database (edited, deleted). This data is used in the fetch DAL APIs
'  to remove out of date data from the lists.
'
' DO NOT MODIFY CODE AS IT WOULD BE OVERWRITTEN BY SCHEMA GENERATION
'
'-------------------------------------------------------------------------
Namespace Silos.DBUser_TwoFactorAccessCode
Public Class CacheExpiry
    ''' <summary>
    ''' The body is empty, so calling this expires nothing. Each API still calls it after every run.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
        ' Expire any caches that are related to this table being edited not listed here are tables that dont know they exist

    End Sub
End Class
End Namespace
