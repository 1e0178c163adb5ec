' Immutable snapshot of four flags saying whether there is no dispatch order import, no invalid
' rows, no valid rows, or neither. The flags are set only through the constructor.
Namespace DispatchOrderImport.Details
Public Structure State

    Public ReadOnly Property HasNoDispatchOrderImport As Boolean
    Public ReadOnly Property HasNoInvalidImport As Boolean
    Public ReadOnly Property HasNoValidImport As Boolean
    Public ReadOnly Property HasNoValidImportOrInvalidImport As Boolean


    ''' <summary>
    ''' All four arguments are positional Booleans, so swapping two still compiles.
    ''' </summary>
    Public Sub New(ByVal HasNoDispatchOrderImport As Boolean, ByVal HasNoInvalidImport As Boolean, ByVal HasNoValidImport As Boolean, ByVal HasNoValidImportOrInvalidImport As Boolean)

        Me.HasNoDispatchOrderImport = HasNoDispatchOrderImport
        Me.HasNoInvalidImport = HasNoInvalidImport
        Me.HasNoValidImport = HasNoValidImport
        Me.HasNoValidImportOrInvalidImport = HasNoValidImportOrInvalidImport

    End Sub


End Structure
End Namespace
