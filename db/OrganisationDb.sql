-- One organisation's own database, used as the DatabaseUser that MainDb names for it.
CREATE DATABASE IF NOT EXISTS OrganisationDb;
USE OrganisationDb;

CREATE USER IF NOT EXISTS 'OrganisationUser'@'localhost' IDENTIFIED BY 'PASSWORD_PLACEHOLDER';
GRANT ALL ON OrganisationDb.* TO 'OrganisationUser'@'localhost';
