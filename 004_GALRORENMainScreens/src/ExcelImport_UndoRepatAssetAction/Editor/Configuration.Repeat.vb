' Ties the Fields, View, BusinessLogic and CustomMethods types of this import screen to the base
' configuration. The spawn overrides move the client ID into and out of the spawn parameters, and
' a screen reset rechecks the shared cached import item.
Namespace ExcelImport_UndoRepatAssetAction.Editor
Public Class Configuration : Inherits RalnoRo.WinForms.Base.Configuration(Of Configuration, Fields, View, BusinessLogic, CustomMethods)
    
#Region "Constructors"

    Public Sub New()
        MyBase.New()
        InitialiseConfiguration(Me)
    End Sub

#End Region

#Region "Overrides"

    Public Overrides Sub AfterResetScreen()

        ' The result is ignored; the call is made so that a stale or expired cached item gets
        ' cleared.
        SCREENDATA.IsValid()

    End Sub

    Public Overrides Sub PrepareSpawnParameters(ByVal sender As Object)
        MyBase.PrepareSpawnParameters(sender)

        Fields.ClientID = SpawnParameters.ClientID
        ' The lookup must return at least one client, because the name is taken from the first
        ' item.
        Fields.ClientName = Common.DAL.Client.Client.GetList(New With {.ClientID = SpawnParameters.ClientID}).Item(0).ClientName

    End Sub

    Public Overrides Sub SetSpawnParameters(ByVal sender As Object)
        MyBase.SetSpawnParameters(sender)

        ' This mirrors PrepareSpawnParameters, so a spawned screen receives the same client.
        SpawnParameters.ClientID = Fields.ClientID

    End Sub

    Public Overrides Sub SetFilterSpawnParameters(ByVal sender As Object)
        MyBase.SetFilterSpawnParameters(sender)

    End Sub

    Public Overrides Sub PrepareFilterSpawnParameters(ByVal sender As Object, ByVal spawngridScreenConfiguration As RalnoRo.WinForms.Interfaces.IScreenConfiguration)
        MyBase.PrepareFilterSpawnParameters(sender, spawngridScreenConfiguration)

    End Sub

#End Region

End Class
End Namespace
