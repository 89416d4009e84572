-- Web leads, saved as LeadsUser.
CREATE DATABASE IF NOT EXISTS LeadsDb;
USE LeadsDb;

CREATE USER IF NOT EXISTS 'LeadsUser'@'localhost' IDENTIFIED BY 'PASSWORD_PLACEHOLDER';
GRANT ALL ON LeadsDb.* TO 'LeadsUser'@'localhost';
