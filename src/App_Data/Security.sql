CREATE TABLE SystemSettings (
  BuildNo TEXT NOT NULL DEFAULT '1',
  PageTitle TEXT NOT NULL DEFAULT 'Security - Login',
  DialogTitle TEXT NOT NULL DEFAULT 'Sign in',
  DialogLogoFileName TEXT NOT NULL DEFAULT '',
  BackgroundFileName TEXT NOT NULL DEFAULT '',
  DeniedIPAuthOption TEXT NOT NULL DEFAULT '0',
  SystemWideAuthenticationOption TEXT NOT NULL DEFAULT '0',
  BruteForceAttempts INTEGER NOT NULL DEFAULT 5,
  DisableFormsPasswordResets TEXT NOT NULL DEFAULT 'False',
  SmtpServer TEXT NOT NULL DEFAULT 'localhost',
  SmtpPort INTEGER NOT NULL DEFAULT 2525,
  AlertEmailAddress TEXT NOT NULL DEFAULT 'security@localhost'
);
INSERT INTO SystemSettings DEFAULT VALUES;

CREATE TABLE UserAccounts (
  UserID TEXT PRIMARY KEY,
  Salt TEXT NOT NULL,
  PasswordHash TEXT NOT NULL,
  ResetPasswordFirstLogon BOOLEAN NOT NULL DEFAULT 0,
  FormsPassReset TEXT NOT NULL DEFAULT '',
  LastLoginDate TEXT
);

CREATE TABLE AllowedIPRanges (FirstAddress TEXT NOT NULL, LastAddress TEXT NOT NULL);

CREATE TABLE Auditing (Activity TEXT, Description TEXT, UserAccountID INTEGER, ObjectID INTEGER, DateTime TEXT);
