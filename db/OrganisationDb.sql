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

-- The floodlight maintenance survey

CREATE TABLE IF NOT EXISTS ClientSites (
    SiteID INT AUTO_INCREMENT PRIMARY KEY,
    ClientID INT NOT NULL,
    Name VARCHAR(250) NOT NULL
);

CREATE TABLE IF NOT EXISTS ManufacturerType (ID INT PRIMARY KEY, Description VARCHAR(100) NOT NULL);
CREATE TABLE IF NOT EXISTS LampType (ID INT PRIMARY KEY, Description VARCHAR(100) NOT NULL);
CREATE TABLE IF NOT EXISTS PitchType (ID INT PRIMARY KEY, Description VARCHAR(100) NOT NULL);
CREATE TABLE IF NOT EXISTS MastType (ID INT PRIMARY KEY, Description VARCHAR(100) NOT NULL);
CREATE TABLE IF NOT EXISTS EarthingType (ID INT PRIMARY KEY, Description VARCHAR(100) NOT NULL);
CREATE TABLE IF NOT EXISTS AssessmentType (ID INT PRIMARY KEY, Description VARCHAR(100) NOT NULL);
CREATE TABLE IF NOT EXISTS ConditionCodeType (ID INT PRIMARY KEY, Description VARCHAR(100) NOT NULL);
CREATE TABLE IF NOT EXISTS Manufacturer (
    ID INT PRIMARY KEY,
    ManufacturerTypeID INT NOT NULL,
    Description VARCHAR(100) NOT NULL
);

CREATE TABLE IF NOT EXISTS MaintenanceHeader (
    JobID INT PRIMARY KEY,
    PitchTypeID INT,
    EstimatedYearBuilt VARCHAR(8),
    ExtentofInstallation VARCHAR(500),
    InspectionLimitations VARCHAR(500),
    SummaryOfCondition VARCHAR(500),
    OverallAssessmentOfInstallation INT,
    TravelTime DOUBLE,
    WorkTime DOUBLE
);

CREATE TABLE IF NOT EXISTS MaintenanceMast (
    MastID INT AUTO_INCREMENT PRIMARY KEY,
    JobID INT NOT NULL,
    MastManufacturerID INT,
    YearNo VARCHAR(8),
    MastTypeID INT,
    Height INT,
    FixingBoltCentres INT,
    FixingBoltDiameter INT,
    EarthingTypeID INT,
    Impedance DOUBLE,
    FloodlightManufacturerID INT,
    FloodlightModelID INT,
    LampTypeID INT,
    FloodlightQuantity INT,
    PitchPositionHeight INT,
    PitchPositionWidth INT,
    GridNumber INT,
    Notes VARCHAR(2000)
);

CREATE TABLE IF NOT EXISTS MaintenanceMastItem (
    ItemID INT AUTO_INCREMENT PRIMARY KEY,
    JobID INT NOT NULL,
    MastID INT NOT NULL,
    Comment VARCHAR(500),
    ConditionCode INT,
    Recommendation VARCHAR(500),
    ImageID VARCHAR(240),
    ImageID2 VARCHAR(240)
);

CREATE OR REPLACE PROCEDURE Maintenance_GetClients(IN UserID INT)
    SELECT DISTINCT c.ClientID AS ID, c.ClientName AS `Value`
    FROM Client c JOIN Job j ON j.ClientID = c.ClientID WHERE j.UserID = UserID ORDER BY c.ClientName;

CREATE OR REPLACE PROCEDURE ClientSites_LoadRecords(IN ClientID INT)
    SELECT s.SiteID AS ID, s.Name AS `Value` FROM ClientSites s WHERE s.ClientID = ClientID ORDER BY s.SiteID;

CREATE OR REPLACE PROCEDURE Maintenance_GetManufacturerTypes()
    SELECT t.ID, t.Description AS `Value` FROM ManufacturerType t ORDER BY t.ID;

CREATE OR REPLACE PROCEDURE Maintenance_GetLampTypes()
    SELECT t.ID, t.Description AS `Value` FROM LampType t ORDER BY t.ID;

CREATE OR REPLACE PROCEDURE Maintenance_GetPitchTypes()
    SELECT t.ID, t.Description AS `Value` FROM PitchType t ORDER BY t.ID;

CREATE OR REPLACE PROCEDURE Maintenance_GetMastTypes()
    SELECT t.ID, t.Description AS `Value` FROM MastType t ORDER BY t.ID;

CREATE OR REPLACE PROCEDURE Maintenance_GetEarthingTypes()
    SELECT t.ID, t.Description AS `Value` FROM EarthingType t ORDER BY t.ID;

CREATE OR REPLACE PROCEDURE Maintenance_GetAssessmentTypes()
    SELECT t.ID, t.Description AS `Value` FROM AssessmentType t ORDER BY t.ID;

CREATE OR REPLACE PROCEDURE Maintenance_GetConditionCodeTypes()
    SELECT t.ID, t.Description AS `Value` FROM ConditionCodeType t ORDER BY t.ID;

CREATE OR REPLACE PROCEDURE Maintenance_GetManufacturer(IN ManufacturerType INT)
    SELECT m.ID, m.Description AS `Value` FROM Manufacturer m WHERE m.ManufacturerTypeID = ManufacturerType ORDER BY m.ID;

CREATE OR REPLACE PROCEDURE Maintenance_GetJobsByClient(IN ClientID INT)
    SELECT j.JobID AS ID, j.JobTitle AS `Value` FROM Job j WHERE j.ClientID = ClientID ORDER BY j.JobID;

CREATE OR REPLACE PROCEDURE Maintenance_SaveHeaderData(IN JobID INT, IN PitchTypeID INT, IN EstimatedYearBuilt VARCHAR(8),
    IN ExtentofInstallation VARCHAR(500), IN InspectionLimitations VARCHAR(500), IN SummaryOfCondition VARCHAR(500),
    IN OverallAssessmentOfInstallation INT, IN TravelTime DOUBLE, IN WorkTime DOUBLE)
    REPLACE INTO MaintenanceHeader VALUES (JobID, PitchTypeID, EstimatedYearBuilt, ExtentofInstallation,
        InspectionLimitations, SummaryOfCondition, OverallAssessmentOfInstallation, TravelTime, WorkTime);

CREATE OR REPLACE PROCEDURE Maintenance_LoadHeaderData(IN JobID INT)
    SELECT h.* FROM MaintenanceHeader h WHERE h.JobID = JobID;

-- A MastID of 0 adds a mast to the job; another changes that one.
DELIMITER //
CREATE OR REPLACE PROCEDURE Maintenance_SaveMastData(IN JobID INT, IN MastID INT, IN MastManufacturerID INT,
    IN YearNo VARCHAR(8), IN MastTypeID INT, IN Height INT, IN FixingBoltCentres INT, IN FixingBoltDiameter INT,
    IN EarthingTypeID INT, IN Impedance DOUBLE, IN FloodlightManufacturerID INT, IN FloodlightModelID INT,
    IN LampTypeID INT, IN FloodlightQuantity INT, IN PitchPositionHeight INT, IN PitchPositionWidth INT,
    IN GridNumber INT, IN Notes VARCHAR(2000))
BEGIN
    IF MastID = 0 THEN
        INSERT INTO MaintenanceMast (JobID) VALUES (JobID);
        SET MastID = LAST_INSERT_ID();
    END IF;
    UPDATE MaintenanceMast m SET m.MastManufacturerID = MastManufacturerID, m.YearNo = YearNo, m.MastTypeID = MastTypeID,
        m.Height = Height, m.FixingBoltCentres = FixingBoltCentres, m.FixingBoltDiameter = FixingBoltDiameter,
        m.EarthingTypeID = EarthingTypeID, m.Impedance = Impedance, m.FloodlightManufacturerID = FloodlightManufacturerID,
        m.FloodlightModelID = FloodlightModelID, m.LampTypeID = LampTypeID, m.FloodlightQuantity = FloodlightQuantity,
        m.PitchPositionHeight = PitchPositionHeight, m.PitchPositionWidth = PitchPositionWidth,
        m.GridNumber = GridNumber, m.Notes = Notes
    WHERE m.JobID = JobID AND m.MastID = MastID;
    SELECT MastID AS NewMastID;
END //
DELIMITER ;

-- The list of a job's masts names the floodlight columns FloodManufacturerID and FloodModelID.
CREATE OR REPLACE PROCEDURE Maintenance_LoadMastRecords(IN JobID INT)
    SELECT m.*, m.FloodlightManufacturerID AS FloodManufacturerID, m.FloodlightModelID AS FloodModelID
    FROM MaintenanceMast m WHERE m.JobID = JobID ORDER BY m.MastID;

CREATE OR REPLACE PROCEDURE Maintenance_LoadMastRecord(IN JobID INT, IN MastID INT)
    SELECT m.* FROM MaintenanceMast m WHERE m.JobID = JobID AND m.MastID = MastID;

-- An ItemID of 0 adds an item to the mast; another changes that one.
DELIMITER //
CREATE OR REPLACE PROCEDURE Maintenance_SaveMastItemData(IN JobID INT, IN MastID INT, IN ItemID INT,
    IN Comment VARCHAR(500), IN ConditionCode INT, IN Recommendation VARCHAR(500), IN ImageID VARCHAR(240),
    IN ImageID2 VARCHAR(240))
BEGIN
    IF ItemID = 0 THEN
        INSERT INTO MaintenanceMastItem (JobID, MastID) VALUES (JobID, MastID);
        SET ItemID = LAST_INSERT_ID();
    END IF;
    UPDATE MaintenanceMastItem i SET i.Comment = Comment, i.ConditionCode = ConditionCode,
        i.Recommendation = Recommendation, i.ImageID = ImageID, i.ImageID2 = ImageID2
    WHERE i.JobID = JobID AND i.MastID = MastID AND i.ItemID = ItemID;
    SELECT ItemID AS NewMastItemID;
END //
DELIMITER ;

CREATE OR REPLACE PROCEDURE Maintenance_LoadMastItemRecords(IN JobID INT, IN MastID INT)
    SELECT i.* FROM MaintenanceMastItem i WHERE i.JobID = JobID AND i.MastID = MastID ORDER BY i.ItemID;

CREATE OR REPLACE PROCEDURE Maintenance_LoadMastItemRecord(IN JobID INT, IN MastID INT, IN ItemID INT)
    SELECT i.* FROM MaintenanceMastItem i WHERE i.JobID = JobID AND i.MastID = MastID AND i.ItemID = ItemID;

DELIMITER //
CREATE OR REPLACE PROCEDURE Maintenance_ReplicateMast(IN JobID INT, IN MastID INT)
BEGIN
    INSERT INTO MaintenanceMast (JobID, MastManufacturerID, YearNo, MastTypeID, Height, FixingBoltCentres,
        FixingBoltDiameter, EarthingTypeID, Impedance, FloodlightManufacturerID, FloodlightModelID, LampTypeID,
        FloodlightQuantity, PitchPositionHeight, PitchPositionWidth, GridNumber, Notes)
    SELECT m.JobID, m.MastManufacturerID, m.YearNo, m.MastTypeID, m.Height, m.FixingBoltCentres,
        m.FixingBoltDiameter, m.EarthingTypeID, m.Impedance, m.FloodlightManufacturerID, m.FloodlightModelID,
        m.LampTypeID, m.FloodlightQuantity, m.PitchPositionHeight, m.PitchPositionWidth, m.GridNumber, m.Notes
    FROM MaintenanceMast m WHERE m.JobID = JobID AND m.MastID = MastID;
    SELECT LAST_INSERT_ID() AS NewMastID;
END //

CREATE OR REPLACE PROCEDURE Maintenance_RemoveMast(IN JobID INT, IN MastID INT)
BEGIN
    DELETE FROM MaintenanceMastItem WHERE MaintenanceMastItem.JobID = JobID AND MaintenanceMastItem.MastID = MastID;
    DELETE FROM MaintenanceMast WHERE MaintenanceMast.JobID = JobID AND MaintenanceMast.MastID = MastID;
END //
DELIMITER ;

CREATE OR REPLACE PROCEDURE Maintenance_RemoveMastItem(IN JobID INT, IN MastID INT, IN MastItemID INT)
    DELETE FROM MaintenanceMastItem
    WHERE MaintenanceMastItem.JobID = JobID AND MaintenanceMastItem.MastID = MastID AND MaintenanceMastItem.ItemID = MastItemID;

CREATE USER IF NOT EXISTS 'OrganisationUser'@'localhost' IDENTIFIED BY 'PASSWORD_PLACEHOLDER';
GRANT ALL ON OrganisationDb.* TO 'OrganisationUser'@'localhost';
