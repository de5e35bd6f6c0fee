-- Schema and seed data of the site's database (SQLite), run by start-site.sh when the file is missing.
PRAGMA journal_mode=WAL;
CREATE TABLE Workspaces (RID INTEGER PRIMARY KEY AUTOINCREMENT, cName TEXT COLLATE NOCASE, cDesc TEXT);
CREATE TABLE Users (RID INTEGER PRIMARY KEY AUTOINCREMENT, cEmail TEXT COLLATE NOCASE, cPwd TEXT, cFirstName TEXT, cLastName TEXT,
  cWorkspaces TEXT, kStatus INTEGER, kRoles INTEGER, cPermissions TEXT);
CREATE TABLE Folders (RID INTEGER PRIMARY KEY AUTOINCREMENT, cName TEXT COLLATE NOCASE, cDesc TEXT, kParent INTEGER DEFAULT 0,
  kWorkspace INTEGER, kStatus INTEGER DEFAULT 8);
CREATE TABLE FolderHistory (RID INTEGER PRIMARY KEY AUTOINCREMENT, kFolders INTEGER, kUsers INTEGER, kAction INTEGER,
  iDate TEXT, iTime TEXT);
CREATE TABLE Files (RID INTEGER PRIMARY KEY AUTOINCREMENT, cName TEXT COLLATE NOCASE, cDesc TEXT, kFolder INTEGER, kStatus INTEGER,
  kWorkspace INTEGER);
CREATE TABLE FileHistory (RID INTEGER PRIMARY KEY AUTOINCREMENT, kFiles INTEGER, iVer INTEGER, kUsers INTEGER,
  kAction INTEGER, iDate TEXT, iTime TEXT);
CREATE TABLE Comments (RID INTEGER PRIMARY KEY AUTOINCREMENT, cMessage TEXT, kFile INTEGER, iVer INTEGER, kUsers INTEGER,
  iDate TEXT, iTime TEXT);
CREATE TABLE WorkFlow (RID INTEGER PRIMARY KEY AUTOINCREMENT, kFile INTEGER, iVer INTEGER, cDesc TEXT, kStatus INTEGER,
  cUsers TEXT, kNextAssignee INTEGER, bViewOnly INTEGER, iDueDate TEXT, cPriority TEXT, cType TEXT);
CREATE TABLE WorkFlowHistory (RID INTEGER PRIMARY KEY AUTOINCREMENT, kWorkflow INTEGER, kWorkspace INTEGER, kUsers INTEGER,
  kAction INTEGER, cComments TEXT, iDate TEXT, iTime TEXT);
CREATE TABLE UserLog (RID INTEGER PRIMARY KEY AUTOINCREMENT, kUser INTEGER, iDate TEXT, iTime TEXT, kWorkspace INTEGER);
CREATE TABLE Status (RID INTEGER PRIMARY KEY, cName TEXT, cType TEXT);
CREATE TABLE Actions (RID INTEGER PRIMARY KEY, cName TEXT);
CREATE TABLE Licence (SerialKey TEXT);

INSERT INTO Status VALUES (1, 'Pending', 'User'), (2, 'Authenticated', 'User'), (3, 'Created', 'Task'),
  (4, 'InProcess', 'Task'), (5, 'Completed', 'Task'), (6, 'Cancelled', 'Task'), (7, 'Locked', 'File'),
  (8, 'Open', 'File'), (9, 'Blocked', 'User'), (10, 'Archived', 'Task');
INSERT INTO Actions VALUES (1, 'UploadFile'), (2, 'DeleteFile'), (3, 'CreateFolder'), (4, 'RenameFolder'),
  (5, 'DeleteFolder'), (6, 'DownloadFile'), (7, 'EmailFile'), (10, 'Created'), (11, 'Forwarded'), (12, 'Reverted'),
  (13, 'Cancelled'), (14, 'Archived');
INSERT INTO Workspaces (cName, cDesc) VALUES ('General', 'Default workspace');
INSERT INTO Users (cEmail, cPwd, cFirstName, cLastName, cWorkspaces, kStatus, kRoles, cPermissions)
  VALUES ('admin', 'admin', 'System', 'Administrator', '', 2, 1, '1;2;3;4;5;6;7;8');
