' Loads the selector's data: RefreshControls and RefreshTabFilters_MainTab seed the invoice ID,
' search text and client filter from SpawnParameters. Refresh_Grid then runs the client-invoice
' search with those values and fills the grid. It also sets the grid's runtime permission, giving
' NoAccess when there is nothing to search for and display-on-load is off.
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Helpers.APSV
Imports GALROREN.Common.Helpers.APSV.DataLayer
Imports GALROREN.Common.Structures

Namespace ClientInvoice.Selector
  Public Class DataBinder
    Public Property IsDirty As Boolean = False
    Private ReadOnly _cfg As Configuration

    Public Sub New(configuration As Configuration)
      _cfg = configuration
      IsDirty = False
    End Sub


#Region " Grid Data Refresh "

    Public Sub Refresh_Grid()
      With _cfg.Fields
        .Grid.ControlPermissions.ResetState()
        ' Filters_IsSelected returns False, so NoAccess applies only when there is no ID, no
        ' search text and IsDisplayOnLoad is False. With the default IsDisplayOnLoad of True, the
        ' search runs.
        If .ClientInvoiceID Is Nothing And .SearchTextBox.Value Is Nothing And Not Filters_IsSelected() And Not _cfg.IsDisplayOnLoad Then
          .Grid.ControlPermissions.RuntimePermissionType = PermissionType.NoAccess
        Else
          .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Execute
          If .ClientInvoiceID IsNot Nothing OrElse .SearchTextBox.Value IsNot Nothing OrElse _cfg.IsInitialised OrElse _cfg.IsDisplayOnLoad Then
            Grid_DATA.CacheItem = APSV.DataLayer.ClientInvoice_Search.Get(CStr(.SearchTextBox.Value), .Main_ClientIDFilter, .ClientInvoiceID)
            ' An unsuccessful result is thrown as a ScreenDataException for the calling handler's
            ' catch block to handle, and the grid is not refreshed.
            If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False)
            .Grid.RefreshGrid(Grid_DATA.CacheItem.Data)

            ' Example: when spawned with ClientInvoiceID 42 on first load, the search is limited
            ' to invoice 42. If a row comes back, it is selected and its InvoiceRef fills the
            ' search box. If not, the box is cleared and SearchTextBox_Validated runs again; when
            ' the text has changed, that drops the ID and runs an unrestricted search.
            If .ClientInvoiceID IsNot Nothing AndAlso Not _cfg.IsInitialised Then
              If .Grid.CurrentRow() IsNot Nothing Then
                .Grid.SelectRow(.ClientInvoiceID.Value)
                .SearchTextBox.Value = .Grid.CurrentRow().Value(Fields.Grid_Columns.InvoiceRef)
              Else
                .SearchTextBox.Value = Nothing
                _cfg.BusinessLogic.SearchTextBox_Validated(Nothing, Nothing)
              End If
            End If

          End If
        End If
        .Grid.ApplyPermissionType()
        .HasFiltersChanged = False
      End With
    End Sub

#End Region 'Grid Data Refresh


#Region " Tab Filters "

#Region " Main Tab "
    Public Sub RefreshTabFilters_MainTab()
      Try
        With _cfg.Fields
          ' On the first pass the client filter starts empty and is set only when SpawnParameters
          ' supplies a client ID.
          If Not _cfg.IsInitialised Then .Main_ClientIDFilter = Nothing
          If _cfg.SpawnParameters.Main_ClientID IsNot Nothing AndAlso Not _cfg.MainTab_IsInitialised Then
            .Main_ClientIDFilter = _cfg.SpawnParameters.Main_ClientID
          End If
        End With

      Catch exData As ScreenDataException
        _cfg.SetAbortAndClose(exData, exData.Message, exData.ParameterText, exData.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub


#End Region 'Main Tab


#End Region 'Tab Filters


#Region " Refresh Controls "

    Public Sub RefreshControls()
      With _cfg.Fields
        WFSV.IsSuppressEvents = True
        If Not _cfg.IsInitialised Then
          .ClientInvoiceID = Nothing
          .InvoiceRef = Nothing
          .SearchTextBox.Value = Nothing
        End If

        .ClientInvoiceID = _cfg.SpawnParameters.ClientInvoiceID

        WFSV.IsSuppressEvents = False
        IsDirty = False
      End With
    End Sub

#End Region 'Refresh Controls

    Public Function Filters_IsSelected() As Boolean
      With _cfg.Fields
        Return False
      End With
    End Function

  End Class
End Namespace
