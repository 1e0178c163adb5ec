Namespace ServiceContract.Details

    ''' <summary>
    ''' The screen's eight tabs. BusinessLogic compares Fields.Tabs.SelectedTab with Tabs.X.ToString,
    ''' so each member name is the tab's Name as set in Fields.UI.vb (and the TAB_ constants).
    ''' </summary>
    Public Enum Tabs
        Main
        ServiceContract_CheckIn
        ServiceContractModel
        ModelGroup
        ModelGroupItem
        ServiceItem
        ServiceContractItem
        ServiceContractFile
    End Enum

End Namespace
