' Holds references to a client details screen's header labels, tab strip, individual tabs and save
' and cancel buttons, plus a nullable screen number and a private configuration object, and
' implements IFields. Every member except the configuration is an auto-property with a public
' setter, so it stays Nothing until assigned.
Imports System.ComponentModel
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Tabs
Imports GALROREN.Common.Interfaces

Namespace Client.Details
    Partial Public Class Fields : Implements RalnoRo.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Because it is ReadOnly, it can be assigned only in its declaration or a constructor, and
        ''' it then keeps one reference for the life of the instance.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label
        Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Being nullable, Nothing here means no screen number has been set, which is distinct from
        ''' zero.
        ''' </summary>
        Public Property AppScreenID As Integer?
        Public Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip
        Public Property MainTab As RalnoRo.WinForms.Layout.Tabs.Tab
        Public Property ContactTab As RalnoRo.WinForms.Layout.Tabs.Tab
        Public Property InvoiceSettingsTab As RalnoRo.WinForms.Layout.Tabs.Tab
        Public Property ClientInvoiceLineTypeTab As RalnoRo.WinForms.Layout.Tabs.Tab
        Public Property ClientInvoiceGroupTab As RalnoRo.WinForms.Layout.Tabs.Tab
        Public Property ClientAssetModelTab As RalnoRo.WinForms.Layout.Tabs.Tab
        Public Property ClientBadgeLabelTab As RalnoRo.WinForms.Layout.Tabs.Tab
        Public Property ClientAssetTypeTab As RalnoRo.WinForms.Layout.Tabs.Tab
        Public Property ModelGroup_ForeignAssetTab As RalnoRo.WinForms.Layout.Tabs.Tab
        Public Property ModelGroupItem_ForeignAssetTab As RalnoRo.WinForms.Layout.Tabs.Tab
        Public Property ModelGroup_RepatAssetTab As RalnoRo.WinForms.Layout.Tabs.Tab
        Public Property ModelGroupItem_RepatAssetTab As RalnoRo.WinForms.Layout.Tabs.Tab
        ''' <summary>
        ''' The main and contact sections each have their own save and cancel pair.
        ''' </summary>
        Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property ContactSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property ContactCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
    End Class
End Namespace
