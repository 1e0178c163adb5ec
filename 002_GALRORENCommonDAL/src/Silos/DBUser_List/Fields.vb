' Public string fields named for the DBUser list's columns, each holding text spelled exactly like
' its own name. Code can refer to a column through a field rather than a typed literal, so a
' misspelt name fails at compile time instead of at lookup.
Namespace Silos.DBUser_List
    Public Module Fields
        ''' <summary>
        ''' These are ordinary fields, not Const, so the values live in the module at run time and
        ''' assignments from elsewhere would change what every reader sees.
        ''' </summary>
        Public DBUSERID As String = "DBUSERID"
        Public DEFAULTLOCATIONNAME As String = "DEFAULTLOCATIONNAME"
        Public DISPLAYNAME As String = "DISPLAYNAME"
        Public EMAILADDRESS As String = "EMAILADDRESS"
        Public ISAUTOCOLLAPSEFILTERPANEL As String = "ISAUTOCOLLAPSEFILTERPANEL"
        Public ISAUTOCOLLAPSELEFTMENU As String = "ISAUTOCOLLAPSELEFTMENU"
        Public ISNOTSYSTEM As String = "ISNOTSYSTEM"
        Public OFFICEPHONE As String = "OFFICEPHONE"
        Public USERINITIALS As String = "USERINITIALS"
        Public USERNAME As String = "USERNAME"
        Public USERROLEID As String = "USERROLEID"
        Public USERROLENAME As String = "USERROLENAME"
        Public ISWEBUSER As String = "ISWEBUSER"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
        Public CLIENTNAME As String = "CLIENTNAME"
        Public HASTWOFACTOR As String = "HASTWOFACTOR"
        Public ADDEDTEXT As String = "ADDEDTEXT"
        Public ISTESTSYSTEMUSER As String = "ISTESTSYSTEMUSER"
        Public HASDROPDOWN As String = "HASDROPDOWN"
        Public CANHAVEADMINPASSWORDRESET As String = "CANHAVEADMINPASSWORDRESET"
        Public ISALLLOCKED As String = "ISALLLOCKED"
        Public ISCOMPOSITEACTIVE As String = "ISCOMPOSITEACTIVE"
        Public ISNOTVERIFIED As String = "ISNOTVERIFIED"
        Public USERSTATUSNAME As String = "USERSTATUSNAME"
        ''' <summary>
        ''' The longest name; whatever consumes these strings must accept names of this length.
        ''' </summary>
        Public CANHAVETWOFACTORAUTHENTICATOREMAIL As String = "CANHAVETWOFACTORAUTHENTICATOREMAIL"
        Public LASTLOGINDATETIME As String = "LASTLOGINDATETIME"
        Public ISUSECASE4AUTHORISED As String = "ISUSECASE4AUTHORISED"
    End Module
End Namespace
