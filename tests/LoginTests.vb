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

    Dim dal = OpenDataLayer(_db)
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

  ''' <summary>
  ''' The session check MainForm runs each minute (VerifySession with the login time): a session begun before the
  ''' user's forced log-out (as the security job sets after a password reset) is refused with its notes, a later one stands.
  ''' </summary>
  <Fact>
  Public Sub SessionBegunBeforeAForcedLogOutIsRefusedWithItsNotes()
    Dim dal = OpenDataLayer(_db)
    Dim saved = dal.DBUser.Save(Nothing, "Forced", "forced@localhost", True, Nothing, "FL", "forced" & Guid.NewGuid().ToString("N").Substring(0, 8), 3, False, Nothing, Nothing, False, False, Nothing, False, False)
    Assert.True(saved.Success, saved.ExtendedErrorMessage)
    Dim loggedIn = Date.Now.AddSeconds(-5)
    Assert.True(dal.DBUser_ForcedLogOutDateTime.Execute(saved.ReturnValue, "Your password has been reset").Success)

    Dim refused = SecurityHelper.VerifySession(_db.SecurityWebServiceURL, saved.ReturnValue, 0, 0, 0, loggedIn)
    Assert.True(refused.IsCriticalError)
    Assert.Equal("Your password has been reset", refused.CriticalErrorMessage)
    Assert.False(SecurityHelper.VerifySession(_db.SecurityWebServiceURL, saved.ReturnValue, 0, 0, 0, Date.Now.AddSeconds(5)).IsCriticalError)
  End Sub

  ''' <summary>Every role, seeded or added in User Roles, has a permission per security group for Role Permissions to change.</summary>
  <Fact>
  Public Sub EveryRoleHasAPermissionPerSecurityGroup()
    Dim dal = OpenDataLayer(_db)
    Dim role = dal.DBUserRole.Save(Nothing, "Role " & Guid.NewGuid().ToString("N").Substring(0, 8), False, False, False, Nothing)
    Assert.True(role.Success, role.ExtendedErrorMessage)
    Dim groups = dal.DBSecurityGroup.Get(False).Data.Rows.Count
    Dim rows = dal.DBUserRoleSecurity.Get(Nothing).Data.AsEnumerable()
    For Each roleID In {3, CInt(role.ReturnValue)}
      Dim permissions = rows.Where(Function(r) r.Field(Of Integer)("USERROLEID") = roleID).ToList()
      Assert.Equal(groups, permissions.Count)
      Assert.All(permissions, Sub(r) Assert.Equal(3, r.Field(Of Integer)("PERMISSIONTYPEID")))
    Next
  End Sub

End Class
