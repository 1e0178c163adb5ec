Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL.Framework

Namespace SalesOrderLine_ServiceContractReq.Details

  ''' <summary>
  ''' The screen's own steps called from Configuration, BusinessLogic and DataBinder. Written from
  ''' those callers, after SalesOrderLine_OriginalServiceContract.Details.CustomMethods (the same
  ''' per-row contract assignment) and SalesOrderLine_ForeignAssetDecisionInProgress.Details.CustomMethods.
  ''' </summary>
  Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    Private ReadOnly _cfg As Configuration

    Friend Sub New(config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' Nothing extra after a refresh: DataBinder.RefreshControls already reloads the contract list.
    ''' </summary>
    Friend Function PostRefresh() As ICustomMethodResult
      Return New CustomMethodSuccess
    End Function

    ''' <summary>
    ''' BusinessLogic has refreshed permissions and state for the new contract; nothing more is needed.
    ''' </summary>
    Friend Function ServiceContractIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs) As ICustomMethodResult
      Return New CustomMethodSuccess
    End Function

    ''' <summary>
    ''' Assigns the chosen Service Contract to the row's sales order line.
    ''' </summary>
    Friend Function Grid_GridSave(row As Data.DataRow) As ProcResult
      Return GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ServiceContractID.Execute(ServiceContractID:=_cfg.Fields.ServiceContractIDComboBox.SelectedValue,
                                                                                            SalesOrderLineID:=row.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName))
    End Function

  End Class

End Namespace
