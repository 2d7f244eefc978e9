-- Sample data that the start command loads into a new database.

INSERT INTO SystemSettings (BaseColor, BaseTextColor) VALUES ('#2b78e4', '#ffffff');

INSERT INTO Users (UserID, FirstName, Surname) VALUES
    ('admin', 'Alex', 'Admin'),
    ('user', 'Una', 'User');
INSERT INTO SecurityAdminRoles (UserID, Role) VALUES ('admin', 'PS Password Lists');

INSERT INTO Sites (SiteID, SiteLocation) VALUES (1, 'Internal'), (2, 'Branch Office');

INSERT INTO PasswordLists (PasswordListID, PasswordList, TreePath, Description, ListType, SiteID, PasswordStrengthPolicyID, ImageFileName, Guide, AllowExport, TimeBasedAccessRequired, ProvideAccessReason) VALUES
    (1, 'Web Servers', '\Infrastructure', 'Accounts on the web servers', 'Shared', 1, 1, NULL, 'Rotate these after each release.', 'True', 'False', 'False'),
    (2, 'Database Servers', '\Infrastructure', 'SQL service accounts', 'Shared', 1, 1, NULL, NULL, 'False', 'True', 'False'),
    (3, 'Network Devices', '\Infrastructure', 'Switches and firewalls', 'Shared', 2, 2, NULL, NULL, 'True', 'False', 'True'),
    (4, 'Finance Applications', '\Business', 'Finance team logins', 'Shared', 2, 1, NULL, NULL, 'True', 'False', 'False'),
    (5, 'Alex Personal', '\Private', 'Personal accounts', 'Private', 1, 1, NULL, NULL, 'True', 'False', 'False');

INSERT INTO Passwords (PasswordListID, Title) VALUES
    (1, 'web01 administrator'), (1, 'web02 administrator'), (1, 'IIS application pool'),
    (2, 'sa'), (2, 'SQL Agent service'),
    (3, 'Core switch'),
    (5, 'Home router');
