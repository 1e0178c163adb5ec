Namespace Silos.DispatchLoad_SimpleList

    ''' <summary>
    ''' Field definitions for use in this cache. 
    ''' </summary>
    ''' <remarks>Documentation Status: Not ready</remarks>
    Public Module Fields
        Public DISPATCHLOADID as String = "DISPATCHLOADID"
        Public DISPATCHLOADNOTEXT as String = "DISPATCHLOADNOTEXT"
        ''' <summary>
        ''' This must match the column name the procedure returns, because ApplyLinq filters rows on
        ''' it.
        ''' </summary>
        Public ISALLOPEN as String = "ISALLOPEN"
    End Module

End Namespace
