' Holds the main tab key and one button key prefixed with MAIN_.
Namespace StockLocation_DispatchOrderProcessing.Editor

    Module Constants

        Public Const TAB_MAIN As String = "Main"

        Public Const MAIN_ADDSTOCKLOCATIONBUTTON As String = "MAIN_ADDSTOCKLOCATIONBUTTON"

    End Module

End Namespace
