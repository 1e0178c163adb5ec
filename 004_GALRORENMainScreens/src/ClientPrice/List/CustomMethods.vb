' Checks the list screen's filters before the add client price item button moves on. When the
' filters don't suit a batch update, it shows a message box and returns a cancel result; otherwise
' it returns success. A client must be chosen, the has client price box must be checked and the
' from date must equal APSV.SysDate. After that, the smart meter group, hazard group and asset
' model filters must all be empty.
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace ClientPrice.List
Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    Private ReadOnly _cfg As Configuration

    Friend Sub New(config As Configuration)
        _cfg = config
    End Sub

    Friend Function ADDCLIENTPRICEITEMBUTTON_PreNav(ByVal sender As System.Object, ByVal e As System.EventArgs) As GALROREN.Common.Structures.ICustomMethodResult

        With _cfg.Fields

            Dim errors As New List(Of String)
            ' Stays False when no client is selected, so every failed condition leads to the same
            ' single message.
            Dim validFilter As Boolean = False

            If Not .ClientIDFilterComboBox.SelectedValue Is Nothing Then
                If Not .HasClientPriceItemFilterCheckBox.IsChecked Then
                    'Has Client Price? must be set to ON.
                ElseIf .FromDateFilterDatePicker.Value <> APSV.SysDate Then
                    'Price From Date Filter must be today's date.
                Else
                    validFilter = True
                End If
            End If

            If Not validFilter Then
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("To Batch Update Client Prices, please filter by 'Price From Date' for the current date, a valid 'Client', and 'Has Client Price?'", False)
                Return New CustomMethodCancel()
            End If

            ' All three filters are checked before anything is reported, so the message lists each
            ' one that is set; a label caption such as "Hazard Group:" is listed as "Hazard
            ' Group".
            If Not .SmartMeterGroupIDFilterComboBox.SelectedValue Is Nothing Then
                errors.Add(Replace(.SmartMeterGroupIDFilterComboBox_Label.Caption, ":", ""))
            End If
            If Not .HazardGroupIDFilterComboBox.SelectedValue Is Nothing Then
                errors.Add(Replace(.HazardGroupIDFilterComboBox_Label.Caption, ":", ""))
            End If
            If Not .AssetModelIDFilterComboBox.SelectedValue Is Nothing Then
                errors.Add(Replace(.AssetModelIDFilterComboBox_Label.Caption, ":", ""))
            End If

            ' Success is returned only once both checks have passed.
            If errors.Count > 0 Then
                Dim errorMsg As String = "To Batch Update List Prices, please clear the following filter(s):"
                For Each filterName As String In errors
                    errorMsg += vbCrLf & " * " & filterName
                Next
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(errorMsg, False)
                Return New CustomMethodCancel()
            Else
                Return New CustomMethodSuccess()
            End If

        End With

    End Function


End Class
End Namespace
