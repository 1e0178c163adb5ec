' Sets up and runs one editor screen. Initialise checks the "Assets" permission, then creates the
' Fields, CustomMethods, DataBinder, BusinessLogic, Controller and View objects and hands each one
' this object, so they reach one another through its properties. ShowScreen clears the cached item
' and calls Refresh while IsInitialised is still False. That first pass rebinds the controls and
' runs the PostInitialise hook, and later refreshes skip both unless the data is dirty or invalid.
' Any exception is caught and sent to SetAbortAndClose. The focus helpers at the end move through
' the form's tab order.
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers

Namespace SalesOrderLine_StockLayerStockLocationID.Editor
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region "Private"

    ''' <summary>
    ''' Each collaborator is created once in Initialise and is given this Configuration, so all of
    ''' them share its state rather than holding their own copies.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods
#End Region '(Private variables).

    ''' <summary>
    ''' By default a save closes the editor and does not reset its contents.
    ''' </summary>
    Public Sub New()
        IsCloseOnSave = True
        IsResetOnSave = False
    End Sub

#Region "Public (Shared) Properties"

    Private _SpawnParameters As SpawnParameters
    Public Property SpawnParameters() As SpawnParameters
        Get
            Return _SpawnParameters
        End Get
        Set(latestSpawnParameters As SpawnParameters)
            _SpawnParameters = latestSpawnParameters
        End Set
    End Property

    ''' <summary>
    ''' Holds the last result returned by a custom-method hook. Refresh reads HasMessage and
    ''' IsValidation from it to choose between showing a message and throwing.
    ''' </summary>
    Private _CustomMethodResult As Common.Structures.ICustomMethodResult
    Friend Property CustomMethodResult() As Common.Structures.ICustomMethodResult
        Get
            Return _CustomMethodResult
        End Get
        Set(latestCustomMethodResult As Common.Structures.ICustomMethodResult)
            _CustomMethodResult = latestCustomMethodResult
        End Set
    End Property

    Private _IsCloseOnSave As Boolean
    Friend Property IsCloseOnSave() As Boolean
        Get
            Return _IsCloseOnSave
        End Get
        Set(latestIsCloseOnSave As Boolean)
            _IsCloseOnSave = latestIsCloseOnSave
        End Set
    End Property

    Private _IsResetOnSave As Boolean
    Friend Property IsResetOnSave() As Boolean
        Get
            Return _IsResetOnSave
        End Get
        Set(latestIsResetOnSave As Boolean)
            _IsResetOnSave = latestIsResetOnSave
        End Set
    End Property
#End Region

#Region "Friend Properties"
    ''' <summary>
    ''' Typed as Object, so calls such as ActiveControl, GetNextControl and SelectNextControl on it
    ''' are resolved late against DialogForm.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
        Get
            Return DialogForm
        End Get
    End Property

    Friend ReadOnly Property BusinessLogic() As BusinessLogic
        Get
            Return _businessLogic
        End Get
    End Property

    Friend ReadOnly Property DataBinder() As DataBinder
        Get
            Return _dataBinder
        End Get
    End Property

    ''' <summary>
    ''' Casts the base class's _fields, so it returns Nothing until Initialise has created the
    ''' Fields object.
    ''' </summary>
    Friend ReadOnly Property Fields() As Fields
        Get
            Return DirectCast(_fields, Fields)
        End Get
    End Property

    ''' <summary>
    ''' Compares the Name of the focused control with the literal "CancelButton".
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            Return CBool(Screen.ActiveControl.Name = "CancelButton")
        End Get
    End Property

    Friend ReadOnly Property CustomMethods() As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Resets the flags, sets a fixed dialog size and title, and checks permission before any
    ''' collaborator exists. When access is denied it returns before the Try block, so the Finally
    ''' block never runs for that case.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
        Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

        ' Leaving this False makes the next Refresh rebind the controls and run PostInitialise.
        IsInitialised = False
        ClearAbortAndClose()

        'Set the width and height here for the window size of the screen
        DialogWidth = 1020
        DialogHeight = 516

        'Initialise the variables that have the screen name, and the Screen Title. 
        ScreenName = "SalesOrderLine_StockLayerStockLocationID.Editor"
        ScreenTitle = "Move Asset to Stock Cage"

        If (WFSV.CurrentUser.SecurityContext.GetPermissionType("Assets", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied) Then
            AccessDenied($"User has Access Denied permission for {"Assets"} Security Group",
                        "You do not have permission to access to this screen",
                        "Initialise")
            Return
        End If

        Try

            ' The Is Nothing guards make a repeated Initialise reuse the existing objects.
            ' CustomMethods.Initialise runs only after all six objects exist.
            If _fields Is Nothing Then
                _fields = New Fields(Me) 'Create the Fields Object
            End If

            If _customMethods Is Nothing Then
                _customMethods = New CustomMethods(Me)
            End If

            If _dataBinder Is Nothing Then
                _dataBinder = New DataBinder(Me)
            End If

            If _businessLogic Is Nothing Then
                _businessLogic = New BusinessLogic(Me)
            End If

            If _controller Is Nothing Then
                _controller = New Controller(Me)
            End If

            If _view Is Nothing Then
                _view = New View(Me)
            End If

            _customMethods.Initialise()
        Catch ex As Common.Structures.ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_StockLayerStockLocationID\SalesOrderLine_StockLayerStockLocationID.Editor\Configuration.vb", "Initialise")
        Catch ex As Exception
            SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_StockLayerStockLocationID\SalesOrderLine_StockLayerStockLocationID.Editor\Configuration.vb", "Initialise")
        Finally
            ' Unlike Refresh, this reports every abort to the main form without checking
            ' IsNotValidation.
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try
    End Sub

    ''' <summary>
    ''' Each control applies its own permission type, and each label is handled next to its text
    ''' box. A control added to Fields gets no permissions until it is added to this list.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            .AssetSerialNoTextBox.ControlPermissions.ApplyPermissionType()
            .AssetSerialNoTextBox_Label.ControlPermissions.ApplyPermissionType()
            .LayerCountTextBox.ControlPermissions.ApplyPermissionType()
            .LayerCountTextBox_Label.ControlPermissions.ApplyPermissionType()
            .StockCageStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
            .StockCageStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .StockLayerStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
            .StockLayerStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .SuggestedParentStockLocationFullNameTextBox.ControlPermissions.ApplyPermissionType()
            .SuggestedParentStockLocationFullNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .SuggestedStockCageStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
            .SuggestedStockCageStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .AssetModelNameTextBox.ControlPermissions.ApplyPermissionType()
            .AssetModelNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .AssetStatusNameTextBox.ControlPermissions.ApplyPermissionType()
            .AssetStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .AssetTypeNameTextBox.ControlPermissions.ApplyPermissionType()
            .AssetTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .CompositeOwnerClientNameTextBox.ControlPermissions.ApplyPermissionType()
            .CompositeOwnerClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ConsignmentClientNameTextBox.ControlPermissions.ApplyPermissionType()
            .ConsignmentClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .CriticalFailureCategoryNameTextBox.ControlPermissions.ApplyPermissionType()
            .CriticalFailureCategoryNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ModelGroupNameTextBox.ControlPermissions.ApplyPermissionType()
            .ModelGroupNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ParentStockLocationFullNameTextBox.ControlPermissions.ApplyPermissionType()
            .ParentStockLocationFullNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ReturnReasonNameTextBox.ControlPermissions.ApplyPermissionType()
            .ReturnReasonNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .ServiceContractFullNameTextBox.ControlPermissions.ApplyPermissionType()
            .ServiceContractFullNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .StockLocationFullNameTextBox.ControlPermissions.ApplyPermissionType()
            .StockLocationFullNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .WorkFlowTypeNameTextBox.ControlPermissions.ApplyPermissionType()
            .WorkFlowTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .Main_AddStockCageButton.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Sub ShowScreen()
        ' The cached item is cleared with events suppressed, so clearing it does not fire change
        ' handlers.
        WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing
        WFSV.IsSuppressEvents = False
        ' This runs while IsInitialised is still False, so Refresh always rebinds and runs
        ' PostInitialise exactly once per show.
        Me.Refresh()

        ' Pressing Enter on the dialog triggers the main Save button.
        CType(DialogForm, Form).AcceptButton = Me.Fields.MainSaveButton.ButtonControl
        ' Initial values are recorded only after the first Refresh has filled the controls.
        Me.DataBinder.SetControlInitialValues()

        IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
        Try
            ' Rebinds only when the screen is first showing, when the binder is dirty, or when the
            ' data is invalid. For example, an initialised screen that is clean and valid keeps
            ' its current control values.
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
                _dataBinder.RefreshControls()
            End If
            IsContentShowing = True

            If Not IsInitialised Then
                CustomMethodResult = _customMethods.PostInitialise
                If CustomMethodResult.HasMessage Then
                    ' A validation message is shown and the screen closes through
                    ' ValidateAndClose. Any other message becomes a ScreenDataException, which the
                    ' catch below turns into an abort.
                    If CustomMethodResult.IsValidation Then
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(CustomMethodResult.Message, False)
                        ValidateAndClose()
                        Return
                    Else
                        Throw New Common.Structures.ScreenDataException(CustomMethodResult)
                    End If
                End If
            End If

            ' Steps run in this order: permissions for View interaction, then state, then focus,
            ' then the traffic light.
            _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.View, Nothing)
            _businessLogic.RefreshState()
            SelectInitialControl()
            _businessLogic.ApplyTrafficLight()

            If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

        Catch ex As Common.Structures.ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_StockLayerStockLocationID\SalesOrderLine_StockLayerStockLocationID.Editor\Configuration.vb", "Refresh")
        Catch ex As Exception
            SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_StockLayerStockLocationID\SalesOrderLine_StockLayerStockLocationID.Editor\Configuration.vb", "Refresh")
        Finally
            ' An abort is reported to the main form only when IsNotValidation also holds.
            If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
        End Try
    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub
#End Region

#Region "Focus"

    ''' <summary>
    ''' Falls back to the first tab stop when no initial control is set.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstControl()
        End If
    End Sub

    ''' <summary>
    ''' Recursively skips controls whose TabStop is False and counts each step in currentIndex. If
    ''' the next three controls are not tab stops, calls 1 to 3 skip them and call 4 returns the
    ''' fourth control. The call after the limit, the 51st by default, returns Nothing. It also
    ''' returns Nothing when the form has no further control, because this search does not wrap.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
        currentIndex = currentIndex + 1
        If currentIndex > limit Then Return Nothing
        Dim MyControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
        If MyControl IsNot Nothing AndAlso Not MyControl.TabStop Then
            Return GetNextControl(MyControl, isForward, currentIndex, limit)
        Else
            Return MyControl
        End If
    End Function

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        ' Unlike GetNextControl, this wraps around, counts only tab stops and goes into nested
        ' containers.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
        ' Starting from the form itself selects its first tab stop. A NonMaskedTextBox that gets
        ' focus then has its selection reset.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
        If TypeOf (Screen.ActiveControl) Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
            CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
        End If
    End Sub
#End Region

End Class
End Namespace
