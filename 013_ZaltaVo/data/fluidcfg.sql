-- Schema of data/fluidcfg.mdb (SQLite, read through stubs/JetOleDb); scripts/create-data.sh makes the file from it.
CREATE TABLE fl_dbserver (oid INTEGER PRIMARY KEY AUTOINCREMENT, server TEXT, userid TEXT COLLATE NOCASE, pwd TEXT, dbtype INTEGER NOT NULL DEFAULT 1, authtype INTEGER NOT NULL DEFAULT 0, backup_days INTEGER DEFAULT 0, last_backup_dte DATETIME);
CREATE TABLE fl_user (oid INTEGER PRIMARY KEY AUTOINCREMENT, userid TEXT COLLATE NOCASE, pwd TEXT, username TEXT COLLATE NOCASE, email TEXT COLLATE NOCASE, usertype TEXT COLLATE NOCASE, userrole TEXT COLLATE NOCASE, lastlogin DATETIME, in_notify BIT NOT NULL DEFAULT 0,
  transmissionOid INTEGER DEFAULT 0, filterOid INTEGER, groupid INTEGER, avail_credit INTEGER DEFAULT 0, used_credit INTEGER DEFAULT 0, bound_credit BIT NOT NULL DEFAULT 0);
CREATE TABLE fl_usergroup (oid INTEGER PRIMARY KEY AUTOINCREMENT, Name TEXT COLLATE NOCASE, Active BIT NOT NULL DEFAULT 0);
CREATE TABLE fl_sys_config (oid INTEGER PRIMARY KEY AUTOINCREMENT, Debug BIT NOT NULL DEFAULT 0, MaintTiming INTEGER NOT NULL DEFAULT 0, ProcMsgTiming INTEGER NOT NULL DEFAULT 0, DefaultEmail TEXT COLLATE NOCASE, UsePOP3 BIT NOT NULL DEFAULT 0, UseIntSMTP BIT NOT NULL DEFAULT 0,
  SmtpPort INTEGER NOT NULL DEFAULT 0, NeedAuth BIT NOT NULL DEFAULT 0, Pop3Port INTEGER NOT NULL DEFAULT 0, Pop3Timing INTEGER NOT NULL DEFAULT 0, SmtpRemDupSender BIT NOT NULL DEFAULT 0);
CREATE TABLE fl_modem_setting (oid INTEGER PRIMARY KEY AUTOINCREMENT, ModemActive BIT NOT NULL DEFAULT 0, Port TEXT COLLATE NOCASE, BaudRate INTEGER, Parity TEXT COLLATE NOCASE, StopBits TEXT COLLATE NOCASE, DataBits INTEGER, Pin TEXT, DisablePinStatus INTEGER,
  MessageMemory INTEGER, FlowControl INTEGER, ConnectStartUp BIT NOT NULL DEFAULT 0, ModemStatus TEXT COLLATE NOCASE, ModemPriority DOUBLE);
CREATE TABLE fl_mailserver (oid INTEGER PRIMARY KEY AUTOINCREMENT, server TEXT COLLATE NOCASE, port TEXT COLLATE NOCASE, userid TEXT COLLATE NOCASE, pwd TEXT, enable_ssl INTEGER DEFAULT 0, profilename TEXT COLLATE NOCASE, fr_email TEXT COLLATE NOCASE, to_email TEXT COLLATE NOCASE, svr_type INTEGER DEFAULT 0, active BIT NOT NULL DEFAULT 0, status TEXT COLLATE NOCASE);
CREATE TABLE fl_adserver (oid INTEGER PRIMARY KEY AUTOINCREMENT, serverdomain TEXT COLLATE NOCASE, userid TEXT COLLATE NOCASE, pwd TEXT);
CREATE TABLE fl_smtp_domain (oid INTEGER PRIMARY KEY AUTOINCREMENT, domainname TEXT COLLATE NOCASE, domaintype INTEGER DEFAULT 0);
CREATE TABLE fl_transmission_option (oid INTEGER PRIMARY KEY AUTOINCREMENT, TransmissionGpName TEXT COLLATE NOCASE, IsDefault BIT NOT NULL DEFAULT 0, SendSMS BIT NOT NULL DEFAULT 0, SendEmail BIT NOT NULL DEFAULT 0, SendEmailMSvrOid INTEGER DEFAULT 0,
  RouteUserChk BIT NOT NULL DEFAULT 0, RouteUser TEXT COLLATE NOCASE, RouteUserMSvrOid INTEGER DEFAULT 0, SuccessTransReport BIT NOT NULL DEFAULT 0, SuccessTransReportMSvrOid INTEGER DEFAULT 0, ReplaceWordsChk BIT NOT NULL DEFAULT 0,
  MessageChk BIT NOT NULL DEFAULT 0, MessageSettings TEXT, SubjectChk BIT NOT NULL DEFAULT 0, SubjectSettings TEXT, RecipientChk BIT NOT NULL DEFAULT 0, RecipientSettings TEXT, SendBodyTextOnly BIT NOT NULL DEFAULT 0,
  SendFailToServer BIT NOT NULL DEFAULT 0, SendFailToServerMSvrOid INTEGER DEFAULT 0, FailureRetries INTEGER DEFAULT 0, FailureTransReport BIT NOT NULL DEFAULT 0, FailureTransReportMSvrOid INTEGER DEFAULT 0,
  AutoDelete BIT NOT NULL DEFAULT 0, AutoDeleteHour INTEGER DEFAULT 0, AutoDeleteMin INTEGER DEFAULT 0, RetryHour INTEGER DEFAULT 0, RetryMin INTEGER DEFAULT 0, SendMethod INTEGER DEFAULT 1, SendModem TEXT COLLATE NOCASE);
CREATE TABLE fl_rcv_option (oid INTEGER PRIMARY KEY AUTOINCREMENT, autoreplysms BIT NOT NULL DEFAULT 0, autoreplytext TEXT, routeincoming BIT NOT NULL DEFAULT 0, RouteIncomingMSvrOid INTEGER DEFAULT 0);
CREATE TABLE fl_filter (oid INTEGER PRIMARY KEY AUTOINCREMENT, Name TEXT COLLATE NOCASE, Description TEXT, "Filter" TEXT, TransmissionOid TEXT COLLATE NOCASE, FilterPriority DOUBLE, UserOid INTEGER);
CREATE TABLE fl_tags (oid INTEGER PRIMARY KEY AUTOINCREMENT, Tags TEXT COLLATE NOCASE, active BIT NOT NULL DEFAULT 0, ReplaceMode BIT NOT NULL DEFAULT 0);
CREATE TABLE fl_word (oid INTEGER PRIMARY KEY AUTOINCREMENT, TransmissionOid INTEGER NOT NULL DEFAULT 0, ModuleType INTEGER NOT NULL DEFAULT 0, InitialWord TEXT, ReplacedWord TEXT);
CREATE TABLE fl_license (oid INTEGER PRIMARY KEY AUTOINCREMENT, licensekey TEXT COLLATE NOCASE, installed_dte DATETIME, latest_used_dte DATETIME);
CREATE TABLE fl_sms_error (errorid INTEGER PRIMARY KEY AUTOINCREMENT, ErrorMessage TEXT, ErrorDteTime DATETIME);
CREATE TABLE fl_contact (oid INTEGER PRIMARY KEY AUTOINCREMENT, firstname TEXT COLLATE NOCASE, lastname TEXT COLLATE NOCASE, company TEXT COLLATE NOCASE, department TEXT COLLATE NOCASE, telno TEXT COLLATE NOCASE, faxno TEXT COLLATE NOCASE, mobileno TEXT COLLATE NOCASE, email TEXT COLLATE NOCASE, comments TEXT COLLATE NOCASE, tempnote TEXT COLLATE NOCASE);
CREATE TABLE fl_contactlink (oid INTEGER PRIMARY KEY AUTOINCREMENT, contactoid INTEGER, contactgroupoid INTEGER);
CREATE TABLE fl_contactgroup (oid INTEGER PRIMARY KEY AUTOINCREMENT, groupname TEXT COLLATE NOCASE, emailalias TEXT COLLATE NOCASE);
-- The first administrator, and the service settings the SMS installer leaves (internal SMTP on); the script adds the fl_dbserver row.
INSERT INTO fl_user (userid, pwd, username, usertype, userrole) VALUES ('admin', 'admin', 'Administrator', 'Local', 'Admin');
INSERT INTO fl_sys_config (MaintTiming, ProcMsgTiming, UseIntSMTP, SmtpPort, Pop3Port, Pop3Timing) VALUES (1000, 5000, 1, 25, 110, 60000);
-- The tags the SMS service fills in (004 Message.ProcessTag); the first three are, by oid, the parts words are replaced in (1 recipient, 2 body, 3 subject).
INSERT INTO fl_tags (Tags, active, ReplaceMode) VALUES ('{RecipientNumber}', 1, 1), ('{MessageText}', 1, 1), ('{SubjectText}', 1, 1), ('{TimeStamp}', 1, 0), ('{UserName}', 1, 0), ('{UserEmailAddress}', 1, 0),
  ('{CompanyContactFirstName}', 1, 0), ('{CompanyContactLastName}', 1, 0), ('{CompanyName}', 1, 0), ('{CompanyDepartment}', 1, 0), ('{CompanyFaxNo}', 1, 0), ('{CompanyMobileNo}', 1, 0);
