-- Stand-in for the DNN host's own data: plain tables for the portal, pages, modules and their
-- settings, users and roles, folders and files, and the schedule, with one portal's seed rows.
-- The modules' own scripts ship in their src/ folders and run after this one.
DROP FUNCTION IF EXISTS GETDATE;
CREATE FUNCTION GETDATE() RETURNS DATETIME NOT DETERMINISTIC RETURN NOW();

CREATE TABLE Portals (PortalID INT AUTO_INCREMENT PRIMARY KEY, PortalName VARCHAR(128) NOT NULL,
  HomeDirectory VARCHAR(100) NOT NULL, GUID CHAR(36) NOT NULL, AdministratorId INT NOT NULL,
  LoginTabId INT NOT NULL DEFAULT -1);
CREATE TABLE PortalAlias (PortalAliasID INT AUTO_INCREMENT PRIMARY KEY, PortalID INT NOT NULL, HTTPAlias VARCHAR(200) NOT NULL);
CREATE TABLE PortalSettings (PortalID INT NOT NULL, SettingName VARCHAR(50) NOT NULL, SettingValue TEXT, PRIMARY KEY (PortalID, SettingName));
CREATE TABLE Tabs (TabID INT AUTO_INCREMENT PRIMARY KEY, PortalID INT NOT NULL, TabName VARCHAR(200) NOT NULL,
  ParentId INT NOT NULL DEFAULT -1, TabOrder INT NOT NULL DEFAULT 0, Title VARCHAR(200) NOT NULL DEFAULT '',
  Description VARCHAR(500) NOT NULL DEFAULT '', KeyWords VARCHAR(500) NOT NULL DEFAULT '', TabPath VARCHAR(255) NOT NULL DEFAULT '',
  Url VARCHAR(255) NOT NULL DEFAULT '', IconFile VARCHAR(100) NOT NULL DEFAULT '', IsVisible TINYINT(1) NOT NULL DEFAULT 1,
  DisableLink TINYINT(1) NOT NULL DEFAULT 0, IsSuperTab TINYINT(1) NOT NULL DEFAULT 0, IsDeleted TINYINT(1) NOT NULL DEFAULT 0);
CREATE TABLE TabSettings (TabID INT NOT NULL, SettingName VARCHAR(50) NOT NULL, SettingValue TEXT, PRIMARY KEY (TabID, SettingName));
CREATE TABLE TabPermission (TabPermissionID INT AUTO_INCREMENT PRIMARY KEY, TabID INT NOT NULL, PermissionID INT NOT NULL,
  RoleID INT NOT NULL, AllowAccess TINYINT(1) NOT NULL);
CREATE TABLE DesktopModules (DesktopModuleID INT AUTO_INCREMENT PRIMARY KEY, ModuleName VARCHAR(128) NOT NULL,
  FolderName VARCHAR(128) NOT NULL, FriendlyName VARCHAR(128) NOT NULL, BusinessControllerClass VARCHAR(200) NOT NULL DEFAULT '',
  Version VARCHAR(20) NOT NULL DEFAULT '');
CREATE TABLE ModuleDefinitions (ModuleDefID INT AUTO_INCREMENT PRIMARY KEY, DesktopModuleID INT NOT NULL, FriendlyName VARCHAR(128) NOT NULL);
-- ControlKey '' is the module's view; ControlType 1 (edit) opens only for those who may edit the module, 0 for all.
CREATE TABLE ModuleControls (ModuleControlID INT AUTO_INCREMENT PRIMARY KEY, ModuleDefID INT NULL, ControlKey VARCHAR(50) NOT NULL DEFAULT '',
  ControlSrc VARCHAR(256) NOT NULL, ControlTitle VARCHAR(50) NOT NULL DEFAULT '', ControlType INT NOT NULL DEFAULT 0);
CREATE TABLE Modules (ModuleID INT AUTO_INCREMENT PRIMARY KEY, PortalID INT NOT NULL, ModuleDefID INT NOT NULL,
  AllTabs TINYINT(1) NOT NULL DEFAULT 0, IsDeleted TINYINT(1) NOT NULL DEFAULT 0, CreatedOnDate DATETIME NOT NULL DEFAULT NOW());
CREATE TABLE TabModules (TabModuleID INT AUTO_INCREMENT PRIMARY KEY, TabID INT NOT NULL, ModuleID INT NOT NULL,
  ModuleTitle VARCHAR(256) NOT NULL DEFAULT '', PaneName VARCHAR(50) NOT NULL DEFAULT 'ContentPane', ModuleOrder INT NOT NULL DEFAULT 0,
  IsDeleted TINYINT(1) NOT NULL DEFAULT 0);
CREATE TABLE ModuleSettings (ModuleID INT NOT NULL, SettingName VARCHAR(50) NOT NULL, SettingValue TEXT, PRIMARY KEY (ModuleID, SettingName));
CREATE TABLE TabModuleSettings (TabModuleID INT NOT NULL, SettingName VARCHAR(50) NOT NULL, SettingValue TEXT, PRIMARY KEY (TabModuleID, SettingName));
CREATE TABLE Users (UserID INT AUTO_INCREMENT PRIMARY KEY, PortalID INT NOT NULL, Username VARCHAR(100) NOT NULL UNIQUE,
  Password VARCHAR(128) NOT NULL, FirstName VARCHAR(50) NOT NULL DEFAULT '', LastName VARCHAR(50) NOT NULL DEFAULT '',
  DisplayName VARCHAR(128) NOT NULL DEFAULT '', Email VARCHAR(256) NOT NULL DEFAULT '', Biography TEXT,
  IsSuperUser TINYINT(1) NOT NULL DEFAULT 0, Approved TINYINT(1) NOT NULL DEFAULT 1, LockedOut TINYINT(1) NOT NULL DEFAULT 0,
  LastIPAddress VARCHAR(50) NOT NULL DEFAULT '');
CREATE TABLE Roles (RoleID INT AUTO_INCREMENT PRIMARY KEY, PortalID INT NOT NULL, RoleName VARCHAR(50) NOT NULL,
  SecurityMode INT NOT NULL DEFAULT 0);
CREATE TABLE UserRoles (UserID INT NOT NULL, RoleID INT NOT NULL, PRIMARY KEY (UserID, RoleID));
CREATE TABLE Folders (FolderID INT AUTO_INCREMENT PRIMARY KEY, PortalID INT NOT NULL, FolderPath VARCHAR(300) NOT NULL);
CREATE TABLE Files (FileID INT AUTO_INCREMENT PRIMARY KEY, PortalID INT NOT NULL, FolderID INT NOT NULL, FileName VARCHAR(246) NOT NULL,
  Extension VARCHAR(100) NOT NULL DEFAULT '', Size INT NOT NULL DEFAULT 0, ContentType VARCHAR(200) NOT NULL DEFAULT '',
  LastModifiedOnDate DATETIME NOT NULL DEFAULT NOW());
CREATE TABLE Schedule (ScheduleID INT AUTO_INCREMENT PRIMARY KEY, TypeFullName VARCHAR(200) NOT NULL, FriendlyName VARCHAR(200) NOT NULL DEFAULT '',
  Enabled TINYINT(1) NOT NULL DEFAULT 1, TimeLapseMinutes INT NOT NULL DEFAULT 1440);
CREATE TABLE ScheduleHistory (ScheduleHistoryID INT AUTO_INCREMENT PRIMARY KEY, ScheduleID INT NOT NULL, StartDate DATETIME NOT NULL,
  EndDate DATETIME NULL, Succeeded TINYINT(1) NULL, LogNotes TEXT);
CREATE TABLE EventLog (LogID INT AUTO_INCREMENT PRIMARY KEY, LogTypeKey VARCHAR(35) NOT NULL, LogProperties TEXT, LogCreateDate DATETIME NOT NULL DEFAULT NOW());

-- Seed: one portal, its administrator and a registered user, the Home page.
INSERT INTO Portals (PortalID, PortalName, HomeDirectory, GUID, AdministratorId, LoginTabId) VALUES (0, 'My Website', 'Portals/0/', '97a4cc3e-3f05-4a50-9e5b-6c4b1a4a2f01', 1, -1);
INSERT INTO PortalAlias (PortalID, HTTPAlias) VALUES (0, 'localhost:8080'), (0, '127.0.0.1:8080');
INSERT INTO Roles (RoleID, PortalID, RoleName, SecurityMode) VALUES (0, 0, 'Administrators', 0), (1, 0, 'Registered Users', 0), (2, 0, 'Subscribers', 0);
INSERT INTO Users (UserID, PortalID, Username, Password, FirstName, LastName, DisplayName, Email, IsSuperUser) VALUES
  (1, 0, 'admin', 'admin123', 'Site', 'Admin', 'Administrator', 'admin@example.com', 1),
  (2, 0, 'user', 'user123', 'Reg', 'User', 'Registered User', 'user@example.com', 0);
INSERT INTO UserRoles VALUES (1, 0), (1, 1), (2, 1);
INSERT INTO Folders (PortalID, FolderPath) VALUES (0, ''), (0, 'Images/');
INSERT INTO Tabs (TabID, PortalID, TabName, Title, TabPath, TabOrder) VALUES (1, 0, 'Home', 'Home', '//Home', 1);

-- ContentPro, placed on Home. Control keys are those its screens link to.
INSERT INTO DesktopModules (DesktopModuleID, ModuleName, FolderName, FriendlyName, BusinessControllerClass) VALUES
  (1, 'ContentPro', 'ContentPro', 'ContentPro', 'galdeno.Modules.ContentPro.Components.FeatureController, GaldeNo.Modules.ContentPro');
INSERT INTO ModuleDefinitions (ModuleDefID, DesktopModuleID, FriendlyName) VALUES (1, 1, 'ContentPro');
INSERT INTO ModuleControls (ModuleDefID, ControlKey, ControlSrc, ControlTitle) VALUES
  (1, '', 'DesktopModules/ContentPro/View.ascx', ''),
  (1, 'Admin', 'DesktopModules/ContentPro/admin.ascx', 'Admin'),
  (1, 'AddContent', 'DesktopModules/ContentPro/AddContent.ascx', 'Add Content'),
  (1, 'AddOptions', 'DesktopModules/ContentPro/AddOptions.ascx', 'Add Options'),
  (1, 'DisplayOptions', 'DesktopModules/ContentPro/DisplayOptions.ascx', 'Display Options'),
  (1, 'FirstPage', 'DesktopModules/ContentPro/FirstPage.ascx', 'First Page'),
  (1, 'Template', 'DesktopModules/ContentPro/Template.ascx', 'Template'),
  (1, 'Versions', 'DesktopModules/ContentPro/Versions.ascx', 'Versions'),
  (1, 'ModerateComments', 'DesktopModules/ContentPro/ModerateComments.ascx', 'Moderate Comments'),
  (1, 'Category', 'DesktopModules/ContentPro/Category.ascx', 'Category'),
  (1, 'ImportData', 'DesktopModules/ContentPro/ImportData.ascx', 'Import Data'),
  (1, 'Settings', 'DesktopModules/ContentPro/Settings.ascx', 'Settings');
INSERT INTO Modules (ModuleID, PortalID, ModuleDefID) VALUES (1, 0, 1);
INSERT INTO TabModules (TabModuleID, TabID, ModuleID, ModuleTitle) VALUES (1, 1, 1, 'ContentPro');

-- psCookieCompliancy, placed on its own page "Cookies".
INSERT INTO DesktopModules (ModuleName, FolderName, FriendlyName) VALUES ('psCookieCompliancy', 'psCookieCompliancy', 'psCookieCompliancy');
INSERT INTO ModuleDefinitions (DesktopModuleID, FriendlyName) VALUES (LAST_INSERT_ID(), 'psCookieCompliancy');
SET @cookieDef = LAST_INSERT_ID();
INSERT INTO ModuleControls (ModuleDefID, ControlKey, ControlSrc, ControlTitle) VALUES (@cookieDef, '', 'DesktopModules/psCookieCompliancy/View.ascx', '');
INSERT INTO Tabs (PortalID, TabName, Title, TabPath, TabOrder) VALUES (0, 'Cookies', 'Cookies', '//Cookies', 2);
SET @cookieTab = LAST_INSERT_ID();
INSERT INTO Modules (PortalID, ModuleDefID) VALUES (0, @cookieDef);
INSERT INTO TabModules (TabID, ModuleID, ModuleTitle) VALUES (@cookieTab, LAST_INSERT_ID(), 'Cookie notice');

-- psPageCache: its install step (FeatureController.UpgradeModule) adds the page "psPageCache Admin"
-- under the page "Admin" and places the module there.
INSERT INTO DesktopModules (ModuleName, FolderName, FriendlyName, BusinessControllerClass) VALUES
  ('psPageCache', 'psPageCache', 'psPageCache', 'GaldeNo.Modules.psPageCache.Components.FeatureController, GaldeNo.Modules.psPageCache');
INSERT INTO ModuleDefinitions (DesktopModuleID, FriendlyName) VALUES (LAST_INSERT_ID(), 'psPageCache');
SET @cacheDef = LAST_INSERT_ID();
INSERT INTO ModuleControls (ModuleDefID, ControlKey, ControlSrc, ControlTitle) VALUES
  (@cacheDef, '', 'DesktopModules/psPageCache/Edit.ascx', ''),
  (@cacheDef, 'Edit', 'DesktopModules/psPageCache/Edit.ascx', 'Edit'),
  (@cacheDef, 'Settings', 'DesktopModules/psPageCache/Settings.ascx', 'Settings');
INSERT INTO Tabs (PortalID, TabName, Title, TabPath, TabOrder, IsVisible) VALUES (0, 'Admin', 'Admin', '//Admin', 3, 1);

-- psSiteSearch: its results view on the page "Search Results" (the search box's default results page);
-- the edit screen is opened by the keys Edit and EditItem (the key it returns to after a save).
INSERT INTO DesktopModules (ModuleName, FolderName, FriendlyName, BusinessControllerClass) VALUES
  ('psSiteSearch', 'psSiteSearch', 'psSiteSearch', 'GaldeNo.Modules.psSiteSearch.psSiteSearchController, GaldeNo.Modules.psSiteSearch');
INSERT INTO ModuleDefinitions (DesktopModuleID, FriendlyName) VALUES (LAST_INSERT_ID(), 'psSiteSearch');
SET @searchDef = LAST_INSERT_ID();
INSERT INTO ModuleControls (ModuleDefID, ControlKey, ControlSrc, ControlTitle) VALUES
  (@searchDef, '', 'DesktopModules/psSiteSearch/ViewpsSiteSearch.ascx', ''),
  (@searchDef, 'Edit', 'DesktopModules/psSiteSearch/EditpsSiteSearch.ascx', 'Edit'),
  (@searchDef, 'EditItem', 'DesktopModules/psSiteSearch/EditpsSiteSearch.ascx', 'Edit'),
  (@searchDef, 'Settings', 'DesktopModules/psSiteSearch/Settings.ascx', 'Settings');
INSERT INTO Tabs (PortalID, TabName, Title, TabPath, TabOrder) VALUES (0, 'Search Results', 'Search Results', '//SearchResults', 4);
SET @searchTab = LAST_INSERT_ID();
INSERT INTO Modules (PortalID, ModuleDefID) VALUES (0, @searchDef);
INSERT INTO TabModules (TabID, ModuleID, ModuleTitle) VALUES (@searchTab, LAST_INSERT_ID(), 'Search Results');

-- A module's screens opened by a key need edit rights on the module (DNN's control type Edit).
UPDATE ModuleControls SET ControlType = 1 WHERE ControlKey <> '';
