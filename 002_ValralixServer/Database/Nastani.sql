-- Nastani.accdb: the system events of one month; the server copies it to "yyyy MM.accdb".
-- The build turns this text into Database\Nastani.accdb (an SQLite file read through the
-- OleDb stand-in in stubs/OleDb). Vreme is set by the database when a row is written.
CREATE TABLE SystemEvents (RedBr INTEGER PRIMARY KEY AUTOINCREMENT, Vreme DATETIME DEFAULT (datetime('now', 'localtime')), ItemRedBr INT, Event INT, Operator INT, Detail1 NVARCHAR(50), OperatorName NVARCHAR(20));
