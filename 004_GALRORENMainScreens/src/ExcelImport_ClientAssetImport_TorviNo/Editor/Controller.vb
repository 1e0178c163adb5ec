' Attaches Save clicks to BusinessLogic.MainSaveButton_Click and Close clicks to
' CancelButton_Click, so it must be built after both Fields and BusinessLogic exist.
Option Explicit On
Option Strict On

Namespace ExcelImport_ClientAssetImport_TorviNo.Editor

    Public Class Controller

#Region "Constructor"

        Public Sub New(ByVal config As Configuration)

            With config

                'Button events
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            End With


        End Sub

#End Region

    End Class

End Namespace
