' Builds the controls and shared data for the move-stock-cage editor. The Fields constructor
' creates the header labels, the Save and Close buttons, two required name entry boxes and three
' current-placement boxes, and ties the boxes and their labels to the "Stock Location Move"
' security group. DataBinder reads and writes these controls through the configuration and fills
' them from the cache item held in the SCREENDATA module. It takes its default cage name from
' SpawnParameters.StockLocationName.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security

Namespace StockLocation_MoveStockCage.Editor

    Public Class Fields
        Implements IFields

        Private ReadOnly _cfg As Configuration

        Public Property HeaderPanelTitleLabel As Label
        Public Property HeaderPanelSubTitleLabel As Label
        Public Property HeaderPanelUserInfoLabel As Label

        Public Property AppScreenID As Integer? = 5562
        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button

        ''' <summary>
        ''' Nothing means no location is loaded. DataBinder reads cached values only when this has a
        ''' value, and replaces it with the save procedure's return value after a successful save.
        ''' </summary>
        Public Property StockLocationID As Integer? = Nothing

        ''' <summary>
        ''' Kept as a plain string rather than a control; DataBinder fills it from the cache item's
        ''' type name.
        ''' </summary>
        Public Property StockLocationTypeName As String = Nothing
        Public Property ParentStockLocationNameTextBox_Label As Label
        Public Property ParentStockLocationNameTextBox As NonMaskedTextBox
        Public Property StockLocationNameTextBox_Label As Label
        Public Property StockLocationNameTextBox As NonMaskedTextBox

        Public Property CurrentHandlingUnitStockLocationNameTextBox_Label As Label
        Public Property CurrentHandlingUnitStockLocationNameTextBox As NonMaskedTextBox
        Public Property CurrentLocationNameTextBox_Label As Label
        Public Property CurrentLocationNameTextBox As NonMaskedTextBox
        Public Property CurrentStockLocationStockLocationNameTextBox_Label As Label
        Public Property CurrentStockLocationStockLocationNameTextBox As NonMaskedTextBox

#Region "Construction Methods"

        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration
            ' The header labels use fixed font sizes of 14 and 12; only the title gets a caption
            ' here, and the subtitle is created without one.
            HeaderPanelTitleLabel = New Label With {
                                        .Font = StyleHelper.GetFont(14, False, False),
                                        .ForeColor = Color.White,
                                        .Caption = "Move Stock Cage"
                                    }

            HeaderPanelSubTitleLabel = New Label With {
                                        .Font = StyleHelper.GetFont(12, False, False),
                                        .ForeColor = Color.Yellow
                                    }

            MainCancelButton = New Button With {
                .Name = "CancelButton",
                .Caption = "&Close",
                .Height = 29,
                .DefaultTabStop = False
            }

            ' Flagged as a data action and, below, given the same security group as the editable
            ' fields, unlike the Close button, which gets no group.
            MainSaveButton = New Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }

            ' Save is tied to the same security group as the fields. The two name entry boxes use
            ' ApplicationReadAndWrite, while the current-placement boxes use ApplicationRead.
            MainSaveButton.ControlPermissions.SecurityGroup = "Stock Location Move"

            ' Required and limited to 75 characters; its text is what Main_Save sends as the
            ' parent name.
            ParentStockLocationNameTextBox = New NonMaskedTextBox() With {.Name = "ParentStockLocationNameTextBox", .IsRequired = True, .MaxLength = 75, .Height = 23}
            ParentStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Stock Location Move"
            ParentStockLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ApplicationReadAndWrite
            ParentStockLocationNameTextBox_Label = New Label With
            {
                .Caption = "Stock Location / Handling Unit: *"
            }
            ParentStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Location Move"
            ' Same settings as the parent box; DataBinder runs this box's Validated handler itself
            ' on refresh when no location is loaded yet.
            StockLocationNameTextBox = New NonMaskedTextBox() With {.Name = "StockLocationNameTextBox", .IsRequired = True, .MaxLength = 75, .Height = 23}
            StockLocationNameTextBox.ControlPermissions.SecurityGroup = "Stock Location Move"
            StockLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ApplicationReadAndWrite
            StockLocationNameTextBox_Label = New Label With
            {
                .Caption = "Stock Cage: *"
            }
            StockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Location Move"

            ' Not required and given no MaxLength; DataBinder only clears these three boxes on
            ' first load.
            CurrentHandlingUnitStockLocationNameTextBox = New NonMaskedTextBox() With {.Name = "CurrentHandlingUnitStockLocationNameTextBox", .Height = 23}
            CurrentHandlingUnitStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Stock Location Move"
            CurrentHandlingUnitStockLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ApplicationRead
            CurrentHandlingUnitStockLocationNameTextBox_Label = New Label With
            {
                .Caption = "Current Handling Unit:"
            }
            CurrentHandlingUnitStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup =
"Stock Location Move"


            CurrentLocationNameTextBox = New NonMaskedTextBox() With {.Name = "CurrentLocationNameTextBox", .Height = 23}
            CurrentLocationNameTextBox.ControlPermissions.SecurityGroup = "Stock Location Move"
            CurrentLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ApplicationRead
            CurrentLocationNameTextBox_Label = New Label With
            {
                .Caption = "Current Location:"
            }
            CurrentLocationNameTextBox_Label.ControlPermissions.SecurityGroup =
"Stock Location Move"


            CurrentStockLocationStockLocationNameTextBox = New NonMaskedTextBox() With {.Name = "CurrentStockLocationStockLocationNameTextBox", .Height = 23}
            CurrentStockLocationStockLocationNameTextBox.ControlPermissions.SecurityGroup = "Stock Location Move"
            CurrentStockLocationStockLocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ApplicationRead
            CurrentStockLocationStockLocationNameTextBox_Label = New Label With
            {
                .Caption = "Current Stock Location:"
            }
            CurrentStockLocationStockLocationNameTextBox_Label.ControlPermissions.SecurityGroup =
"Stock Location Move"

        End Sub

#End Region

    End Class

    ''' <summary>
    ''' A VB module, so CacheItem is a single value shared by every editor instance rather than one
    ''' per form.
    ''' </summary>
    Module SCREENDATA

        Public Property CacheItem As CacheItem

        ''' <summary>
        ''' Returns False and clears CacheItem when it is missing, no longer known to the
        ''' StockLocation_SimpleList cache, or expired. Expiry counts as reached when ExpiryDateTime
        ''' equals the current time. OrElse short-circuits, so CacheItemID is never read from a
        ''' Nothing item.
        ''' </summary>
        Public Function IsValid() As Boolean

            If CacheItem Is Nothing OrElse
               Not APSV.DataLayer.StockLocation_SimpleList.CacheExists(SCREENDATA.CacheItem.CacheItemID) OrElse
                    CacheItem.ExpiryDateTime <= DateTime.Now Then
                SCREENDATA.CacheItem = Nothing
                Return False
            End If

            Return True
        End Function

    End Module

    ''' <summary>
    ''' Carries the values passed in when the screen is spawned; the interface flags report whether
    ''' any were supplied.
    ''' </summary>
    Public Class SpawnParameters
        Implements ISpawnParameters

        ''' <summary>
        ''' Starts False and is only switched on by the StockLocationName setter.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        ''' <summary>
        ''' Never changed in this class, so it stays False.
        ''' </summary>
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        ''' <summary>
        ''' Setting a non-Nothing name marks a spawn value. Setting Nothing later leaves the flag
        ''' True, because the setter never resets it. DataBinder copies this name into the cage box
        ''' on first load when no location ID is set.
        ''' </summary>
        Public Property StockLocationName As String
            Get
                Return _StockLocationName
            End Get
            Set(value As String)
                _StockLocationName = value
                If value IsNot Nothing Then HasSpawnCallValue = True
            End Set
        End Property

        Private _StockLocationName As String = Nothing

    End Class
End Namespace
