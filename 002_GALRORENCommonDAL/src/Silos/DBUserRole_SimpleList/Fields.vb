Namespace Silos.DBUserRole_SimpleList
    ''' <summary>
    ''' Column names of the DBUserRole_SimpleList result set; each value is spelled as its member.
    ''' </summary>
    Public Module Fields
        Public ISAUTOCOLLAPSEFILTERPANEL As String = "ISAUTOCOLLAPSEFILTERPANEL"
        Public ISAUTOCOLLAPSELEFTMENU As String = "ISAUTOCOLLAPSELEFTMENU"
        Public ISWINDOWSUSER As String = "ISWINDOWSUSER"
        Public USERROLEID As String = "USERROLEID"
    End Module
End Namespace
