-- The database of the Password Lists page (SQLite).

CREATE TABLE SystemSettings (
    BaseColor TEXT NOT NULL,
    BaseTextColor TEXT NOT NULL
);

CREATE TABLE Users (
    UserID TEXT PRIMARY KEY,
    FirstName TEXT NOT NULL,
    Surname TEXT NOT NULL
);

CREATE TABLE SecurityAdminRoles (
    UserID TEXT NOT NULL REFERENCES Users (UserID),
    Role TEXT NOT NULL,
    PRIMARY KEY (UserID, Role)
);

CREATE TABLE Sites (
    SiteID INTEGER PRIMARY KEY,
    SiteLocation TEXT NOT NULL
);

-- ListType is Shared or Private. The three flags hold the text True or False.
CREATE TABLE PasswordLists (
    PasswordListID INTEGER PRIMARY KEY,
    PasswordList TEXT NOT NULL,
    TreePath TEXT NOT NULL,
    Description TEXT,
    ListType TEXT NOT NULL,
    SiteID INTEGER REFERENCES Sites (SiteID),
    PasswordStrengthPolicyID INTEGER NOT NULL,
    ImageFileName TEXT,
    Guide TEXT,
    AllowExport TEXT NOT NULL DEFAULT 'True',
    TimeBasedAccessRequired TEXT NOT NULL DEFAULT 'False',
    ProvideAccessReason TEXT NOT NULL DEFAULT 'False'
);

CREATE TABLE Passwords (
    PasswordID INTEGER PRIMARY KEY,
    PasswordListID INTEGER NOT NULL REFERENCES PasswordLists (PasswordListID),
    Title TEXT NOT NULL
);

CREATE TABLE Auditing (
    AuditID INTEGER PRIMARY KEY,
    ActivityDate TEXT NOT NULL,
    UserID TEXT,
    ActivityType TEXT NOT NULL,
    Description TEXT NOT NULL,
    PasswordListID INTEGER,
    PasswordID INTEGER
);

-- The page size that each user keeps for each grid and screen resolution; 0 is all records.
CREATE TABLE GridSettings (
    UserID TEXT NOT NULL,
    GridName TEXT NOT NULL,
    ScreenResolution TEXT NOT NULL,
    PageSize INTEGER NOT NULL,
    PRIMARY KEY (UserID, GridName, ScreenResolution)
);
