' Runs checks before a service contract is saved and returns CustomMethodCancel when the user
' declines a confirmation, otherwise CustomMethodSuccess. Each check compares a stored previous
' value on Fields with the current checkbox state. Checks run in order and the first declined
' prompt stops the save.
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.Structures

Namespace ServiceContract.Details
    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

#Region "Properties"
        Private ReadOnly _cfg As Configuration
#End Region

#Region "Constructor"
        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub
#End Region

#Region "Screen Methods: Main"
        ''' <summary>
        ''' Because AndAlso short-circuits, the Yes/No prompt is shown only when the contract has
        ''' assignments, was active, and is now unchecked. Answering anything other than Yes cancels
        ''' the save.
        ''' </summary>
        Friend Function Main_PreSave(sender As Object, e As EventArgs) As ICustomMethodResult
            If _cfg.Fields.HasServiceContractAssignment = True _
                AndAlso _cfg.Fields.PrevIsActive = True _
                AndAlso _cfg.Fields.IsActiveCheckBox.IsChecked = False _
                AndAlso MessageBoxHelper.ShowYesNo("Are you sure you want to mark this Service Contract as inactive? There are Service Contract Assignments which will be removed.", False) _
                    <> DialogResult.Yes Then

                Return New CustomMethodCancel
            End If

            ' Applies only to confirmed contracts whose photo requirement changed. The extra
            ' sentence is added to the prompt only when the requirement is being turned off.
            If _cfg.Fields.IsConfirmed = True _
                AndAlso _cfg.Fields.PrevIsCheckInPhotoReq <> _cfg.Fields.IsCheckInPhotoReqCheckBox.IsChecked _
                AndAlso MessageBoxHelper.ShowYesNo($"Are you sure you want to change the Check In Photo requirement? Changes will not be applied to Assets that have already been Checked In.{If(_cfg.Fields.IsCheckInPhotoReqCheckBox.IsChecked, "", " Any Assets that have been checked in requiring a photo, will still require a photo.")}", False) _
                    <> DialogResult.Yes Then

                Return New CustomMethodCancel
            End If

            Return New CustomMethodSuccess
        End Function
#End Region

    End Class
End Namespace
