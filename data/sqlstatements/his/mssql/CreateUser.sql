DECLARE @s nvarchar(max);
IF NOT EXISTS (SELECT 1 FROM sys.server_principals WHERE name = @myuser) BEGIN SET @s = N'CREATE LOGIN ' + QUOTENAME(@myuser) + N' WITH PASSWORD = N' + QUOTENAME(@pwd, '''') + N', CHECK_POLICY = OFF'; EXEC (@s); END;
USE [{db}];
IF NOT EXISTS (SELECT 1 FROM sys.database_principals WHERE name = @myuser) BEGIN SET @s = N'CREATE USER ' + QUOTENAME(@myuser) + N' FOR LOGIN ' + QUOTENAME(@myuser); EXEC (@s); END;
SET @s = N'ALTER ROLE db_owner ADD MEMBER ' + QUOTENAME(@myuser); EXEC (@s);
