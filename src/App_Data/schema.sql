CREATE TABLE PR_PasswordPolicies (PasswordPolicyID INTEGER PRIMARY KEY, PolicyName NVARCHAR(100), PolicyDescription NVARCHAR(1000), MinimumLowerCaseCharacters SMALLINT, MinimumUpperCaseCharacters SMALLINT, MinimumNumericCharacters SMALLINT, MinimumSymbolCharacters SMALLINT, PreferredPasswordLength SMALLINT, RequiresUpperAndLowerCase BIT, PolicyOrder INTEGER);
-- A user's row carries its UserID, an AD group's its SecurityGroupID; All Users & Security Groups is UserID '0' and SecurityGroupID 0.
CREATE TABLE PR_PasswordPoliciesACL (PasswordPolicyID INTEGER, UserID NVARCHAR(100), SecurityGroupID INTEGER);
CREATE TABLE PR_UserAccounts (UserID NVARCHAR(100) PRIMARY KEY, FirstName NVARCHAR(100), Surname NVARCHAR(100));
CREATE TABLE PR_SecurityGroups (SecurityGroupID INTEGER PRIMARY KEY, SecurityGroupName NVARCHAR(100));
CREATE TABLE SecurityAdminRoles (UserID NVARCHAR(100), RoleName NVARCHAR(100));
CREATE TABLE GridSettings (UserID NVARCHAR(100), GridName NVARCHAR(100), ScreenResolution NVARCHAR(20), GridSize NVARCHAR(10));
INSERT INTO PR_PasswordPolicies VALUES (1, 'Default Password Policy', 'Applies where no other policy does.', 1, 1, 1, 1, 12, 1, 1);
INSERT INTO SecurityAdminRoles VALUES ('admin', 'PR Password Policies');
