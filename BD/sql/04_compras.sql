-- Import purchases (TaldaRiaImportacion) run their transactions at snapshot isolation, which
-- SQL Server allows only in a database set to allow it.
ALTER DATABASE CURRENT SET ALLOW_SNAPSHOT_ISOLATION ON
GO
