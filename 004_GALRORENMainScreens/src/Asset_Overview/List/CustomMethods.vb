' Starts or ends storage for every asset in one stock cage from the asset list. Both handlers read
' the filter fields and grid held by the configuration given to the constructor. Each checks that
' only the location and stock cage filters are set and that the grid has rows, then asks the user
' to confirm. After a Yes it calls the matching data-layer command, refreshes the screen and
' reports how many assets were affected. Each outcome (validation, cancel, error or success) goes
' back as a result object.
Namespace Asset_Overview.List

    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

        ''' <summary>
        ''' Supplies the filter controls, grid and Refresh that both handlers use; it is set once in
        ''' the constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

        Friend Function AssetStorage_AddButton_Click(sender As Object, e As EventArgs) As Common.Structures.ICustomMethodResult

            With _cfg.Fields

                ' The empty Then branch makes validation pass only when a cage name is entered, a
                ' location is selected and the layer filter is blank; any other combination
                ' returns the message.
                If .InStockStockCageStockLocationNameFilterTextBox.Value IsNot Nothing AndAlso .LocationIDFilterComboBox.SelectedValue.HasValue AndAlso .InStockStockLayerStockLocationNameFilterTextBox.Value Is Nothing Then
                Else
                    Return New Common.Structures.CustomMethodValidation("Please filter by 'Location' and 'Stock Cage Ref' only to start Stock Cage Storage")
                End If

                ' The grid holds the currently filtered assets, so an empty grid means the chosen
                ' cage has none to process.
                If Common.Helpers.GeneralHelpers.IsEmpty(.Grid.Data) Then
                    Return New Common.Structures.CustomMethodValidation($"{.InStockStockCageStockLocationNameFilterTextBox.Value} does not contain any Assets")
                End If

                If RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo($"This action will start Storage for all Assets in Stock Cage '{.InStockStockCageStockLocationNameFilterTextBox.Value}'{vbNewLine}{vbNewLine}Are you sure you want to continue?") <> DialogResult.Yes Then Return New Common.Structures.CustomMethodCancel

                ' The cage name and location from the filters pick the assets to act on, and
                ' result.ReturnValue is shown below as the number processed.
                Dim result = Common.Helpers.APSV.DataLayer.AssetStorage_Add.Execute(, , CStr(.InStockStockCageStockLocationNameFilterTextBox.Value), .LocationIDFilterComboBox.SelectedValue)
                ' On failure the screen is not refreshed and no count is shown.
                If Not result.Success Then Return New Common.Structures.CustomMethodError(result)

                ' Reloads the grid so it shows the new storage state before the summary appears.
                _cfg.Refresh()

                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"Started Storage for {result.ReturnValue} out of {.Grid.Data.Rows.Count} Asset(s)")

                Return New Common.Structures.CustomMethodSuccess()

            End With

        End Function

        ''' <summary>
        ''' Follows the add handler step for step and differs only in the data-layer command and the
        ''' message wording, so a change to one usually needs the same change in the other.
        ''' </summary>
        Friend Function AssetStorage_EndButton_Click(sender As Object, e As EventArgs) As Common.Structures.ICustomMethodResult

            With _cfg.Fields

                If .InStockStockCageStockLocationNameFilterTextBox.Value IsNot Nothing AndAlso .LocationIDFilterComboBox.SelectedValue.HasValue AndAlso .InStockStockLayerStockLocationNameFilterTextBox.Value Is Nothing Then
                Else
                    Return New Common.Structures.CustomMethodValidation("Please filter by 'Location' and 'Stock Cage Ref' only to end Stock Cage Storage")
                End If

                If Common.Helpers.GeneralHelpers.IsEmpty(.Grid.Data) Then
                    Return New Common.Structures.CustomMethodValidation($"{.InStockStockCageStockLocationNameFilterTextBox.Value} does not contain any Assets")
                End If

                If RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo($"This action will end Storage for all Assets in Stock Cage '{.InStockStockCageStockLocationNameFilterTextBox.Value}'{vbNewLine}{vbNewLine}Are you sure you want to continue?") <> DialogResult.Yes Then Return New Common.Structures.CustomMethodCancel

                Dim result = Common.Helpers.APSV.DataLayer.AssetStorage_End.Execute(, , CStr(.InStockStockCageStockLocationNameFilterTextBox.Value), .LocationIDFilterComboBox.SelectedValue)
                If Not result.Success Then Return New Common.Structures.CustomMethodError(result)

                _cfg.Refresh()

                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"Ended Storage for {result.ReturnValue} out of {.Grid.Data.Rows.Count} Asset(s)")

                Return New Common.Structures.CustomMethodSuccess()

            End With

        End Function

    End Class

End Namespace
