Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports Xunit

''' <summary>
''' 003 RalnoRo.WinForms: permissions (SecurityContext, ControlPermissionHelper layers) and the
''' screen abort state of Configuration.
''' </summary>
Public Class WinFormsTests

    Private Class TestConfiguration
        Inherits Configuration
    End Class

    Private Shared Function Permissions(ParamArray rows As Object()()) As DataTable
        Dim table As New DataTable
        table.Columns.Add("SecurityGroupName", GetType(String))
        table.Columns.Add("PermissionTypeID", GetType(Integer))
        For Each row In rows
            table.Rows.Add(row)
        Next
        Return table
    End Function

    <Fact>
    Public Sub SecurityContext_MapsDatabaseIdsToPermissionTypes()
        Dim context As New SecurityContext(Permissions({"Clients", 1}, {"Assets", 2}, {"Invoices", 0}))
        Assert.Equal(PermissionType.FullAccess, context.GetPermissionType("Clients"))
        Assert.Equal(PermissionType.ReadOnly, context.GetPermissionType("Assets"))
        Assert.Equal(PermissionType.FullAccess, context.GetPermissionType("Assets", True))
        Assert.Equal(PermissionType.AccessDenied, context.GetPermissionType("Invoices"))
        Assert.Equal(PermissionType.AccessDenied, context.GetPermissionType("Unknown group"))
    End Sub

    <Fact>
    Public Sub ControlPermissionHelper_MostRestrictiveLayerWins()
        Dim tab As New Tab With {.Name = "Main"}
        Assert.Equal(PermissionType.FullAccess, tab.ControlPermissions.CurrentPermissionType)
        tab.ControlPermissions.RuntimePermissionType = PermissionType.ReadOnly
        Assert.Equal(PermissionType.ReadOnly, tab.ControlPermissions.CurrentPermissionType)
        tab.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
        Assert.Equal(PermissionType.AccessDenied, tab.ControlPermissions.CurrentPermissionType)
        Assert.True(tab.ControlPermissions.IsModal)
        Assert.False(tab.IsVisible)
        tab.ControlPermissions.ModalPermissionType = PermissionType.FullAccess
        Assert.Equal(PermissionType.ReadOnly, tab.ControlPermissions.CurrentPermissionType)
    End Sub

    <Fact>
    Public Sub ControlPermissionHelper_StateLayerOnlyRisesUntilReset()
        Dim tab As New Tab
        tab.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        tab.ControlPermissions.StatePermissionType = PermissionType.FullAccess
        Assert.Equal(PermissionType.ReadOnly, tab.ControlPermissions.StatePermissionType)
        tab.ControlPermissions.ResetState()
        Assert.Equal(PermissionType.FullAccess, tab.ControlPermissions.StatePermissionType)
    End Sub

    <Fact>
    Public Sub Configuration_KeepsFirstAbortReasonUntilCleared()
        Dim configuration As New TestConfiguration
        configuration.SetAbortAndClose(New InvalidOperationException("first"), Nothing, "id=1", "Could not load")
        configuration.SetAbortAndClose(New InvalidOperationException("second"))
        Assert.True(configuration.IsAbortAndClose)
        Assert.Equal("first", configuration.AbortErrorMessage)
        Assert.Equal("Could not load", configuration.UserAbortErrorMessage)
        configuration.ClearAbortAndClose()
        Assert.False(configuration.IsAbortAndClose)
        Assert.Null(configuration.AbortException)
        configuration.AccessDenied("User has Access Denied permission for Clients Security Group", "You do not have permission")
        Assert.True(configuration.IsAbortAndClose)
        Assert.Equal("You do not have permission", configuration.UserAbortErrorMessage)
    End Sub

End Class
