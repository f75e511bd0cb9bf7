-- Tables that CALVELIA's legacy helpers read and write, per database of DataBases, and the stored procedure they call,
-- its body in the form that the SQL Server stand-in (stubs/SqlServerStandIn) runs. Batches are separated by GO lines.

-- SELNOTIX: DBRegistry settings and Serialization objects (saved through the stored procedure sp_UpdateObject)
CREATE TABLE SELNOTIXSetting (AppName nvarchar(100) NOT NULL, Section nvarchar(100) NOT NULL, [Key] nvarchar(100) NOT NULL, Setting nvarchar(max), PRIMARY KEY (AppName, Section, [Key]));
CREATE TABLE OBJECTDB (APPNAME nvarchar(100) NOT NULL, OBJECTNAME nvarchar(100) NOT NULL, OBJECT varbinary(max), PRIMARY KEY (APPNAME, OBJECTNAME));

-- FILES: FileIO
CREATE TABLE FILES (FILEID nvarchar(100) NOT NULL PRIMARY KEY, FILEDATA varbinary(max), DISPLAYTIME nvarchar(100), FileName nvarchar(260), FileTime nvarchar(50), FileCommand nvarchar(100), FileUser nvarchar(100), FilePath nvarchar(260), FileCompressionType int, FileDescription nvarchar(max));

-- SMS: Messanging.SendSMS
CREATE TABLE SMS_MESSAGE ([USER] nvarchar(50), NUMBER nvarchar(30), MESSAGE nvarchar(max), SENT bit);

-- WX: Airport
CREATE TABLE APTUPD (ICAO varchar(4) NOT NULL PRIMARY KEY, IATA varchar(3), NAME nvarchar(100), VAR int, ELEV int, RUNW int, LAT float, LON float);
GO
-- Serialization.SaveObjectToDatabase: the object replaces the one saved before under its application and name
CREATE PROCEDURE sp_UpdateObject @OBJECT varbinary(max), @APPNAME varchar(100), @OBJECTNAME varchar(100) AS
DELETE FROM OBJECTDB WHERE APPNAME = @APPNAME AND OBJECTNAME = @OBJECTNAME;
INSERT INTO OBJECTDB (APPNAME, OBJECTNAME, OBJECT) VALUES (@APPNAME, @OBJECTNAME, @OBJECT)
