' Lazily creates and caches the editor's Fields, View and DataBinder, each built with this
' configuration so they can reach one another through it. It also holds the spawn parameters that
' the data binder reads when a new item is opened. ClearConfig drops the cached fields, so the
' next access builds new controls. SetIDsOfControls then sets the screen ID and registers the
' controls under their property names.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers.ScreenHelper

Namespace PickListItem.Editor

    Partial Public Class Configuration
        Inherits BaseConfiguration

        Private _fields As Fields
        Public ReadOnly Property Fields As Fields
            Get
                If _fields Is Nothing Then _fields = New Fields(Me)
                Return _fields
            End Get
        End Property

        Public ReadOnly Property View As View
            Get
                If _view Is Nothing Then _view = New View(Me)
                Return _view
            End Get
        End Property

        Public ReadOnly Property DataBinder As DataBinder
            Get
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                Return _dataBinder
            End Get
        End Property

#Region " Spawning "

        Private _spawnParameters As SpawnParameters
        Public ReadOnly Property SpawnParameters As SpawnParameters
            Get
                ' Created empty on first access; DataBinder.RefreshControls reads PickListID from
                ' it for a new, uninitialised item.
                If _spawnParameters Is Nothing Then _spawnParameters = New SpawnParameters()
                Return _spawnParameters
            End Get
        End Property
#End Region

        Public Overrides Sub ClearConfig()
            _fields = Nothing
        End Sub

        Public Overrides Sub SetIDsOfControls()
            ScreenID = Fields.AppScreenID
            ' NameOf yields the property name, e.g. "HeaderPanelTitleLabel", so the registered key
            ' follows any rename of the property.
            ControlProvider.SetControl(Fields.HeaderPanelTitleLabel, NameOf(Fields.HeaderPanelTitleLabel))
            ControlProvider.SetControl(Fields.HeaderPanelSubTitleLabel, NameOf(Fields.HeaderPanelSubTitleLabel))
            ControlProvider.SetControl(Fields.HeaderPanelUserInfoLabel, NameOf(Fields.HeaderPanelUserInfoLabel))
            ControlProvider.SetControl(Fields.MainCancelButton, NameOf(Fields.MainCancelButton))
            ControlProvider.SetControl(Fields.MainSaveButton, NameOf(Fields.MainSaveButton))

            ControlProvider.SetControl(Fields.ItemStockLocationNameTextBox, NameOf(Fields.ItemStockLocationNameTextBox))
        End Sub
    End Class

End Namespace
