Namespace Silos.DBUser_ByUserName

    ''' <summary>
    ''' Column names in rows returned by usp_Permissions_GetDBUser_ByUserName, used as DataRow field
    ''' keys. They are assignable fields rather than constants, so a reassignment changes every
    ''' lookup that uses them.
    ''' </summary>
    Public Module Fields

        ''' <summary>
        ''' Each value spells the same text as its field name, so if a column is renamed in the
        ''' procedure's result, the string must change, not only the identifier, or lookups stop
        ''' matching.
        ''' </summary>
        Public COMPOSITEUSERNAME As String = "COMPOSITEUSERNAME"
        Public DBUSERID As String = "DBUSERID"
        Public DISPLAYNAME As String = "DISPLAYNAME"
        Public EMAILADDRESS As String = "EMAILADDRESS"
        Public ISAUTOCOLLAPSEFILTERPANEL As String = "ISAUTOCOLLAPSEFILTERPANEL"
        Public ISAUTOCOLLAPSELEFTMENU As String = "ISAUTOCOLLAPSELEFTMENU"
        Public ISSYSTEM As String = "ISSYSTEM"
        Public ISTEMPORARYPASSWORD As String = "ISTEMPORARYPASSWORD"
        Public USERNAME As String = "USERNAME"
        Public USERROLEID As String = "USERROLEID"
        Public USERROLENAME As String = "USERROLENAME"
        ''' <summary>
        ''' From here the list no longer keeps the alphabetical order used above, so check the whole
        ''' module for an existing entry before adding a column, since two fields holding the same
        ''' text would both address one column.
        ''' </summary>
        Public ISWEBUSER As String = "ISWEBUSER"
        Public ISWINDOWSUSER As String = "ISWINDOWSUSER"
        Public SESSIONTEXT As String = "SESSIONTEXT"
        Public ISVALID As String = "ISVALID"
        Public ISADMINSIGNUP As String = "ISADMINSIGNUP"
        Public CLIENTNAME As String = "CLIENTNAME"
        Public CLIENTID As String = "CLIENTID"
        Public HASCHANGELOG As String = "HASCHANGELOG"
        Public HASTWOFACTOR As String = "HASTWOFACTOR"
        Public ISWEBSERVICEUSER As String = "ISWEBSERVICEUSER"
        Public ISEMAILADDRESSCHANGED As String = "ISEMAILADDRESSCHANGED"
        Public ISNOTVERIFIED As String = "ISNOTVERIFIED"
        Public DEFAULTTWOFACTORTYPEID As String = "DEFAULTTWOFACTORTYPEID"
        Public ISTWOFACTORAUTHENTICATOREMAILSENT As String = "ISTWOFACTORAUTHENTICATOREMAILSENT"
        Public MASKEDEMAILADDRESS As String = "MASKEDEMAILADDRESS"
        ''' <summary>
        ''' Because these are module members, code that imports this namespace can use the names
        ''' unqualified, and these names can clash with same-named members of another imported
        ''' module.
        ''' </summary>
        Public ISSQLSERVER As String = "ISSQLSERVER"

    End Module

End Namespace
