Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security

Namespace StocktakeStockLocation_StockCage.Editor
Public Class Fields : Implements IFields
#Region " fields class code "

    Private ReadOnly _cfg As Configuration

    Public Sub New(configuration As Configuration)
        _cfg = configuration
        HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Add Stock Cage to Stocktake"}
        HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
        MainCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        MainSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        ' The Save button and every field share the "Stocktake" security group.
        MainSaveButton.ControlPermissions.SecurityGroup = "Stocktake"
        StockLocationNameTextBox = New NonMaskedTextBox With {.Name = "StockLocationNameTextBox", .Height = 23}
        StockLocationNameTextBox.ControlPermissions.SecurityGroup = "Stocktake"
        StockLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        StockLocationNameTextBox_Label = New Label() With {.Caption = "Stock Cage Ref:"}
        StockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stocktake"
        ' IsRequired matches the asterisk on this field's label.
        StocktakeIDComboBox = New ComboBox With {.Name = "StocktakeIDComboBox", .IsRequired = True, .Height = 23}
        StocktakeIDComboBox.ControlPermissions.SecurityGroup = "Stocktake"
        ' The combo uses the Add permission type while the name text box uses Edit, so the two can
        ' be enabled under different rights.
        StocktakeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Add
        StocktakeIDComboBox_Label = New Label() With {.Caption = "Stocktake: *"}
        StocktakeIDComboBox_Label.ControlPermissions.SecurityGroup = "Stocktake"
    End Sub

#Region " IFields Members "
    ''' <summary>
    ''' Header Panel Title Label
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label
    ''' <summary>
    ''' Header Panel Sub Title Label
    ''' </summary>
    Public Property HeaderPanelSubTitleLabel As Label
    ''' <summary>
    ''' Header Panel User Info Label
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Label
    Public Property AppScreenID As Integer? = 5859
    ''' <summary>
    ''' Main Save Button (not always visible)
    ''' </summary>
    Public Property MainSaveButton As Button
    ''' <summary>
    ''' Main Cancel Button (always visible)
    ''' </summary>
    Public Property MainCancelButton As Button
#End Region

    ''' <summary>
    ''' The stock location ID that we will add this Stocktake to, will be populated from the Stock Cages form
    ''' </summary>
    Public Property StockLocationID As Integer?

    ''' <summary>
    ''' Stock location ID that comes in from the spawn parameter
    ''' </summary>
    Public Property StocktakeStockLocationID As Integer?

    Public Property StocktakeTypeID As Integer? = Nothing

    Public Property LocationID As Integer? = Nothing

    Public Property StockLocationNameTextBox As NonMaskedTextBox

    ''' <summary>
    ''' Cutom label 
    ''' </summary>
    Public Property StockLocationNameTextBox_Label As Label

    ''' <summary>
    ''' Drop down box that displays stocktake list
    ''' </summary>
    Public Property StocktakeIDComboBox As ComboBox

    ''' <summary>
    ''' Cutom label 
    ''' </summary>
    Public Property StocktakeIDComboBox_Label As Label


#End Region
End Class

''' <summary>
''' Module members are shared, so every instance of this screen reads and clears the same two cache
''' items.
''' </summary>
Module SCREENDATA
    Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem
    Public Property StocktakeIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Returns True only when the main cache item exists and has not expired, and the combo cache
    ''' item is either absent or still valid. A stale item is cleared here, so later calls fail
    ''' straight away at the null test.
    ''' </summary>
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then
            Return False
        End If

        ' The main item fails if its cache entry no longer exists or if its expiry is at or before
        ' now. With Or rather than OrElse, CacheExists runs even when the item has already
        ' expired.
        If Not GALROREN.Common.Helpers.APSV.DataLayer.StocktakeStockLocation.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        ' The combo cache is optional: Nothing counts as valid, and only a present but stale item
        ' fails the check.
        If (StocktakeIDComboBox_CACHEITEM IsNot Nothing) AndAlso (Not GALROREN.Common.Helpers.APSV.DataLayer.Stocktake_SimpleList.CacheExists(StocktakeIDComboBox_CACHEITEM.CacheItemID) Or StocktakeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
            StocktakeIDComboBox_CACHEITEM = Nothing
            Return False
        End If

        Return True
    End Function
End Module

Public Class SpawnParameters : Implements ISpawnParameters

    Private _StockLocationID As Integer?

    ''' <summary>
    ''' Both flags start False, and only the StockLocationID setter ever raises one of them.
    ''' </summary>
    Public Sub New()
        Me.HasSpawnCallValue = False
        Me.HasVisibleFilterSpawnCallValue = False
        _StockLocationID = Nothing
    End Sub


    Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
    ''' <summary>
    ''' Should always be considered False unless some spawn parameters change this value to True. Mostly used to Display the Filter Panel where the views dictate that the filter Panel MUST be visible at all times
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    ''' <summary>
    ''' Comes in from the Stock Cage form to identify the stock location we are going to add as the stocktake location
    ''' </summary>
    Public Property StockLocationID As Integer?
        Get
            Return _StockLocationID
        End Get

        Set(value As Integer?)
            _StockLocationID = value
            ' A value raises HasSpawnCallValue, but setting Nothing never lowers it back to False.
            If value.HasValue Then
                Me.HasSpawnCallValue = True
            End If
        End Set
    End Property
End Class
End Namespace
