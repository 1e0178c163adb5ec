Namespace SalesOrderLine_RepatSummary.List

    ''' <summary>
    ''' Wires the repat assets list's controls to its BusinessLogic handlers, once, from the
    ''' constructor. Written after Title.List.
    ''' </summary>
    Public Class Controller

        ''' <summary>
        ''' Each construction adds these handlers again without removing earlier ones, so a second
        ''' Controller on the same Configuration makes every handler run twice per event. Fields and
        ''' BusinessLogic must already be set, since each AddHandler reads them.
        ''' </summary>
        Sub New(config As Configuration)

            With config

                AddHandler .Fields.RepatAssetSuggestedOwnerEmailer_AllClientsButton.Click, AddressOf .BusinessLogic.RepatAssetSuggestedOwnerEmailer_AllClientsButton_Click
                AddHandler .Fields.EmailAllOwnersButton.Click, AddressOf .BusinessLogic.EmailAllOwnersButton_Click
                AddHandler .Fields.AddRepatAssetActionButton.Click, AddressOf .BusinessLogic.ADDREPATASSETACTIONBUTTON_Click
                AddHandler .Fields.ViewContact_RepatAssetAllOwnerRecipientButton.Click, AddressOf .BusinessLogic.VIEWCONTACT_REPATASSETALLOWNERRECIPIENTBUTTON_Click

                ' These grid events are subscribed once on the grid itself, so rows that
                ' Refresh_Grid loads later need no wiring of their own.
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

            End With

        End Sub

    End Class

End Namespace
