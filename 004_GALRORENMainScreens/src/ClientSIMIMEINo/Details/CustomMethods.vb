' After a refresh, copies the client's import-count data into the form's fields. When a client is
' chosen in the filter combo, it loads that client's row and sets the ID and two import flags from
' it. With no client chosen, it resets them. A failed load is returned as an error result instead
' of being thrown.
Imports RalnoRo.WinForms.Base
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace ClientSIMIMEINo.Details
Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    Private ReadOnly _cfg As Configuration

    Friend Sub New(config As Configuration)
        _cfg = config
    End Sub

    Friend Function PostRefresh() As ICustomMethodResult
        With _cfg.Fields
            If .ClientIDFilterComboBox.SelectedValue.HasValue Then
                Dim result As GALROREN.Common.DAL.Framework.CacheItem = APSV.DataLayer.Client_ImportCount.Get(.ClientIDFilterComboBox.SelectedValue)
                If Not result.Success Then Return New CustomMethodError(result)
                ' Any row count other than one is rejected before Rows(0) is read.
                If Not result.IsSingleRow Then Return New CustomMethodSingleRowDataError(result)

                .ClientID = result.Data.Rows(0).Field(Of Integer)(GALROREN.Common.DAL.Silos.Client_ImportCount.Fields.CLIENTID)
                .HasClientSIMIMEIImport = result.Data.Rows(0).Field(Of Boolean)(GALROREN.Common.DAL.Silos.Client_ImportCount.Fields.HASCLIENTSIMIMEIIMPORT)
                .HasNoClientSIMIMEIImport = result.Data.Rows(0).Field(Of Boolean)(GALROREN.Common.DAL.Silos.Client_ImportCount.Fields.HASNOCLIENTSIMIMEIIMPORT)
            Else
                ' With no filter selection, the ID is cleared and both flags are set to False.
                .ClientID = Nothing
                .HasClientSIMIMEIImport = False
                .HasNoClientSIMIMEIImport = False
            End If
        End With

        Return New CustomMethodSuccess()
    End Function
End Class
End Namespace
