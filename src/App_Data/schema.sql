CREATE TABLE Users (UserID TEXT PRIMARY KEY, UserName TEXT NOT NULL, EmailAddress TEXT NOT NULL DEFAULT '', SiteID INTEGER NOT NULL DEFAULT 0);
CREATE TABLE SecurityGroups (SecurityGroupID INTEGER PRIMARY KEY, SecurityGroupName TEXT NOT NULL, ADSecurityGroup BIT NOT NULL DEFAULT 0, SiteID INTEGER NOT NULL DEFAULT 0);
CREATE TABLE SecurityGroupMembership (SecurityGroupID INTEGER NOT NULL REFERENCES SecurityGroups, UserID TEXT NOT NULL REFERENCES Users, PRIMARY KEY (SecurityGroupID, UserID));
CREATE TABLE PasswordLists (PasswordListID INTEGER PRIMARY KEY, PasswordList TEXT NOT NULL, ImageFileName TEXT NOT NULL DEFAULT '', PropagatePermissions BIT NOT NULL DEFAULT 0);
-- An entry is for a user (UserID) or a security group (SecurityGroupID); Permissions: V(iew), M(odify), A(dmin).
CREATE TABLE PasswordListACL (PasswordListACLID INTEGER PRIMARY KEY, PasswordListID INTEGER NOT NULL REFERENCES PasswordLists, UserID TEXT REFERENCES Users,
    SecurityGroupID INTEGER REFERENCES SecurityGroups, Permissions TEXT NOT NULL, AccessExpiresAt DATETIME, MobileAccess BIT NOT NULL DEFAULT 1, Notes TEXT NOT NULL DEFAULT '');
CREATE TABLE GridSettings (UserID TEXT, GridName TEXT, ScreenResolution TEXT, Value TEXT NOT NULL, PRIMARY KEY (UserID, GridName, ScreenResolution));
