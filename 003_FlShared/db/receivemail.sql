-- Schema of db/receivemail.mdb (SQLite, read through stubs/JetOleDb); scripts/create-data.sh makes the file from it.
CREATE TABLE fl_receivemail (oid INTEGER PRIMARY KEY AUTOINCREMENT, logdate DATETIME, mailblob BLOB);
