' Holds eight tab names for the report text config details namespace. It has no grid or button
' keys.
Namespace Config_ReportText.Details
    Module Constants

        Public Const TAB_MAIN As String = "Main"

        Public Const TAB_DISPOSAL As String = "Disposal"

        Public Const TAB_TRIAGE As String = "Triage"

        Public Const TAB_FOREIGNASSET As String = "ForeignAsset"

        Public Const TAB_REPATRIATION As String = "Repatriation"

        Public Const TAB_DESTRUCTIONCERTIFICATE As String = "DestructionCertificate"

        Public Const TAB_INVOICEANDSTATEMENT As String = "InvoiceAndStatement"

        Public Const TAB_BYBOXERROREMAILADDRESSES As String = "ByBoxErrorEmailAddresses"
    End Module
End Namespace
