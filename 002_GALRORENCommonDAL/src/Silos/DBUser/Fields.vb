' Exposes the DBUser field names as module-level strings, each spelled exactly as its member name,
' so other code can refer to a field without retyping the literal.
Namespace Silos.DBUser
Public Module Fields

    ''' <summary>
    ''' Because Fields is a Module, these members can be used without the Fields qualifier wherever
    ''' Silos.DBUser is imported. They are Public variables rather than Const, so an assignment
    ''' anywhere changes the name every caller sees.
    ''' </summary>
    Public DBUSERID As String = "DBUSERID"
    Public DISPLAYNAME As String = "DISPLAYNAME"
    Public EMAILADDRESS As String = "EMAILADDRESS"
    Public ISACTIVE As String = "ISACTIVE"
    Public OFFICEPHONE As String = "OFFICEPHONE"
    Public TEMPORARYPASSWORD As String = "TEMPORARYPASSWORD"
    Public USERINITIALS As String = "USERINITIALS"
    Public USERNAME As String = "USERNAME"
    Public USERROLEID As String = "USERROLEID"
    Public ISAUTOCOLLAPSEFILTERPANEL As String = "ISAUTOCOLLAPSEFILTERPANEL"
    Public ISAUTOCOLLAPSELEFTMENU As String = "ISAUTOCOLLAPSELEFTMENU"
    Public DEFAULTLOCATIONID As String = "DEFAULTLOCATIONID"
    Public ISWEBUSER As String = "ISWEBUSER"
    Public COMPOSITEUSERNAME As String = "COMPOSITEUSERNAME"
    Public CLIENTID As String = "CLIENTID"
    Public ISWINDOWSUSER As String = "ISWINDOWSUSER"
    Public HASCHANGELOG As String = "HASCHANGELOG"
    Public TWOFACTORSECRETKEY As String = "TWOFACTORSECRETKEY"
    Public HASTWOFACTOR As String = "HASTWOFACTOR"
    Public SIGNATUREIMAGE As String = "SIGNATUREIMAGE"
    Public ISSINGLESIGNON As String = "ISSINGLESIGNON"
    Public ISSTATEMENTLIMITEXCEEDEDRECIPIENT As String = "ISSTATEMENTLIMITEXCEEDEDRECIPIENT"
    Public TWOFACTORACCESSCODE As String = "TWOFACTORACCESSCODE"
    Public ISUSECASE4AUTHORISED As String = "ISUSECASE4AUTHORISED"

End Module
End Namespace
