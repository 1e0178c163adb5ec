' Supplies screen-specific checks for the sales order line conveyor list. Its pre-check for the
' clear-conveyor button blocks the clear while any filter holds a value.
#Region " Imports "

Imports GALROREN.Common
Imports RalnoRo.WinForms.Constants

#End Region

Namespace SalesOrderLine_Conveyor.List

    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

#Region " Class Level Fields "

        Private ReadOnly _cfg As Configuration

#End Region

#Region " Constructors "

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region " Subs & Functions "

        ''' <summary>
        ''' Returns a validation result with a message when any of the four filters is set, and
        ''' success when all are empty. The caller shows the message and stops.
        ''' </summary>
        Friend Function SALESORDERLINE_CLEARCONVEYORBUTTON_PreNav(ByVal sender As Object, ByVal e As System.EventArgs) As GALROREN.Common.Structures.ICustomMethodResult
            With _cfg.Fields

                If .AssetModelIDFilterComboBox.SelectedValue.HasValue OrElse .AssetTypeIDFilterComboBox.SelectedValue.HasValue OrElse (.AssetSerialNoFilterTextBox.Value IsNot Nothing) OrElse .ManufacturerIDFilterComboBox.SelectedValue.HasValue Then
                    Return New GALROREN.Common.Structures.CustomMethodValidation("Please clear all filters before Emptying the Conveyor")
                Else
                    Return New GALROREN.Common.Structures.CustomMethodSuccess()
                End If
            End With

        End Function

#End Region

    End Class

End Namespace
