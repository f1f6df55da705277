-- Portal database: schema and first rows (SQL Server). Run once on a new, empty database.
-- Columns and types follow the data layer (010 SqlClient/SQLProvider*.vb and the readers in
-- RSProvider.vb) and the SQL in 009, 011, 012 and 013. IDENTITY keys are where inserts read
-- back @@IDENTITY. Bit columns that readers cast with CBool without a NULL check are NOT NULL DEFAULT 0.
CREATE TABLE [dbo].[AlertDetail] ( [AlertDetailID] int IDENTITY(1,1) NOT NULL PRIMARY KEY, [JobID] int NULL,
  [SelectionValue] varchar(255) NULL, [ReceiverEmail] varchar(255) NULL, [Operator] varchar(50) NULL )
GO
CREATE TABLE [dbo].[Connections] ( [ConnectionID] int IDENTITY(1,1) NOT NULL PRIMARY KEY, [ServerName] varchar(255) NULL,
  [DatabaseName] varchar(255) NULL, [UserID] varchar(255) NULL, [Password] varchar(255) NULL, [DatabaseType] varchar(50) NULL,
  [ConnectionType] varchar(50) NULL, [ConnectString] varchar(max) NULL, [UseNewServer] bit NOT NULL DEFAULT 0,
  [NewServerName] varchar(255) NULL, [NewDatabaseName] varchar(255) NULL )
GO
CREATE TABLE [dbo].[DocumentFavorite] ( [DocumentFavoriteID] int IDENTITY(1,1) NOT NULL PRIMARY KEY, [DocumentID] int NULL, [UserID] int NULL )
GO
CREATE TABLE [dbo].[DocumentUsage] ( [DocumentUsageID] int IDENTITY(1,1) NOT NULL PRIMARY KEY, [DocumentID] int NULL,
  [UserID] int NULL, [RunDate] datetime NULL )
GO
CREATE TABLE [dbo].[DynamicParameters] ( [ParameterID] int IDENTITY(1,1) NOT NULL PRIMARY KEY, [ReportID] int NULL,
  [ConnectionID] int NULL, [ParameterName] varchar(255) NULL, [LookupSQL] varchar(max) NULL )
GO
CREATE TABLE [dbo].[ExportFolder] ( [ID] int IDENTITY(1,1) NOT NULL PRIMARY KEY, [FolderPath] varchar(255) NULL,
  [AddedBy] varchar(255) NULL, [AddedDate] datetime NULL, [ModifiedBy] varchar(255) NULL, [ModifiedDate] datetime NULL )
GO
-- The root folder is the one row whose ParentID IS NULL (GetRootFolder); readers turn that NULL into 0.
CREATE TABLE [dbo].[Folders] ( [FolderID] int IDENTITY(1,1) NOT NULL PRIMARY KEY, [ParentID] int NULL, [Folder] varchar(255) NULL,
  [FolderDescription] varchar(max) NULL, [SharedFolder] bit NOT NULL DEFAULT 0, [ModifiedBy] varchar(255) NULL, [ModifiedDate] datetime NULL )
GO
CREATE TABLE [dbo].[FolderSecurity] ( [FolderSecurityID] int IDENTITY(1,1) NOT NULL PRIMARY KEY, [RoleID] int NULL, [FolderID] int NULL )
GO
CREATE TABLE [dbo].[Links] ( [LinkID] int IDENTITY(1,1) NOT NULL PRIMARY KEY, [HyperLink] varchar(255) NULL, [LinkDescription] varchar(255) NULL )
GO
-- UserID here is the login name (written as VarChar), not Users.UserID.
CREATE TABLE [dbo].[LoggedInUsers] ( [SessionID] varchar(100) NOT NULL, [UserID] varchar(255) NULL, [StartDate] datetime NULL )
GO
CREATE TABLE [dbo].[MonthlySchedule] ( [JobID] int NOT NULL, [MonthlyType] int NULL, [MonthlyDay] int NULL,
  [VariableInterval] int NULL, [VariableTarget] int NULL )
GO
CREATE TABLE [dbo].[Operators] ( [Operator] varchar(50) NOT NULL, [SortOrder] int NOT NULL )
GO
CREATE TABLE [dbo].[PublishingConstants] ( [RequireTitle] bit NOT NULL DEFAULT 0, [RequireDescription] bit NOT NULL DEFAULT 0,
  [RequireAuthor] bit NOT NULL DEFAULT 0, [RequireAuthorContact] bit NOT NULL DEFAULT 0 )
GO
CREATE TABLE [dbo].[ReportConstants] ( [UseWindowsUserID] bit NOT NULL DEFAULT 0, [UseFolderSecurity] bit NOT NULL DEFAULT 0,
  [UseRowSecurity] bit NOT NULL DEFAULT 0, [UseReportTitle] bit NOT NULL DEFAULT 0, [DebugMode] bit NOT NULL DEFAULT 0,
  [EnableTraceLog] bit NOT NULL DEFAULT 0, [EnableViewerChange] bit NOT NULL DEFAULT 0, [UseReportSecurity] bit NOT NULL DEFAULT 0,
  [ProductKey] varchar(50) NULL, [CompanyName] varchar(50) NULL, [Viewer] varchar(50) NULL, [HelpLine] varchar(80) NULL,
  [TestEmailAddress] varchar(255) NULL, [ProductName] varchar(50) NULL, [FooterText] varchar(255) NULL,
  [DefaultStyleSheet] varchar(255) NULL, [ProductVersion] varchar(50) NULL )
GO
CREATE TABLE [dbo].[ReportDatabaseConnection] ( [ID] int IDENTITY(1,1) NOT NULL PRIMARY KEY, [ReportID] int NULL,
  [ConnectionID] int NULL, [ConnectionIndex] int NULL )
GO
CREATE TABLE [dbo].[ReportOptions] ( [ReportOptionsID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
  [ReportID] int NULL, [OptionDescription] varchar(500) NULL, [OptionValue] varchar(500) NULL )
GO
CREATE TABLE [dbo].[Reports] ( [ReportID] int IDENTITY(1,1) NOT NULL PRIMARY KEY, [FolderID] int NULL, [FileName] varchar(255) NULL,
  [Title] varchar(255) NULL, [Description] varchar(max) NULL, [ReportType] varchar(50) NULL, [Author] varchar(255) NULL,
  [AuthorContact] varchar(255) NULL, [Viewer] varchar(50) NULL, [Active] bit NOT NULL DEFAULT 0, [ModifiedBy] varchar(50) NULL,
  [ModifiedDate] datetime NULL )
GO
-- The row with UserID -1 holds the global print mode ('ActiveX' or 'pdf').
CREATE TABLE [dbo].[ReportViewerOptions] ( [ReportViewerOptionsID] int IDENTITY(1,1) NOT NULL PRIMARY KEY, [UserID] int NOT NULL,
  [PrintMode] varchar(50) NULL )
GO
-- No FolderID column: the restriction lists (011 RestrictedReportCollection) select RestrictedReports.* beside
-- Folders.FolderID and read "FolderID" by name, which would find this table's column, never written, first. Only
-- RestrictedReport.New(RestrictedId), which has no caller, joins on it.
CREATE TABLE [dbo].[RestrictedReports] ( [RestrictedID] int IDENTITY(1,1) NOT NULL PRIMARY KEY, [ReportID] int NULL, [UserID] int NULL,
  [EnablePrinting] bit NOT NULL DEFAULT 0, [EnableExport] bit NOT NULL DEFAULT 0 )
GO
CREATE TABLE [dbo].[Roles] ( [RoleID] int IDENTITY(1,1) NOT NULL PRIMARY KEY, [Role] varchar(255) NULL, [Description] varchar(255) NULL,
  [SuperUser] bit NOT NULL DEFAULT 0, [Administrator] bit NOT NULL DEFAULT 0, [Publisher] bit NOT NULL DEFAULT 0,
  [Scheduler] bit NOT NULL DEFAULT 0, [AdminRibbonDisplay] int NULL )
GO
CREATE TABLE [dbo].[RowSecurity] ( [RSRowID] int IDENTITY(1,1) NOT NULL PRIMARY KEY, [RoleID] int NULL, [FolderID] int NULL,
  [Table] varchar(255) NULL, [Column] varchar(255) NULL, [Operator] varchar(50) NULL, [Value] varchar(255) NULL )
GO
CREATE TABLE [dbo].[ScheduleGroupJobs] ( [GroupID] int NOT NULL, [JobID] int NOT NULL )
GO
CREATE TABLE [dbo].[ScheduleGroups] ( [GroupID] int IDENTITY(1,1) NOT NULL PRIMARY KEY, [GroupDescription] varchar(50) NULL,
  [RoleID] int NULL, [FrequencyID] int NULL, [StartDate] datetime NULL, [EndDate] datetime NULL, [StartTimeHour] int NULL,
  [StartTimeMinute] int NULL, [StartTimeAmPm] varchar(2) NULL, [MonthlyType] int NULL, [MonthlyDay] int NULL,
  [VariableInterval] int NULL, [VariableTarget] int NULL, [LastExecutionDate] datetime NULL, [NextRunDate] datetime NULL,
  [IsEmailReport] bit NOT NULL DEFAULT 0, [SendMailTo] varchar(max) NULL, [MailFrom] varchar(255) NULL,
  [MailSubject] varchar(255) NULL, [MailBody] varchar(max) NULL, [DaysToRun] varchar(20) NULL,
  [IsOutputMerged] bit NOT NULL DEFAULT 0, [UseEachUserInRole] bit NOT NULL DEFAULT 0 )
GO
-- HistoryID is a caller-made string key (no identity); CurrentInstance is 'Y' or 'N'; rows are soft-deleted.
CREATE TABLE [dbo].[ScheduleHistory] ( [HistoryID] varchar(255) NOT NULL, [JobID] int NOT NULL, [FileName] varchar(255) NULL,
  [FileType] varchar(50) NULL, [Status] varchar(255) NULL, [ScheduledStartTime] datetime NULL, [StartTime] datetime NULL,
  [EndTime] datetime NULL, [ExecutionTime] varchar(255) NULL, [EmailedTo] varchar(max) NULL, [CurrentInstance] varchar(1) NULL,
  [JobMessage] varchar(max) NULL, [Deleted] bit NOT NULL DEFAULT 0 )
GO
CREATE TABLE [dbo].[ScheduleJobs] ( [JobID] int IDENTITY(1,1) NOT NULL PRIMARY KEY, [JobDescription] varchar(50) NULL,
  [ReportID] int NOT NULL, [RoleID] int NOT NULL DEFAULT 0, [FrequencyID] int NULL, [StartDate] datetime NULL, [EndDate] datetime NULL,
  [StartTimeHour] int NULL, [StartTimeMinute] int NULL, [StartTimeAmPm] varchar(2) NULL, [HourlyStartTime] int NULL,
  [HourlyEndTime] int NULL, [LastExecutionDate] datetime NULL, [NextRunDate] datetime NULL, [OutputTypeID] int NULL,
  [DisableLiveData] bit NOT NULL DEFAULT 0, [IsEmailReport] bit NOT NULL DEFAULT 0, [SendMailTo] varchar(max) NULL,
  [MailFrom] varchar(255) NULL, [MailSubject] varchar(255) NULL, [MailBody] varchar(max) NULL,
  [IsAlertReport] bit NOT NULL DEFAULT 0, [AlertTableColumn] varchar(255) NULL, [SaveEmptyAlert] bit NOT NULL DEFAULT 0,
  [IsUnmanagedReport] bit NOT NULL DEFAULT 0, [OutputFileName] varchar(255) NULL, [FTPHostName] varchar(255) NULL,
  [FTPUserName] varchar(255) NULL, [FTPPassword] varchar(255) NULL, [FTPRemoteFolder] varchar(255) NULL,
  [FTPFileName] varchar(255) NULL, [FTPPort] int NULL, [FTPTransferType] varchar(50) NULL, [PrinterName] varchar(255) NULL,
  [HistoryDuration] int NULL, [HistoryType] varchar(20) NULL, [DaysToRun] varchar(20) NULL,
  [UseEachUserInRole] bit NOT NULL DEFAULT 0, [UseRoleForEmail] bit NOT NULL DEFAULT 0, [Active] bit NOT NULL DEFAULT 0,
  [CreatedBy] int NOT NULL DEFAULT 0, [CreatedDate] datetime NULL, [ModifiedBy] varchar(50) NULL, [ModifiedDate] datetime NULL )
GO
CREATE TABLE [dbo].[ScheduleLayout] ( [ScheduleLayoutID] int IDENTITY(1,1) NOT NULL PRIMARY KEY, [UserID] int NOT NULL,
  [LayoutName] varchar(255) NULL, [GridLayout] varchar(max) NULL, [Description] varchar(1000) NULL,
  [DefaultLayout] bit NOT NULL DEFAULT 0, [AddedBy] varchar(255) NULL, [AddedDate] datetime NULL,
  [ModifiedBy] varchar(255) NULL, [ModifiedDate] datetime NULL )
GO
CREATE TABLE [dbo].[ScheduleLog] ( [ID] int IDENTITY(1,1) NOT NULL PRIMARY KEY, [JobID] int NOT NULL, [HistoryID] varchar(255) NULL,
  [Status] varchar(255) NULL, [Notes] varchar(max) NULL, [ModifiedDate] datetime NULL )
GO
CREATE TABLE [dbo].[ScheduleOptions] ( [ScheduleOptionID] int IDENTITY(1,1) NOT NULL PRIMARY KEY, [JobID] int NOT NULL,
  [OptionDescription] varchar(500) NULL, [OptionValue] varchar(2000) NULL )
GO
CREATE TABLE [dbo].[ScheduleParameters] ( [ParameterID] int IDENTITY(1,1) NOT NULL PRIMARY KEY, [JobID] int NOT NULL,
  [ParameterName] varchar(255) NULL, [ParameterValue] varchar(255) NULL, [IncludeValue] bit NOT NULL DEFAULT 0,
  [DateToken] bit NOT NULL DEFAULT 0 )
GO
CREATE TABLE [dbo].[SharedDocuments] ( [DocumentID] int NOT NULL, [FolderID] int NOT NULL, [ModifiedBy] varchar(50) NULL,
  [ModifiedDate] datetime NULL )
GO
CREATE TABLE [dbo].[TrustedSystems] ( [SystemName] varchar(100) NOT NULL, [ReturnURL] varchar(250) NULL )
GO
CREATE TABLE [dbo].[TrustedUsers] ( [ID] int IDENTITY(1,1) NOT NULL PRIMARY KEY, [SystemName] varchar(100) NULL,
  [TrustedSystemUserID] varchar(50) NULL, [UserID] int NOT NULL )
GO
CREATE TABLE [dbo].[UserDocumentSecurity] ( [UserDocumentSecurityID] int IDENTITY(1,1) NOT NULL PRIMARY KEY, [UserID] int NOT NULL,
  [ReportID] int NOT NULL, [ModifiedBy] varchar(255) NULL, [ModifiedDate] datetime NULL )
GO
CREATE TABLE [dbo].[UserFolderSecurity] ( [UserFolderSecurityID] int IDENTITY(1,1) NOT NULL PRIMARY KEY, [UserID] int NOT NULL,
  [FolderID] int NOT NULL, [ModifiedBy] varchar(255) NULL, [ModifiedDate] datetime NULL )
GO
-- Name conflict: all UserOptions SQL (insert with @@IDENTITY, update/delete by key, InsertUserOption's read-back)
-- uses UserOptionsID, so that is the key. GetUserOptionFromReader reads UserOptionID with CInt and no NULL check, so
-- it is a second column, NOT NULL DEFAULT 0 (nothing looks a row up by it; GetOptionByID has no caller).
-- GetUserOptionsByUserID orders by Folder, so Folder exists too (never written).
CREATE TABLE [dbo].[UserOptions] ( [UserOptionsID] int IDENTITY(1,1) NOT NULL PRIMARY KEY, [UserOptionID] int NOT NULL DEFAULT 0,
  [UserID] int NOT NULL, [OptionDescription] varchar(500) NULL, [OptionValue] varchar(500) NULL, [Folder] varchar(255) NULL )
GO
-- A plain membership row has AssignedRoleID = 0 and AssignedUserID = 0; the Assigned* columns mark roles/users
-- handed to an administrator role.
CREATE TABLE [dbo].[UserRoles] ( [UserRoleID] int IDENTITY(1,1) NOT NULL PRIMARY KEY, [RoleID] int NOT NULL, [UserID] int NOT NULL DEFAULT 0,
  [AssignedRoleID] int NULL DEFAULT 0, [AssignedUserID] int NULL DEFAULT 0, [ModifiedBy] varchar(255) NULL, [ModifiedDate] datetime NULL )
GO
-- Password is plain text unless Data\Dorveno.config sets EncryptPasswords=1 (default "0").
CREATE TABLE [dbo].[Users] ( [UserID] int IDENTITY(1,1) NOT NULL PRIMARY KEY, [User] varchar(255) NOT NULL, [FirstName] varchar(255) NULL,
  [LastName] varchar(255) NULL, [Email] varchar(255) NULL, [Password] varchar(255) NULL, [WindowsUserID] bit NOT NULL DEFAULT 0,
  [Active] bit NOT NULL DEFAULT 0, [LastLogon] datetime NULL, [LogonCount] int NOT NULL DEFAULT 0, [UserID2] varchar(255) NULL,
  [UserID3] varchar(255) NULL, [UserID4] varchar(255) NULL, [UserID5] varchar(255) NULL )
GO
CREATE TABLE [dbo].[Viewers] ( [Viewers] varchar(50) NOT NULL )
GO
-- 011 ScheduledDocumentsDataSet left-joins JobToHistoryJoin: the current (last successful) output of each job,
-- with the folder of the job's report.
CREATE VIEW [dbo].[JobToHistoryJoin] AS
SELECT ScheduleHistory.JobID, ScheduleHistory.FileName, ScheduleHistory.FileType, Reports.FolderID
FROM ScheduleHistory INNER JOIN ScheduleJobs ON ScheduleHistory.JobID = ScheduleJobs.JobID
INNER JOIN Reports ON ScheduleJobs.ReportID = Reports.ReportID
WHERE ScheduleHistory.CurrentInstance = 'Y' AND ScheduleHistory.Deleted = 0
GO
-- First rows. Identity columns are left out, so on a new database they come out as 1.
-- Administrator: login admin, password admin (plain text, checked by SQLProvider.GetUserByUserNameAndPassword). UserID 1.
INSERT INTO [dbo].[Users] ([User],[FirstName],[LastName],[Email],[Password],[WindowsUserID],[Active],[LogonCount])
VALUES ('admin','Portal','Administrator',NULL,'admin',0,1,0)
GO
-- RoleID 1: a super user who also publishes and schedules, with every admin ribbon area (bits 0x1..0x200 = 1023).
-- The Administrator flag marks a delegated administrator, whom the pages limit to assigned users and folders.
-- The code relies on the flags, not names.
INSERT INTO [dbo].[Roles] ([Role],[Description],[SuperUser],[Administrator],[Publisher],[Scheduler],[AdminRibbonDisplay])
VALUES ('Administrator','Built-in administrator role',1,0,1,1,1023)
GO
INSERT INTO [dbo].[Roles] ([Role],[Description],[SuperUser],[Administrator],[Publisher],[Scheduler],[AdminRibbonDisplay])
VALUES ('Publisher','Publishes reports',0,0,1,0,0)
GO
INSERT INTO [dbo].[Roles] ([Role],[Description],[SuperUser],[Administrator],[Publisher],[Scheduler],[AdminRibbonDisplay])
VALUES ('Scheduler','Schedules reports',0,0,0,1,0)
GO
INSERT INTO [dbo].[Roles] ([Role],[Description],[SuperUser],[Administrator],[Publisher],[Scheduler],[AdminRibbonDisplay])
VALUES ('Viewer','Runs reports',0,0,0,0,0)
GO
INSERT INTO [dbo].[UserRoles] ([RoleID],[UserID],[AssignedRoleID],[AssignedUserID],[ModifiedBy],[ModifiedDate])
VALUES (1,1,0,0,'admin','2024-01-01 00:00:00')
GO
-- Root folder (FolderID 1, ParentID NULL), on disk BasePath\ReportFolders; the administrator role may use it.
INSERT INTO [dbo].[Folders] ([ParentID],[Folder],[FolderDescription],[SharedFolder],[ModifiedBy],[ModifiedDate])
VALUES (NULL,'Reports','Root folder',0,'admin','2024-01-01 00:00:00')
GO
INSERT INTO [dbo].[FolderSecurity] ([RoleID],[FolderID]) VALUES (1,1)
GO
-- ProductKey stays empty: the licence check stays in force. ProductVersion matches FenreNix 1.0.0 (RSUpdate.CheckForUpdate).
INSERT INTO [dbo].[ReportConstants] ([UseWindowsUserID],[UseFolderSecurity],[UseRowSecurity],[UseReportTitle],[DebugMode],
  [EnableTraceLog],[EnableViewerChange],[UseReportSecurity],[ProductKey],[CompanyName],[Viewer],[HelpLine],[TestEmailAddress],
  [ProductName],[FooterText],[DefaultStyleSheet],[ProductVersion])
VALUES (0,1,0,1,0,0,0,1,'','My Company','CRWebViewer','','','Dorveno','','','1.0.0')
GO
INSERT INTO [dbo].[PublishingConstants] ([RequireTitle],[RequireDescription],[RequireAuthor],[RequireAuthorContact]) VALUES (1,0,0,0)
GO
INSERT INTO [dbo].[ReportViewerOptions] ([UserID],[PrintMode]) VALUES (-1,'ActiveX')
GO
INSERT INTO [dbo].[Viewers] ([Viewers]) VALUES ('CRWebViewer')
GO
INSERT INTO [dbo].[Viewers] ([Viewers]) VALUES ('PDF')
GO
-- Crystal selection-formula operators used by row security and alerts (ReportRowSecurity handles IN itself).
INSERT INTO [dbo].[Operators] ([Operator],[SortOrder]) VALUES ('=',1)
GO
INSERT INTO [dbo].[Operators] ([Operator],[SortOrder]) VALUES ('<>',2)
GO
INSERT INTO [dbo].[Operators] ([Operator],[SortOrder]) VALUES ('<',3)
GO
INSERT INTO [dbo].[Operators] ([Operator],[SortOrder]) VALUES ('<=',4)
GO
INSERT INTO [dbo].[Operators] ([Operator],[SortOrder]) VALUES ('>',5)
GO
INSERT INTO [dbo].[Operators] ([Operator],[SortOrder]) VALUES ('>=',6)
GO
INSERT INTO [dbo].[Operators] ([Operator],[SortOrder]) VALUES ('IN',7)
GO
INSERT INTO [dbo].[Operators] ([Operator],[SortOrder]) VALUES ('LIKE',8)
GO
