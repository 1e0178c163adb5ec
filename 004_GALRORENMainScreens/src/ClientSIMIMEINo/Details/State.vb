' Immutable value holding three flags about client selection and import presence; the constructor
' copies each argument into its matching read-only property.
Namespace ClientSIMIMEINo.Details
Public Structure State
    Public ReadOnly Property HasClientSIMIMEIImport As Boolean
    Public ReadOnly Property HasNoClientID As Boolean
    Public ReadOnly Property HasNoClientSIMIMEIImport As Boolean

    Public Sub New(HasClientSIMIMEIImport As Boolean, HasNoClientID As Boolean, HasNoClientSIMIMEIImport As Boolean)
        _HasClientSIMIMEIImport = HasClientSIMIMEIImport
        _HasNoClientID = HasNoClientID
        _HasNoClientSIMIMEIImport = HasNoClientSIMIMEIImport
    End Sub
End Structure
End Namespace
