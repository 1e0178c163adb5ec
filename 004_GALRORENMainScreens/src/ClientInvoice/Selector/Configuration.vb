' Holds the selector screen's state and builds its parts: Fields, DataBinder, BusinessLogic,
' Controller and View are created in Initialise and all share this object. ShowScreen clears the
' cached grid data and calls Refresh. On that first pass, Refresh seeds the controls and filters
' from SpawnParameters and then loads the grid. IsInitialised becomes True only after that pass.
' Later Refresh calls reload the grid only when it is dirty or its cached data is invalid.
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Panels
Imports GALROREN.Common
Imports GALROREN.Common.Helpers.APSV
Imports GALROREN.Common.Structures

Namespace ClientInvoice.Selector
  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region "Initialisation Code"

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller


#End Region 'Initialisation Code


#Region "Public Properties"

    Public Property IsScreenTabFilterRefreshInProgress As Boolean = False
    Public Property MainTab_IsInitialised As Boolean = False
    Public Property IsDisplayOnLoad As Boolean = True
    Public Property SpawnParameters As SpawnParameters

#End Region 'Public Properties


#Region " Internal Properties "

    Friend ReadOnly Property Screen
      Get
        Return DialogForm
      End Get
    End Property

    Friend ReadOnly Property BusinessLogic As BusinessLogic
      Get
        Return _businessLogic
      End Get
    End Property

    Friend ReadOnly Property DataBinder As DataBinder
      Get
        Return _dataBinder
      End Get
    End Property

    Friend ReadOnly Property Fields As Fields
      Get
        Return CType(MyBase.Fields, Fields)
      End Get
    End Property

    Friend ReadOnly Property View As View
      Get
        Return _view
      End Get
    End Property

#End Region 'Internal Properties


#Region " Screen Configuration "

    ''' <summary>
    ''' Resetting IsInitialised and MainTab_IsInitialised here makes the next Refresh take the full
    ''' first-load path.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

      Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

      IsInitialised = False
      MainTab_IsInitialised = False

      ClearAbortAndClose()

      'Set Form Defaults
      DialogWidth = 920
      DialogHeight = 476

      ScreenName = "ClientInvoice.Selector"
      ScreenTitle = "Select Client Invoice"

      Try
        ' Order matters: Controller's constructor attaches BusinessLogic handlers to Fields
        ' controls, so both must exist first. The Nothing checks let Initialise run again without
        ' creating a second Controller, which would attach every handler twice.
        If _fields Is Nothing Then _fields = New Fields(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)

      Catch exData As ScreenDataException
        SetAbortAndClose(exData, exData.Message, exData.ParameterText, exData.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        If IsAbortAndClose Then
          MainForm.ScreenCriticalError(Me)
        End If
      End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()
      With Fields
        .SearchTextBox.ControlPermissions.ApplyPermissionType()
        .MainCancelButton.ControlPermissions.ApplyPermissionType()
        .MainClearButton.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    Public Overrides Sub ShowScreen()
      ' Dropping the cache and the grid rows before Refresh keeps results from an earlier opening
      ' off the grid.
      Grid_DATA.CacheItem = Nothing
      Fields.Grid.Clear()
      Refresh()
      IsInitialised = True
      ' Assigning Form.CancelButton lets Escape trigger MainCancelButton, which closes the dialog
      ' with DialogResult.Cancel.
      DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl
    End Sub

    Public Overrides Sub Refresh()
      Try
        IsContentShowing = True


        ' This runs only on the first pass: controls and the client filter are seeded from
        ' SpawnParameters. IsScreenTabFilterRefreshInProgress is True only while the filter reset
        ' runs.
        If Not IsInitialised Then
          _dataBinder.RefreshControls()
          IsScreenTabFilterRefreshInProgress = True

          _dataBinder.RefreshTabFilters_MainTab()

          IsScreenTabFilterRefreshInProgress = False
        End If

        If Not Fields.Grid.IsInitialised Then Fields.Grid.Initialise()

        ' Example: on first show IsInitialised is False, so the grid loads. On a later Refresh
        ' with a clean grid and valid cache, no query is made.
        If Not IsInitialised OrElse Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
          If IsContentShowing Then _dataBinder.Refresh_Grid()
        End If

        SelectInitialControl()

      Catch exData As ScreenDataException
        SetAbortAndClose(exData, exData.Message, exData.ParameterText, exData.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        If IsAbortAndClose Then
          MainForm.ScreenCriticalError(Me)
        End If
      End Try
    End Sub

#End Region 'Screen Configuration


#Region " Screen View "

    Public Overrides Function GetScreenView() As LayoutPanel
      Return _view.CreateScreen()
    End Function

#End Region 'Screen View


    Public Overrides Sub KeyDown(key As KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()
      SelectFirstControl()
    End Sub

    Friend Sub SelectFirstControl()
      ' Starting from the form itself with wrap on selects the first tab-stop control in tab
      ' order, including controls inside nested containers.
      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

  End Class
End Namespace
