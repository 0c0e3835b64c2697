-- The wizard's database (SQLite): only the tables and columns its data functions use, with the plainest seed.
CREATE TABLE SiteLocations (SiteID INTEGER PRIMARY KEY, SiteLocation TEXT NOT NULL);
CREATE TABLE UserAccounts (UserID TEXT PRIMARY KEY, FirstName TEXT, Surname TEXT, SiteID INTEGER DEFAULT 0,
    AccountEnabled BOOLEAN DEFAULT 1, SecurityAdministrator BOOLEAN DEFAULT 0, PasswordListWizard BOOLEAN DEFAULT 1);
CREATE TABLE SecurityGroups (SecurityGroupID INTEGER PRIMARY KEY, SecurityGroupName TEXT, ADSecurityGroup BOOLEAN DEFAULT 0, SiteID INTEGER DEFAULT 0);
CREATE TABLE SecurityGroupMembership (SecurityGroupID INTEGER, UserID TEXT);
CREATE TABLE SystemSettings (Setting TEXT PRIMARY KEY, Value TEXT);
CREATE TABLE PasswordListTemplates (PasswordListTemplateID INTEGER PRIMARY KEY, PasswordList TEXT, Description TEXT,
    ImageFileName TEXT, Inbuilt BOOLEAN DEFAULT 0, UserID TEXT, AllowExport BOOLEAN DEFAULT 1);
CREATE TABLE PasswordLists (PasswordListID INTEGER PRIMARY KEY, PasswordList TEXT, Description TEXT, ImageFileName TEXT,
    PrivatePasswordList BOOLEAN DEFAULT 0, SiteID INTEGER DEFAULT 0, AllowExport BOOLEAN, LinkedTemplateID INTEGER,
    InheritPermissions BOOLEAN DEFAULT 0, TreePath TEXT, AddedBy TEXT);
CREATE TABLE PasswordListsACL (PasswordListID INTEGER, UserID TEXT, SecurityGroupID INTEGER, Permissions TEXT);
CREATE TABLE TreeView (NodeID INTEGER PRIMARY KEY, ParentNodeID INTEGER DEFAULT 0, Expanded BOOLEAN DEFAULT 0);

INSERT INTO SiteLocations VALUES (0, 'Internal');
INSERT INTO UserAccounts (UserID, FirstName, Surname, SecurityAdministrator) VALUES ('admin', 'Site', 'Administrator', 1);
INSERT INTO PasswordListTemplates (PasswordList, Description, ImageFileName, Inbuilt)
    VALUES ('Standard Password List', 'The default settings for a new Password List', '', 1);
INSERT INTO SystemSettings VALUES ('AllowDisableAddPLWizard', 'True'), ('AutoSelectLinkTemplate', 'False'),
    ('AllowUnlinkingTemplate', 'True'), ('NewPasswordListPermissions', 'A'), ('RestrictUserSearchToCommonGroups', 'False'),
    ('PreventSecAdminPLPermissions', 'False'), ('ShowAllTemplates', 'True'), ('AutoListAdminAccess', 'True'),
    ('PasswordsLoadOnDemand', 'False');
