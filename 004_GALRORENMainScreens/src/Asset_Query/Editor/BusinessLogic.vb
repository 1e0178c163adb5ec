' Drives an asset lookup screen: it fills the read-only asset fields, sets the state of the
' stock-location button, colours two status boxes, and handles the screen's keys and cancel. The
' search text is resolved to an asset ID by the CustomMethods search routine. That routine then
' calls AssetID_TextChanged, which loads every field for that ID and calls RefreshState. It then
' calls ApplyTrafficLight, which colours from the traffic-light IDs that were just loaded. All
' methods share the screen Configuration held in _cfg. Errors in the event handlers go through
' SetAbortAndClose, and when IsAbortAndClose is set the main form is told the screen failed.
Imports RalnoRo.WinForms.Base
Imports WinForms = RalnoRo.WinForms
Imports Security = RalnoRo.WinForms.Security
Imports APSV_DataLayer = GALROREN.Common.Helpers.APSV.DataLayer
Imports DataLayer = GALROREN.Common.DAL

Imports GALROREN.Common.Structures

Namespace Asset_Query.Editor
Public Class BusinessLogic

#Region " Private Members "

    ''' <summary>
    ''' Shared screen configuration through which fields, dialog, custom methods and abort flags are
    ''' reached; set once by the constructor.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Last State built by GetState; stays Nothing until RefreshState has run once.
    ''' </summary>
    Private _currentState As State

#End Region

#Region " Constructor "

    Public Sub New(config As Configuration)
        MyBase.New()

        _cfg = config
    End Sub

#End Region

#Region " Business Properties "

    ''' <summary>
    ''' Exposes the state computed by the most recent RefreshState call, not a fresh evaluation.
    ''' </summary>
    Friend ReadOnly Property CurrentState() As State
        Get
            Return _currentState
        End Get
    End Property

    ''' <summary>
    ''' Opens the editor that matches the asset's conveyor flags for its sales order line, then
    ''' refreshes the screen so edits show. IsNotConveyor is tested first, so it wins if both flags
    ''' are True. If both are False, as they are after the fields are cleared, nothing opens.
    ''' </summary>
    Public Sub MAIN_EDITSALESORDERLINE_STOCKLAYERSTOCKLOCATIONIDBUTTON_Click(sender As Object, e As EventArgs)
        With _cfg.Fields

            If .IsNotConveyor Then

                App.MainForm.OpenDialog(
                    GetType(SalesOrderLine_StockLayerStockLocationID.Editor.Configuration),
                    New SalesOrderLine_StockLayerStockLocationID.Editor.SpawnParameters With {
                        .IsCloseOnSave = True,
                        .SalesOrderLineID = _cfg.Fields.SalesOrderLineID
            }
                )
                ' Refresh after the modal dialog returns so values changed in the child editor are
                ' reloaded.
                _cfg.Refresh()

            ElseIf .IsConveyor Then
                App.MainForm.OpenDialog(
                    GetType(SalesOrderLine_WorkReq.Editor.Configuration),
                    New SalesOrderLine_WorkReq.Editor.SpawnParameters With {
                        .IsCloseOnSave = True,
                        .SalesOrderLineID = _cfg.Fields.SalesOrderLineID
            }
                )
                _cfg.Refresh()
            End If

        End With

    End Sub

#End Region

#Region " Events "

    ''' <summary>
    ''' Keyboard shortcuts for the cancel button. F11 only highlights it. Alt+C acts only when the
    ''' user has full permission on that button; it selects the button and then runs the same cancel
    ''' logic as a click.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
        Try
            With _cfg
                If e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.FullPermission Then
                        _cfg.Fields.MainCancelButton.Select()
                        ' Nothing is passed for sender and e because CancelButton_Click reads
                        ' neither.
                        _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If

            End With

        Catch ex As ScreenDataException
            ' when a screen throws a minimal exception, assume it was handled within the
            '   method and don't log anything - nor show <MainForm.ErrorReporting> (it's already happened)
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' Checked in Finally so a failure from either Catch branch reaches the main form's
            ' critical-error handling exactly once.
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Loads every shown asset value for the current AssetID and ends with RefreshState so the
    ''' button state matches the new data. Each value is read by its own query on AssetID. When
    ''' AssetID is Nothing, every field is cleared: nullable IDs and text boxes become Nothing and
    ''' the Boolean flags become False. This clears SalesOrderLineID, so RefreshState then disables
    ''' the edit button.
    ''' </summary>
    Public Sub AssetID_TextChanged(sender As Object, e As EventArgs)
        Try

            With _cfg.Fields
                If .AssetID IsNot Nothing Then
                    ' The traffic-light IDs set here and on TrafficLightID are not applied to
                    ' colours in this method; ApplyTrafficLight must be called after it.
                    .AssetMatchTypeTrafficLightID = APSV_DataLayer.Asset_Query.[Get](.AssetID).GetSingleValue(Of Integer?)(DAL.Silos.Asset_Query.Fields.ASSETMATCHTYPETRAFFICLIGHTID)
                Else
                    .AssetMatchTypeTrafficLightID = Nothing
                End If
                If .AssetID IsNot Nothing Then
                    .IsConveyor = APSV_DataLayer.Asset_Query.[Get](.AssetID).GetSingleValue(Of Boolean)(DAL.Silos.Asset_Query.Fields.ISCONVEYOR)
                Else
                    .IsConveyor = False
                End If
                If .AssetID IsNot Nothing Then
                    .IsInStock = APSV_DataLayer.Asset_Query.[Get](.AssetID).GetSingleValue(Of Boolean)(DAL.Silos.Asset_Query.Fields.ISINSTOCK)
                Else
                    .IsInStock = False
                End If
                If .AssetID IsNot Nothing Then
                    .IsNotConveyor = APSV_DataLayer.Asset_Query.[Get](.AssetID).GetSingleValue(Of Boolean)(DAL.Silos.Asset_Query.Fields.ISNOTCONVEYOR)
                Else
                    .IsNotConveyor = False
                End If
                If .AssetID IsNot Nothing Then
                    .SalesOrderLineID = APSV_DataLayer.Asset_Query.[Get](.AssetID).GetSingleValue(Of Integer?)(DAL.Silos.Asset_Query.Fields.SALESORDERLINEID)
                Else
                    .SalesOrderLineID = Nothing
                End If
                If .AssetID IsNot Nothing Then
                    .TrafficLightID = APSV_DataLayer.Asset_Query.[Get](.AssetID).GetSingleValue(Of Integer?)(DAL.Silos.Asset_Query.Fields.TRAFFICLIGHTID)
                Else
                    .TrafficLightID = Nothing
                End If
                If .AssetID IsNot Nothing Then
                    .AssetMatchTypeNameTextBox.Value = APSV_DataLayer.Asset_Query.[Get](.AssetID).GetSingleValue(Of String)(DAL.Silos.Asset_Query.Fields.ASSETMATCHTYPENAME)
                Else
                    .AssetMatchTypeNameTextBox.Value = Nothing
                End If
                If .AssetID IsNot Nothing Then
                    .AssetSerialNoTextBox.Value = APSV_DataLayer.Asset_Query.[Get](.AssetID).GetSingleValue(Of String)(DAL.Silos.Asset_Query.Fields.ASSETSERIALNO)
                Else
                    .AssetSerialNoTextBox.Value = Nothing
                End If
                If .AssetID IsNot Nothing Then
                    .AssetStatusNameTextBox.Value = APSV_DataLayer.Asset_Query.[Get](.AssetID).GetSingleValue(Of String)(DAL.Silos.Asset_Query.Fields.ASSETSTATUSNAME)
                Else
                    .AssetStatusNameTextBox.Value = Nothing
                End If
                If .AssetID IsNot Nothing Then
                    .CompositeOwnerClientNameTextBox.Value = APSV_DataLayer.Asset_Query.[Get](.AssetID).GetSingleValue(Of String)(DAL.Silos.Asset_Query.Fields.COMPOSITEOWNERCLIENTNAME)
                Else
                    .CompositeOwnerClientNameTextBox.Value = Nothing
                End If
                If .AssetID IsNot Nothing Then
                    .ConsignmentClientNameTextBox.Value = APSV_DataLayer.Asset_Query.[Get](.AssetID).GetSingleValue(Of String)(DAL.Silos.Asset_Query.Fields.CONSIGNMENTCLIENTNAME)
                Else
                    .ConsignmentClientNameTextBox.Value = Nothing
                End If
                If .AssetID IsNot Nothing Then
                    .DispatchOrderNoTextBox.Value = APSV_DataLayer.Asset_Query.[Get](.AssetID).GetSingleValue(Of Integer?)(DAL.Silos.Asset_Query.Fields.DISPATCHORDERNO)
                Else
                    .DispatchOrderNoTextBox.Value = Nothing
                End If
                If .AssetID IsNot Nothing Then
                    .InStockHandlingUnitStockLocationNameTextBox.Value = APSV_DataLayer.Asset_Query.[Get](.AssetID).GetSingleValue(Of String)(DAL.Silos.Asset_Query.Fields.INSTOCKHANDLINGUNITSTOCKLOCATIONNAME)
                Else
                    .InStockHandlingUnitStockLocationNameTextBox.Value = Nothing
                End If
                If .AssetID IsNot Nothing Then
                    .InStockStockLocationFullNameTextBox.Value = APSV_DataLayer.Asset_Query.[Get](.AssetID).GetSingleValue(Of String)(DAL.Silos.Asset_Query.Fields.INSTOCKSTOCKLOCATIONFULLNAME)
                Else
                    .InStockStockLocationFullNameTextBox.Value = Nothing
                End If
                If .AssetID IsNot Nothing Then
                    .InStockStockLocationStockLocationNameTextBox.Value = APSV_DataLayer.Asset_Query.[Get](.AssetID).GetSingleValue(Of String)(DAL.Silos.Asset_Query.Fields.INSTOCKSTOCKLOCATIONSTOCKLOCATIONNAME)
                Else
                    .InStockStockLocationStockLocationNameTextBox.Value = Nothing
                End If
                If .AssetID IsNot Nothing Then
                    .LocationNameTextBox.Value = APSV_DataLayer.Asset_Query.[Get](.AssetID).GetSingleValue(Of String)(DAL.Silos.Asset_Query.Fields.LOCATIONNAME)
                Else
                    .LocationNameTextBox.Value = Nothing
                End If
                If .AssetID IsNot Nothing Then
                    .ModelGroupNameTextBox.Value = APSV_DataLayer.Asset_Query.[Get](.AssetID).GetSingleValue(Of String)(DAL.Silos.Asset_Query.Fields.MODELGROUPNAME)
                Else
                    .ModelGroupNameTextBox.Value = Nothing
                End If
                If .AssetID IsNot Nothing Then
                    .ReturnReasonNameTextBox.Value = APSV_DataLayer.Asset_Query.[Get](.AssetID).GetSingleValue(Of String)(DAL.Silos.Asset_Query.Fields.RETURNREASONNAME)
                Else
                    .ReturnReasonNameTextBox.Value = Nothing
                End If
                If .AssetID IsNot Nothing Then
                    .SalesOrderNoTextBox.Value = APSV_DataLayer.Asset_Query.[Get](.AssetID).GetSingleValue(Of Integer?)(DAL.Silos.Asset_Query.Fields.SALESORDERNO)
                Else
                    .SalesOrderNoTextBox.Value = Nothing
                End If
                If .AssetID IsNot Nothing Then
                    .ServiceContractFullNameTextBox.Value = APSV_DataLayer.Asset_Query.[Get](.AssetID).GetSingleValue(Of String)(DAL.Silos.Asset_Query.Fields.SERVICECONTRACTFULLNAME)
                Else
                    .ServiceContractFullNameTextBox.Value = Nothing
                End If
                ' Must run after SalesOrderLineID and IsInStock are assigned above, because
                ' GetState reads them.
                RefreshState()
            End With

        Catch ex As ScreenDataException
            ' when a screen throws a minimal exception, assume it was handled within the
            '   method and don't log anything - nor show <MainForm.ErrorReporting> (it's already happened)
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Runs the custom search only when the text differs from the last processed value. A
    ''' ScreenDataException result is rethrown so the abort handling below closes the screen. A
    ''' result carrying a message is shown to the user but lets the screen continue.
    ''' </summary>
    Public Sub SearchTextBox_Validated(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                If .SearchTextBox.HasTextChanged Then
                    _cfg.CustomMethodResult = _cfg.CustomMethods.SearchTextBox_Validated(sender, e)
                    If _cfg.CustomMethodResult.IsScreenDataException Then
                        Throw New ScreenDataException(_cfg.CustomMethodResult)
                    ElseIf _cfg.CustomMethodResult.HasMessage Then
                        WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    End If
                    ' Records the current text as processed so a repeat Enter or validation with
                    ' unchanged text does not search again; skipped if an exception was thrown.
                    .SearchTextBox.ResetPrevText()
                End If
            End With

        Catch ex As ScreenDataException
            ' when a screen throws a minimal exception, assume it was handled within the
            '   method and don't log anything - nor show <MainForm.ErrorReporting> (it's already happened)
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The screen counts as valid only while the search box holds a value; an empty box returns
    ''' False.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
        If _cfg.Fields.SearchTextBox.Value Is Nothing Then

            Return False
        End If

        Return True

    End Function

#End Region

#Region " State Members "

    ''' <summary>
    ''' Builds the state from the loaded fields. The first value is True when no sales order line is
    ''' linked. The second compares IsInStock with False.
    ''' </summary>
    Protected Function GetState() As State

        With _cfg.Fields
            Return New State(
                Not .SalesOrderLineID.HasValue,
                Common.Helpers.GeneralHelpers.ExactMatch(.IsInStock, False)
            )
        End With
    End Function

    ''' <summary>
    ''' Recomputes the state and sets the edit button's permission from it. The state is reset
    ''' first, so a block from a previous asset does not carry over. Either condition alone blocks
    ''' the button. For example, an asset with SalesOrderLineID 5 that is not in stock still gets
    ''' NoPermission. ApplyPermissionType pushes the result to the control, so it must come after
    ''' both checks.
    ''' </summary>
    Public Sub RefreshState()
        Try
            With _cfg.Fields
                _currentState = GetState()
                .Main_EditSalesOrderLine_StockLayerStockLocationIDButton.ControlPermissions.ResetState()
                If _currentState.HasNoSalesOrderLineID Then
                    .Main_EditSalesOrderLine_StockLayerStockLocationIDButton.ControlPermissions.StatePermissionType = Security.PermissionType.NoPermission
                End If

                If _currentState.IsNotInStock Then
                    .Main_EditSalesOrderLine_StockLayerStockLocationIDButton.ControlPermissions.StatePermissionType = Security.PermissionType.NoPermission

                End If

                .Main_EditSalesOrderLine_StockLayerStockLocationIDButton.ControlPermissions.ApplyPermissionType()
            End With

        Catch ex As ScreenDataException
            ' when a screen throws a minimal exception, assume it was handled within the
            '   method and don't log anything - nor show <MainForm.ErrorReporting> (it's already happened)
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' DialogResult is set to Cancel before Close so the code that opened this dialog sees Cancel.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields

            _cfg.DialogForm.DialogResult = DialogResult.Cancel

            _cfg.DialogForm.Close()
        End With
    End Sub

    ''' <summary>
    ''' Colours the match-type and status boxes from their traffic-light IDs. Each box is first
    ''' reset to no foreground colour and the background that TrafficLightBGColour gives for 12.
    ''' When its ID is Nothing, a box keeps that reset look. The permission type is re-applied after
    ''' the colours change.
    ''' </summary>
    Friend Sub ApplyTrafficLight()
        With _cfg.Fields
            .AssetMatchTypeNameTextBox.ForeColor = Nothing
            .AssetMatchTypeNameTextBox.ReadOnlyBackColor = Common.Helpers.TrafficLightHelper.TrafficLightBGColour(12)

            If .AssetMatchTypeTrafficLightID IsNot Nothing Then

                .AssetMatchTypeNameTextBox.ForeColor = Common.Helpers.TrafficLightHelper.TrafficLightFGColour(.AssetMatchTypeTrafficLightID)
                .AssetMatchTypeNameTextBox.ReadOnlyBackColor = Common.Helpers.TrafficLightHelper.TrafficLightBGColour(.AssetMatchTypeTrafficLightID)

            End If

            .AssetMatchTypeNameTextBox.ControlPermissions.ApplyPermissionType()
            .AssetStatusNameTextBox.ForeColor = Nothing
            .AssetStatusNameTextBox.ReadOnlyBackColor = Common.Helpers.TrafficLightHelper.TrafficLightBGColour(12)

            If .TrafficLightID IsNot Nothing Then

                .AssetStatusNameTextBox.ForeColor = Common.Helpers.TrafficLightHelper.TrafficLightFGColour(.TrafficLightID)
                .AssetStatusNameTextBox.ReadOnlyBackColor = Common.Helpers.TrafficLightHelper.TrafficLightBGColour(.TrafficLightID)

            End If

            .AssetStatusNameTextBox.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

#End Region


End Class
End Namespace
