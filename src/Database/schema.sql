-- SQL Server tables of libMELNENO, for the empty table prefix (a prefix goes before each name).
-- Push logging: clsHttpPush.LogToDB through the Store functions of modDatabase.
CREATE TABLE Push (ID INT IDENTITY(1,1) PRIMARY KEY, Url NVARCHAR(2000), Query NVARCHAR(2000), PushType INT, Processed BIT, Received DATETIME);
CREATE TABLE PushTX (ID INT IDENTITY(1,1) PRIMARY KEY, PushID BIGINT, Response NVARCHAR(2000));
CREATE TABLE PushEvent (ID INT IDENTITY(1,1) PRIMARY KEY, PushID BIGINT, EventIdx NVARCHAR(50), EventVal NVARCHAR(255));
CREATE TABLE PushRegValue (ID INT IDENTITY(1,1) PRIMARY KEY, PushID BIGINT, RegIdx NVARCHAR(50), RegVal NVARCHAR(255));
CREATE TABLE RegisterStatus (ID INT IDENTITY(1,1) PRIMARY KEY, RegID INT, RegVal NVARCHAR(255), RegTime DATETIME, Processed BIT);
CREATE TABLE PushOther (ID INT IDENTITY(1,1) PRIMARY KEY, PushID BIGINT, ParamType INT, ParamVal NVARCHAR(255));
-- Commands for devices; clsMultihopPushCommandClear.ClearIt sets Processed.
CREATE TABLE PushCmd (ID INT IDENTITY(1,1) PRIMARY KEY, Command NVARCHAR(2000), Processed BIT);
-- Multihop pushes: clsMultihopPush.LogItPlease.
CREATE TABLE MhDevices (ID INT IDENTITY(1,1) PRIMARY KEY, Address NVARCHAR(50), Name NVARCHAR(255), Type NVARCHAR(50), LcdEeprom NVARCHAR(50), LcdFirmware NVARCHAR(50), Model NVARCHAR(50), RfEeprom NVARCHAR(50), RfFirmware NVARCHAR(50), Serial NVARCHAR(50), Slid NVARCHAR(50), Health NVARCHAR(50));
CREATE TABLE MhSiteSurv (DeviceID BIGINT, Green FLOAT, Yellow FLOAT, Red FLOAT, Miss FLOAT, Time NVARCHAR(50));
CREATE TABLE MhRegisters (DeviceID BIGINT, RegID NVARCHAR(50), RegType NVARCHAR(50), RegUnits NVARCHAR(50), RegVal NVARCHAR(255), RegTime NVARCHAR(50));
