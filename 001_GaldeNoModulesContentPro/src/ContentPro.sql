-- ContentPro on MariaDB: the module's tables, the seed rows its code expects and the stored
-- procedures it calls. Runs after stubs/DnnHost/host.sql on a fresh database.
-- Calls come from the DNN data stand-in as CALL name(…) with the arguments in the caller's order;
-- arguments a caller leaves out arrive as NULL. A table-valued parameter of type
-- ContentProCategoryList (one column, CatID) arrives as a comma-separated list of CatIDs.

CREATE TABLE ContentPro_Content (ContentID INT AUTO_INCREMENT PRIMARY KEY, ContentXML LONGTEXT NULL,
  Active INT NOT NULL DEFAULT 1, StartDT DATETIME NULL, EndDT DATETIME NULL, PortalID INT NOT NULL DEFAULT 0,
  CreatedDT DATETIME NOT NULL, CreatedBy INT NOT NULL DEFAULT -1, LastModifiedBy INT NOT NULL DEFAULT -1,
  LastModifiedDT DATETIME NOT NULL, FieldSetID INT NOT NULL, Url VARCHAR(255) NULL, ModuleID INT NOT NULL DEFAULT -1,
  Sort INT NOT NULL DEFAULT 0, Title VARCHAR(255) NULL, MetaTitle VARCHAR(255) NULL, MetaDescription TEXT NULL,
  MetaKeywords TEXT NULL, RedirectURL VARCHAR(500) NULL, CanonicalURL VARCHAR(500) NULL,
  KEY (FieldSetID), KEY (Url));
CREATE TABLE ContentPro_Versions (VersionID INT AUTO_INCREMENT PRIMARY KEY, ContentID INT NOT NULL, ContentXML LONGTEXT NULL,
  Active INT NOT NULL DEFAULT 1, StartDT DATETIME NULL, EndDT DATETIME NULL, PortalID INT NOT NULL DEFAULT 0,
  CreatedDT DATETIME NOT NULL, CreatedBy INT NOT NULL DEFAULT -1, LastModifiedBy INT NOT NULL DEFAULT -1,
  LastModifiedDT DATETIME NOT NULL, FieldSetID INT NOT NULL, Url VARCHAR(255) NULL, ModuleID INT NOT NULL DEFAULT -1,
  Sort INT NOT NULL DEFAULT 0, Title VARCHAR(255) NULL, MetaTitle VARCHAR(255) NULL, MetaDescription TEXT NULL,
  MetaKeywords TEXT NULL, VersionNum INT NOT NULL DEFAULT 0, KEY (ContentID));
-- ParentID 0 marks a top-level category; tags (IsTag 1) share the table.
CREATE TABLE ContentPro_Categories (CatID INT AUTO_INCREMENT PRIMARY KEY, CatName VARCHAR(255) NULL,
  ParentID INT NOT NULL DEFAULT 0, FieldSetID INT NOT NULL DEFAULT 0, CatDescription TEXT NULL,
  IsTag TINYINT(1) NOT NULL DEFAULT 0, IsPublic TINYINT(1) NOT NULL DEFAULT 1, CatUrl VARCHAR(255) NULL);
CREATE TABLE ContentPro_ContentCategories (ContentCategoriesID INT AUTO_INCREMENT PRIMARY KEY, ContentID INT NOT NULL,
  CatID INT NOT NULL, KEY (ContentID), KEY (CatID));
CREATE TABLE ContentPro_ContentSocialGroup (ContentSocialGroupID INT AUTO_INCREMENT PRIMARY KEY, RoleID INT NOT NULL,
  ContentID INT NOT NULL, KEY (ContentID));
-- ParentID -1 marks a top-level comment, else it is the CommentID replied to.
CREATE TABLE ContentPro_Comments (CommentID INT AUTO_INCREMENT PRIMARY KEY, ContentID INT NOT NULL,
  CreatedByUser INT NOT NULL DEFAULT -1, Comment TEXT NULL, CreatedOnDate DATETIME NOT NULL, Title VARCHAR(255) NULL,
  Email VARCHAR(256) NULL, Website VARCHAR(256) NULL, Approved TINYINT(1) NOT NULL DEFAULT 0, Author VARCHAR(128) NULL,
  ParentID INT NOT NULL DEFAULT -1, IP VARCHAR(50) NULL, LastModifiedByUser INT NOT NULL DEFAULT -1,
  LastModifiedOnDate DATETIME NOT NULL, IsDeleted TINYINT(1) NOT NULL DEFAULT 0, KEY (ContentID));
-- FSetTypeID: 1 content, 2 the categories/tags set, 3 the archive set. Version: versions kept.
CREATE TABLE ContentPro_FieldSet (FieldSetID INT AUTO_INCREMENT PRIMARY KEY, FieldSetName VARCHAR(255) NULL,
  FieldSetDescription TEXT NULL, FSetTypeID INT NOT NULL DEFAULT 1, Version INT NULL);
CREATE TABLE ContentPro_FieldSetTypes (FieldSetTypeID INT AUTO_INCREMENT PRIMARY KEY, FieldSetTypeName VARCHAR(100) NULL);
CREATE TABLE ContentPro_Field (FieldID INT AUTO_INCREMENT PRIMARY KEY, FieldName VARCHAR(255) NULL, TypeID INT NOT NULL,
  FieldSetID INT NOT NULL, Sort INT NOT NULL DEFAULT 0, Required TINYINT(1) NOT NULL DEFAULT 0, KEY (FieldSetID));
CREATE TABLE ContentPro_Types (TypeID INT NOT NULL PRIMARY KEY, TypeName VARCHAR(50) NOT NULL);
CREATE TABLE ContentPro_FieldOptions (FieldOptionsID INT AUTO_INCREMENT PRIMARY KEY, FieldID INT NOT NULL,
  Value VARCHAR(255) NULL, Text VARCHAR(255) NULL, KEY (FieldID));
CREATE TABLE ContentPro_Metadatas (MetadataID INT AUTO_INCREMENT PRIMARY KEY, Name VARCHAR(255) NULL);
CREATE TABLE ContentPro_MetadataFields (FieldMetadataID INT AUTO_INCREMENT PRIMARY KEY, MetadataID INT NOT NULL, FieldID INT NOT NULL);
-- TemplateTypeID: 1 list, 2 details, 3 categories/tags, 4 archive.
CREATE TABLE ContentPro_Template (TemplateID INT AUTO_INCREMENT PRIMARY KEY, FieldSetID INT NOT NULL, TemplateName VARCHAR(255) NULL,
  CreatedByUser INT NOT NULL DEFAULT -1, LastModifiedByUser INT NOT NULL DEFAULT -1, CreatedDT DATETIME NOT NULL,
  LastModifiedDT DATETIME NOT NULL, TemplateContent LONGTEXT NULL, TemplateTypeID INT NOT NULL DEFAULT 1);
-- OrderField: 0 none, -1 StartDT, -2 EndDT, -3 Title, -4 Sort, > 0 a FieldID. OrderFilter: 0 asc, else desc.
CREATE TABLE ContentPro_View (ViewID INT AUTO_INCREMENT PRIMARY KEY, ViewName VARCHAR(255) NULL, TemplateID INT NOT NULL DEFAULT 0,
  ContentID INT NULL, CreatedByUser INT NOT NULL DEFAULT -1, LastModifiedByUser INT NOT NULL DEFAULT -1, CreatedDT DATETIME NOT NULL,
  LastModifiedDT DATETIME NOT NULL, ModuleID INT NOT NULL, ListFieldSetID INT NULL, SamePage TINYINT(1) NOT NULL DEFAULT 0,
  TabID VARCHAR(20) NULL, TemplateDetailsID INT NULL, Dynamic TINYINT(1) NOT NULL DEFAULT 0, OrderField INT NOT NULL DEFAULT 0,
  OrderFilter INT NOT NULL DEFAULT 0, Sitemap TINYINT(1) NOT NULL DEFAULT 0, Bootstrap TINYINT(1) NOT NULL DEFAULT 0,
  NumArticles INT NOT NULL DEFAULT 0, ModuleUrl TINYINT(1) NOT NULL DEFAULT 0, Paging TINYINT(1) NOT NULL DEFAULT 0,
  CategoryOneFilter TINYINT(1) NOT NULL DEFAULT 0, CategoryAllFilter TINYINT(1) NOT NULL DEFAULT 0,
  AllowComments TINYINT(1) NOT NULL DEFAULT 0, ArchiveFSet INT NOT NULL DEFAULT 0, UseMeta TINYINT(1) NOT NULL DEFAULT 0,
  RelatedContent TINYINT(1) NOT NULL DEFAULT 0, NumRelatedContent INT NOT NULL DEFAULT 0, AllowCommentsLogin INT NOT NULL DEFAULT 0,
  CategoryTag TINYINT(1) NOT NULL DEFAULT 0, CategoryTagFSet INT NOT NULL DEFAULT 0, AbsoluteUrl TINYINT(1) NOT NULL DEFAULT 0,
  Scrolling TINYINT(1) NOT NULL DEFAULT 0, KEY (ModuleID));
CREATE TABLE ContentPro_ViewSettings (ViewSettingID INT AUTO_INCREMENT PRIMARY KEY, Setting VARCHAR(50) NULL, Value TEXT NULL,
  ViewID INT NOT NULL);
CREATE TABLE ContentPro_ViewCategories (ID INT AUTO_INCREMENT PRIMARY KEY, ViewID INT NOT NULL, CatID INT NOT NULL,
  IsAll TINYINT(1) NOT NULL DEFAULT 0);

-- Seed: the field types (the admin screen takes a type's list position as its TypeID) and the
-- two administrative field sets the display options look up by type.
INSERT INTO ContentPro_Types (TypeID, TypeName) VALUES (0, 'Yes/No'), (1, 'Integer'), (2, 'Text'), (3, 'Image'),
  (4, 'Rich Text'), (5, 'Date'), (6, 'Media'), (7, 'Link'), (8, 'Select'), (9, 'Text Area'), (10, 'Check Box List'),
  (11, 'Radio Button List');
INSERT INTO ContentPro_FieldSetTypes (FieldSetTypeID, FieldSetTypeName) VALUES (1, 'Content'), (2, 'Categories and Tags'), (3, 'Archive');
INSERT INTO ContentPro_FieldSet (FieldSetName, FieldSetDescription, FSetTypeID, Version) VALUES
  ('Categories and Tags', 'Lists of categories and tags', 2, 5), ('Archive', 'Archive by month', 3, 5);

-- Items shown on the site: active, and now inside their start/end dates (an open end is unbounded).
CREATE VIEW ContentPro_CurrentContent AS SELECT * FROM ContentPro_Content
  WHERE Active = 1 AND (StartDT IS NULL OR StartDT <= NOW()) AND (EndDT IS NULL OR EndDT >= NOW());

DELIMITER //

-- The text of one custom field in an item's ContentXML (<Article><Field FieldID=…>value</Field>…),
-- NULL when empty.
CREATE FUNCTION ContentPro_FieldValue(pXml LONGTEXT, pFieldID INT) RETURNS TEXT DETERMINISTIC
  RETURN NULLIF(ExtractValue(pXml, CONCAT('/Article/Field[@FieldID="', pFieldID, '"]')), '')//

CREATE FUNCTION ContentPro_XmlText(pText TEXT) RETURNS TEXT DETERMINISTIC
  RETURN REPLACE(REPLACE(REPLACE(REPLACE(IFNULL(pText, ''), '&', '&amp;'), '<', '&lt;'), '>', '&gt;'), '"', '&quot;')//

-- Shared body of the list procedures. A NULL filter is not applied. The order is the built-in
-- column pBuiltInField when set, else the custom field pFieldID read as pTypeID says (1 number,
-- 5 date, else text), in pSortDirection ('asc'/'desc'); then ContentID. pNumber > 0 limits the rows.
CREATE PROCEDURE ContentPro_ListContent(pRoleID INT, pCatIDs TEXT, pMonth INT, pYear INT, pFieldSetID INT, pTypeID INT,
  pBuiltInField VARCHAR(20), pFieldID INT, pSortDirection VARCHAR(4), pNumber INT)
BEGIN
  DECLARE lim BIGINT DEFAULT IF(pNumber > 0, pNumber, 4294967295);
  SELECT * FROM (
    SELECT c.*,
      CASE WHEN pBuiltInField = 'Sort' THEN c.Sort
           WHEN IFNULL(pBuiltInField, '') = '' AND pTypeID = 1 THEN CAST(ContentPro_FieldValue(c.ContentXML, pFieldID) AS DECIMAL(38,10)) END AS SortNumber,
      CASE WHEN pBuiltInField = 'StartDT' THEN c.StartDT WHEN pBuiltInField = 'EndDT' THEN c.EndDT
           WHEN IFNULL(pBuiltInField, '') = '' AND pTypeID = 5 THEN
             COALESCE(STR_TO_DATE(ContentPro_FieldValue(c.ContentXML, pFieldID), '%Y-%m-%d %H:%i:%s'),
                      STR_TO_DATE(ContentPro_FieldValue(c.ContentXML, pFieldID), '%m/%d/%Y %h:%i:%s %p'),
                      STR_TO_DATE(ContentPro_FieldValue(c.ContentXML, pFieldID), '%m/%d/%Y')) END AS SortDate,
      CASE WHEN pBuiltInField = 'Title' THEN c.Title
           WHEN IFNULL(pBuiltInField, '') = '' AND pFieldID > 0 AND IFNULL(pTypeID, 0) NOT IN (1, 5) THEN ContentPro_FieldValue(c.ContentXML, pFieldID) END AS SortText
    FROM ContentPro_CurrentContent c
    WHERE c.FieldSetID = pFieldSetID
      AND (pRoleID IS NULL OR EXISTS (SELECT 1 FROM ContentPro_ContentSocialGroup g WHERE g.ContentID = c.ContentID AND g.RoleID = pRoleID))
      AND (pCatIDs IS NULL OR EXISTS (SELECT 1 FROM ContentPro_ContentCategories k WHERE k.ContentID = c.ContentID AND FIND_IN_SET(k.CatID, pCatIDs)))
      AND (pYear IS NULL OR (YEAR(c.CreatedDT) = pYear AND MONTH(c.CreatedDT) = pMonth))
  ) c
  ORDER BY CASE WHEN pSortDirection = 'desc' THEN NULL ELSE SortNumber END,
           CASE WHEN pSortDirection = 'desc' THEN NULL ELSE SortDate END,
           CASE WHEN pSortDirection = 'desc' THEN NULL ELSE SortText END,
           CASE WHEN pSortDirection = 'desc' THEN SortNumber END DESC,
           CASE WHEN pSortDirection = 'desc' THEN SortDate END DESC,
           CASE WHEN pSortDirection = 'desc' THEN SortText END DESC,
           ContentID
  LIMIT lim;
END//

CREATE PROCEDURE ContentPro_GetFilterContent(pFieldSetID INT, pTypeID INT, pBuiltInField VARCHAR(20), pFieldID INT, pSortDirection VARCHAR(4))
  CALL ContentPro_ListContent(NULL, NULL, NULL, NULL, pFieldSetID, pTypeID, pBuiltInField, pFieldID, pSortDirection, 0)//

CREATE PROCEDURE ContentPro_GetFilterContentGroupID(pRoleID INT, pTypeID INT, pBuiltInField VARCHAR(20), pFieldSetID INT, pFieldID INT, pSortDirection VARCHAR(4))
  CALL ContentPro_ListContent(pRoleID, NULL, NULL, NULL, pFieldSetID, pTypeID, pBuiltInField, pFieldID, pSortDirection, 0)//

CREATE PROCEDURE ContentPro_GetFilterCategoryContent(pCatIDs TEXT, pFieldSetID INT, pTypeID INT, pBuiltInField VARCHAR(20), pFieldID INT,
  pSortDirection VARCHAR(4), pNumberOfArticles INT)
  CALL ContentPro_ListContent(NULL, IFNULL(pCatIDs, ''), NULL, NULL, pFieldSetID, pTypeID, pBuiltInField, pFieldID, pSortDirection, pNumberOfArticles)//

CREATE PROCEDURE ContentPro_GetFilterCategoryContentGroupID(pRoleID INT, pTypeID INT, pBuiltInField VARCHAR(20), pCatIDs TEXT, pFieldSetID INT,
  pFieldID INT, pSortDirection VARCHAR(4), pNumberOfArticles INT)
  CALL ContentPro_ListContent(pRoleID, IFNULL(pCatIDs, ''), NULL, NULL, pFieldSetID, pTypeID, pBuiltInField, pFieldID, pSortDirection, pNumberOfArticles)//

-- Items created in pYear/pMonth (the months ContentPro_GetArchive counts).
CREATE PROCEDURE ContentPro_GetFilterCategoryContentDate(pFieldSetID INT, pTypeID INT, pBuiltInField VARCHAR(20), pFieldID INT,
  pSortDirection VARCHAR(4), pMonth INT, pYear INT)
  CALL ContentPro_ListContent(NULL, NULL, pMonth, IFNULL(pYear, 0), pFieldSetID, pTypeID, pBuiltInField, pFieldID, pSortDirection, 0)//

CREATE PROCEDURE ContentPro_GetFilterCategoryContentDateGroupID(pRoleID INT, pBuiltInField VARCHAR(20), pTypeID INT, pFieldSetID INT,
  pFieldID INT, pSortDirection VARCHAR(4), pMonth INT, pYear INT)
  CALL ContentPro_ListContent(pRoleID, NULL, pMonth, IFNULL(pYear, 0), pFieldSetID, pTypeID, pBuiltInField, pFieldID, pSortDirection, 0)//

CREATE PROCEDURE ContentPro_GetArticlesDelSort(pRoleID INT, pFieldSetID INT)
  CALL ContentPro_ListContent(pRoleID, NULL, NULL, NULL, pFieldSetID, 0, '', 0, 'asc', 0)//

-- Items of the set sharing a category with the list given (the caller's item included).
CREATE PROCEDURE ContentPro_GetRelatedContent(pCatIDs TEXT, pFieldSetID INT, pNumberOfArticles INT)
  CALL ContentPro_ListContent(NULL, IFNULL(pCatIDs, ''), NULL, NULL, pFieldSetID, 0, '', 0, 'asc', pNumberOfArticles)//

-- Categories (pCatTag 0) or tags (1) with the number of shown items of set pFSet linked to each.
CREATE PROCEDURE ContentPro_CountCategoriesContent(pCatTag INT, pFSet INT)
  SELECT k.CatID, k.CatName, COUNT(DISTINCT c.ContentID) AS `Count`, k.CatUrl
  FROM ContentPro_Categories k
  JOIN ContentPro_ContentCategories l ON l.CatID = k.CatID
  JOIN ContentPro_CurrentContent c ON c.ContentID = l.ContentID AND c.FieldSetID = pFSet
  WHERE k.IsTag = pCatTag
  GROUP BY k.CatID, k.CatName, k.CatUrl
  ORDER BY k.CatName//

-- Shown items of set pFSet per year and month created; the month is its number.
CREATE PROCEDURE ContentPro_GetArchive(pFSet INT)
  SELECT YEAR(CreatedDT) AS ArchiveYear, CAST(MONTH(CreatedDT) AS CHAR) AS ArchiveMonth, COUNT(*) AS `Count`
  FROM ContentPro_CurrentContent WHERE FieldSetID = pFSet
  GROUP BY YEAR(CreatedDT), MONTH(CreatedDT)
  ORDER BY YEAR(CreatedDT) DESC, MONTH(CreatedDT) DESC//

-- The approved comments of an item, deleted ones included, each thread (a top-level comment)
-- followed by its replies, oldest first.
CREATE PROCEDURE ContentPro_GetCommentsForContent(pContentID INT)
  WITH RECURSIVE thread AS (
    SELECT m.*, CAST(LPAD(m.CommentID, 10, '0') AS CHAR(1000)) AS Path FROM ContentPro_Comments m
    WHERE m.ContentID = pContentID AND m.ParentID = -1 AND m.Approved = 1
    UNION ALL
    SELECT m.*, CONCAT(t.Path, '/', LPAD(m.CommentID, 10, '0')) FROM ContentPro_Comments m JOIN thread t ON m.ParentID = t.CommentID
    WHERE m.Approved = 1)
  SELECT * FROM thread ORDER BY Path//

-- Comments (not deleted) on items of set pFieldSetID whose field chosen by pFilter contains pText:
-- 0 Title, 1 Comment, 2 Author, 3 Email. An empty pText lists them all.
CREATE PROCEDURE ContentPro_GetFilterComments(pFieldSetID INT, pFilter INT, pText VARCHAR(4000))
  SELECT m.* FROM ContentPro_Comments m JOIN ContentPro_Content c ON c.ContentID = m.ContentID
  WHERE c.FieldSetID = pFieldSetID AND m.IsDeleted = 0
    AND (IFNULL(pText, '') = '' OR INSTR(CASE pFilter WHEN 0 THEN m.Title WHEN 1 THEN m.Comment WHEN 2 THEN m.Author ELSE m.Email END, pText) > 0)
  ORDER BY m.LastModifiedOnDate//

-- Categories (not tags) depth first, siblings by name: LEVEL 0 for a root, Sort the path of
-- sibling ranks ("000001.000002"), root the top ancestor. pIsPublic 1 keeps public ones only;
-- 0 or NULL (left out by the caller) keeps all.
CREATE PROCEDURE ContentPro_CategoryTree(pIsPublic INT)
  WITH RECURSIVE cats AS (
    SELECT k.*, LPAD(ROW_NUMBER() OVER (PARTITION BY k.ParentID ORDER BY k.CatName, k.CatID), 6, '0') AS Rank FROM ContentPro_Categories k
    WHERE k.IsTag = 0 AND (IFNULL(pIsPublic, 0) = 0 OR k.IsPublic = 1)),
  tree AS (
    SELECT c.*, 0 AS `LEVEL`, CAST(c.Rank AS CHAR(4000)) AS Sort, c.CatID AS root FROM cats c WHERE c.ParentID = 0
    UNION ALL
    SELECT c.*, t.`LEVEL` + 1, CONCAT(t.Sort, '.', c.Rank), t.root FROM cats c JOIN tree t ON c.ParentID = t.CatID)
  SELECT * FROM tree ORDER BY Sort//

-- Field schema changes carried into the ContentXML of every item of the set.
CREATE PROCEDURE ContentPro_AddField(pNewFieldID INT, pNewFieldName VARCHAR(255), pNewTypeID INT, pNewValue TEXT, pFieldSetID INT)
  UPDATE ContentPro_Content SET ContentXML = REGEXP_REPLACE(ContentXML, '\\s*(/>|</Article>)\\s*$',
    CONCAT(IF(ContentXML LIKE '%</Article>%', '', '>'), '\n  <Field FieldID="', pNewFieldID, '" FieldName="',
      REPLACE(ContentPro_XmlText(pNewFieldName), '\\', '\\\\'), '" TypeID="', pNewTypeID, '">',
      REPLACE(ContentPro_XmlText(pNewValue), '\\', '\\\\'), '</Field>\n</Article>'))
  WHERE FieldSetID = pFieldSetID//

CREATE PROCEDURE ContentPro_EditField(pNewFieldID INT, pNewFieldName VARCHAR(255), pNewTypeID INT, pFieldSetID INT)
  UPDATE ContentPro_Content SET ContentXML = REGEXP_REPLACE(ContentXML, CONCAT('<Field FieldID="', pNewFieldID, '"[^>]*?(/?>)'),
    CONCAT('<Field FieldID="', pNewFieldID, '" FieldName="', REPLACE(ContentPro_XmlText(pNewFieldName), '\\', '\\\\'),
      '" TypeID="', pNewTypeID, '"\\1'))
  WHERE FieldSetID = pFieldSetID//

CREATE PROCEDURE ContentPro_DeleteField(pNewFieldID INT, pFieldSetID INT)
  UPDATE ContentPro_Content SET ContentXML = REGEXP_REPLACE(ContentXML, CONCAT('(?s)\\s*<Field FieldID="', pNewFieldID, '"[^>]*?(/>|>.*?</Field>)'), '')
  WHERE FieldSetID = pFieldSetID//

DELIMITER ;
