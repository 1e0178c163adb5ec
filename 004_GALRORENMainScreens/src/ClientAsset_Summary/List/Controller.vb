' Connects the list screen's buttons and filter combo boxes to handlers on the business logic
' object when it is constructed, and keeps no state of its own. Each filter combo box sends value
' changes to its own handler and the Enter key to FilterButton_Click, the same handler as the
' filter button.
Namespace ClientAsset_Summary.List

  Public Class Controller
    ''' <summary>
    ''' Needs config.Fields and config.BusinessLogic to exist already. Every new Controller adds the
    ''' handlers again, so a second instance built on the same fields would fire each handler twice.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
      With config.Fields
        AddHandler .EditExcelImport_ClientAssetImport_TorviNoButton.Click, AddressOf config.BusinessLogic.EDITEXCELIMPORT_CLIENTASSETIMPORT_TORVINOBUTTON_Click
        AddHandler .EditClientAssetImport_TorviNoButton.Click, AddressOf config.BusinessLogic.EDITCLIENTASSETIMPORT_TORVINOBUTTON_Click


        AddHandler .FilterPanelFilterButton.Click, AddressOf config.BusinessLogic.FilterButton_Click
        AddHandler .FilterPanelClearButton.Click, AddressOf config.BusinessLogic.ClearFilterButton_Click
        AddHandler .FilterPanelCollapseButton.Click, AddressOf config.BusinessLogic.CollapseFilterButton_Click
        AddHandler .FilterPanelExpandButton.Click, AddressOf config.BusinessLogic.ExpandFilterButton_Click

        AddHandler .ClientIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.ClientIDFilterComboBox_SelectedValueChanged
        AddHandler .ClientIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
        AddHandler .AssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.AssetTypeIDFilterComboBox_SelectedValueChanged
        AddHandler .AssetTypeIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
        AddHandler .AssetModelIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.AssetModelIDFilterComboBox_SelectedValueChanged
        AddHandler .AssetModelIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
        AddHandler .ManufacturerIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.ManufacturerIDFilterComboBox_SelectedValueChanged
        AddHandler .ManufacturerIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      End With
    End Sub



  End Class


End Namespace
