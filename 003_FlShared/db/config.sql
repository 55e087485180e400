-- Schema of db/config.mdb (SQLite, read through stubs/JetOleDb); scripts/create-data.sh makes the file from it.
CREATE TABLE fl_user (oid INTEGER PRIMARY KEY AUTOINCREMENT, userid TEXT COLLATE NOCASE, userpassword TEXT, username TEXT COLLATE NOCASE, email TEXT COLLATE NOCASE, usertype TEXT COLLATE NOCASE, userrole TEXT COLLATE NOCASE, firstname TEXT COLLATE NOCASE, lastname TEXT COLLATE NOCASE, company TEXT COLLATE NOCASE, department TEXT COLLATE NOCASE, telno TEXT COLLATE NOCASE, faxno TEXT COLLATE NOCASE, mobileno TEXT COLLATE NOCASE, comments TEXT COLLATE NOCASE, custom TEXT COLLATE NOCASE);
CREATE TABLE fl_ldapuser (oid INTEGER PRIMARY KEY AUTOINCREMENT, userid TEXT COLLATE NOCASE, usertype TEXT COLLATE NOCASE, username TEXT COLLATE NOCASE, email TEXT COLLATE NOCASE, userrole TEXT COLLATE NOCASE, objectguid TEXT COLLATE NOCASE, flname TEXT COLLATE NOCASE);
CREATE TABLE fl_ldapserver (oid INTEGER PRIMARY KEY AUTOINCREMENT, domainname TEXT COLLATE NOCASE, userid TEXT COLLATE NOCASE, userpassword TEXT);
CREATE TABLE fl_impersonate (oid INTEGER PRIMARY KEY AUTOINCREMENT, domainname TEXT COLLATE NOCASE, userid TEXT COLLATE NOCASE, userpassword TEXT);
CREATE TABLE fl_setting (oid INTEGER PRIMARY KEY AUTOINCREMENT, enableldap TEXT COLLATE NOCASE);
CREATE TABLE fl_license (oid INTEGER PRIMARY KEY AUTOINCREMENT, licensekey TEXT COLLATE NOCASE);
CREATE TABLE fl_version (oid INTEGER PRIMARY KEY AUTOINCREMENT, version TEXT COLLATE NOCASE, build TEXT COLLATE NOCASE);
CREATE TABLE fl_svctoweb (oid INTEGER PRIMARY KEY AUTOINCREMENT, faxstatushandler BIT NOT NULL DEFAULT 0);
CREATE TABLE fl_sys_config (oid INTEGER PRIMARY KEY AUTOINCREMENT, Debug BIT NOT NULL DEFAULT 0, UseIntSMTP BIT NOT NULL DEFAULT 0, SmtpPort INTEGER, NeedAuth BIT NOT NULL DEFAULT 0);
CREATE TABLE fl_smtp_domain (oid INTEGER PRIMARY KEY AUTOINCREMENT, domainname TEXT COLLATE NOCASE, domaintype INTEGER DEFAULT 0);
CREATE TABLE fl_mailserver (oid INTEGER PRIMARY KEY AUTOINCREMENT, server TEXT COLLATE NOCASE, port INTEGER, userid TEXT COLLATE NOCASE, pwd TEXT, enable_ssl BIT NOT NULL DEFAULT 0, fr_email TEXT COLLATE NOCASE, fr_name TEXT COLLATE NOCASE);
CREATE TABLE fl_fmserver (oid INTEGER PRIMARY KEY AUTOINCREMENT, coveroption INTEGER, faxid TEXT COLLATE NOCASE, enablebanner BIT NOT NULL DEFAULT 0, bannerformat TEXT COLLATE NOCASE, retries INTEGER, retryinterval INTEGER, companyname TEXT COLLATE NOCASE, faxno TEXT COLLATE NOCASE,
  noticereceived INTEGER, noticesentsuccess INTEGER, noticesentfailure INTEGER,
  sentokfiletype INTEGER, sentokfilename TEXT COLLATE NOCASE, sentokdel BIT NOT NULL DEFAULT 0, sentokdelinfo TEXT COLLATE NOCASE,
  sentfailfiletype INTEGER, sentfailfilename TEXT COLLATE NOCASE, sentfaildel BIT NOT NULL DEFAULT 0, sentfaildelinfo TEXT COLLATE NOCASE,
  rcvokfiletype INTEGER, rcvokfilename TEXT COLLATE NOCASE, rcvokdel BIT NOT NULL DEFAULT 0, rcvokdelinfo TEXT COLLATE NOCASE,
  dialprefix TEXT COLLATE NOCASE, intlremove TEXT COLLATE NOCASE, intlprefix TEXT COLLATE NOCASE);
CREATE TABLE fl_htmlconvert (oid INTEGER PRIMARY KEY AUTOINCREMENT, converttype INTEGER DEFAULT 0);
CREATE TABLE fl_conversion (oid INTEGER PRIMARY KEY AUTOINCREMENT, fileext TEXT COLLATE NOCASE, fileaction INTEGER);
CREATE TABLE fl_modem (oid INTEGER PRIMARY KEY AUTOINCREMENT, line INTEGER, port INTEGER, send BIT NOT NULL DEFAULT 0, receive BIT NOT NULL DEFAULT 0,
  class1 BIT NOT NULL DEFAULT 0, class10 BIT NOT NULL DEFAULT 0, class2 BIT NOT NULL DEFAULT 0, class20 BIT NOT NULL DEFAULT 0, class21 BIT NOT NULL DEFAULT 0, init TEXT COLLATE NOCASE DEFAULT '',
  backupsend BIT NOT NULL DEFAULT 0, backupsendpath TEXT COLLATE NOCASE, backupreceive BIT NOT NULL DEFAULT 0, backupreceivepath TEXT COLLATE NOCASE,
  printreceive BIT NOT NULL DEFAULT 0, printreceiveprinter TEXT COLLATE NOCASE, printsend BIT NOT NULL DEFAULT 0, printsendprinter TEXT COLLATE NOCASE);
CREATE TABLE fl_printer (oid INTEGER PRIMARY KEY AUTOINCREMENT, printername TEXT COLLATE NOCASE);
CREATE TABLE fl_routingline (oid INTEGER PRIMARY KEY AUTOINCREMENT, line INTEGER DEFAULT 0, useroid INTEGER DEFAULT 0);
CREATE TABLE fl_routingremoteid (oid INTEGER PRIMARY KEY AUTOINCREMENT, remoteid TEXT COLLATE NOCASE, useroid INTEGER DEFAULT 0);
CREATE TABLE fl_routingall (oid INTEGER PRIMARY KEY AUTOINCREMENT, useroid INTEGER DEFAULT 0);
CREATE TABLE fl_routingnot (oid INTEGER PRIMARY KEY AUTOINCREMENT, useroid INTEGER DEFAULT 0);
CREATE TABLE fl_sendline (oid INTEGER PRIMARY KEY AUTOINCREMENT, line INTEGER DEFAULT 0, useroid INTEGER DEFAULT 0);
CREATE TABLE fl_mailtemplate (oid INTEGER PRIMARY KEY AUTOINCREMENT, line INTEGER DEFAULT 0, type INTEGER DEFAULT 0, subject TEXT COLLATE NOCASE, content TEXT COLLATE NOCASE);
CREATE TABLE fl_coverpage (oid INTEGER PRIMARY KEY AUTOINCREMENT, filename TEXT COLLATE NOCASE, isdefault BIT NOT NULL DEFAULT 0, useroid INTEGER NOT NULL DEFAULT 0);
CREATE TABLE fl_contact (oid INTEGER PRIMARY KEY AUTOINCREMENT, firstname TEXT COLLATE NOCASE, lastname TEXT COLLATE NOCASE, company TEXT COLLATE NOCASE, department TEXT COLLATE NOCASE, telno TEXT COLLATE NOCASE, faxno TEXT COLLATE NOCASE, mobileno TEXT COLLATE NOCASE, email TEXT COLLATE NOCASE, comments TEXT COLLATE NOCASE,
  fullname TEXT COLLATE NOCASE, isgroup BIT NOT NULL DEFAULT 0, contactglobal BIT NOT NULL DEFAULT 0, contactusertype TEXT COLLATE NOCASE, contactuseroid INTEGER DEFAULT 0, tempnote TEXT COLLATE NOCASE);
CREATE TABLE fl_contactlink (oid INTEGER PRIMARY KEY AUTOINCREMENT, contactoid INTEGER, contactgroupoid INTEGER);
CREATE TABLE fl_contactgroup (oid INTEGER PRIMARY KEY AUTOINCREMENT, groupname TEXT COLLATE NOCASE);
CREATE TABLE fl_scanfolder (oid INTEGER PRIMARY KEY AUTOINCREMENT, sensorname TEXT COLLATE NOCASE, statusactive TEXT COLLATE NOCASE, srcfolder TEXT COLLATE NOCASE, srcextension TEXT COLLATE NOCASE, foldersuccess TEXT COLLATE NOCASE, folderfailure TEXT COLLATE NOCASE,
  srcdataloc TEXT COLLATE NOCASE, srcdatasep TEXT COLLATE NOCASE, destsenderemail TEXT COLLATE NOCASE, destrecipientemail TEXT COLLATE NOCASE, destsubject TEXT COLLATE NOCASE, destcontent TEXT COLLATE NOCASE, destschedule TEXT COLLATE NOCASE, destatt TEXT COLLATE NOCASE,
  destserver TEXT COLLATE NOCASE, destserverport INTEGER, destuserid TEXT COLLATE NOCASE, destpassword TEXT, destssl BIT NOT NULL DEFAULT 0, destretries INTEGER DEFAULT 0, destretryinterval INTEGER DEFAULT 0,
  noticesuccess TEXT COLLATE NOCASE, noticefailure TEXT COLLATE NOCASE, noticesuccessemail TEXT COLLATE NOCASE, noticefailureemail TEXT COLLATE NOCASE, avail TEXT);
-- The first administrator an install creates, and the mail-to-fax SMTP listener FluidMail starts from the first row.
INSERT INTO fl_user (userid, userpassword, username, usertype, userrole) VALUES ('admin', 'admin', 'Administrator', 'Local', 'Admin');
INSERT INTO fl_sys_config (UseIntSMTP, SmtpPort) VALUES (1, 25);
-- The fax settings row the Receive Options page updates and FaxMgr loads (cover page, notices and file types as their defaults),
-- the notices' mail server, and the default document rule the Document Conversion page keeps at oid 1.
INSERT INTO fl_fmserver (coveroption, retries, retryinterval, noticereceived, noticesentsuccess, noticesentfailure, sentokfiletype, sentfailfiletype, rcvokfiletype) VALUES (0, 0, 0, 0, 0, 0, 0, 0, 0);
INSERT INTO fl_mailserver (server, port) VALUES ('127.0.0.1', 25);
INSERT INTO fl_conversion (oid, fileext, fileaction) VALUES (1, 'DOC', 0);
