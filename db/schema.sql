-- Schema and sample data of the template list, for MariaDB in MSSQL mode (standing in for SQL Server)
CREATE TABLE PasswordListTemplates (
  PasswordListTemplateID int NOT NULL AUTO_INCREMENT PRIMARY KEY,
  PasswordList varchar(255) NOT NULL,
  Description varchar(255) NOT NULL DEFAULT '',
  Inbuilt tinyint(1) NOT NULL DEFAULT 0,
  ImageFileName varchar(100) NOT NULL DEFAULT '',
  Guide text NULL,
  AllowExport tinyint(1) NOT NULL DEFAULT 1,
  TimeBasedAccessRequired tinyint(1) NOT NULL DEFAULT 0,
  HandshakeApprovalRequired tinyint(1) NOT NULL DEFAULT 0,
  PreventPasswordReuse int NOT NULL DEFAULT 0
);
-- Permissions: A = administrator, M = modify, V = view
CREATE TABLE PasswordListTemplatePermissions (PasswordListTemplateID int NOT NULL, UserID varchar(100) NOT NULL, Permissions char(1) NOT NULL,
  PRIMARY KEY (PasswordListTemplateID, UserID));
CREATE TABLE PasswordLists (PasswordListID int NOT NULL PRIMARY KEY, PasswordList varchar(255) NOT NULL, Description varchar(255) NOT NULL,
  ImageFileName varchar(100) NOT NULL, TreePath varchar(1000) NOT NULL);
CREATE TABLE LinkedPasswordLists (PasswordListID int NOT NULL, PasswordListTemplateID int NOT NULL, PRIMARY KEY (PasswordListID, PasswordListTemplateID));
CREATE TABLE GridSettings (UserID varchar(100) NOT NULL, GridName varchar(100) NOT NULL, ScreenResolution varchar(20) NOT NULL,
  PageSize int NOT NULL, SortExpression varchar(255) NOT NULL, PRIMARY KEY (UserID, GridName, ScreenResolution));

INSERT INTO PasswordListTemplates (PasswordListTemplateID, PasswordList, Description, Inbuilt, ImageFileName, Guide, AllowExport, TimeBasedAccessRequired, HandshakeApprovalRequired, PreventPasswordReuse) VALUES
(1, 'Standard Template', 'Default settings', 1, '', NULL, 1, 0, 0, 0),
(2, 'Active Directory Accounts', 'Domain accounts', 0, 'windows.png', 'Reset through the domain controller only.', 0, 1, 0, 5),
(3, 'Network Devices', 'Routers and switches', 0, 'network.png', NULL, 1, 0, 1, 0),
(4, 'Web Sites', '', 0, '', NULL, 1, 0, 0, 0),
(5, 'Databases', '', 0, '', 'Rotate after every release.', 0, 0, 0, 3),
(6, 'Linux Servers', '', 0, '', NULL, 1, 1, 1, 0),
(7, 'Firewalls', '', 0, '', NULL, 1, 0, 0, 0),
(8, 'Cloud Accounts', '', 0, '', NULL, 0, 0, 1, 0),
(9, 'Printers', '', 0, '', NULL, 1, 0, 0, 0),
(10, 'Service Accounts', '', 0, '', NULL, 1, 0, 0, 10),
(11, 'Wireless', '', 0, '', NULL, 1, 0, 0, 0),
(12, 'Email Accounts', '', 0, '', NULL, 1, 0, 0, 0),
(13, 'Finance Systems', '', 0, '', NULL, 0, 1, 0, 0),
(14, 'HR Systems', '', 0, '', NULL, 1, 0, 0, 0);
INSERT INTO PasswordListTemplatePermissions VALUES (1, 'alice', 'A'), (2, 'alice', 'A'), (3, 'alice', 'M'), (4, 'alice', 'V'), (5, 'alice', 'A'),
(6, 'alice', 'A'), (7, 'alice', 'A'), (8, 'alice', 'M'), (9, 'alice', 'A'), (10, 'alice', 'A'), (11, 'alice', 'V'), (12, 'alice', 'A'),
(1, 'bob', 'V'), (2, 'bob', 'V'), (13, 'bob', 'A'), (14, 'bob', 'A');
INSERT INTO PasswordLists VALUES (1, 'Domain Admins', '', 'windows.png', '\\Infrastructure\\Windows'), (2, 'Helpdesk Accounts', '', '', '\\Infrastructure\\Windows'),
(3, 'Core Switches', '', 'network.png', '\\Infrastructure\\Network'), (4, 'Production SQL', '', '', '\\Applications\\Databases');
INSERT INTO LinkedPasswordLists VALUES (1, 2), (2, 2), (3, 3), (4, 5), (4, 13);
