' Column names for the event-status result set; ApplyLinq filters on EVENTSTATUSID and
' ISNOTALLPENDING.
#Region "Imports"



#End Region

Namespace Silos.EventStatus

    Public Module Fields

        Public ADMINNAME As String = "ADMINNAME"
        Public EVENTSTATUSID As String = "EVENTSTATUSID"
        Public EVENTSTATUSNAME As String = "EVENTSTATUSNAME"
        Public ISALLNOTCOMPLETED As String = "ISALLNOTCOMPLETED"
        Public ISALLPENDING As String = "ISALLPENDING"
        Public ISNOTCOMPOSITE As String = "ISNOTCOMPOSITE"
        Public SORTORDER As String = "SORTORDER"

        ''' <summary>
        ''' Read as a Boolean by the local filter.
        ''' </summary>
        Public ISNOTALLPENDING As String = "ISNOTALLPENDING"

    End Module

End Namespace
