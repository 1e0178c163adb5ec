' Handles the user actions of the invalid service contract list screen: keyboard shortcuts, filter
' panel buttons, the client filter combo box, grid row buttons and the re-validate button. Each
' handler reads and writes state on the shared Configuration, which owns the fields, data binder
' and custom methods, and most handlers end by calling its Refresh to rebuild the screen. Filter
' actions clear the module level Grid_DATA cache item so that the next refresh reloads the grid.
' IsFilterButtonClicked decides whether that refresh shows the grid content. Errors in the key and
' filter handlers set an abort-and-close state, which is reported as a critical screen error.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports GALROREN.Main
Imports GALROREN.Common.Structures
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework

Namespace SalesOrderLine_ServiceContractInvalid.List
Public Class BusinessLogic

#Region "************************* State *************************"

    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

#End Region

#Region "************************* Public Events *************************"
    '
    '   KeyDown
    '
    Public Sub CalcSuggestedServiceContractButton_Click(sender As Object, e As EventArgs)
        Dim fields = _cfg.Fields
        ' Goes through the configuration's BusinessLogic instance. The Boolean result is not used
        ' here, because CalcSuggestedServiceContract shows its own messages and refreshes the
        ' screen itself.
        _cfg.BusinessLogic.CalcSuggestedServiceContract()
    End Sub

    ''' <summary>
    ''' Maps keys onto the filter panel: F4 highlights whichever filter panel button applies, Alt+F
    ''' runs the filter and Alt+L clears it.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
        Try

            Dim fields = _cfg.Fields

            '
            '   Ignore bubbled events
            '
            If e.KeyCode = Keys.F11 Then Exit Sub

            '
            '   Ignore event triggering AddControls
            '
            If e.Alt And e.KeyCode = Keys.C Then Exit Sub

            ' The expanded filter panel column has zero width while the panel is collapsed, so F4
            ' then highlights the expand button; otherwise it highlights the collapse button.
            If e.KeyCode = Keys.F4 Then

                If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                    _cfg.Fields.FilterPanelExpandButton.Highlight()
                Else
                    _cfg.Fields.FilterPanelCollapseButton.Highlight()
                End If

            ElseIf e.Alt And e.KeyCode = Keys.F Then
                ' A shortcut acts only when its button is ReadWrite, so a hidden or read-only
                ' filter button cannot be triggered from the keyboard.
                If fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
                    fields.FilterPanelFilterButton.Select()
                    _cfg.BusinessLogic.FilterButton_Click(Nothing, Nothing)
                End If

            ElseIf e.Alt And e.KeyCode = Keys.L Then

                If fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite Then
                    fields.FilterPanelClearButton.Select()
                    _cfg.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                End If

            End If

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ServiceContractInvalid\SalesOrderLine_ServiceContractInvalid.List\BusinessLogic.vb", NameOf(KeyDown))
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ServiceContractInvalid\SalesOrderLine_ServiceContractInvalid.List\BusinessLogic.vb", NameOf(KeyDown))
        Finally
            ' This check runs whether or not an exception was caught here, so an abort state set
            ' by either catch block is also reported.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    '
    '   RefreshGrids
    '
    Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
        ' The grid control is initialised once. It is then reloaded through the data binder only
        ' on the first refresh, when the grid is dirty, or when the Grid_DATA cache is no longer
        ' valid. The filter handlers clear that cache to force the reload.
        If Not _cfg.Fields.Grid.IsInitialised Then
            _cfg.Fields.Grid.Initialise()
        End If
        If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
            _cfg.DataBinder.Refresh_Grid()
            ' Reached only after a reload, so when cached data is reused the grid keeps its
            ' previous dependency permission.
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.ReadWrite
        End If
    End Sub

    '//**************************************************************
    '//
    '//  Name: Grid_ButtonClick
    '//  Created: 18/03/2016 01:26:32
    '//
    '//**************************************************************
    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

#Disable Warning IDE0044 ' Add readonly modifier
        Dim fields = _cfg.Fields
#Enable Warning IDE0044 ' Add readonly modifier

        '
        '   Custom Method Wrapper
        '   To stop regeneration remove the method from case statement
        '
        Select Case buttonName

            ' The edit button opens the sales order details screen on its transfer line tab for
            ' the row's InvalidServiceContractSalesOrderID. This happens only when the row has a
            ' ConsignmentClientID; a row without one falls through and nothing happens.
            Case "GRID_EDITSALESORDERBUTTON"
                If row.Value(Fields.Grid_Columns.ConsignmentClientID) IsNot Nothing Then
                    App.MainForm.OpenScreen(GetType(SalesOrder.Details.Configuration), New SalesOrder.Details.SpawnParameters With {.IsSalesOrderTransferLineTab = True, .SalesOrderID = row.Value(Fields.Grid_Columns.InvalidServiceContractSalesOrderID)}, False)
                    Exit Sub
                End If
            ' The add button's work is done in CustomMethods, which returns a result object whose
            ' user message, if any, is shown in an OK box. Exceptions from the custom method are
            ' logged rather than aborting, so the list screen stays open.
            Case "GRID_ADDSALESORDERBUTTON"

                Try
                    _cfg.CustomMethodResult = _cfg.CustomMethods.Grid_AddSalesOrderButton_Click(sender, row)
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ServiceContractInvalid\SalesOrderLine_ServiceContractInvalid.List\BusinessLogic.vb", NameOf(Grid_ButtonClick))
                    Exit Sub
                End Try

        End Select

    End Sub

    '
    '   Filter Panel
    '
    Public Sub FilterButton_Click(sender As Object, e As EventArgs)
        Dim fields = _cfg.Fields

        ' Clearing the grid cache item makes Grid_DATA invalid, so the refresh below reloads the
        ' grid even when the filters have not changed.
        Grid_DATA.CacheItem = Nothing

        ' Marks the filter as applied; Configuration.Refresh uses this flag to decide whether the
        ' content panel is shown.
        _cfg.IsFilterButtonClicked = True

        _cfg.Refresh()

    End Sub

    Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
        Dim fields = _cfg.Fields

        Grid_DATA.CacheItem = Nothing

        ' Replaces the spawn parameters with an empty set, so values passed in when the screen was
        ' opened are dropped along with the combo box selection.
        _cfg.SpawnParameters = New SpawnParameters

        fields.ConsignmentClientIDFilterComboBox.SelectedValue = Nothing

        ' With the flag False, the refresh hides the content panel until Filter is pressed again.
        _cfg.IsFilterButtonClicked = False
        _cfg.Refresh()

    End Sub

    Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
        App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
        ' After collapsing, focus moves to the next tab stop after the content panel's first child
        ' control. The panel must hold at least one control for this lookup.
        Dim panel As TableLayoutPanel = _cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
        Dim ctl As Control = panel.Controls.Item(0)
        _cfg.SelectNextControl(ctl, True)
    End Sub

    Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
        App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
        _cfg.SelectFirstFilter()
    End Sub

    Public Sub ConsignmentClientIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try

            Dim fields = _cfg.Fields

            '
            '   Set class level Filter cache items invalid
            '
            If _cfg.DataBinder.Filters_IsValid Then
                ' The filter button is offered only while the data binder reports valid filters,
                ' so an invalid selection hides it.
                fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadWrite
            Else
                fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hide
            End If

            '
            '   Set Module level Filter cache items invalid
            '
            Grid_DATA.CacheItem = Nothing

            ' Changes during the initial load are not treated as user edits. Once the screen is
            ' initialised, a new selection means the grid no longer matches the filter, so the
            ' content is hidden until Filter is pressed.
            If _cfg.IsInitialised Then

                _cfg.IsFilterButtonClicked = False

                '
                '  Filters have changed - Hide Content
                '
                _cfg.SetContentPanelVisibility(False)

            End If

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ServiceContractInvalid\SalesOrderLine_ServiceContractInvalid.List\BusinessLogic.vb", NameOf(ConsignmentClientIDFilterComboBox_SelectedValueChanged))
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ServiceContractInvalid\SalesOrderLine_ServiceContractInvalid.List\BusinessLogic.vb", NameOf(ConsignmentClientIDFilterComboBox_SelectedValueChanged))
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Asks for confirmation, then runs the re-validation procedure for the selected consignment
    ''' client and refreshes the screen. Returns False when the user answers No, in which case
    ''' nothing runs and nothing is refreshed. Also returns False when the procedure fails: the user
    ''' error message is shown, and the failure is logged only when it is not a validation failure.
    ''' </summary>
    Friend Function CalcSuggestedServiceContract() As Boolean

#Disable Warning IDE0044 ' Add readonly modifier
        Dim fields = _cfg.Fields
#Enable Warning IDE0044 ' Add readonly modifier

        '
        '   Confirmation Messages
        '
        Dim message As String = "Are you sure you want to Re-validate Service Contracts?"
        If Not String.IsNullOrEmpty(message) Then
            If MessageBoxHelper.ShowYesNo(message, False) = DialogResult.No Then
                Return False
            End If
        End If

        Dim success As Boolean = True
        Dim result As ProcResult = DataLayer.SalesOrderLine_CalcSuggestedServiceContractID.Execute(fields.ConsignmentClientIDFilterComboBox.SelectedValue, Nothing)
        If Not result.Success Then
            success = False
            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ServiceContractInvalid\SalesOrderLine_ServiceContractInvalid.List\BusinessLogic.vb", NameOf(CalcSuggestedServiceContract))
            MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
        End If

        ' Runs on success and on failure alike, after any error message box has been closed.
        _cfg.Refresh()

        Return success

    End Function

#End Region

End Class
End Namespace
