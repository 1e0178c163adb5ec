' Provides the pre-navigation checks for the two import buttons on the client asset summary list.
' Each check lets navigation proceed only when the client filter is set and the asset type, asset
' model and manufacturer filters are all empty. Otherwise it shows a message and returns a cancel
' result.
Namespace ClientAsset_Summary.List
    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

        Private ReadOnly _cfg As Configuration

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' For example, if client 5 and an asset type are both chosen, the asset type test is true
        ''' and the result is Cancel. If only client 5 is chosen, every test is false and the result
        ''' is Success.
        ''' </summary>
        Friend Function EDITEXCELIMPORT_CLIENTASSETIMPORT_TORVINOBUTTON_PreNav(ByVal sender As Object, ByVal e As EventArgs) As GALROREN.Common.Structures.ICustomMethodResult
            With _cfg.Fields
                If Not .ClientIDFilterComboBox.SelectedValue.HasValue OrElse
               .AssetTypeIDFilterComboBox.SelectedValue.HasValue OrElse .AssetModelIDFilterComboBox.SelectedValue.HasValue OrElse
                .ManufacturerIDFilterComboBox.SelectedValue.HasValue Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("Please filter for a Client only", False)
                    Return New GALROREN.Common.Structures.CustomMethodCancel
                Else
                    Return New GALROREN.Common.Structures.CustomMethodSuccess
                End If
            End With
        End Function

        ''' <summary>
        ''' Applies the same test as the Excel import check, so both must be changed together for
        ''' the two buttons to behave alike.
        ''' </summary>
        Friend Function EDITCLIENTASSETIMPORT_TORVINOBUTTON_PreNav(ByVal sender As Object, ByVal e As EventArgs) As GALROREN.Common.Structures.ICustomMethodResult
            With _cfg.Fields
                If Not .ClientIDFilterComboBox.SelectedValue.HasValue OrElse
               .AssetTypeIDFilterComboBox.SelectedValue.HasValue OrElse .AssetModelIDFilterComboBox.SelectedValue.HasValue OrElse
                .ManufacturerIDFilterComboBox.SelectedValue.HasValue Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("Please filter for a Client only", False)
                    Return New GALROREN.Common.Structures.CustomMethodCancel
                Else
                    Return New GALROREN.Common.Structures.CustomMethodSuccess
                End If
            End With
        End Function

    End Class

End Namespace
