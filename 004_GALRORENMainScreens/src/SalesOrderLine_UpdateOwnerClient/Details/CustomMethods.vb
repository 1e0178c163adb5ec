' Validates and performs the owner-client change for rows in a grid on a screen that saves through
' the base framework. Main_PreSave works out which grid rows count as selected, blocks an empty
' selection and asks the user to confirm. Grid_GridSave takes one grid row and runs the data-layer
' update with the chosen new owner.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Resources
Imports RalnoRo.WinForms.Helpers


Namespace SalesOrderLine_UpdateOwnerClient.Details
    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

#Region "Member Variables"

        ''' <summary>
        ''' Both methods read the screen's grid and combo boxes through this configuration.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        #End Region

#Region "Constructor"

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region "Main form Methods"

        Friend Function Main_PreSave(sender As Object, e As EventArgs) As ICustomMethodResult
            With _cfg.Fields
                Dim selectedRows As DataTable = .Grid.Data
                ' The IsSelected filter is applied only when the grid is dirty; otherwise every
                ' row in the grid data counts as selected.
                If .Grid.IsDirty Then
                    selectedRows = GeneralHelpers.Filter(selectedRows, SalesOrderLine_RepatAssetDecisionInProgressList.Fields.IsSelected, True)
                End If

                If selectedRows.Rows.Count = 0 Then
                    Return New CustomMethodValidation("* No Asset(s) have been selected")
                End If

                Dim msg As String = $"Are you sure you want to update Owner from '{ .OwnerClientIDFilterComboBox.SelectedText }' to '{ .NewOwnerClientIDComboBox.SelectedText }' on { selectedRows.Rows.Count } Asset(s)?"
                ' Any answer other than Yes cancels the save.
                If MessageBoxHelper.ShowYesNo(msg, False) <> DialogResult.Yes Then
                    Return New CustomMethodCancel
                End If

                'All ok - Save
                Return New CustomMethodSuccess
            End With
        End Function

#End Region

#Region "Grid Methods"

        Friend Function Grid_GridSave(row As DataRow) As ProcResult
            With _cfg.Fields
                ' SalesOrderLineID is read as a nullable Integer, so a row without one passes
                ' Nothing to the update.
                Return APSV.DataLayer.SalesOrderLine_UpdateOwnerClient.Execute(.NewOwnerClientIDComboBox.SelectedValue,
                                                                               row.Field(Of Integer?)(SalesOrderLine_RepatAssetDecisionInProgressList.Fields.SalesOrderLineID))
            End With

        End Function
#End Region

    End Class

End Namespace
