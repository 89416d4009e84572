-- One organisation's own database, used as the DatabaseUser that MainDb names for it. UserID is
-- the user's id in MainDb.
CREATE DATABASE IF NOT EXISTS OrganisationDb;
USE OrganisationDb;

-- Timesheets and engineers' time

CREATE TABLE IF NOT EXISTS TimeSheet (
    LogID INT AUTO_INCREMENT PRIMARY KEY,
    UserID INT NOT NULL,
    OrganisationID INT NOT NULL,
    ActionDate DATE,
    ActionTime TIME,
    ActionID INT,
    Latitude DOUBLE,
    Longitude DOUBLE
);

CREATE TABLE IF NOT EXISTS Engineer (
    UserID INT PRIMARY KEY,
    UserName VARCHAR(100) NOT NULL
);

CREATE TABLE IF NOT EXISTS Client (
    ClientID INT AUTO_INCREMENT PRIMARY KEY,
    ClientName VARCHAR(100) NOT NULL,
    Address1 VARCHAR(100),
    Address2 VARCHAR(100),
    Address3 VARCHAR(100),
    Town VARCHAR(50),
    Postcode VARCHAR(10),
    PhoneNo VARCHAR(30)
);

CREATE TABLE IF NOT EXISTS JobStatus (
    StatusID INT PRIMARY KEY,
    StatusDescription VARCHAR(50) NOT NULL
);

CREATE TABLE IF NOT EXISTS Job (
    JobID INT AUTO_INCREMENT PRIMARY KEY,
    ClientID INT NOT NULL,
    UserID INT,
    JobTitle VARCHAR(100) NOT NULL,
    Notes VARCHAR(2000),
    StatusID INT,
    FinancialValue DECIMAL(12,2)
);

-- YearNo and WeekNo are the ISO year and week of the day, DayNo its weekday from 1 (Monday).
CREATE TABLE IF NOT EXISTS JobEngineerTime (
    JobID INT NOT NULL,
    UserID INT NOT NULL,
    YearNo INT NOT NULL,
    WeekNo INT NOT NULL,
    DayNo INT NOT NULL,
    TaskNo INT NOT NULL,
    SaveDateTime DATETIME,
    NumberOfPeople INT,
    HoursNormal DOUBLE,
    RateNormal DOUBLE,
    HoursOvertime DOUBLE,
    RateOvertime DOUBLE,
    HoursDouble DOUBLE,
    RateDouble DOUBLE,
    Expenses DOUBLE,
    Subsistence DOUBLE,
    Mileage INT,
    BriefNotes VARCHAR(600),
    MarkAsCompleted INT,
    PRIMARY KEY (JobID, UserID, YearNo, WeekNo, DayNo, TaskNo)
);

CREATE OR REPLACE PROCEDURE TimeSheet_LoadRecord(IN UserID INT, IN OrganisationID INT)
    SELECT t.LogID, t.UserID, t.OrganisationID, t.ActionDate, t.ActionTime, t.ActionID, t.Latitude, t.Longitude
    FROM TimeSheet t WHERE t.UserID = UserID AND t.OrganisationID = OrganisationID ORDER BY t.LogID;

CREATE OR REPLACE PROCEDURE TimeSheet_SaveRecord(IN LogID INT, IN UserID INT, IN OrganisationID INT,
    IN ActionDate DATE, IN ActionTime TIME, IN Action INT, IN Latitude DOUBLE, IN Longtitude DOUBLE)
    INSERT INTO TimeSheet (UserID, OrganisationID, ActionDate, ActionTime, ActionID, Latitude, Longitude)
    VALUES (UserID, OrganisationID, ActionDate, ActionTime, Action, Latitude, Longtitude);

CREATE OR REPLACE PROCEDURE Job_LoadRecordByUserID(IN UserID INT)
    SELECT j.JobID AS ID, j.JobTitle AS `Value` FROM Job j WHERE j.UserID = UserID ORDER BY j.JobID;

CREATE OR REPLACE PROCEDURE JobEngineerTime_LoadRecord(IN JobID INT, IN UserID INT, IN `Date` DATE)
    SELECT e.* FROM JobEngineerTime e
    WHERE e.JobID = JobID AND e.UserID = UserID AND e.YearNo = YEARWEEK(`Date`, 3) DIV 100
        AND e.WeekNo = WEEK(`Date`, 3) AND e.DayNo = WEEKDAY(`Date`) + 1
    ORDER BY e.TaskNo;

CREATE OR REPLACE PROCEDURE JobEngineerTime_SaveRecord(IN JobID INT, IN UserID INT, IN `Date` DATE, IN TaskNo INT,
    IN HoursNormal DOUBLE, IN HoursOvertime DOUBLE, IN HoursDouble DOUBLE, IN Expenses DOUBLE, IN Subsistence DOUBLE,
    IN Mileage INT, IN BriefNotes VARCHAR(600), IN MarkAsCompleted INT, IN NumberOfPeople INT)
    REPLACE INTO JobEngineerTime (JobID, UserID, YearNo, WeekNo, DayNo, TaskNo, SaveDateTime, NumberOfPeople,
        HoursNormal, HoursOvertime, HoursDouble, Expenses, Subsistence, Mileage, BriefNotes, MarkAsCompleted)
    VALUES (JobID, UserID, YEARWEEK(`Date`, 3) DIV 100, WEEK(`Date`, 3), WEEKDAY(`Date`) + 1, TaskNo, NOW(),
        NumberOfPeople, HoursNormal, HoursOvertime, HoursDouble, Expenses, Subsistence, Mileage, BriefNotes,
        MarkAsCompleted);

-- The Worx24 API: clients, contacts, jobs, product services and devices

CREATE TABLE IF NOT EXISTS ClientContact (
    ContactID INT AUTO_INCREMENT PRIMARY KEY,
    ClientID INT NOT NULL,
    Title VARCHAR(20),
    Forename VARCHAR(400),
    Surname VARCHAR(400),
    `Position` VARCHAR(30),
    PhoneNo VARCHAR(30),
    MobileNo VARCHAR(30),
    EmailAddress VARCHAR(200)
);

CREATE TABLE IF NOT EXISTS ClientProductService (
    ProductServiceID BIGINT AUTO_INCREMENT PRIMARY KEY,
    ClientID INT NOT NULL,
    Description VARCHAR(60),
    AccountRef VARCHAR(80),
    UserName VARCHAR(80),
    `Password` VARCHAR(20),
    Notes VARCHAR(3000),
    Supplier INT
);

CREATE TABLE IF NOT EXISTS DeviceType (
    DeviceTypeID INT PRIMARY KEY,
    DeviceTypeDescription VARCHAR(50) NOT NULL
);

CREATE TABLE IF NOT EXISTS ClientDevice (
    DeviceID BIGINT AUTO_INCREMENT PRIMARY KEY,
    ClientID INT NOT NULL,
    DeviceTypeID INT,
    Description VARCHAR(80),
    UserName VARCHAR(80),
    `Password` VARCHAR(20),
    Notes VARCHAR(3000)
);

CREATE OR REPLACE PROCEDURE API_GetClient(IN SearchValue VARCHAR(100))
    SELECT c.ClientID, c.ClientName, c.Address1, c.Address2, c.Address3, c.Town, c.Postcode, c.PhoneNo
    FROM Client c WHERE c.ClientName LIKE CONCAT('%', SearchValue, '%') ORDER BY c.ClientName;

CREATE OR REPLACE PROCEDURE GetClientContactByClientID(IN ClientID INT)
    SELECT c.ContactID AS ID, CONCAT_WS(' ', c.Forename, c.Surname) AS `Value`
    FROM ClientContact c WHERE c.ClientID = ClientID ORDER BY c.ContactID;

CREATE OR REPLACE PROCEDURE ClientContact_LoadRecord(IN ClientID INT, IN ContactID INT)
    SELECT c.* FROM ClientContact c WHERE c.ClientID = ClientID AND c.ContactID = ContactID;

-- A ContactID of 0 adds a contact; another changes that one.
DELIMITER //
CREATE OR REPLACE PROCEDURE API_SaveClientContact(IN ClientID INT, IN ContactID INT, IN Title VARCHAR(20),
    IN Forename VARCHAR(400), IN Surname VARCHAR(400), IN `Position` VARCHAR(30), IN PhoneNo VARCHAR(30),
    IN MobileNo VARCHAR(30), IN EmailAddress VARCHAR(200))
BEGIN
    IF ContactID = 0 THEN
        INSERT INTO ClientContact (ClientID, Title, Forename, Surname, `Position`, PhoneNo, MobileNo, EmailAddress)
        VALUES (ClientID, Title, Forename, Surname, `Position`, PhoneNo, MobileNo, EmailAddress);
        SET ContactID = LAST_INSERT_ID();
    ELSE
        UPDATE ClientContact c SET c.Title = Title, c.Forename = Forename, c.Surname = Surname,
            c.`Position` = `Position`, c.PhoneNo = PhoneNo, c.MobileNo = MobileNo, c.EmailAddress = EmailAddress
        WHERE c.ClientID = ClientID AND c.ContactID = ContactID;
    END IF;
    SELECT ContactID AS NewContactID;
END //
DELIMITER ;

CREATE OR REPLACE PROCEDURE API_GetClientJobList(IN ClientID INT)
    SELECT j.JobID AS ID, j.JobTitle AS `Value` FROM Job j WHERE j.ClientID = ClientID ORDER BY j.JobID;

CREATE OR REPLACE PROCEDURE API_GetClientJobListByStatus(IN UserID INT, IN StatusID BIGINT)
    SELECT j.JobID AS ID, j.JobTitle AS `Value` FROM Job j
    WHERE j.UserID = UserID AND j.StatusID = StatusID ORDER BY j.JobID;

CREATE OR REPLACE PROCEDURE Job_LoadRecord(IN JobID INT)
    SELECT j.JobID, j.JobTitle, j.Notes, j.StatusID, s.StatusDescription, e.UserName, j.FinancialValue
    FROM Job j LEFT JOIN JobStatus s ON s.StatusID = j.StatusID LEFT JOIN Engineer e ON e.UserID = j.UserID
    WHERE j.JobID = JobID;

DELIMITER //
CREATE OR REPLACE PROCEDURE API_UpdateClientJob(IN JobID INT, IN Description VARCHAR(2000), IN StatusID BIGINT)
BEGIN
    UPDATE Job j SET j.Notes = Description, j.StatusID = StatusID WHERE j.JobID = JobID;
    SELECT JobID AS JobID;
END //
DELIMITER ;

CREATE OR REPLACE PROCEDURE Job_GetStatuses()
    SELECT s.StatusID AS ID, s.StatusDescription AS `Value` FROM JobStatus s ORDER BY s.StatusID;

CREATE OR REPLACE PROCEDURE API_GetClientProductServiceList(IN ClientID INT)
    SELECT p.ProductServiceID AS ID, p.Description AS `Value`
    FROM ClientProductService p WHERE p.ClientID = ClientID ORDER BY p.ProductServiceID;

CREATE OR REPLACE PROCEDURE API_GetClientProductService(IN ClientID INT, IN ProductServiceID BIGINT)
    SELECT p.* FROM ClientProductService p
    WHERE p.ClientID = ClientID AND p.ProductServiceID = ProductServiceID;

-- A ProductServiceID of 0 adds a product service; another changes that one.
DELIMITER //
CREATE OR REPLACE PROCEDURE ClientProductService_SaveRecord(IN ClientID INT, IN ProductServiceID BIGINT,
    IN Description VARCHAR(60), IN AccountRef VARCHAR(80), IN UserName VARCHAR(80), IN `Password` VARCHAR(20),
    IN Notes VARCHAR(3000), IN Supplier INT)
BEGIN
    IF ProductServiceID = 0 THEN
        INSERT INTO ClientProductService (ClientID, Description, AccountRef, UserName, `Password`, Notes, Supplier)
        VALUES (ClientID, Description, AccountRef, UserName, `Password`, Notes, Supplier);
        SET ProductServiceID = LAST_INSERT_ID();
    ELSE
        UPDATE ClientProductService p SET p.Description = Description, p.AccountRef = AccountRef,
            p.UserName = UserName, p.`Password` = `Password`, p.Notes = Notes, p.Supplier = Supplier
        WHERE p.ClientID = ClientID AND p.ProductServiceID = ProductServiceID;
    END IF;
    SELECT ProductServiceID AS NewProductServiceID;
END //
DELIMITER ;

CREATE OR REPLACE PROCEDURE API_GetClientDeviceList(IN ClientID INT)
    SELECT d.DeviceID AS ID, d.Description AS `Value` FROM ClientDevice d WHERE d.ClientID = ClientID ORDER BY d.DeviceID;

CREATE OR REPLACE PROCEDURE API_GetClientDevice(IN ClientID INT, IN DeviceID BIGINT)
    SELECT d.*, t.DeviceTypeDescription
    FROM ClientDevice d LEFT JOIN DeviceType t ON t.DeviceTypeID = d.DeviceTypeID
    WHERE d.ClientID = ClientID AND d.DeviceID = DeviceID;

-- A DeviceID of 0 adds a device; another changes that one.
DELIMITER //
CREATE OR REPLACE PROCEDURE API_SaveClientDevice(IN ClientID INT, IN DeviceID BIGINT, IN DeviceTypeID INT,
    IN Description VARCHAR(80), IN UserName VARCHAR(80), IN `Password` VARCHAR(20), IN Notes VARCHAR(3000))
BEGIN
    IF DeviceID = 0 THEN
        INSERT INTO ClientDevice (ClientID, DeviceTypeID, Description, UserName, `Password`, Notes)
        VALUES (ClientID, DeviceTypeID, Description, UserName, `Password`, Notes);
        SET DeviceID = LAST_INSERT_ID();
    ELSE
        UPDATE ClientDevice d SET d.DeviceTypeID = DeviceTypeID, d.Description = Description,
            d.UserName = UserName, d.`Password` = `Password`, d.Notes = Notes
        WHERE d.ClientID = ClientID AND d.DeviceID = DeviceID;
    END IF;
    SELECT DeviceID AS NewDeviceID;
END //
DELIMITER ;

CREATE OR REPLACE PROCEDURE ClientDevice_GetDeviceTypes()
    SELECT t.DeviceTypeID AS ID, t.DeviceTypeDescription AS `Value` FROM DeviceType t ORDER BY t.DeviceTypeID;

CREATE USER IF NOT EXISTS 'OrganisationUser'@'localhost' IDENTIFIED BY 'PASSWORD_PLACEHOLDER';
GRANT ALL ON OrganisationDb.* TO 'OrganisationUser'@'localhost';
