-- Stand-in for the application database norrerio5.mdb (an Access database with Jet): the plainest
-- schema of the tables and columns that the program reads, as an SQLite file that the OleDb
-- stand-in opens. Make one with:  sqlite3 norrerio5.mdb < stubs/norrerio5.sql
CREATE TABLE Syspar (id INTEGER PRIMARY KEY AUTOINCREMENT, Code TEXT, Wert TEXT);
INSERT INTO Syspar (Code, Wert) VALUES ('Release', '131');
CREATE TABLE Mandant (id INTEGER PRIMARY KEY AUTOINCREMENT, Mitglied TEXT, Ansicht TEXT);
CREATE TABLE Person (id INTEGER PRIMARY KEY AUTOINCREMENT, mid INTEGER, persnr TEXT, name TEXT, gebdat DATETIME, personengruppe TEXT);
CREATE TABLE PersErg (id INTEGER PRIMARY KEY AUTOINCREMENT, persid INTEGER, ErgTeilwertVorsorge REAL, ErgBarwertVorsorge REAL, ErgTeilwertBeihilfe REAL, ErgBarwertBeihilfe REAL);
CREATE TABLE PersErg2 (id INTEGER PRIMARY KEY AUTOINCREMENT, persid INTEGER);
CREATE TABLE PersTw (id INTEGER PRIMARY KEY AUTOINCREMENT, persid INTEGER);
CREATE TABLE PersDyn (id INTEGER PRIMARY KEY AUTOINCREMENT, persid INTEGER);
CREATE TABLE Benutzer (id INTEGER PRIMARY KEY AUTOINCREMENT, Datum DATETIME);
CREATE TABLE Sperren (id INTEGER PRIMARY KEY AUTOINCREMENT, Datum DATETIME);
