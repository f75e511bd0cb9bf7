-- The crew-briefing tables that MDocumentUploadServerAdapter reads and writes (database of the server string
-- CONNECT_CB, CREWBRIEFING), its stored procedure, and the standard documents NationalSWXCharts (read through
-- CONNECT_Files, which names the same database). Airports with their IATA codes are WX.dbo.AptUpd
-- (063_CALVELIA/src/Schema.sql). MissionIDInt is the upload type id.
CREATE TABLE cbusers (username nvarchar(50) NOT NULL PRIMARY KEY, password nvarchar(50) NOT NULL, ppsname nvarchar(20) NOT NULL);
CREATE TABLE flightlogs (id int NOT NULL PRIMARY KEY, ppsname nvarchar(20) NOT NULL, flightlogid nvarchar(20) NOT NULL, schtimedep nvarchar(12) NOT NULL,
  AcftRegNumber nvarchar(10) NOT NULL DEFAULT '', TOA nvarchar(10) NOT NULL DEFAULT '', DepApt varchar(4) NOT NULL DEFAULT '', DestApt varchar(4) NOT NULL DEFAULT '');
CREATE TABLE UploadedDocuments (PPSName nvarchar(20) NOT NULL, FlightLogID nvarchar(20) NULL, SchTimeDep nvarchar(12) NULL, MissionIDInt int NOT NULL,
  Description nvarchar(200) NULL, FileData varbinary(max) NULL, GUID nvarchar(36) NOT NULL PRIMARY KEY, Tailnumber nvarchar(10) NULL, AcftType nvarchar(10) NULL,
  AirportICAO nvarchar(100) NULL, ExpiresAt datetime NULL, SpecialType nvarchar(50) NULL, FlightLogIdInt int NOT NULL DEFAULT 0, Created datetime NOT NULL DEFAULT (GETDATE()));
CREATE TABLE uploadeddocumentsspacelimit (ppsname nvarchar(20) NOT NULL PRIMARY KEY, spaceallowedmb int NOT NULL);
CREATE TABLE NationalSWXCharts (Description nvarchar(200) NOT NULL, DisplayOrder int NOT NULL, FileData varbinary(max) NULL);
GO
-- A standard document is one of NationalSWXCharts, named by its description; it is stored with the chart's
-- data and never expires.
CREATE PROCEDURE dbo.as_ControlPannel_UploadStandardDocument @PPSNAME nvarchar(20), @AcftType nvarchar(10), @AirportICAO nvarchar(100),
  @DescriptionText nvarchar(200), @FlightLogID nvarchar(20), @Guid nvarchar(36), @MissionIDInt int, @SchTimeDep nvarchar(12), @TailNumber nvarchar(10) AS
INSERT INTO UploadedDocuments (PPSName, FlightLogID, SchTimeDep, MissionIDInt, Description, FileData, GUID, Tailnumber, AcftType, AirportICAO, ExpiresAt, SpecialType)
SELECT @PPSNAME, @FlightLogID, @SchTimeDep, @MissionIDInt, @DescriptionText, FileData, @Guid, @TailNumber, @AcftType, @AirportICAO, '9999-12-31 23:59:59', 'Standard'
FROM NationalSWXCharts WHERE Description = @DescriptionText
GO
