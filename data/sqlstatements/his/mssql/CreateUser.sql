IF NOT EXISTS (SELECT 1 FROM sys.server_principals WHERE name = N'{myuser}') CREATE LOGIN [{myuser}] WITH PASSWORD = N'{pwd}', CHECK_POLICY = OFF;
USE [{db}];
IF NOT EXISTS (SELECT 1 FROM sys.database_principals WHERE name = N'{myuser}') CREATE USER [{myuser}] FOR LOGIN [{myuser}];
ALTER ROLE db_owner ADD MEMBER [{myuser}];
