-- Stands in for the SQL Server database InterServices (the TIERS procedures go in dbo).

CREATE SCHEMA dbo;
