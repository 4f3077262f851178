-- Stand-in for the table database hprhn.mdb (an Access database with Jet): the plainest schema that
-- the program reads (checkDatabases probes DemoRichttafel), as an SQLite file that the OleDb
-- stand-in opens. Make one with:  sqlite3 hprhn.mdb < stubs/hprhn.sql
CREATE TABLE DemoRichttafel (id INTEGER PRIMARY KEY AUTOINCREMENT);
