' Screen-specific hooks for adding a sales order. They adjust one label caption and the subtitle
' according to the order type held in Fields.
Namespace SalesOrder_Add.Editor
Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    Private ReadOnly _cfg As Configuration

    Friend Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Relabels the invalid-asset count field by order type. It always reports success.
    ''' </summary>
    Friend Function PostInitialise() As GALROREN.Common.Structures.ICustomMethodResult

        With _cfg.Fields
            ' Type 5 counts assets to add and type 6 assets to remove. Every other type keeps the
            ' invalid-asset wording.
            Select Case .SalesOrderTypeID
                Case 5
                    .InvalidAssetCountTextBox_Label.Caption = "No of Assets to Add"
                Case 6
                    .InvalidAssetCountTextBox_Label.Caption = "No of Assets to Remove"
                Case Else
                    .InvalidAssetCountTextBox_Label.Caption = "No of Invalid Assets"
            End Select
        End With

        Return New GALROREN.Common.Structures.CustomMethodSuccess()

    End Function

    ''' <summary>
    ''' Builds the subtitle from the type name. For example, a SalesOrderTypeName of "Transfer"
    ''' gives "Add Transfer Order".
    ''' </summary>
    Friend Function GetScreenSubTitle() As String

        With _cfg.Fields
            Return String.Format("Add {0} Order", .SalesOrderTypeName)
        End With

    End Function

End Class
End Namespace
