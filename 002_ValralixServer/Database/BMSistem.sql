-- BMSistem.accdb: the system database (Sistem settings, portals, readers, users, operators).
-- The build turns this text into Database\BMSistem.accdb (an SQLite file read through the
-- OleDb stand-in in stubs/OleDb). AutoNumber columns are INTEGER PRIMARY KEY AUTOINCREMENT.
CREATE TABLE Sistem (RedBr INTEGER PRIMARY KEY AUTOINCREMENT, Parameter NVARCHAR(20), Value1 MEMO);
CREATE TABLE AccessLevels (RedBr INTEGER PRIMARY KEY AUTOINCREMENT, Name NVARCHAR(50), Tabela MEMO);
CREATE TABLE Department (RedBr INTEGER PRIMARY KEY AUTOINCREMENT, Name NVARCHAR(30));
CREATE TABLE Operators (RedBr INTEGER PRIMARY KEY AUTOINCREMENT, Name NVARCHAR(20), Lozinka NVARCHAR(8), Style NVARCHAR(250), Shadow TINYINT);
CREATE TABLE Portals (RedBr INTEGER PRIMARY KEY AUTOINCREMENT, Name NVARCHAR(30), Network BIT, Com NVARCHAR(5), IP NVARCHAR(40), Port INT, ResponseTime INT);
CREATE TABLE Readers (RedBr INTEGER PRIMARY KEY AUTOINCREMENT, Serial NVARCHAR(9), Name NVARCHAR(30), WType INT, Type TINYINT, Portal INT, BuzzerLevel TINYINT, SendWrongFinger BIT, WrongFingerID NVARCHAR(10), SendWrongKeycode BIT, WrongKeycodeID NVARCHAR(10), ASendWiegand BIT, BSendWiegand BIT, AID NVARCHAR(10), BID NVARCHAR(10), EntryMode TINYINT, SecurityLevel TINYINT, Sensitivity TINYINT, Backlight TINYINT, WiegandOutput TINYINT);
CREATE TABLE Wiegand (RedBr INT PRIMARY KEY, Name NVARCHAR(30), Data MEMO, Fixed BIT);
CREATE TABLE Users (RedBr INTEGER PRIMARY KEY AUTOINCREMENT, Name NVARCHAR(40), AccessLevel INT, Start DATETIME, Stop DATETIME, Foto BLOB, Department INT, ID BIGINT, Key_Code INT, F0 BLOB, F1 BLOB, F2 BLOB, F3 BLOB, F4 BLOB, F5 BLOB, F6 BLOB, F7 BLOB, F8 BLOB, F9 BLOB, Q0 TINYINT, Q1 TINYINT, Q2 TINYINT, Q3 TINYINT, Q4 TINYINT, Q5 TINYINT, Q6 TINYINT, Q7 TINYINT, Q8 TINYINT, Q9 TINYINT, LastChange DOUBLE);
CREATE TABLE UsersShadow (UniqueRedBr INTEGER PRIMARY KEY AUTOINCREMENT, RedBr INT, Name NVARCHAR(40), AccessLevel INT, Start DATETIME, Stop DATETIME, APB BIT, Foto BLOB, FO MEMO, Department INT, Workgroup INT, FCard TINYINT, LastArea INT, EventTime DATETIME, ID BIGINT, Key_Code INT, F0 BLOB, Q0 TINYINT, F1 BLOB, Q1 TINYINT, F2 BLOB, Q2 TINYINT, F3 BLOB, Q3 TINYINT, F4 BLOB, Q4 TINYINT, F5 BLOB, Q5 TINYINT, F6 BLOB, Q6 TINYINT, F7 BLOB, Q7 TINYINT, F8 BLOB, Q8 TINYINT, F9 BLOB, Q9 TINYINT, Detail1 NVARCHAR(30), Detail2 NVARCHAR(30), Detail3 NVARCHAR(50), Detail4 NVARCHAR(30), Detail5 NVARCHAR(30), Detail6 NVARCHAR(30), Detail7 NVARCHAR(250), Detail8 NVARCHAR(10), Detail9 NVARCHAR(50), Detail10 NVARCHAR(30), Detail11 NVARCHAR(30), Detail12 NVARCHAR(250), Detail13 NVARCHAR(50), Detail14 NVARCHAR(50), Detail15 NVARCHAR(50), Detail16 NVARCHAR(50), Detail17 NVARCHAR(50), Detail18 NVARCHAR(30), LastChange DOUBLE);

INSERT INTO Operators (Name, Lozinka, Style, Shadow) VALUES ('Admin', 'admin', '', 0);
INSERT INTO AccessLevels (Name, Tabela) VALUES ('Unlimited', '');
INSERT INTO AccessLevels (Name, Tabela) VALUES ('No access', '');
INSERT INTO Department (Name) VALUES ('General');

-- Wiegand formats sent to the readers: Data is the comma-separated byte list of the format
-- (total bits, even parity bit and the range it covers, odd parity bit and its range, site
-- code start and length, user code start and length), padded with zeros to 23 bytes.
INSERT INTO Wiegand (RedBr, Name, Data, Fixed) VALUES (1, 'Wiegand 26', '26,0,1,12,25,13,24,1,8,9,16,0,0,0,0,0,0,0,0,0,0,0,0', 1);
INSERT INTO Wiegand (RedBr, Name, Data, Fixed) VALUES (2, 'Wiegand 34', '34,0,1,16,33,17,32,1,16,17,16,0,0,0,0,0,0,0,0,0,0,0,0', 1);

INSERT INTO Sistem (Parameter, Value1) VALUES ('DBType', 'Access');
INSERT INTO Sistem (Parameter, Value1) VALUES ('PROSVersion', 'PROS');
INSERT INTO Sistem (Parameter, Value1) VALUES ('KeyLenght', '4');
INSERT INTO Sistem (Parameter, Value1) VALUES ('DefaultNetworkOnly', 'True');
-- where the portal search sends its "AYT??" (absent: 255.255.255.255); runs here stay on 127.0.0.1
INSERT INTO Sistem (Parameter, Value1) VALUES ('BroadcastAddress', '127.0.0.1');
INSERT INTO Sistem (Parameter, Value1) VALUES ('CardType', '1');
INSERT INTO Sistem (Parameter, Value1) VALUES ('FOC_MODE', 'False');
INSERT INTO Sistem (Parameter, Value1) VALUES ('MifareConversion', 'True');
INSERT INTO Sistem (Parameter, Value1) VALUES ('Use_UsersShadow', 'False');
INSERT INTO Sistem (Parameter, Value1) VALUES ('ServerPortClients', '64321');
INSERT INTO Sistem (Parameter, Value1) VALUES ('ServerPortClientsLD', '64322');
INSERT INTO Sistem (Parameter, Value1) VALUES ('DataSource', '');
INSERT INTO Sistem (Parameter, Value1) VALUES ('DataSource_S', '');
INSERT INTO Sistem (Parameter, Value1) VALUES ('SQLServerPort', '');
INSERT INTO Sistem (Parameter, Value1) VALUES ('SQLServerPort_S', '');
INSERT INTO Sistem (Parameter, Value1) VALUES ('InitialCatalog', '');
INSERT INTO Sistem (Parameter, Value1) VALUES ('InitialCatalog_S', '');
INSERT INTO Sistem (Parameter, Value1) VALUES ('IntegratedSecurity', '');
INSERT INTO Sistem (Parameter, Value1) VALUES ('IntegratedSecurity_S', '');
INSERT INTO Sistem (Parameter, Value1) VALUES ('UserInstance', '');
INSERT INTO Sistem (Parameter, Value1) VALUES ('UserInstance_S', '');
INSERT INTO Sistem (Parameter, Value1) VALUES ('ConnectTimeout', '');
INSERT INTO Sistem (Parameter, Value1) VALUES ('ConnectTimeout_S', '');
INSERT INTO Sistem (Parameter, Value1) VALUES ('Trusted_Connection', '');
INSERT INTO Sistem (Parameter, Value1) VALUES ('Trusted_Connection_S', '');
INSERT INTO Sistem (Parameter, Value1) VALUES ('DBUser', '');
INSERT INTO Sistem (Parameter, Value1) VALUES ('DBUser_S', '');
INSERT INTO Sistem (Parameter, Value1) VALUES ('DBPassword', '');
INSERT INTO Sistem (Parameter, Value1) VALUES ('DBPassword_S', '');
INSERT INTO Sistem (Parameter, Value1) VALUES ('AttachDbFilename', '');
INSERT INTO Sistem (Parameter, Value1) VALUES ('AttachDbFilename_S', '');
