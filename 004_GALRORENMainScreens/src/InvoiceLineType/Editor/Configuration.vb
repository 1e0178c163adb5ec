' Holds the invoice line type editor's settings and owns its collaborators: fields, data binder,
' business logic, controller and view, each created once in Initialise and reached by the others
' through this object. Initialise must run first, since until then the collaborators are Nothing
' and the other members depend on them. ShowScreen clears the cached screen data, refreshes and
' only then marks the screen initialised, while Refresh reloads the controls only when needed.
' Errors in Initialise and Refresh set the abort flag and hand the screen to
' MainForm.ScreenCriticalError.
Option Explicit On
Option Infer Off
Imports Telerik.WinControls.Primitives
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common
Imports GALROREN.Common.Helpers


Namespace InvoiceLineType.Editor


Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    Public Property SpawnParameters() As SpawnParameters

    Friend Property IsCloseOnSave() As Boolean = True
    Friend Property IsResetOnSave() As Boolean = False

#Region "Default Properties"

    ''' <summary>
    ''' Typed as Object, so calls through it such as ActiveControl and GetNextControl are resolved
    ''' at run time.
    ''' </summary>
    Friend ReadOnly Property Screen() As Object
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

    Friend ReadOnly Property Fields() As Fields
        Get
            Return _fields
        End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive() As Boolean
        Get
            ' True only when the focused control's Name is exactly "CancelButton".
            Return (Screen.ActiveControl.Name = "CancelButton")
        End Get
    End Property

#End Region

#Region "Screen Methods"

    Public Overrides Sub Initialise(spawnParameters As Interfaces.ISpawnParameters)

        ' The cast sits outside the try block, so a parameter of another type throws straight to
        ' the caller.
        Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

        IsInitialised = False
        ClearAbortAndClose()

        DialogWidth = 670
        DialogHeight = 603

        ScreenName = "InvoiceLineType.Editor"
        ScreenTitle = "Invoice Line Type"

        ' An access-denied user stops here, leaving every collaborator Nothing and IsInitialised
        ' False.
        If WFSV.CurrentUser.SecurityContext.GetPermissionType("Invoice Line Types", False) = PermissionType.AccessDenied Then
            AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Invoice Line Types"), "You do not have permission to access to this screen")
            Return
        End If

        ' Order matters: Controller's constructor wires the cancel button's Click to
        ' BusinessLogic.CancelButton_Click through this object, so Fields and BusinessLogic must
        ' already exist. The Is Nothing checks make a second Initialise reuse the existing
        ' instances.
        Try
            If _fields Is Nothing Then
                _fields = New Fields(Me)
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

        Catch screenDataException As Structures.ScreenDataException

            SetAbortAndClose(screenDataException)

        Catch exception As Exception

            SetAbortAndClose(exception)

        Finally

            If IsAbortAndClose Then
                ' Clean up the Controllers, Fields etc.
                MainForm.ScreenCriticalError(Me)

            End If

        End Try

    End Sub

    ''' <summary>
    ''' Each control and its label apply their permission separately, so a new field needs both
    ''' lines here.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

        With Fields
            .InternalDescTextBox.ControlPermissions.ApplyPermissionType()
            .InternalDescTextBox_Label.ControlPermissions.ApplyPermissionType()
            .InvoiceLineFormatNameTextBox.ControlPermissions.ApplyPermissionType()
            .InvoiceLineFormatNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .InvoiceLineTypeNameTextBox.ControlPermissions.ApplyPermissionType()
            .InvoiceLineTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .InvoicePriceBasisNameTextBox.ControlPermissions.ApplyPermissionType()
            .InvoicePriceBasisNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .InvoiceTypeNameTextBox.ControlPermissions.ApplyPermissionType()
            .InvoiceTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .IsAllowNegativePriceCheckBox.ControlPermissions.ApplyPermissionType()
            .IsAllowNegativePriceCheckBox_Label.ControlPermissions.ApplyPermissionType()
            .IsInvoiceToManufacturerClientCheckBox.ControlPermissions.ApplyPermissionType()
            .IsInvoiceToManufacturerClientCheckBox_Label.ControlPermissions.ApplyPermissionType()
            .IsPriceByAssetTypeCheckBox.ControlPermissions.ApplyPermissionType()
            .IsPriceByAssetTypeCheckBox_Label.ControlPermissions.ApplyPermissionType()
            .NominalCodeTextBox.ControlPermissions.ApplyPermissionType()
            .NominalCodeTextBox_Label.ControlPermissions.ApplyPermissionType()
            .PriceDescTextBox.ControlPermissions.ApplyPermissionType()
            .PriceDescTextBox_Label.ControlPermissions.ApplyPermissionType()

        End With

    End Sub


    Public Overrides Sub ShowScreen()

        ' The suppress flag is raised only around clearing the cached data and dropped before
        ' Refresh runs.
        WFSV.IsSuppressEvents = True
        ' Clear Cached Screen
        SCREENDATA.CacheItem = Nothing
        WFSV.IsSuppressEvents = False

        Refresh()
        DataBinder.SetControlInitialValues()
        ' Set after Refresh, so the first Refresh sees IsInitialised False and always reloads the
        ' controls.
        IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

        Try
            ' Controls reload on the first show, when the binder is dirty, or when the screen data
            ' is not valid; a clean, valid, initialised screen only reselects its initial control
            ' and menus.
            If (Not IsInitialised) OrElse (_dataBinder.IsDirty) OrElse (Not SCREENDATA.IsValid) Then
                _dataBinder.RefreshControls()
            End If

            IsContentShowing = True

            SelectInitialControl()

            If APSV.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If

        Catch screenDataException As Structures.ScreenDataException

            SetAbortAndClose(screenDataException)

        Catch ex As Exception

            SetAbortAndClose(ex)

        Finally

            ' Unlike Initialise, a failure here reaches ScreenCriticalError only when
            ' IsNotValidation is also true.
            If IsAbortAndClose AndAlso IsNotValidation Then
                ' Clean up the Controllers, Fields etc.
                MainForm.ScreenCriticalError(Me)

            End If

        End Try
    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()

        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        End If

    End Sub

    ''' <summary>
    ''' Walks the tab order from currentControl, recursing past controls whose TabStop is False.
    ''' Each call adds one to currentIndex, so with the default limit of 50 the 51st call returns
    ''' Nothing; it also returns Nothing past the last control, as GetNextControl does not wrap.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

        currentIndex += 1
        If currentIndex > limit Then Return Nothing

        Dim newCtl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

        If newCtl IsNot Nothing AndAlso Not newCtl.TabStop Then
            Return GetNextControl(newCtl, isForward, currentIndex, limit)
        Else
            Return newCtl
        End If

    End Function

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        ' Unlike GetNextControl above, this wraps at the ends, descends into nested containers and
        ' stops only on tab stops.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

#End Region

End Class

End Namespace
