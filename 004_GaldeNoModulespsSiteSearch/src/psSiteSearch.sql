-- psSiteSearch schema for MariaDB: the module's tables and the stored procedures its SqlDataProvider calls.
-- Runs after the host's script (Users, Tabs, Schedule) on a fresh database.
CREATE TABLE psSiteSearch (SitePKID INT AUTO_INCREMENT PRIMARY KEY, ModuleID INT NOT NULL, ItemID INT NOT NULL,
  PortalID INT NOT NULL DEFAULT 0, URL VARCHAR(500) NOT NULL DEFAULT '', EnableSpidering INT NOT NULL DEFAULT 0,
  WinAuthentication INT NOT NULL DEFAULT 0, WinDomain VARCHAR(100) NOT NULL DEFAULT '', WinUsername VARCHAR(100) NOT NULL DEFAULT '',
  WinPassword VARCHAR(500) NOT NULL DEFAULT '', DNNRole VARCHAR(100) NOT NULL DEFAULT '', DNNUser VARCHAR(100) NOT NULL DEFAULT '',
  DefaultDoc VARCHAR(100) NOT NULL DEFAULT 'default.aspx', Debug INT NOT NULL DEFAULT 0, IgnoreLinkText INT NOT NULL DEFAULT 0,
  DirIndexPortalAlias VARCHAR(200) NOT NULL DEFAULT '', CanonicalLinkRegEx VARCHAR(500) NOT NULL DEFAULT '',
  UseFileLinkTitle INT NOT NULL DEFAULT 0, CanonicalLinkURLCaseSensitive INT NOT NULL DEFAULT 0,
  IndexAnalyzer VARCHAR(50) NOT NULL DEFAULT '', CreatedByUser INT NOT NULL DEFAULT -1, CreatedDate DATETIME NOT NULL DEFAULT NOW());
CREATE TABLE psSiteSearchHostNames (HostNameID INT AUTO_INCREMENT PRIMARY KEY, HostName VARCHAR(200) NOT NULL DEFAULT '', SiteFKID INT NOT NULL);
CREATE TABLE psSiteSearchBadLinks (BadLinkID INT AUTO_INCREMENT PRIMARY KEY, StatusCode VARCHAR(50) NOT NULL DEFAULT '',
  ParentURL VARCHAR(1000) NOT NULL DEFAULT '', LinkURL VARCHAR(1000) NOT NULL DEFAULT '', SiteID INT NOT NULL);
CREATE TABLE psSiteSearchIndexFolders (IndexFolderPKID INT AUTO_INCREMENT PRIMARY KEY, IndexFolderSiteFKID INT NOT NULL,
  IndexFolderID INT NOT NULL, IndexFolderIsRecursive INT NOT NULL DEFAULT 0, IndexFolderPath VARCHAR(300) NOT NULL DEFAULT '',
  IndexFolderPortalId INT NOT NULL DEFAULT 0);
CREATE TABLE psSiteSearchUserQueries (QuerySiteFKID INT NOT NULL, QueryText VARCHAR(255) NOT NULL DEFAULT '',
  QueryDateUpdated DATETIME NOT NULL DEFAULT NOW(), QueryCount INT NOT NULL DEFAULT 0, PRIMARY KEY (QuerySiteFKID, QueryText));
CREATE TABLE psSiteSearchWordReplace (PKID INT AUTO_INCREMENT PRIMARY KEY, SiteFKID INT NOT NULL,
  ReplaceFind VARCHAR(255) NOT NULL DEFAULT '', ReplaceWith VARCHAR(255) NOT NULL DEFAULT '');

-- The site rows with the creator's name, as every read of psSiteSearch returns them.
CREATE VIEW psSiteSearchView AS SELECT s.*, IFNULL(u.DisplayName, '') AS CreatedByUserName
  FROM psSiteSearch s LEFT JOIN Users u ON u.UserID = s.CreatedByUser;

CREATE PROCEDURE GetpsSiteSearchesAll() SELECT * FROM psSiteSearchView ORDER BY SitePKID;
CREATE PROCEDURE GetpsSiteSearches(IN p_ModuleId INT) SELECT * FROM psSiteSearchView WHERE ModuleID = p_ModuleId ORDER BY SitePKID;
CREATE PROCEDURE GetpsSiteSearch(IN p_ModuleId INT, IN p_ItemId INT)
  SELECT * FROM psSiteSearchView WHERE ModuleID = p_ModuleId AND ItemID = p_ItemId;
CREATE PROCEDURE GetpsSiteSearchByID(IN p_SitePKID INT) SELECT * FROM psSiteSearchView WHERE SitePKID = p_SitePKID;
CREATE PROCEDURE GetpsSiteSearchesByPortalID(IN p_PortalID INT) SELECT * FROM psSiteSearchView WHERE PortalID = p_PortalID ORDER BY SitePKID;

CREATE PROCEDURE AddpsSiteSearch(IN p_ModuleId INT, IN p_ItemId INT, IN p_PortalId INT, IN p_URL VARCHAR(500), IN p_EnableSpidering INT,
  IN p_UserId INT, IN p_WinAuthentication INT, IN p_WinDomain VARCHAR(100), IN p_WinUsername VARCHAR(100), IN p_WinPassword VARCHAR(500),
  IN p_DNNRole VARCHAR(100), IN p_DNNUser VARCHAR(100), IN p_DefaultDoc VARCHAR(100), IN p_Debug INT, IN p_IgnoreLinkText INT,
  IN p_DirIndexPortalAlias VARCHAR(200), IN p_CanonicalLinkRegEx VARCHAR(500), IN p_UseFileLinkTitle INT,
  IN p_CanonicalLinkURLCaseSensitive INT, IN p_IndexAnalyzer VARCHAR(50))
  INSERT INTO psSiteSearch (ModuleID, ItemID, PortalID, URL, EnableSpidering, CreatedByUser, WinAuthentication, WinDomain, WinUsername,
    WinPassword, DNNRole, DNNUser, DefaultDoc, Debug, IgnoreLinkText, DirIndexPortalAlias, CanonicalLinkRegEx, UseFileLinkTitle,
    CanonicalLinkURLCaseSensitive, IndexAnalyzer, CreatedDate)
  VALUES (p_ModuleId, p_ItemId, p_PortalId, p_URL, p_EnableSpidering, p_UserId, p_WinAuthentication, p_WinDomain, p_WinUsername,
    p_WinPassword, p_DNNRole, p_DNNUser, p_DefaultDoc, p_Debug, p_IgnoreLinkText, p_DirIndexPortalAlias, p_CanonicalLinkRegEx,
    p_UseFileLinkTitle, p_CanonicalLinkURLCaseSensitive, p_IndexAnalyzer, NOW());

CREATE PROCEDURE UpdatepsSiteSearch(IN p_ModuleId INT, IN p_ItemId INT, IN p_PortalId INT, IN p_URL VARCHAR(500), IN p_EnableSpidering INT,
  IN p_UserId INT, IN p_WinAuthentication INT, IN p_WinDomain VARCHAR(100), IN p_WinUsername VARCHAR(100), IN p_WinPassword VARCHAR(500),
  IN p_DNNRole VARCHAR(100), IN p_DNNUser VARCHAR(100), IN p_DefaultDoc VARCHAR(100), IN p_Debug INT, IN p_IgnoreLinkText INT,
  IN p_DirIndexPortalAlias VARCHAR(200), IN p_SitePKID INT, IN p_CanonicalLinkRegEx VARCHAR(500), IN p_UseFileLinkTitle INT,
  IN p_CanonicalLinkURLCaseSensitive INT, IN p_IndexAnalyzer VARCHAR(50))
  UPDATE psSiteSearch SET ModuleID = p_ModuleId, ItemID = p_ItemId, PortalID = p_PortalId, URL = p_URL, EnableSpidering = p_EnableSpidering,
    CreatedByUser = p_UserId, WinAuthentication = p_WinAuthentication, WinDomain = p_WinDomain, WinUsername = p_WinUsername,
    WinPassword = p_WinPassword, DNNRole = p_DNNRole, DNNUser = p_DNNUser, DefaultDoc = p_DefaultDoc, Debug = p_Debug,
    IgnoreLinkText = p_IgnoreLinkText, DirIndexPortalAlias = p_DirIndexPortalAlias, CanonicalLinkRegEx = p_CanonicalLinkRegEx,
    UseFileLinkTitle = p_UseFileLinkTitle, CanonicalLinkURLCaseSensitive = p_CanonicalLinkURLCaseSensitive, IndexAnalyzer = p_IndexAnalyzer
  WHERE SitePKID = p_SitePKID;

DELIMITER //
CREATE PROCEDURE DeletepsSiteSearchBySiteID(IN p_SitePKID INT)
BEGIN
  DELETE FROM psSiteSearchHostNames WHERE SiteFKID = p_SitePKID;
  DELETE FROM psSiteSearchBadLinks WHERE SiteID = p_SitePKID;
  DELETE FROM psSiteSearchIndexFolders WHERE IndexFolderSiteFKID = p_SitePKID;
  DELETE FROM psSiteSearchUserQueries WHERE QuerySiteFKID = p_SitePKID;
  DELETE FROM psSiteSearchWordReplace WHERE SiteFKID = p_SitePKID;
  DELETE FROM psSiteSearch WHERE SitePKID = p_SitePKID;
END //
CREATE PROCEDURE DeletepsSiteSearch(IN p_ModuleId INT, IN p_ItemId INT)
BEGIN
  DECLARE done INT DEFAULT 0;
  DECLARE v_SitePKID INT;
  DECLARE c CURSOR FOR SELECT SitePKID FROM psSiteSearch WHERE ModuleID = p_ModuleId AND ItemID = p_ItemId;
  DECLARE CONTINUE HANDLER FOR NOT FOUND SET done = 1;
  OPEN c;
  del: LOOP
    FETCH c INTO v_SitePKID;
    IF done THEN LEAVE del; END IF;
    CALL DeletepsSiteSearchBySiteID(v_SitePKID);
  END LOOP;
  CLOSE c;
END //
-- OrderBy is text from the caller: only a column of the result, with ASC or DESC, is let through.
CREATE PROCEDURE GetpsSiteUserQueriesBySiteID(IN p_SiteID INT, IN p_OrderBy VARCHAR(100), IN p_RecordCount INT)
BEGIN
  SET @psq_site = p_SiteID, @psq_count = p_RecordCount;
  SET @psq_sql = CONCAT('SELECT QuerySiteFKID, QueryText, QueryDateUpdated, QueryCount FROM psSiteSearchUserQueries',
    ' WHERE QuerySiteFKID = ? ORDER BY ',
    IF(p_OrderBy REGEXP '^(QueryText|QueryCount|QueryDateUpdated)( (ASC|DESC))?$', p_OrderBy, 'QueryCount DESC'), ' LIMIT ?');
  PREPARE psq FROM @psq_sql;
  EXECUTE psq USING @psq_site, @psq_count;
  DEALLOCATE PREPARE psq;
END //
DELIMITER ;

CREATE PROCEDURE UpdatepsSiteSearchSchedule(IN p_ScheduleId INT, IN p_FriendlyName VARCHAR(200))
  UPDATE Schedule SET FriendlyName = p_FriendlyName WHERE ScheduleID = p_ScheduleId;
-- The host's tabs carry no culture, so every tab is neutral and matches any culture.
CREATE PROCEDURE GetTabIDByPathCulture(IN p_PortalID INT, IN p_TabPath VARCHAR(255), IN p_CultureCode VARCHAR(10))
  SELECT TabID FROM Tabs WHERE PortalID = p_PortalID AND TabPath = p_TabPath AND IsDeleted = 0 ORDER BY TabID LIMIT 1;
CREATE PROCEDURE GetTabIDByPath(IN p_PortalID INT, IN p_TabPath VARCHAR(255))
  SELECT TabID FROM Tabs WHERE PortalID = p_PortalID AND TabPath = p_TabPath AND IsDeleted = 0 ORDER BY TabID LIMIT 1;

CREATE PROCEDURE UpdatepsSiteSearchQuery(IN p_SiteFKID INT, IN p_QueryText VARCHAR(255))
  INSERT INTO psSiteSearchUserQueries (QuerySiteFKID, QueryText, QueryDateUpdated, QueryCount) VALUES (p_SiteFKID, p_QueryText, NOW(), 1)
  ON DUPLICATE KEY UPDATE QueryCount = QueryCount + 1, QueryDateUpdated = NOW();

CREATE PROCEDURE GetpsSiteSearchHostNamesBySiteID(IN p_SiteID INT)
  SELECT HostNameID, HostName, SiteFKID FROM psSiteSearchHostNames WHERE SiteFKID = p_SiteID ORDER BY HostNameID;
CREATE PROCEDURE AddpsSiteSearchHostName(IN p_HostName VARCHAR(200), IN p_SiteFKID INT)
  INSERT INTO psSiteSearchHostNames (HostName, SiteFKID) VALUES (p_HostName, p_SiteFKID);
CREATE PROCEDURE DeletepsSiteSearchHostName(IN p_HostNameID INT) DELETE FROM psSiteSearchHostNames WHERE HostNameID = p_HostNameID;

CREATE PROCEDURE AddpsSiteSearchBadLink(IN p_StatusCode VARCHAR(50), IN p_ParentURL VARCHAR(1000), IN p_LinkURL VARCHAR(1000), IN p_SiteID INT)
  INSERT INTO psSiteSearchBadLinks (StatusCode, ParentURL, LinkURL, SiteID) VALUES (p_StatusCode, p_ParentURL, p_LinkURL, p_SiteID);
CREATE PROCEDURE GetpsSiteSearchBadLinksBySiteID(IN p_SiteID INT)
  SELECT StatusCode, ParentURL, LinkURL, SiteID FROM psSiteSearchBadLinks WHERE SiteID = p_SiteID ORDER BY BadLinkID;
CREATE PROCEDURE DeletepsSiteSearchBadLinks(IN p_SiteID INT) DELETE FROM psSiteSearchBadLinks WHERE SiteID = p_SiteID;

CREATE PROCEDURE AddpsSiteSearchIndexFolder(IN p_SiteFKID INT, IN p_FolderID INT, IN p_IsRecursive INT, IN p_FolderPath VARCHAR(300), IN p_PortalId INT)
  INSERT INTO psSiteSearchIndexFolders (IndexFolderSiteFKID, IndexFolderID, IndexFolderIsRecursive, IndexFolderPath, IndexFolderPortalId)
  VALUES (p_SiteFKID, p_FolderID, p_IsRecursive, p_FolderPath, p_PortalId);
CREATE PROCEDURE GetpsSiteSearchIndexFolderBySiteID(IN p_SiteFKID INT)
  SELECT * FROM psSiteSearchIndexFolders WHERE IndexFolderSiteFKID = p_SiteFKID ORDER BY IndexFolderPKID;
CREATE PROCEDURE DeletepsSiteSearchIndexFolder(IN p_SiteFKID INT, IN p_FolderID INT)
  DELETE FROM psSiteSearchIndexFolders WHERE IndexFolderSiteFKID = p_SiteFKID AND IndexFolderID = p_FolderID;
CREATE PROCEDURE GetpsSiteSearchIndexFolderBySiteIDFolderID(IN p_SiteFKID INT, IN p_FolderID INT)
  SELECT * FROM psSiteSearchIndexFolders WHERE IndexFolderSiteFKID = p_SiteFKID AND IndexFolderID = p_FolderID ORDER BY IndexFolderPKID;

-- The indexer task, as the module's install registers it with the host's scheduler (daily).
INSERT INTO Schedule (TypeFullName, FriendlyName, Enabled, TimeLapseMinutes) VALUES
  ('GaldeNo.Modules.psSiteSearch.psSiteIndex, GaldeNo.Modules.psSiteSearch', 'psSiteSearch Indexer', 1, 1440);
