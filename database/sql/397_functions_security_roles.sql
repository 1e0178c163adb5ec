-- Role permissions (Security > Role Permissions, DBUserRoleSecurity): every role has a row per security
-- group, so that the screen, which changes existing rows, can grant any role any group. The roles and groups
-- seeded by the files before this one that have none start with Access Denied (3); Admin and System keep the
-- full access 011 gives them. A role added in User Roles gets its rows from usp_Permissions_SaveDBUserRole (110).
INSERT INTO dbo.DBUserRoleSecurity (UserRoleID, SecurityGroupID, PermissionTypeID)
SELECT r.UserRoleID, g.SecurityGroupID, 3
FROM dbo.DBUserRole r CROSS JOIN dbo.DBSecurityGroup g
ON CONFLICT (UserRoleID, SecurityGroupID) DO NOTHING;
