Namespace Silos.DispatchLoadOrder

    Partial Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItemBase

        ' Primary key props
        Public Property DispatchLoadID As Int32? = Nothing
        ''' <summary>
        ''' When Nothing, Get treats this cached item as matching any requested DispatchOrderID.
        ''' </summary>
        Public Property DispatchOrderID As Int32? = Nothing


    End Class

End Namespace
