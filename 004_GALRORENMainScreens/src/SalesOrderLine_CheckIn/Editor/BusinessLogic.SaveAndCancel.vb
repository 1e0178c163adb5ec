' Handles the check-in editor's save and cancel buttons, sets the asset-match traffic-light
' colours, and runs the post-save steps. A save goes through only when the save button's
' permission is Enabled and the data binder's pre-save succeeds. After a successful save, the
' dialog either closes with OK or is refreshed, and then PostSave runs. PostSave recalculates the
' sales order totals and runs the custom next-screen navigation. Cancel closes the dialog only if
' the custom pre-cancel check passes. All state is reached through the shared configuration object
' _cfg.
Imports GALROREN.Common

Namespace SalesOrderLine_CheckIn.Editor
Partial Public Class BusinessLogic

    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
        Const IsUpdateForm As Boolean = True : Dim IsDataChanged As Boolean = False
        ' AndAlso means Main_PreSave runs only after the permission test passes. If it returns
        ' False, nothing is saved and no post-save step runs.
        If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled AndAlso _cfg.DataBinder.Main_PreSave() Then
            Dim result As Boolean = _cfg.DataBinder.Main_Save()

            If result = True Then
                IsDataChanged = True
            End If

            If result And IsUpdateForm Then
                ' IsCloseOnSave defaults to True, so by default a successful save sets
                ' DialogResult to OK instead of refreshing the screen.
                If _cfg.IsCloseOnSave Then
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                Else
                    ' If neither flag is set, the screen is reloaded here, before PostSave. If
                    ' IsResetOnSave is set, the reload is put off until after PostSave (see
                    ' below).
                    If (Not _cfg.IsResetOnSave) Then
                        ' Clearing IsInitialised makes Refresh reload the controls from the data
                        ' binder even when the binder is not dirty.
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If
                End If
            End If

            'run post save actions
            If IsDataChanged Then
                ' This runs after the close-or-refresh decision, so it still runs when
                ' DialogResult has already been set to OK.
                _cfg.BusinessLogic.PostSave()
            End If

            If result And IsUpdateForm AndAlso _cfg.IsResetOnSave Then
                _cfg.IsInitialised = False
                _cfg.Refresh()
            End If
        End If

    End Sub

    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
        Dim f As Fields = _cfg.Fields
        Dim customMethodResult = _cfg.CustomMethods.PreCancel()
        ' A failed pre-cancel check leaves the dialog open. A message box appears only when the
        ' result carries a message.
        If (Not customMethodResult.Success) Then
            If customMethodResult.HasMessage Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(customMethodResult.UserMessage, False)
        Else
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
            _cfg.DialogForm.Close()
        End If
    End Sub

    Friend Sub ApplyTrafficLight()
        Dim control = Me._cfg.Fields
        With control

            'AssetMatchTypeID
            .AssetMatchTypeNameTextBox.ForeColor = Nothing
            ' The default colours are set first, so a record without a traffic-light id does not
            ' keep the previous record's colours.
            .AssetMatchTypeNameTextBox.ReadOnlyBackColor = Common.Helpers.TrafficLightHelper.TrafficLightBGColour(12)

            If .AssetMatchTypeTrafficLightID.HasValue Then
                .AssetMatchTypeNameTextBox.ForeColor = Common.Helpers.TrafficLightHelper.TrafficLightFGColour(.AssetMatchTypeTrafficLightID.Value)
                .AssetMatchTypeNameTextBox.ReadOnlyBackColor = Common.Helpers.TrafficLightHelper.TrafficLightBGColour(.AssetMatchTypeTrafficLightID.Value)
            End If

            .AssetMatchTypeNameTextBox.ControlPermissions.ApplyPermissionType()
        End With

    End Sub

    Friend Function PostSave() As Boolean
        Dim f As Fields = _cfg.Fields

        Dim ReturnValue As Boolean = True

        ' Recalculates the totals for the sales order shown on this screen. All the other
        ' arguments are passed empty or False.
        Dim result = Common.Helpers.APSV.DataLayer.SalesOrder_CalcTotals.Execute(f.SalesOrderID, Nothing, Nothing, Nothing, False, Nothing)

        If Not result.Success Then
            ReturnValue = False
            ' Every failure is shown to the user, but only non-validation failures are also
            ' logged.
            If result.IsNotValidation Then
                MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_CheckIn\SalesOrderLine_CheckIn.Editor\BusinessLogic.vb", "PostSave")
            End If
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
        End If

        ' Navigation runs even if the totals recalculation failed. ReturnValue ends up False if
        ' either step fails.
        Dim customMethodResult = _cfg.CustomMethods.NextScreenNavigation(Nothing, Nothing)
        If (Not customMethodResult.Success) Then
            ReturnValue = False
            If customMethodResult.HasMessage Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(customMethodResult.UserMessage, False)
        End If

        Return ReturnValue
    End Function

End Class
End Namespace
