' Holds, as settable properties, the labels, buttons, text boxes, combo boxes, check boxes, date
' picker and tabs of a list screen with a header, a collapsible filter panel and a grid tab, plus
' a read-only configuration field and three nullable integers. The class is partial and implements
' IFields, so other code can reach every control through one object. Apart from AppScreenID, no
' property here has an initialiser, so each control property is Nothing until something assigns
' it. Most filter inputs are paired with a property ending in _Label for their caption.
Imports GALROREN.Common
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Helpers

Namespace ClientInvoiceLine.List

    Partial Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Because the field is ReadOnly, it can be assigned only in its declaration or in a
        ''' constructor of this class. No property here exposes it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Property HeaderPanelTitleLabel As Label
        Public Property HeaderPanelSubTitleLabel As Label
        Public Property HeaderPanelUserInfoLabel As Label
        ''' <summary>
        ''' The panel keeps separate collapse and expand buttons and separate expanded and collapsed
        ''' labels, so each state has its own control rather than one control that is re-captioned.
        ''' </summary>
        Public Property FilterPanelClearButton As Button
        Public Property FilterPanelFilterButton As Button
        Public Property FilterPanelExpandedFilterLabel As Label
        Public Property FilterPanelCollapsedFilterLabel As Label
        Public Property FilterPanelCollapseButton As Button
        Public Property FilterPanelExpandButton As Button
        Public Property Filter_ValidationLabel As Label

        ''' <summary>
        ''' Nullable, so Nothing stands for no screen ID rather than zero. The initialiser runs before
        ''' the constructor body, so the value is already set while the controls are built.
        ''' </summary>
        Public Property AppScreenID As Integer? = 5869
        Public Property Tabs As TabStrip
        Public Property GridTab As Tab
        Public Property ExportClientInvoiceLineButton As Button
        Public Property ClientIDFilterComboBox As ComboBox
        Public Property ClientIDFilterComboBox_Label As Label

        ''' <summary>
        ''' The ID selectors use three parts: a free-text box, a button and a label. The nullable
        ''' ClientInvoiceID beside it can hold Nothing for "no invoice chosen", which keeps that
        ''' case apart from an ID of zero.
        ''' </summary>
        Public Property ClientInvoiceIDFilterSelector As NonMaskedTextBox

        Public Property ClientInvoiceID As Integer?

        Public Property ClientInvoiceIDFilterSelector_Button As Button

        Public Property ClientInvoiceIDFilterSelector_Label As Label
        Public Property InvoiceLineTypeIDFilterComboBox As ComboBox
        Public Property InvoiceLineTypeIDFilterComboBox_Label As Label
        Public Property ProcessedDateFilterDatePicker As DatePicker
        Public Property ProcessedDateFilterDatePicker_Label As Label
        Public Property HazardousBatteryConsignmentClientIDFilterComboBox As ComboBox
        Public Property HazardousBatteryConsignmentClientIDFilterComboBox_Label As Label
        Public Property AssetTypeIDFilterComboBox As ComboBox
        Public Property AssetTypeIDFilterComboBox_Label As Label
        Public Property AssetModelIDFilterComboBox As ComboBox
        Public Property AssetModelIDFilterComboBox_Label As Label
        Public Property SmartMeterGroupIDFilterComboBox As ComboBox
        Public Property SmartMeterGroupIDFilterComboBox_Label As Label
        Public Property HazardGroupIDFilterComboBox As ComboBox
        Public Property HazardGroupIDFilterComboBox_Label As Label
        Public Property ClientPriceIDFilterComboBox As ComboBox
        Public Property ClientPriceIDFilterComboBox_Label As Label
        ''' <summary>
        ''' These are two independent check boxes, not one tri-state box, and nothing in this class
        ''' keeps them from both being checked.
        ''' </summary>
        Public Property HasClientPriceFilterCheckBox As CheckBox
        Public Property HasClientPriceFilterCheckBox_Label As Label
        Public Property HasNoClientPriceFilterCheckBox As CheckBox
        Public Property HasNoClientPriceFilterCheckBox_Label As Label
        Public Property AssetSerialNoFilterTextBox As NonMaskedTextBox
        Public Property AssetSerialNoFilterTextBox_Label As Label
        Public Property ServiceContractIDFilterComboBox As ComboBox
        Public Property ServiceContractIDFilterComboBox_Label As Label

        ''' <summary>
        ''' SalesOrderID follows the same pattern as ClientInvoiceID. It is nullable, so an unset
        ''' order stays Nothing instead of zero.
        ''' </summary>
        Public Property SalesOrderIDFilterSelector As NonMaskedTextBox

        Public Property SalesOrderID As Integer?

        Public Property SalesOrderIDFilterSelector_Button As Button

        Public Property SalesOrderIDFilterSelector_Label As Label
        Public Property ClientInvoiceGroupIDFilterComboBox As ComboBox
        Public Property ClientInvoiceGroupIDFilterComboBox_Label As Label
        ''' <summary>
        ''' The number filters use MaskedNumericTextBox(Of Integer), typed to Integer. Serial number
        ''' and stock location use NonMaskedTextBox for free text.
        ''' </summary>
        Public Property DispatchOrderNoFilterTextBox As MaskedNumericTextBox(Of Integer)
        Public Property DispatchOrderNoFilterTextBox_Label As Label
        Public Property DispatchLoadNoFilterTextBox As MaskedNumericTextBox(Of Integer)
        Public Property DispatchLoadNoFilterTextBox_Label As Label
        Public Property CertificateNoFilterTextBox As MaskedNumericTextBox(Of Integer)
        Public Property CertificateNoFilterTextBox_Label As Label
        Public Property StockLocationNameFilterTextBox As NonMaskedTextBox

    End Class

End Namespace
