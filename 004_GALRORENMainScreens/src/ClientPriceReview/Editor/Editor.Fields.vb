' Builds the controls for a client price review editor and keeps the cached data the screen relies
' on. Fields creates header labels, three action buttons and four input controls, each paired with
' a caption label, and tags most of them with the "Client Price Review" security group. SCREENDATA
' is a module, so its three cache items are shared program-wide rather than held per instance.
' IsValid checks the main cache item first and then the two list caches, and clears the first
' stale one it finds.
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security

Namespace ClientPriceReview.Editor
''' <summary>
''' Only the constructor holds logic here. It creates every control property except
''' HeaderPanelUserInfoLabel, which it leaves as Nothing.
''' </summary>
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

    Private ReadOnly _cfg As Configuration

    Public Property HeaderPanelTitleLabel As Label
    Public Property HeaderPanelSubTitleLabel As Label
    Public Property HeaderPanelUserInfoLabel As Label
    Public Property AppScreenID As Integer? = 5877

    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button
    Public Property MainDeleteButton As Button

    ''' <summary>
    ''' Starts as Nothing, and nothing in this class assigns it.
    ''' </summary>
    Public Property ClientPriceReviewID As Integer? = Nothing
    Public Property ClientIDComboBox_Label As Label
    Public Property ClientIDComboBox As ComboBox
    Public Property NextPriceReviewDueDateDatePicker_Label As Label
    Public Property NextPriceReviewDueDateDatePicker As DatePicker
    Public Property NotesTextBox_Label As Label
    Public Property NotesTextBox As NonMaskedTextBox
    Public Property PriceReviewCompletedByUIDComboBox_Label As Label
    Public Property PriceReviewCompletedByUIDComboBox As ComboBox
    Public Property PriceReviewDateDatePicker_Label As Label
    Public Property PriceReviewDateDatePicker As DatePicker


    ''' <summary>
    ''' Input controls get both a security group and an Edit design permission. Their labels and the
    ''' Save and Delete buttons get only the group. The Cancel button and the header labels get
    ''' neither.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration

        Me.HeaderPanelTitleLabel = New Label With {
                .Font=StyleHelper.GetFont(14, False, False),
                .ForeColor=Color.White,
                .Caption="Price Review"
                }

        Me.HeaderPanelSubTitleLabel = New Label With {
                .Font=StyleHelper.GetFont(12, False, False),
                .ForeColor=Color.Yellow
                }

        Me.MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}

        Me.MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        Me.MainSaveButton.ControlPermissions.SecurityGroup = "Client Price Review"

        Me.MainDeleteButton = New Button With {.IsDataAction = True, .Caption = "&Delete", .Height = 29, .DefaultTabStop = False}
        Me.MainDeleteButton.ControlPermissions.SecurityGroup = "Client Price Review"

        ' A caption ending in " *" marks a control created with IsRequired=True. Notes is the one
        ' input without it, and its caption has no star.
        Me.ClientIDComboBox = New ComboBox With {.Name="ClientIDComboBox", .IsRequired=True, .Height = 23}
        Me.ClientIDComboBox.ControlPermissions.SecurityGroup = "Client Price Review"
        Me.ClientIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        Me.ClientIDComboBox_Label = New Label With {.Caption="Client: *"}
        Me.ClientIDComboBox_Label.ControlPermissions.SecurityGroup = "Client Price Review"

        ' Both date pickers take the same string bounds, 01/01/1900 to 01/01/2050, and show dates
        ' as day/month/year, so 5 March 2024 displays as 05/03/2024.
        Me.NextPriceReviewDueDateDatePicker = New DatePicker With {.Name="NextPriceReviewDueDateDatePicker", .IsRequired=True, .MinValue="01/01/1900", .MaxValue="01/01/2050", .FormatString="dd/MM/yyyy", .Height = 23}
        Me.NextPriceReviewDueDateDatePicker.ControlPermissions.SecurityGroup = "Client Price Review"
        Me.NextPriceReviewDueDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Edit
        Me.NextPriceReviewDueDateDatePicker_Label = New Label With {.Caption="Next Price Review Due Date: *"}
        Me.NextPriceReviewDueDateDatePicker_Label.ControlPermissions.SecurityGroup = "Client Price Review"

        ' Notes is the only optional input and the only multi-line one, with a limit of 250000
        ' characters.
        Me.NotesTextBox = New NonMaskedTextBox With {.Name="NotesTextBox", .MaxLength=250000, .IsMultiLine=True, .Height = 23}
        Me.NotesTextBox.ControlPermissions.SecurityGroup = "Client Price Review"
        Me.NotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        Me.NotesTextBox_Label = New Label With {.Caption="Notes:"}
        Me.NotesTextBox_Label.ControlPermissions.SecurityGroup = "Client Price Review"

        Me.PriceReviewCompletedByUIDComboBox = New ComboBox With {.Name="PriceReviewCompletedByUIDComboBox", .IsRequired=True, .Height = 23}
        Me.PriceReviewCompletedByUIDComboBox.ControlPermissions.SecurityGroup = "Client Price Review"
        Me.PriceReviewCompletedByUIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        Me.PriceReviewCompletedByUIDComboBox_Label = New Label With {.Caption="Price Review Completed By: *"}
        Me.PriceReviewCompletedByUIDComboBox_Label.ControlPermissions.SecurityGroup = "Client Price Review"

        Me.PriceReviewDateDatePicker = New DatePicker With {.Name="PriceReviewDateDatePicker", .IsRequired=True, .MinValue="01/01/1900", .MaxValue="01/01/2050", .FormatString="dd/MM/yyyy", .Height = 23}
        Me.PriceReviewDateDatePicker.ControlPermissions.SecurityGroup = "Client Price Review"
        Me.PriceReviewDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Edit
        Me.PriceReviewDateDatePicker_Label = New Label With {.Caption="Price Review Date: *"}
        Me.PriceReviewDateDatePicker_Label.ControlPermissions.SecurityGroup = "Client Price Review"

    End Sub
End Class

Module SCREENDATA
    Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem
    Public Property ClientIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
    Public Property PriceReviewCompletedByUIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Returns True only when CacheItem is set and still current. A list cache item that is Nothing
    ''' is skipped and does not fail the check.
    ''' </summary>
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False

        ' Or, unlike OrElse, evaluates both sides, so ExpiryDateTime is read even when CacheExists
        ' has already returned False. An item whose expiry is one minute before Date.Now fails
        ' even if its cache still exists.
        If Not GALROREN.Common.Helpers.APSV.DataLayer.ClientPriceReview.CacheExists(CacheItem.CacheItemID) Or
           CacheItem.ExpiryDateTime<Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        ' Each failing check clears only its own item and returns at once, so items after it go
        ' unchecked on that call. For example, if the client list has expired, it becomes Nothing
        ' and False is returned. On the next call that item is skipped and the user list is
        ' checked instead.
        If Not ClientIDComboBox_CACHEITEM Is Nothing Then
            If Not GALROREN.Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheExists(ClientIDComboBox_CACHEITEM.CacheItemID) Or
               ClientIDComboBox_CACHEITEM.ExpiryDateTime<Date.Now Then
                ClientIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If

        If Not PriceReviewCompletedByUIDComboBox_CACHEITEM Is Nothing Then
            If Not GALROREN.Common.Helpers.APSV.DataLayer.DBUser_SimpleList.CacheExists(PriceReviewCompletedByUIDComboBox_CACHEITEM.CacheItemID) Or
               PriceReviewCompletedByUIDComboBox_CACHEITEM.ExpiryDateTime<Date.Now Then
                PriceReviewCompletedByUIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If

        Return True
    End Function
End Module
End Namespace
