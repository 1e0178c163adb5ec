' The login as the program's start runs it (004 MainForm.Login): the security web service checks the
' password, then the user row and the permissions come through their Silos from the database.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Security
Imports Xunit

<Collection("database")>
Public Class LoginTests

  Private ReadOnly _db As DatabaseFixture

  Public Sub New(db As DatabaseFixture)
    _db = db
  End Sub

  <Fact>
  Public Sub RightPasswordGivesTheUserAndPermissionsOfTheMenus()
    Dim result = SecurityHelper.VerifyLogin(DatabaseFixture.UserName, DatabaseFixture.Password, "test-device", _db.SecurityWebServiceURL)
    Assert.True(result.Success, result.ErrorMessage)
    Assert.False(result.IsTwoFactorAccessCodeRequired)

    Dim dal = _db.NewDataLayer()
    Assert.True(dal.OpenConn($"127.0.0.1,{_db.Port}", DatabaseFixture.Database, DatabaseFixture.UserName, DatabaseFixture.Password), dal.DBConnection.ConnectionError)
    Dim user = dal.DBUser.Get(result.DBUserID)
    Assert.True(user.Success AndAlso user.IsSingleRow, user.ExtendedErrorMessage)
    Dim userName = user.Data.Rows(0).Field(Of String)(Silos.DBUser.Fields.USERNAME)
    Assert.Equal(DatabaseFixture.User, userName)

    Dim permissions = dal.DBUserPermission.Get(userName)
    Assert.True(permissions.Success, permissions.ExtendedErrorMessage)
    Dim context As New SecurityContext(permissions.Data)
    Assert.Equal(PermissionType.FullAccess, context.GetPermissionType("Asset Full List"))
  End Sub

  <Fact>
  Public Sub WrongPasswordGivesTheMessageTheLoginShows()
    Dim result = SecurityHelper.VerifyLogin(DatabaseFixture.UserName, "not-the-password", "test-device", _db.SecurityWebServiceURL)

    Assert.False(result.Success)
    Assert.Null(result.DBUserID)
    Assert.Equal("The username or password is incorrect", result.ErrorMessage)
  End Sub

End Class
