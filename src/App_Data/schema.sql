-- The security admin roles that each signed-in user holds.
CREATE TABLE SecurityAdminRoles (
    UserID TEXT NOT NULL,
    RoleName TEXT NOT NULL,
    PRIMARY KEY (UserID, RoleName)
);

-- Local login accounts, with the rules of the import page's CSV format table.
CREATE TABLE UserAccounts (
    UserID TEXT NOT NULL UNIQUE CHECK (length(UserID) BETWEEN 1 AND 100),
    FirstName TEXT NOT NULL CHECK (length(FirstName) BETWEEN 1 AND 50),
    Surname TEXT NOT NULL CHECK (length(Surname) BETWEEN 1 AND 50),
    EmailAddress TEXT UNIQUE CHECK (length(EmailAddress) <= 100),
    PasswordHash TEXT NOT NULL,
    PasswordSalt TEXT NOT NULL,
    SiteID INTEGER NOT NULL CHECK (typeof(SiteID) = 'integer')
);
