' Builds the controls and parameter slots for a client price batch update editor: a header panel,
' Save and Close buttons, an editable from-date with two increment inputs, and three name boxes.
' The constructor creates every control with its label and puts each one in the same "Client Price
' Batch Update" security group. Editable inputs get Edit design permission and name boxes get
' View. Screen parameters and price counts start as Nothing until other code fills them. A module
' beside the class holds one cache item for the screen, reports whether it can still be used, and
' clears it when it can't.
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Interfaces

Namespace ClientPriceItem.Editor

Public Class Fields
    Implements IFields

#Region "Private members"

    ''' <summary>
    ''' Configuration passed to the constructor, fixed for the lifetime of the object.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#End Region

#Region "Form-level Controls - header panel, buttons"

    Public Property HeaderPanelTitleLabel As Label
    Public Property HeaderPanelSubTitleLabel As Label
    Public Property HeaderPanelUserInfoLabel As Label

    Public Property AppScreenID As Integer? = 5875 ' Set the screen's AppScreenID here to define default Page/Tab sort order

    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button

#End Region

#Region "Screen Parameters"

    ''' <summary>
    ''' These are nullable so that an ID or price that was never supplied stays Nothing and is not
    ''' mistaken for 0.
    ''' </summary>
    Public Property AssetTypeID As Integer? = Nothing
    Public Property ClientID As Integer? = Nothing
    Public Property ClientPrice As Decimal? = Nothing
    Public Property ClientPriceItemID As Integer? = Nothing
    Public Property InvoiceLineTypeID As Integer? = Nothing

    ''' <summary>
    ''' These stay Nothing until assigned, so a count not yet worked out differs from a real count
    ''' of zero.
    ''' </summary>
    Public Property CurrentPriceCount As Integer? = Nothing
    Public Property FuturePriceWithDifferentFromDateCount As Integer? = Nothing
    Public Property FuturePriceWithSameFromDateCount As Integer? = Nothing
    Public Property NoFuturePriceCount As Integer? = Nothing

#End Region

#Region "Controls"

    Public Property FromDateDatePicker_Label As Label
    Public Property FromDateDatePicker As DatePicker

    Public Property IncrementAmountTextBox_Label As Label
    Public Property IncrementAmountTextBox As MaskedNumericTextBox(Of Decimal)

    Public Property IncrementPercentTextBox_Label As Label
    Public Property IncrementPercentTextBox As MaskedNumericTextBox(Of Decimal)

    Public Property AssetTypeNameTextBox_Label As Label
    Public Property AssetTypeNameTextBox As NonMaskedTextBox

    Public Property ClientNameTextBox_Label As Label
    Public Property ClientNameTextBox As NonMaskedTextBox

    Public Property InvoiceLineTypeNameTextBox_Label As Label
    Public Property InvoiceLineTypeNameTextBox As NonMaskedTextBox

#End Region

    ''' <summary>
    ''' Creates every control up front, so all of these properties are non-Nothing once construction
    ''' finishes. Each input and its label get the same security group string.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)

        _cfg = configuration

        ' The title has a fixed caption. The subtitle below gets no caption here, so it is empty
        ' until something else sets one.
        HeaderPanelTitleLabel = New Label With {
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14.0F, False, False),
            .ForeColor = Color.White,
            .Caption = "Client Price Batch Update"
        }

        HeaderPanelSubTitleLabel = New Label With {
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12.0F, False, False),
            .ForeColor = Color.Yellow
        }

        MainCancelButton = New Button With {.Name = "CancelButton",
                                            .Caption = "&Close",
                                            .Height = 29,
                                            .DefaultTabStop = False}

        ' Only Save is marked as a data action and placed in the security group. Close gets
        ' neither.
        MainSaveButton = New Button With {.IsDataAction = True,
                                          .Caption = "&Save",
                                          .Height = 29,
                                          .DefaultTabStop = False}
        MainSaveButton.ControlPermissions.SecurityGroup = "Client Price Batch Update"
        ' ===================================================================================

        FromDateDatePicker = New DatePicker With {.Name = "FromDateDatePicker",
                                                  .IsRequired = True,
                                                  .MinValue = "01/01/1900",
                                                  .MaxValue = "01/01/2050",
                                                  .FormatString = "dd/MM/yyyy",
                                                  .Height = 23}
        ' The picker above is required and takes dates from 01/01/1900 to 01/01/2050, shown
        ' day-first as dd/MM/yyyy. Edit design permission goes to the three inputs the user
        ' changes. The name boxes further down get View.
        FromDateDatePicker.ControlPermissions.SecurityGroup = "Client Price Batch Update"
        FromDateDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
        ' The trailing asterisk marks the field as required, matching IsRequired on the picker.
        FromDateDatePicker_Label = New Label With {.Caption = "Price From Date: *"}
        FromDateDatePicker_Label.ControlPermissions.SecurityGroup = "Client Price Batch Update"
        ' ===================================================================================

        IncrementAmountTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "IncrementAmountTextBox",
                                                                       .MinValue = 0,
                                                                       .MaxValue = 1000000000000D,
                                                                       .MaxLength = 13,
                                                                       .FormatString = "c2",
                                                                       .Height = 23}
        ' The amount box above accepts 0 up to 1000000000000. That maximum has 13 digits, which is
        ' exactly the MaxLength of 13. The "c2" format shows it as currency with two decimals.
        IncrementAmountTextBox.ControlPermissions.SecurityGroup = "Client Price Batch Update"
        IncrementAmountTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
        IncrementAmountTextBox_Label = New Label With {.Caption = "Increment Amount:"}
        IncrementAmountTextBox_Label.ControlPermissions.SecurityGroup = "Client Price Batch Update"
        ' ===================================================================================

        IncrementPercentTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "IncrementPercentTextBox",
                                                                       .MinValue = 0D,
                                                                       .MaxLength = 28,
                                                                       .FormatString = "p2",
                                                                       .Height = 23}
        ' The percent box above has a minimum of 0 and no maximum, only a 28-character length
        ' limit. Under the standard .NET "p2" format a stored 0.05 displays as 5.00 %.
        IncrementPercentTextBox.ControlPermissions.SecurityGroup = "Client Price Batch Update"
        IncrementPercentTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
        IncrementPercentTextBox_Label = New Label With {.Caption = "Increment Percent:"}
        IncrementPercentTextBox_Label.ControlPermissions.SecurityGroup = "Client Price Batch Update"
        ' ===================================================================================


        AssetTypeNameTextBox = New NonMaskedTextBox With {.Name = "AssetTypeNameTextBox",
                                                          .Height = 23}
        ' View design permission here, and on the client and invoice line type boxes, because
        ' these show looked-up names rather than values the user enters.
        AssetTypeNameTextBox.ControlPermissions.SecurityGroup = "Client Price Batch Update"
        AssetTypeNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.View
        AssetTypeNameTextBox_Label = New Label With {.Caption = "Asset Type:"}
        AssetTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "Client Price Batch Update"
        ' ===================================================================================

        ClientNameTextBox = New NonMaskedTextBox With {.Name = "ClientNameTextBox",
                                                          .Height = 23}
        ClientNameTextBox.ControlPermissions.SecurityGroup = "Client Price Batch Update"
        ClientNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.View
        ClientNameTextBox_Label = New Label With {.Caption = "Client:"}
        ClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Client Price Batch Update"
        ' ===================================================================================

        InvoiceLineTypeNameTextBox = New NonMaskedTextBox With {.Name = "InvoiceLineTypeNameTextBox",
                                                          .Height = 23}
        InvoiceLineTypeNameTextBox.ControlPermissions.SecurityGroup = "Client Price Batch Update"
        InvoiceLineTypeNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.View
        InvoiceLineTypeNameTextBox_Label = New Label With {.Caption = "Invoice Line Type:"}
        InvoiceLineTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "Client Price Batch Update"
        ' ===================================================================================

    End Sub

End Class

''' <summary>
''' Module members are shared, so the single CacheItem below is seen by every caller in the
''' application, not per screen instance.
''' </summary>
Friend Module SCREENDATA


    ''' <summary>
    ''' Nothing until set. IsValid resets it to Nothing whenever the item is found unusable.
    ''' </summary>
    Public Property CacheItem As Common.DAL.Framework.CacheItem


    ''' <summary>
    ''' The item is unusable when it is Nothing, when CacheExists reports no stored cache for its
    ''' CacheItemID, or when its expiry is at or before now. OrElse stops a Nothing item from
    ''' reaching the two later checks. The plain Or means that for a non-Nothing item both of those
    ''' checks always run. Example: expiry 10:00:00 checked at 10:00:00 gives Compare 0, so the item
    ''' is invalid.
    ''' </summary>
    Public Function IsValid() As Boolean

        IsValid = True

        If CacheItem Is Nothing _
        OrElse (Not Common.Helpers.APSV.DataLayer.ClientPriceItem.CacheExists(CacheItem.CacheItemID) _
        Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0) Then
            ' Clearing the item here means the next caller sees Nothing and fails at the first
            ' check without querying the store.
            CacheItem = Nothing
            Return False
        End If

        Return True

    End Function

End Module
End Namespace
