-- The log-in and each organisation's database, read as AppUser.
CREATE DATABASE IF NOT EXISTS MainDb;
USE MainDb;

CREATE TABLE IF NOT EXISTS Organisation (
    OrganisationID INT PRIMARY KEY,
    DatabaseName VARCHAR(100) NOT NULL,
    DatabaseUser VARCHAR(100) NOT NULL
);

-- UserPassword holds the bcrypt of SHA512Hash of the password.
CREATE TABLE IF NOT EXISTS UserDetails (
    UserID INT AUTO_INCREMENT PRIMARY KEY,
    EmailAddress VARCHAR(200) NOT NULL UNIQUE,
    UserPassword VARCHAR(100) NOT NULL,
    OrganisationID INT NOT NULL
);

CREATE OR REPLACE PROCEDURE UserDetails_GetLoginDetails(IN EmailAddress VARCHAR(200))
    SELECT u.UserID, u.OrganisationID, u.UserPassword
    FROM UserDetails u WHERE u.EmailAddress = EmailAddress;

CREATE OR REPLACE PROCEDURE Organisation_LoadDatabaseRecord(IN UserID INT, IN OrganisationID INT)
    SELECT o.DatabaseName, o.DatabaseUser
    FROM UserDetails u JOIN Organisation o ON o.OrganisationID = u.OrganisationID
    WHERE u.UserID = UserID AND u.OrganisationID = OrganisationID;

CREATE USER IF NOT EXISTS 'AppUser'@'localhost' IDENTIFIED BY 'PASSWORD_PLACEHOLDER';
GRANT ALL ON MainDb.* TO 'AppUser'@'localhost';
