-- Web leads, saved as LeadsUser.
CREATE DATABASE IF NOT EXISTS LeadsDb;
USE LeadsDb;

CREATE TABLE IF NOT EXISTS Leads (
    LeadID INT AUTO_INCREMENT PRIMARY KEY,
    Name VARCHAR(40),
    EmailAddress VARCHAR(80),
    Address VARCHAR(60),
    PostCode VARCHAR(8),
    ContactNumber VARCHAR(13),
    Bedrooms SMALLINT,
    PropertyValue INT,
    SurveyType VARCHAR(40),
    Cost DECIMAL(19,4),
    EnquirerRole VARCHAR(50),
    LeaseOrFreeHold VARCHAR(50),
    CompareCompany VARCHAR(50),
    EmailSent TEXT,
    DateSent VARCHAR(50),
    DateRecieved VARCHAR(50),
    Comments VARCHAR(300)
);

CREATE OR REPLACE PROCEDURE Leads_SaveRecord(IN LeadID INT, IN Name VARCHAR(40), IN EmailAddress VARCHAR(80),
    IN Address VARCHAR(60), IN PostCode VARCHAR(8), IN ContactNumber VARCHAR(13), IN Bedrooms SMALLINT,
    IN PropertyValue INT, IN SurveyType VARCHAR(40), IN Cost DECIMAL(19,4), IN EnquirerRole VARCHAR(50),
    IN LeaseOrFreeHold VARCHAR(50), IN CompareCompany VARCHAR(50), IN EmailSent TEXT, IN DateSent VARCHAR(50),
    IN DateRecieved VARCHAR(50), IN Comments VARCHAR(300))
    INSERT INTO Leads (Name, EmailAddress, Address, PostCode, ContactNumber, Bedrooms, PropertyValue, SurveyType,
        Cost, EnquirerRole, LeaseOrFreeHold, CompareCompany, EmailSent, DateSent, DateRecieved, Comments)
    VALUES (Name, EmailAddress, Address, PostCode, ContactNumber, Bedrooms, PropertyValue, SurveyType,
        Cost, EnquirerRole, LeaseOrFreeHold, CompareCompany, EmailSent, DateSent, DateRecieved, Comments);

CREATE USER IF NOT EXISTS 'LeadsUser'@'localhost' IDENTIFIED BY 'PASSWORD_PLACEHOLDER';
GRANT ALL ON LeadsDb.* TO 'LeadsUser'@'localhost';
