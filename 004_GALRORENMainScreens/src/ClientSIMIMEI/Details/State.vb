' Holds four read-only flags named for the absence of an import, of its invalid rows, of its valid
' rows, and of both valid and invalid rows. The constructor sets all four, and nothing in the
' structure changes them afterwards.
Namespace ClientSIMIMEI.Details
    Public Structure State

#Region "Properties"

        Public ReadOnly Property HasNoClientSIMIMEIImport As Boolean

        Public ReadOnly Property HasNoClientSIMIMEIImport_InvalidImport As Boolean

        Public ReadOnly Property HasNoClientSIMIMEIImport_ValidImport As Boolean

        Public ReadOnly Property HasNoValidImportOrInvalidImport As Boolean

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Arguments map by position onto the properties of the same name. Because all four are
        ''' Boolean, passing them out of order silently swaps the flags.
        ''' </summary>
        Public Sub New(HasNoClientSIMIMEIImport As Boolean, HasNoClientSIMIMEIImport_InvalidImport As Boolean, HasNoClientSIMIMEIImport_ValidImport As Boolean, HasNoValidImportOrInvalidImport As Boolean)
            Me.HasNoClientSIMIMEIImport = HasNoClientSIMIMEIImport
            Me.HasNoClientSIMIMEIImport_InvalidImport = HasNoClientSIMIMEIImport_InvalidImport
            Me.HasNoClientSIMIMEIImport_ValidImport = HasNoClientSIMIMEIImport_ValidImport
            Me.HasNoValidImportOrInvalidImport = HasNoValidImportOrInvalidImport
        End Sub

#End Region

    End Structure
End Namespace
