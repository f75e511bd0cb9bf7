-- Crew-briefing database: the tables that the legacy CrewBriefing helpers (CBUser, Validation, DataBase) read through
-- their stored procedures, and those procedures. The procedure bodies are in the form that the SQL Server
-- stand-in (stubs/SqlServerStandIn) runs: statements separated by ';', SQLite expressions.
-- Batches are separated by GO lines.
CREATE TABLE [dbo].[Company] (PPSName nvarchar(20) PRIMARY KEY, ThreeLetterICAOIdentifier nvarchar(3) NOT NULL DEFAULT '',
  CompanyVirtDirRedirection nvarchar(50) NOT NULL DEFAULT '', CBAccountValidity nvarchar(12) NOT NULL DEFAULT '999999999999');
CREATE TABLE [dbo].[CBUser] (UserName nvarchar(50) PRIMARY KEY, PPSName nvarchar(20) NOT NULL, Password nvarchar(50) NOT NULL, Code nvarchar(10) NOT NULL DEFAULT '',
  AdminRights bit NOT NULL DEFAULT 0, CompanySettingsAdminRights bit NOT NULL DEFAULT 0, ForcedSecureLogin bit NOT NULL DEFAULT 0, Active bit NOT NULL DEFAULT 1,
  FirstName nvarchar(50) NOT NULL DEFAULT '', LastName nvarchar(50) NOT NULL DEFAULT '', Remarks nvarchar(200) NOT NULL DEFAULT '',
  IndivUserVirtDirRedirection nvarchar(50) NOT NULL DEFAULT '', SearchRights bit NULL, WriteMsgRights bit NULL);
CREATE TABLE [dbo].[UserValidationID] (GUID nvarchar(36) PRIMARY KEY, Created datetime NOT NULL);
CREATE TABLE [dbo].[Flight] (IDInt int PRIMARY KEY, FlightID nvarchar(20) NOT NULL DEFAULT '', PPSName nvarchar(20) NOT NULL DEFAULT '');
CREATE TABLE [dbo].[FlightCrew] (FlightIDInt int NOT NULL, CrewCode nvarchar(10) NOT NULL);
GO
-- CBUser.LoadCBLoginData: the user's row, columns in the order of CBUser.CBUserFields
CREATE PROCEDURE [dbo].[as_CBUser_GetData] @UserName nvarchar(50) AS
SELECT u.PPSName, u.AdminRights, u.CompanySettingsAdminRights, u.ForcedSecureLogin, u.Active AS ActiveUserName, u.Password, u.FirstName, u.LastName, u.Remarks,
  u.IndivUserVirtDirRedirection, c.CompanyVirtDirRedirection, c.ThreeLetterICAOIdentifier, c.CBAccountValidity, u.SearchRights, u.WriteMsgRights
FROM CBUser u INNER JOIN Company c ON c.PPSName = u.PPSName WHERE u.UserName = @UserName
GO
-- CBUser.GetCode / Validation.GetCode: the user's code when name and password match
CREATE PROCEDURE [dbo].[GetCode] @UserName nvarchar(50), @Password nvarchar(50) AS
SELECT Code FROM CBUser WHERE UserName = UPPER(@UserName) AND Password = @Password
GO
-- Validation.CheckCode: the user's PPS name when the code is the user's
CREATE PROCEDURE [dbo].[CheckCode] @UserName varchar(50), @Code char(10) AS
SELECT PPSName FROM CBUser WHERE UserName = UPPER(@UserName) AND Code = TRIM(@Code)
GO
-- Validation.WriteIDToDb
CREATE PROCEDURE [dbo].[as_WebCB_SaveUserValidationID] @GUID nvarchar(36) AS
INSERT INTO UserValidationID (GUID, Created) VALUES (@GUID, GETDATE())
GO
-- Validation.ValidateURLRequest: a validation id is good once (one row deleted)
CREATE PROCEDURE [dbo].[as_WebCB_DeleteUserValidationID] @GUID nvarchar(36) AS
DELETE FROM UserValidationID WHERE GUID = @GUID
GO
-- Validation.FlightRecordsStillAliveCheck: the ids of the dash-separated list that still have a flight record
CREATE PROCEDURE [dbo].[as_WebCB_FlightRecordsStillAliveCheck] @sIDInts nvarchar(4000) AS
SELECT IDInt FROM Flight WHERE ('-' || @sIDInts || '-') LIKE ('%-' || IDInt || '-%')
GO
-- DataBase.GetCrewCodesForFlight
CREATE PROCEDURE [dbo].[as_WebCB_GetCrewCodesForFlight] @iFlightIDInt int AS
SELECT CrewCode FROM FlightCrew WHERE FlightIDInt = @iFlightIDInt ORDER BY CrewCode
GO
-- Crew-briefing messages (DataBase.GetAnyFlightRelatedMessages): a message to a company's flights, crews,
-- airports or aircraft, valid from/to as yyyyMMddHHmm; each recipient by its category (FlightID, Crew, DepICAO,
-- DestICAO, TOA, AcftRegNumber).
CREATE TABLE [dbo].[CBMessage] (MsgID uniqueidentifier PRIMARY KEY, PPSName nvarchar(20) NOT NULL, Sender nvarchar(50) NOT NULL DEFAULT '',
  Subject nvarchar(200) NOT NULL DEFAULT '', MsgText nvarchar(max) NOT NULL DEFAULT '', Created datetime NULL,
  ValidFrom nvarchar(12) NOT NULL, ValidTo nvarchar(12) NOT NULL, Remarks nvarchar(200) NOT NULL DEFAULT '', Recipients nvarchar(200) NOT NULL DEFAULT '');
CREATE TABLE [dbo].[CBMessageRecipient] (MsgID uniqueidentifier NOT NULL, RecipCat nvarchar(20) NOT NULL, MsgRecipient nvarchar(20) NOT NULL);
GO
-- DataBase.CollectAnyFlightRelatedMsgs_ToRlvtRecipient: the messages to a recipient that are valid at @Now
-- (its id in the second column)
CREATE PROCEDURE [dbo].[as_PdfMaker_GetMsgsToRecipient] @MsgRecipient nvarchar(20), @RecipCat nvarchar(20), @PPSName nvarchar(20), @Now nvarchar(12) AS
SELECT r.MsgRecipient, m.MsgID FROM CBMessageRecipient r INNER JOIN CBMessage m ON m.MsgID = r.MsgID
WHERE r.MsgRecipient = @MsgRecipient AND r.RecipCat = @RecipCat AND m.PPSName = @PPSName AND m.ValidFrom <= @Now AND m.ValidTo >= @Now
ORDER BY m.ValidFrom
GO
-- DataBase.CollectAnyFlightRelatedMsgs_ToRlvtRecipient: one message, remarks in the eighth column
CREATE PROCEDURE [dbo].[as_PdfMaker_GetMsgRecord] @MsgID uniqueidentifier AS
SELECT MsgID, Sender, Subject, MsgText, Created, ValidFrom, ValidTo, Remarks, Recipients FROM CBMessage WHERE MsgID = @MsgID
