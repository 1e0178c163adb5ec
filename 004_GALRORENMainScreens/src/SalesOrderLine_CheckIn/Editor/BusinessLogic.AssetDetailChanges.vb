' Event handlers for the asset detail fields of the check-in editor keep the bound record and the
' screen state in step as the user edits. Every handler marks _cfg.DataBinder dirty and refreshes
' control permissions. Seven of them also blank the same four location and layer fields when their
' source field becomes empty, then call RefreshState. Four of those seven go on to run a custom
' method whose result is kept in _cfg.CustomMethodResult. All errors go to _cfg.SetAbortAndClose,
' and the Finally block hands the screen to MainForm.ScreenCriticalError once the abort flag is
' set.
Imports System.Data.SqlClient
Imports GALROREN.Common
Imports GALROREN.Common.Classes
Imports GALROREN.Common.Classes.Storage
Imports GALROREN.Common.Constants
Imports GALROREN.Common.Delegates
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Interfaces
Imports GALROREN.Common.Resources
Imports GALROREN.Common.Services.RalnoRo
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Controls
Imports GALROREN.Main.Controls.Grids.JobTodoEquipment
Imports GALROREN.Main.Controls.Grids.StockRequest
Imports GALROREN.Main.Controls.Grids.StockRequestLine
Imports GALROREN.Main.Screens.JobAllocation.JobAllocation.Editor
Imports GALROREN.Main.Screens.StockLayer.StockLayer.Editor
Imports GALROREN.Main.Screens.StockMacro.ReceiveNew.Editor
Imports Telerik.WinControls.Enumerations
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Classes
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Delegates
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Resources
Imports RalnoRo.WinForms.Structures
Imports RalnoRo.Reporting
Imports GALROREN.Main.Screens.JobAllocation.JobAllocation.Controls
Imports GALROREN.Main.Screens.SalesOrderLine_CheckIn.Controls.Grids.AssetStockFolder
Imports GALROREN.Main.Screens.StockLayer.StockLayer.Controls.Grids.StockLayerChildAsset
Imports Telerik.WinControls.Data
Imports GALROREN.Main.Screens.StockMacro.ReceiveNew.Controls
Imports GALROREN.Main.Views.ReportParametersView
Imports GALROREN.Main.Screens.Sales.SalesOrderLine_CheckIn.Screens.Dialogs
Imports System.Drawing.Printing

Namespace SalesOrderLine_CheckIn.Editor
    Partial Public Class BusinessLogic

        ''' <summary>
        ''' Handles a change of the badge client combo. When the selection is cleared it blanks the
        ''' cage name, layer name, layer count and suggested parent location fields, then re-derives
        ''' screen state and runs SetAssetMatchTypeID. For example, choosing the blank entry leaves
        ''' SelectedValue without a value, so all four fields become Nothing before RefreshState and
        ''' the custom method run. Picking another client leaves those four fields unchanged.
        ''' </summary>
        Public Sub BadgeClientIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try

                ' fld is only a shorter alias for _cfg.Fields; the fields written through it are
                ' the same objects that the rest of the class reads.
                Dim fld = _cfg.Fields

                ' All four checks test the same nullable SelectedValue. When the combo holds a
                ' value, none of the derived fields is touched and their previous text stays.
                If Not fld.BadgeClientIDComboBox.SelectedValue.HasValue Then
                    fld.StockCageStockLocationNameTextBox.Value = Nothing
                End If

                If Not fld.BadgeClientIDComboBox.SelectedValue.HasValue Then
                    fld.StockLayerStockLocationNameTextBox.Value = Nothing
                End If

                If Not fld.BadgeClientIDComboBox.SelectedValue.HasValue Then
                    fld.LayerCountTextBox.Value = Nothing
                End If

                If Not fld.BadgeClientIDComboBox.SelectedValue.HasValue Then
                    fld.SuggestedParentStockLocationFullNameTextBox.Value = Nothing
                End If

                ' The record is marked changed on every selection change, not only when fields
                ' were cleared, so switching from one client to another also counts as an edit.
                _cfg.DataBinder.IsDirty = True

                ' Permissions are recalculated after the dirty flag is set, so the refresh runs
                ' against the updated flag. UserInteractionType.Any with Nothing as the second
                ' argument is the same call every handler in this class makes.
                Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Any, Nothing)

                ' RefreshState comes after the clearing above, so it works on the already-blanked
                ' location fields rather than their old values.
                Me.RefreshState()

                ' The result goes into the shared _cfg.CustomMethodResult, so each handler that
                ' runs a custom method overwrites the result left by the previous one.
                _cfg.CustomMethodResult = _cfg.CustomMethods.SetAssetMatchTypeID(sender, e)
                ' An error result becomes a ScreenDataException so that it reaches the dedicated
                ' catch below and closes the screen, instead of only showing a message.
                If _cfg.CustomMethodResult.IsScreenDataException Then
                    Throw New ScreenDataException(_cfg.CustomMethodResult)
                End If
                ' A user message is shown only when the result was not an error; an error result
                ' has already left through the throw above.
                If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)

            Catch ex As ScreenDataException
                ' Screen data errors pass their message, parameter text and user-facing text to
                ' the abort routine, so more detail is recorded than in the general catch.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                ' Any other exception is passed on its own, with no parameter or user text.
                _cfg.SetAbortAndClose(ex)
            Finally
                ' The Finally block runs after either catch or after a normal finish. The screen
                ' is reported as critical only when IsAbortAndClose is set, so a clean pass leaves
                ' the screen open.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' A yes/no answer change only marks the record dirty and refreshes permissions. It clears
        ''' no fields, does not call RefreshState and runs no custom method.
        ''' </summary>
        Public Sub CleanAtCheckInYNAnswerIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                Dim fld = _cfg.Fields

                _cfg.DataBinder.IsDirty = True

                Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Any, Nothing)

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Editing the duplicate text follows the same minimal path: dirty flag and permission
        ''' refresh only.
        ''' </summary>
        Public Sub DuplicateTextTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                Dim fld = _cfg.Fields

                _cfg.DataBinder.IsDirty = True

                Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Any, Nothing)

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Mirrors the badge client handler for the label client combo. It clears the same four
        ''' fields when the selection is emptied and also finishes with SetAssetMatchTypeID.
        ''' </summary>
        Public Sub LabelClientIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try

                Dim fld = _cfg.Fields

                If Not fld.LabelClientIDComboBox.SelectedValue.HasValue Then
                    fld.StockCageStockLocationNameTextBox.Value = Nothing
                End If

                If Not fld.LabelClientIDComboBox.SelectedValue.HasValue Then
                    fld.StockLayerStockLocationNameTextBox.Value = Nothing
                End If

                If Not fld.LabelClientIDComboBox.SelectedValue.HasValue Then
                    fld.LayerCountTextBox.Value = Nothing
                End If

                If Not fld.LabelClientIDComboBox.SelectedValue.HasValue Then
                    fld.SuggestedParentStockLocationFullNameTextBox.Value = Nothing
                End If

                _cfg.DataBinder.IsDirty = True

                Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Any, Nothing)

                Me.RefreshState()

                ' The handler's own sender and e are passed through unchanged, so the custom
                ' method sees which control raised the change.
                _cfg.CustomMethodResult = _cfg.CustomMethods.SetAssetMatchTypeID(sender, e)
                If _cfg.CustomMethodResult.IsScreenDataException Then
                    Throw New ScreenDataException(_cfg.CustomMethodResult)
                End If
                If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Uses the same clear-then-refresh sequence as the client combos, but the follow-up custom
        ''' method is SetServiceContractID instead of SetAssetMatchTypeID.
        ''' </summary>
        Public Sub ManufacturerIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try

                Dim fld = _cfg.Fields

                If Not fld.ManufacturerIDComboBox.SelectedValue.HasValue Then
                    fld.StockCageStockLocationNameTextBox.Value = Nothing
                End If

                If Not fld.ManufacturerIDComboBox.SelectedValue.HasValue Then
                    fld.StockLayerStockLocationNameTextBox.Value = Nothing
                End If

                If Not fld.ManufacturerIDComboBox.SelectedValue.HasValue Then
                    fld.LayerCountTextBox.Value = Nothing
                End If

                If Not fld.ManufacturerIDComboBox.SelectedValue.HasValue Then
                    fld.SuggestedParentStockLocationFullNameTextBox.Value = Nothing
                End If

                _cfg.DataBinder.IsDirty = True

                Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Any, Nothing)

                Me.RefreshState()

                ' Runs only after RefreshState, so the service contract method sees the screen
                ' state as it stands after any clearing. Its error and message handling matches
                ' the client handlers.
                _cfg.CustomMethodResult = _cfg.CustomMethods.SetServiceContractID(sender, e)
                If _cfg.CustomMethodResult.IsScreenDataException Then
                    Throw New ScreenDataException(_cfg.CustomMethodResult)
                End If
                If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' The manufacturer serial text box tests Value Is Nothing rather than HasValue. When it
        ''' has no value, the four location fields are cleared. No custom method follows, so the
        ''' change ends at RefreshState.
        ''' </summary>
        Public Sub ManufacturerSerialNoTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try

                Dim fld = _cfg.Fields

                ' The condition is true only for a Nothing value. Any non-Nothing text leaves all
                ' four derived fields as they were.
                If fld.ManufacturerSerialNoTextBox.Value Is Nothing Then
                    fld.StockCageStockLocationNameTextBox.Value = Nothing
                End If

                If fld.ManufacturerSerialNoTextBox.Value Is Nothing Then
                    fld.StockLayerStockLocationNameTextBox.Value = Nothing
                End If

                If fld.ManufacturerSerialNoTextBox.Value Is Nothing Then
                    fld.LayerCountTextBox.Value = Nothing
                End If

                If fld.ManufacturerSerialNoTextBox.Value Is Nothing Then
                    fld.SuggestedParentStockLocationFullNameTextBox.Value = Nothing
                End If

                _cfg.DataBinder.IsDirty = True

                Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Any, Nothing)

                Me.RefreshState()

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Works like the manufacturer handler: an emptied year blanks the four fields, then
        ''' RefreshState and SetServiceContractID run in that order.
        ''' </summary>
        Public Sub ManufactureYearComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try

                Dim fld = _cfg.Fields

                If Not fld.ManufactureYearComboBox.SelectedValue.HasValue Then
                    fld.StockCageStockLocationNameTextBox.Value = Nothing
                End If

                If Not fld.ManufactureYearComboBox.SelectedValue.HasValue Then
                    fld.StockLayerStockLocationNameTextBox.Value = Nothing
                End If

                If Not fld.ManufactureYearComboBox.SelectedValue.HasValue Then
                    fld.LayerCountTextBox.Value = Nothing
                End If

                If Not fld.ManufactureYearComboBox.SelectedValue.HasValue Then
                    fld.SuggestedParentStockLocationFullNameTextBox.Value = Nothing
                End If

                _cfg.DataBinder.IsDirty = True

                Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Any, Nothing)

                Me.RefreshState()

                _cfg.CustomMethodResult = _cfg.CustomMethods.SetServiceContractID(sender, e)
                If _cfg.CustomMethodResult.IsScreenDataException Then
                    Throw New ScreenDataException(_cfg.CustomMethodResult)
                End If
                If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Same path as the manufacturer serial handler, triggered by the module serial text box:
        ''' the four fields are cleared on Nothing, the record is marked dirty, permissions are
        ''' refreshed and RefreshState runs. No custom method follows.
        ''' </summary>
        Public Sub ModuleSerialNoTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try

                Dim fld = _cfg.Fields

                If fld.ModuleSerialNoTextBox.Value Is Nothing Then
                    fld.StockCageStockLocationNameTextBox.Value = Nothing
                End If

                If fld.ModuleSerialNoTextBox.Value Is Nothing Then
                    fld.StockLayerStockLocationNameTextBox.Value = Nothing
                End If

                If fld.ModuleSerialNoTextBox.Value Is Nothing Then
                    fld.LayerCountTextBox.Value = Nothing
                End If

                If fld.ModuleSerialNoTextBox.Value Is Nothing Then
                    fld.SuggestedParentStockLocationFullNameTextBox.Value = Nothing
                End If

                _cfg.DataBinder.IsDirty = True

                Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Any, Nothing)

                Me.RefreshState()

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Uses the same clear-on-Nothing path for the caps count text box. A Nothing value here
        ''' blanks the cage, layer, layer count and suggested parent fields.
        ''' </summary>
        Public Sub NoOfCapsTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try

                Dim fld = _cfg.Fields

                If fld.NoOfCapsTextBox.Value Is Nothing Then
                    fld.StockCageStockLocationNameTextBox.Value = Nothing
                End If

                If fld.NoOfCapsTextBox.Value Is Nothing Then
                    fld.StockLayerStockLocationNameTextBox.Value = Nothing
                End If

                If fld.NoOfCapsTextBox.Value Is Nothing Then
                    fld.LayerCountTextBox.Value = Nothing
                End If

                If fld.NoOfCapsTextBox.Value Is Nothing Then
                    fld.SuggestedParentStockLocationFullNameTextBox.Value = Nothing
                End If

                _cfg.DataBinder.IsDirty = True

                Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Any, Nothing)

                Me.RefreshState()

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' The repair answer combo only sets the dirty flag and refreshes permissions; the location
        ''' fields are not touched.
        ''' </summary>
        Public Sub RepairAtCheckInYNAnswerIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                Dim fld = _cfg.Fields

                _cfg.DataBinder.IsDirty = True

                Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Any, Nothing)

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' The reverse repair answer is handled exactly like the other yes/no combos: dirty flag
        ''' plus permission refresh, with no RefreshState.
        ''' </summary>
        Public Sub ReverseRepairYNAnswerIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                Dim fld = _cfg.Fields

                _cfg.DataBinder.IsDirty = True

                Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Any, Nothing)

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Unlike the manufacturer and module serial boxes, this text box never clears the location
        ''' fields or calls RefreshState. An emptied value only marks the record dirty and refreshes
        ''' permissions.
        ''' </summary>
        Public Sub SIMIMEINoTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                Dim fld = _cfg.Fields

                _cfg.DataBinder.IsDirty = True

                Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Any, Nothing)

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub
    End Class

End Namespace
