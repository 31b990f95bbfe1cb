CREATE TABLE Users (
    UserID TEXT PRIMARY KEY,
    FirstName TEXT,
    Surname TEXT,
    OTPSecretKey TEXT,
    OTPType INTEGER NOT NULL DEFAULT 0,
    TOTPClockDrift INTEGER NOT NULL DEFAULT 0,
    HOTPUserCounter INTEGER NOT NULL DEFAULT 0
);

CREATE TABLE PasswordLists (
    PasswordListID INTEGER PRIMARY KEY,
    PasswordList TEXT NOT NULL,
    ImageFileName TEXT NOT NULL DEFAULT ''
);

CREATE TABLE SystemSettings (
    DialogLogoFileName TEXT NOT NULL DEFAULT '',
    TOTPMaxClockDrift INTEGER NOT NULL DEFAULT 5,
    TOTPTimeStep INTEGER NOT NULL DEFAULT 30,
    HOTPOTPDigits INTEGER NOT NULL DEFAULT 6,
    HOTPLookAheadWindowSize INTEGER NOT NULL DEFAULT 10
);
INSERT INTO SystemSettings DEFAULT VALUES;

CREATE TABLE Auditing (
    AuditID INTEGER PRIMARY KEY,
    Activity TEXT,
    Description TEXT,
    PasswordListID INTEGER,
    PasswordID INTEGER,
    AuditDateTime TEXT
);
