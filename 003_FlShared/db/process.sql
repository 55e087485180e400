-- Schema of db/process.mdb (SQLite, read through stubs/JetOleDb); scripts/create-data.sh makes the file from it.
CREATE TABLE fl_faxid (oid INTEGER PRIMARY KEY AUTOINCREMENT, faxid INTEGER NOT NULL DEFAULT 0, logdate DATETIME);
CREATE TABLE fl_print (oid INTEGER PRIMARY KEY AUTOINCREMENT, triggerdate DATETIME);
-- ProcessDB counts fax ids up in the one fl_faxid row.
INSERT INTO fl_faxid (faxid) VALUES (0);
