' Gives the column names of traffic-light rows as strings, each equal to its own member name. Code
' reads DataRow fields by these names, for example ApplyLinq filters on TRAFFICLIGHTID. A value
' must match the column name the procedure returns, or field access fails at run time. The
' IS-prefixed names come one per colour, alongside the name and hex colour columns.
Namespace Silos.TrafficLight


Public Module Fields
    Public ADMINNAME As String = "ADMINNAME"
    Public BACKCOLORHEX As String = "BACKCOLORHEX"
    Public FORECOLORHEX As String = "FORECOLORHEX"
    Public ISAMBER As String = "ISAMBER"
    Public ISBLACK As String = "ISBLACK"
    Public ISBLUE As String = "ISBLUE"
    Public ISBROWN As String = "ISBROWN"
    Public ISCYAN As String = "ISCYAN"
    Public ISDARKBLUE As String = "ISDARKBLUE"
    Public ISDARKGREY As String = "ISDARKGREY"
    Public ISGREEN As String = "ISGREEN"
    Public ISGREY As String = "ISGREY"
    Public ISGREYEDOUT As String = "ISGREYEDOUT"
    Public ISLIGHTPURPLE As String = "ISLIGHTPURPLE"
    Public ISPURPLE As String = "ISPURPLE"
    Public ISRED As String = "ISRED"
    Public ISWHITE As String = "ISWHITE"
    Public ISYELLOW As String = "ISYELLOW"
    ''' <summary>
    ''' This is the column ApplyLinq compares against the requested TrafficLightID.
    ''' </summary>
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public TRAFFICLIGHTNAME As String = "TRAFFICLIGHTNAME"
    Public ISDARKBROWN As String = "ISDARKBROWN"
    Public ISDARKGREEN As String = "ISDARKGREEN"
    Public ISDARKPURPLE As String = "ISDARKPURPLE"
    Public ISLIGHTBLUE As String = "ISLIGHTBLUE"
    Public ISLIGHTBROWN As String = "ISLIGHTBROWN"
    Public ISLIGHTCYAN As String = "ISLIGHTCYAN"
    Public ISLIGHTGREEN As String = "ISLIGHTGREEN"
    ''' <summary>
    ''' Kept exactly as the column is spelled, separate from ISTURQUOISE below.
    ''' </summary>
    Public ISLIGHTTURQOUISE As String = "ISLIGHTTURQOUISE"
    Public ISMAGENTA As String = "ISMAGENTA"
    Public ISORANGE As String = "ISORANGE"
    Public ISPALEBLUE As String = "ISPALEBLUE"
    Public ISPINK As String = "ISPINK"
    Public ISROYALBLUE As String = "ISROYALBLUE"
    Public ISSALMON As String = "ISSALMON"
    Public ISTEAL As String = "ISTEAL"
    Public ISTURQUOISE As String = "ISTURQUOISE"
End Module


End Namespace
