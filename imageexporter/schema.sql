CREATE TABLE media (f_name TEXT, f_main BLOB, f_type INTEGER);
CREATE TABLE sessions (sessionId INTEGER PRIMARY KEY, user TEXT, computer TEXT, dateStarted TEXT, application TEXT, version TEXT, dateFinished TEXT);
CREATE TABLE log (logId INTEGER PRIMARY KEY, date TEXT, type TEXT, detail TEXT, sessionId INTEGER);
CREATE VIEW vwLog AS SELECT log.*, NULL AS xSession, sessions.* FROM log LEFT JOIN sessions ON sessions.sessionId = log.sessionId;
CREATE TABLE audit (auditId INTEGER PRIMARY KEY, date TEXT, "table" TEXT, referenceId INTEGER, field TEXT, valueFrom TEXT, valueTo TEXT, sessionId INTEGER);
CREATE TABLE movieDetails (movieDetailId INTEGER PRIMARY KEY, name TEXT, year INTEGER, genres TEXT, image TEXT, imageURL TEXT, ytsURL TEXT, imdbRating REAL, synopsis TEXT);
CREATE TABLE mail (mailId INTEGER PRIMARY KEY, messageId TEXT, fromEmailAddress TEXT, fromName TEXT, toEmailAddress TEXT, toName TEXT, date TEXT, subject TEXT);
CREATE TABLE comboboxHistory (comboboxHistoryId INTEGER PRIMARY KEY, username TEXT, date TEXT, form TEXT, combobox TEXT, value TEXT);
