' Declares filter, tab and grid keys and a single export button key for a list screen.
Namespace AssetServiceItem_CodeAndFailure.List

Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"

    Public Const EXPORTASSETSERVICEITEM_CODEANDFAILUREBUTTON As String = "EXPORTASSETSERVICEITEM_CODEANDFAILUREBUTTON"

End Module

End Namespace
