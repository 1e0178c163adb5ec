' Holds the main tab name and the sign, view and export keys for the destruction certificate
' details namespace.
Namespace DestructionCertificate.Details
    Module Constants
        Public Const TAB_MAIN As String = "Main"

        ''' <summary>
        ''' This has the same value as DESTRUCTIONCERTIFICATE_SIGNBUTTON in
        ''' DestructionCertificate.List.
        ''' </summary>
        Public Const DESTRUCTIONCERTIFICATE_SIGNBUTTON As String = "DESTRUCTIONCERTIFICATE_SIGNBUTTON"
        Public Const VIEWCERTIFICATEFILEREFBUTTON As String = "VIEWCERTIFICATEFILEREFBUTTON"
        Public Const VIEWASSETFILEREFBUTTON As String = "VIEWASSETFILEREFBUTTON"
        Public Const EXPORTDESTRUCTIONCERTIFICATEBUTTON As String = "EXPORTDESTRUCTIONCERTIFICATEBUTTON"
        Public Const EXPORTASSETSDESTROYEDBUTTON As String = "EXPORTASSETSDESTROYEDBUTTON"
    End Module
End Namespace
