-- Ann (9001) has jobs 9001 and 9002, Bob (9002) has job 9003; rows from earlier runs go first.
DELETE FROM TimeSheet WHERE UserID >= 9000;
DELETE FROM JobEngineerTime WHERE JobID >= 9000;
REPLACE INTO Engineer VALUES (9001, 'Ann Archer'), (9002, 'Bob Baker');
REPLACE INTO Client (ClientID, ClientName, Address1, Address2, Address3, Town, Postcode, PhoneNo) VALUES
    (9001, 'Northfield Rovers', '1 Pitch Lane', NULL, NULL, 'Leeds', 'LS1 1AA', '0113 100000'),
    (9002, 'Southgate Athletic', '2 Goal Road', 'Southgate', NULL, 'York', 'YO1 1BB', '01904 200000');
REPLACE INTO JobStatus VALUES (9001, 'Open'), (9002, 'Closed');
REPLACE INTO Job (JobID, ClientID, UserID, JobTitle, Notes, StatusID, FinancialValue) VALUES
    (9001, 9001, 9001, 'Relamp the north stand', 'Six masts', 9001, 1250.50),
    (9002, 9002, 9001, 'Survey the floodlights', NULL, 9002, NULL),
    (9003, 9001, 9002, 'Replace a mast', NULL, 9001, 400);
DELETE FROM ClientContact WHERE ClientID >= 9000;
DELETE FROM ClientProductService WHERE ClientID >= 9000;
DELETE FROM ClientDevice WHERE ClientID >= 9000;
REPLACE INTO DeviceType VALUES (9001, 'Router'), (9002, 'Camera');
INSERT INTO ClientContact (ContactID, ClientID, Title, Forename, Surname) VALUES (9001, 9001, 'Ms', 'Jo', 'Bloggs');
INSERT INTO ClientProductService (ProductServiceID, ClientID, Description) VALUES (9001, 9001, 'Broadband');
INSERT INTO ClientDevice (DeviceID, ClientID, DeviceTypeID, Description) VALUES (9001, 9001, 9001, 'Office router');
DELETE FROM ClientSites WHERE ClientID >= 9000;
DELETE FROM MaintenanceHeader WHERE JobID >= 9000;
DELETE FROM MaintenanceMast WHERE JobID >= 9000;
DELETE FROM MaintenanceMastItem WHERE JobID >= 9000;
INSERT INTO ClientSites (SiteID, ClientID, Name) VALUES (9001, 9001, 'Main ground'), (9002, 9001, 'Training pitch');
REPLACE INTO ManufacturerType VALUES (9001, 'Mast'), (9002, 'Floodlight');
REPLACE INTO Manufacturer VALUES (9001, 9001, 'Steel Masts'), (9002, 9002, 'Bright Lights'), (9003, 9002, 'Stadium Lamps');
REPLACE INTO LampType VALUES (9001, 'Metal halide');
REPLACE INTO PitchType VALUES (9001, 'Football');
REPLACE INTO MastType VALUES (9001, 'Lattice');
REPLACE INTO EarthingType VALUES (9001, 'TN-C-S');
REPLACE INTO AssessmentType VALUES (9001, 'Satisfactory');
REPLACE INTO ConditionCodeType VALUES (9001, 'C1 Danger present');
