' Hooks that run after initialisation and after each grid refresh. PostInitialise turns
' IsDisplayOnLoad off when auto-select is requested. PostRefresh closes the dialog with the only
' row when auto-select finds exactly one result.
Option Explicit On
Option Infer Off
Option Strict On

Imports RalnoRo.WinForms.Controls

Namespace SalesOrderLine_Processing.Selector

    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

        Private ReadOnly _cfg As Configuration

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

        Friend Function PostInitialise() As GALROREN.Common.Structures.ICustomMethodResult

            ' A null IsAutoSelect counts as False, so the grid loads on display.
            If _cfg.Fields.IsAutoSelect.GetValueOrDefault Then
                _cfg.IsDisplayOnLoad = False
            Else
                _cfg.IsDisplayOnLoad = True
            End If

            Return New GALROREN.Common.Structures.CustomMethodSuccess

        End Function

        Friend Function PostRefresh() As GALROREN.Common.Structures.ICustomMethodResult

            With _cfg.Fields

                ' With auto-select on, one returned row and focus on neither Cancel nor Clear, the
                ' row's ID and serial number are copied and the dialog closes with OK. With zero
                ' or two rows the user must choose.
                If .IsAutoSelect AndAlso
                      Grid_DATA.CacheItem?.Data?.Rows.Count = 1 AndAlso
                      _cfg.DialogForm.ActiveControl IsNot .MainCancelButton AndAlso
                      _cfg.DialogForm.ActiveControl IsNot .MainClearButton Then

                    .SalesOrderLineID = Grid_DATA.CacheItem.Data.Rows(0).Field(Of Integer?)(GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingSearch.Fields.SALESORDERLINEID)
                    .AssetSerialNo = Grid_DATA.CacheItem.Data.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.SalesOrderLine_ProcessingSearch.Fields.ASSETSERIALNO)

                    _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK

                End If

            End With

            Return New GALROREN.Common.Structures.CustomMethodSuccess

        End Function

    End Class

End Namespace
