-- Sample rows for the SQL Server stand-in: one monitored computer in a domain.
INSERT INTO Domains (Id, IsWorkgroup, FullyQualifiedName) VALUES (1, 0, 'corp.example');
INSERT INTO Credentials (Id, DomainId) VALUES (1, 1);
INSERT INTO Computer (Id, Name, DomainId, CredentialId, FullyQualifyWMI) VALUES (1, 'sql01', 1, 1, 1);
INSERT INTO ComputerLicenseModule (ComputerId, LicenseModuleFixedName, Enabled) VALUES (1, 'SQLServerMonitoring', 1);
GO
