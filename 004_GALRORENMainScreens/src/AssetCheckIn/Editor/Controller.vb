' Connects the Close button's Click event to the business logic's cancel handler at construction,
' holding no state.
Namespace AssetCheckIn.Editor
Public Class Controller

#Region " Public Sub New "
  Public Sub New(ByVal config As Configuration)

    With config
      '// CloseButton control handlers
      AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

    End With

  End Sub

#End Region

End Class
End Namespace
