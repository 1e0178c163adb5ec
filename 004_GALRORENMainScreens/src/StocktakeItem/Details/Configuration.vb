' Holds the screen's collaborators (view, data binder, business logic, controller, custom methods)
' and exposes them to each other through Friend read-only properties, while Initialise creates
' them and ShowScreen and Refresh drive them. The collaborator getters return Nothing until
' Initialise has built them, and they stay Nothing when Initialise exits early on access denied.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Layout.Base
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports System.ComponentModel
Imports GridStructures = RalnoRo.WinForms.Structures.Grids
Imports StructuresModel = GALROREN.Common.Structures.Model


Namespace StocktakeItem.Details

  Partial Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region "Properties"

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods
    ''' <summary>
    ''' Starts True, so once the filters are valid the content panel shows; on the first Refresh, a
    ''' spawn call with a visible filter value replaces it with whether its FilterLevel is
    ''' FilterAndContent.
    ''' </summary>
    Private _IsFilterButtonClicked As Boolean = True
    Private _SpawnParameters As SpawnParameters
    Private _CustomMethodResult As ICustomMethodResult
    Public Property IsFilterButtonClicked As Boolean
      Get
        Return _IsFilterButtonClicked
      End Get
      Set(value As Boolean)
        _IsFilterButtonClicked = value
      End Set
    End Property

    Public Property SpawnParameters As SpawnParameters
      Get
        Return _SpawnParameters
      End Get
      Set(value As SpawnParameters)
        _SpawnParameters = value
      End Set
    End Property

    Friend Property CustomMethodResult As ICustomMethodResult
      Get
        Return _CustomMethodResult
      End Get
      Set(value As ICustomMethodResult)
        _CustomMethodResult = value
      End Set
    End Property
    ''' <summary>
    ''' Looked up from the screen window on every access rather than stored; the tab navigation
    ''' helpers call GetNextControl and SelectNextControl on it.
    ''' </summary>
    Friend ReadOnly Property Screen()
      Get
        Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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
        Return _fields
      End Get
    End Property

    ''' <summary>
    ''' True only when the focused control inside the content panel is named CancelButton.
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

    Friend ReadOnly Property CustomMethods As CustomMethods
      Get
        Return _customMethods
      End Get
    End Property
#End Region

  End Class
End Namespace
