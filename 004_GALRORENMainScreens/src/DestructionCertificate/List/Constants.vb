' Holds the filter, grid tab and grid names, a sign key and a grid-row edit key for the
' destruction certificate list namespace.
Namespace DestructionCertificate.List
    Module Constants

        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_GRID As String = "Grid"

        Public Const GRID As String = "Grid"

        ''' <summary>
        ''' This has the same value as DESTRUCTIONCERTIFICATE_SIGNBUTTON in
        ''' DestructionCertificate.Details.
        ''' </summary>
        Public Const DESTRUCTIONCERTIFICATE_SIGNBUTTON As String = "DESTRUCTIONCERTIFICATE_SIGNBUTTON"
        Public Const GRID_EDITDESTRUCTIONCERTIFICATEBUTTON As String = "GRID_EDITDESTRUCTIONCERTIFICATEBUTTON"

    End Module
End Namespace
