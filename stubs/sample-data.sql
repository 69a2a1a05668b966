-- Sample data for a run by hand (./start loads it into a new database); stands in for what the rest of the program keeps.
-- Sign in as alice, administrator of list 1.
INSERT INTO Users (UserID, UserName, EmailAddress, SiteID) VALUES
    ('alice', 'Alice Admin', 'alice@example.com', 0),
    ('bob', 'Bob Builder', 'bob@example.com', 0),
    ('carol', 'Carol Contractor', 'carol@example.com', 2);
INSERT INTO SecurityGroups (SecurityGroupID, SecurityGroupName, ADSecurityGroup, SiteID) VALUES
    (1, 'Helpdesk', 0, 0),
    (2, 'Domain Admins', 1, 0);
INSERT INTO SecurityGroupMembership (SecurityGroupID, UserID) VALUES (1, 'bob'), (2, 'alice');
INSERT INTO PasswordLists (PasswordListID, PasswordList, ImageFileName, PropagatePermissions) VALUES
    (1, 'Web Servers', 'server.png', 0),
    (2, 'Network Devices', '', 1);
INSERT INTO PasswordListACL (PasswordListID, UserID, SecurityGroupID, Permissions, AccessExpiresAt, MobileAccess, Notes) VALUES
    (1, 'alice', NULL, 'A', NULL, 1, ''),
    (1, 'bob', NULL, 'M', '2027-06-30 17:00:00', 1, ''),
    (1, 'carol', NULL, 'V', NULL, 0, 'Contractor until the migration is done'),
    (1, NULL, 1, 'V', NULL, 1, ''),
    (1, NULL, 2, 'M', NULL, 1, ''),
    (2, 'alice', NULL, 'A', NULL, 1, ''),
    (2, NULL, 1, 'V', NULL, 1, '');
