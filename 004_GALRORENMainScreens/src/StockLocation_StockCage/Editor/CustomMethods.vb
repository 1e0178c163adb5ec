' Provides editor callbacks for a stock cage form. They default the layer count from the asset
' type, confirm a save after counting matching open cages, and recompute which fields are required
' and which client ID applies. Every callback reads and writes the field set held by the
' configuration given to the constructor, and returns a success, cancel or error result.
' SetClientID runs SetRequiredIf before it notifies the business logic of the client change.
Imports GALROREN.Common.ComboBoxes
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Helpers
Namespace StockLocation_StockCage.Editor
Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    Private ReadOnly _cfg As Configuration
    Friend Sub New(
              config As Configuration)
        _cfg = config
    End Sub

#Region " BLL "
    Friend Function AssetTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs) As ICustomMethodResult
        With _cfg.Fields
            ' Choosing Chipboard fills the layer count with 1, and any other asset type clears it
            ' to Nothing.
            .LayerCountTextBox.Value = If(.AssetTypeIDComboBox.SelectedValue = Global.GALROREN.Common.DAL.Constants.Enums.AssetType.Chipboard, CObj(1), Nothing)
        End With
        Return New CustomMethodSuccess
    End Function
#End Region

#Region " Assign "
    Friend Function Main_PreSave(sender As Object, e As EventArgs) As ICustomMethodResult
        With _cfg.Fields
            ' Counts existing cages that match every current filter field. The IsChecked.Value
            ' reads need all three checkboxes to hold a definite True or False when the save
            ' starts.
            Dim getCount = APSV.DataLayer.StockLocation_StockCageCount.Get(.LocationIDComboBox.SelectedValue,
                                                            .StockCageServiceContractIDComboBox.SelectedValue,
                                                            .IsStockCageForeignAssetCheckBox.IsChecked.Value,
                                                            .ConsignmentClientIDComboBox.SelectedValue,
                                                            .IsInternalCheckBox.IsChecked.Value,
                                                            .StockCageAssetModelIDComboBox.SelectedValue,
                                                            .StockCageAssetStatusIDComboBox.SelectedValue,
                                                            .StockCageFailureCategoryIDComboBox.SelectedValue,
                                                            .StockCageModelGroupIDComboBox.SelectedValue,
                                                            .AssetTypeIDComboBox.SelectedValue,
                                                            .IsStockCageRepatriationCheckBox.IsChecked.Value,
                                                            .StockCageOwnerClientIDComboBox.SelectedValue,
                                                            .StockCageReturnReasonIDComboBox.SelectedValue)
            ' A failed lookup stops the save with an error built from the lookup result, before
            ' the user is asked anything.
            If getCount.Success = False Then
                Return New CustomMethodError(getCount)
            End If
            ' Reads the first result row if there is one. The null-conditional leaves count as
            ' Nothing when no row comes back, so no warning is added.
            Dim count As Integer? = GeneralHelpers.SafeRows(getCount.Data, 0)?.Field(Of Integer?)(Silos.StockLocation_StockCageCount.Fields.StockCageCount)
            Dim msg As String = $"Are you sure you want to add a new Stock Cage with { .LayerCountTextBox.Value} Layer(s)?"
            ' For example, a count of 3 appends a line saying that 3 open cages already exist. A
            ' count of 0 or Nothing leaves only the question.
            If count.HasValue AndAlso count.Value > 0 Then
                msg &= vbCrLf & vbCrLf & $"{count} open Stock Cage(s) already exist that match these settings at this Location."
            End If
            ' Any answer other than Yes returns a cancel result, which stops the save.
            If MessageBoxHelper.ShowYesNo(msg, False) <> DialogResult.Yes Then
                Return New CustomMethodCancel
            End If
        End With
        Return New CustomMethodSuccess
    End Function
#End Region

#Region " Broken Rules "
    Friend Function SetRequiredIf(sender As Object, e As EventArgs) As ICustomMethodResult
        ' Comparing IsInternalCheckBox with this False constant means the internal box is not
        ' ticked.
        Const IsNotInternalRepat = False
        With _cfg.Fields
            .IsAssetStatusReq = (.IsInternalCheckBox.IsChecked = IsNotInternalRepat AndAlso .IsStockCageForeignAssetCheckBox.IsChecked = False)
            .IsAssetTypeReq = .IsInternalCheckBox.IsChecked = IsNotInternalRepat
            .IsFailureCategoryReq = (.IsAllCriticalFailWithWarranty = True AndAlso .IsStockCageRepatriationCheckBox.IsChecked = False)
            ' The consignment client is required for non-internal cages unless repatriation is
            ' ticked. Under repatriation it is still required when the selected owner's isunknown
            ' flag is set. An empty owner selection counts as not unknown.
            .IsConsignmentClientReq = (.IsInternalCheckBox.IsChecked = IsNotInternalRepat AndAlso (.IsStockCageRepatriationCheckBox.IsChecked = False OrElse If(.StockCageOwnerClientIDComboBox.SelectedValue Is Nothing, False, .StockCageOwnerClientIDComboBox.SelectedDataRow.Field(Of Boolean?)(Silos.Client_OwnerList.Fields.isunknown))))
            .IsServiceContractReq = (.IsInternalCheckBox.IsChecked = IsNotInternalRepat AndAlso .IsStockCageForeignAssetCheckBox.IsChecked = False AndAlso .IsStockCageRepatriationCheckBox.IsChecked = False AndAlso .IsCheckedInServiceContractReq = False)
        End With
        ' These handlers run after all five flags are assigned, so each one sees the new values.
        _cfg.BusinessLogic.IsAssetStatusReq_TextChanged(sender, e)
        _cfg.BusinessLogic.IsAssetTypeReq_TextChanged(sender, e)
        _cfg.BusinessLogic.IsFailureCategoryReq_TextChanged(sender, e)
        _cfg.BusinessLogic.IsConsignmentClientReq_TextChanged(sender, e)
        _cfg.BusinessLogic.IsServiceContractReq_TextChanged(sender, e)
        Return New CustomMethodSuccess
    End Function

    Friend Function SetClientID(sender As Object, e As EventArgs) As ICustomMethodResult
        With _cfg.Fields
            ' The consignment client supplies ClientID unless repatriation is ticked. In that case
            ' the owner client supplies it.
            If Not .IsStockCageRepatriationCheckBox.IsChecked Then
                .ClientID = .ConsignmentClientIDComboBox.SelectedValue
            Else
                .ClientID = .StockCageOwnerClientIDComboBox.SelectedValue
            End If
            ' The required flags are recomputed here because the consignment requirement depends
            ' on the owner and repatriation choices that feed ClientID.
            SetRequiredIf(sender, e)
            _cfg.BusinessLogic.ClientID_TextChanged(sender, e)
        End With
        Return New CustomMethodSuccess
    End Function
#End Region

End Class
End Namespace
