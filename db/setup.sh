#!/usr/bin/env bash
# Loads MainDb, LeadsDb and the organisation database, with their logins, into the local
# MariaDB that stands in for SQL Server. It keeps existing rows, so it can be run again.
set -e
cd "$(dirname "$0")"
for sDatabase in MainDb LeadsDb OrganisationDb; do
    mariadb < "$sDatabase.sql"
done
