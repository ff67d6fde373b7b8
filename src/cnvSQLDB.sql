-- The version 3 database (cnvSQLDB.mxdb) in its plainest form: the nine tables that dbMain fills.
CREATE TABLE sampleData (countryCode TEXT, themeCode INTEGER, idCode TEXT, seq TEXT, subseq TEXT, sLookup1 TEXT, sLookup2 TEXT, sdate TEXT, nval REAL, ts1 TEXT, skey TEXT, note1 TEXT, note2 TEXT);
CREATE TABLE cnvData (themeCode INTEGER, idCode TEXT, SeqNum TEXT, subSeq TEXT, fLookup1 TEXT, fLookup2 TEXT, fDate TEXT, numValue REAL, tFld1 TEXT, Searchkey TEXT, Notes TEXT, Notes2 TEXT);
CREATE TABLE lookupData1 (themeCode INTEGER, tLookup1 TEXT);
CREATE TABLE lookupData2 (themeCode INTEGER, tLookup2 TEXT);
CREATE TABLE theme (countryCode TEXT, themeCode INTEGER, themeName TEXT, id TEXT, seq TEXT, subseq TEXT, lookup1 TEXT, lookup2 TEXT, sdate TEXT, nval TEXT, tf1 INTEGER, skey TEXT, note1 TEXT, note2 TEXT, mainTitle TEXT);
CREATE TABLE themeColNames (themeCode INTEGER, themeName TEXT, c1 TEXT, c2 TEXT, c3 TEXT, c4 TEXT, c5 TEXT, c6 TEXT, c7 TEXT, c8 TEXT, c9 TEXT, c10 TEXT, c11 TEXT, themeTitle TEXT, dateFormat TEXT);
CREATE TABLE themeLookup (countryCode TEXT, themeCode INTEGER, lookupVal TEXT);
CREATE TABLE themeLookup2 (countryCode TEXT, themeCode INTEGER, tLookup TEXT);
CREATE TABLE themeNotes (themeCode INTEGER, notePriority INTEGER, noteSubject TEXT, noteDate TEXT, noteData TEXT);
