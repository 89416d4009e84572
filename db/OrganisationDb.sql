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

CREATE USER IF NOT EXISTS 'OrganisationUser'@'localhost' IDENTIFIED BY 'PASSWORD_PLACEHOLDER';
GRANT ALL ON OrganisationDb.* TO 'OrganisationUser'@'localhost';
