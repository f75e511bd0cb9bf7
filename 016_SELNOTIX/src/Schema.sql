-- Tables that SELNOTIX reads (FlightPlanning.Airport and Flight, AS_PdfDoc, AS_FltInfoPdf), and the stored procedures
-- it calls, their bodies in the form that the SQL Server stand-in (stubs/SqlServerStandIn) runs: statements
-- separated by ';', SQLite expressions. Batches are separated by GO lines. The procedure that stores a drawn PDF
-- (AS_PdfDoc.DrawToDataBase) is named by its caller and is not part of this file.

-- Database DrasaVia (DataBases.DrasaVia)
CREATE TABLE APTUPD (ICAO varchar(4) NOT NULL PRIMARY KEY, IATA varchar(3), NAME nvarchar(100), VAR int, ELEV int, RUNW int, LAT float, LON float);
CREATE TABLE METAR (ICAO varchar(4) NOT NULL, TEXT nvarchar(max));
CREATE TABLE TAF (ICAO varchar(4) NOT NULL, TEXT nvarchar(max));
CREATE TABLE LTA (ICAO varchar(4) NOT NULL, TEXT nvarchar(max));
CREATE TABLE EXTRA (ICAO varchar(4) NOT NULL PRIMARY KEY, COUNTRY nvarchar(100));
-- Database DrasaVia: NOTAMs by location (AS_FltInfoPdf's NOTAM briefing)
CREATE TABLE NOTAM (ID nvarchar(20) NOT NULL, ICAO varchar(4) NOT NULL, TEXT nvarchar(max) NOT NULL, QCODE varchar(5) NOT NULL);

-- Database AS_DB (DataBases.AS_DB)
CREATE TABLE PPSCustomers (PPSName nvarchar(100) NOT NULL PRIMARY KEY, LogoFile varbinary(max));
CREATE TABLE APTRWY (ICAO varchar(4) NOT NULL, RWY nvarchar(10) NOT NULL);
-- Database AS_DB: NOTAM Q-code descriptions, by the second and third letters of the Q code
CREATE TABLE QCodeDescription (QCode char(2) NOT NULL PRIMARY KEY, Description nvarchar(72) NOT NULL);

-- Database ASDataTrans: the flight log as PPS formatted text, and the company's flight-log logos
CREATE TABLE FlightLogPdf (FlightIDInt int NOT NULL PRIMARY KEY, LogTextPDF nvarchar(max) NOT NULL);
CREATE TABLE FlightLogLogo (PPSName nvarchar(100) NOT NULL, Uploaded datetime NOT NULL, FlightLogLogoFile varbinary(max) NOT NULL);

-- Database PLANNINGAPP: flight logs with their airports, FIRs, flight levels and ICAO/FAA ATC flight-plan items
CREATE TABLE FlightLogs (ID int NOT NULL PRIMARY KEY, FlightLogID nvarchar(20) NOT NULL, PPSName nvarchar(100) NOT NULL,
  DepApt varchar(4) NOT NULL, DestApt varchar(4) NOT NULL, SchTimeDep nvarchar(20) NOT NULL, CurAlternApt nvarchar(100) NOT NULL DEFAULT '',
  CurFIR nvarchar(400) NOT NULL DEFAULT '', CurAdeqApt nvarchar(400) NOT NULL DEFAULT '####', Crew nvarchar(100) NOT NULL DEFAULT '',
  MinFL nvarchar(5) NOT NULL DEFAULT '', MaxFL nvarchar(5) NOT NULL DEFAULT '', TOA nvarchar(10) NOT NULL DEFAULT '',
  ATCID nvarchar(7) NOT NULL DEFAULT '', ATCRule nvarchar(1) NOT NULL DEFAULT '', ATCType nvarchar(1) NOT NULL DEFAULT '', ATCNum nvarchar(2) NOT NULL DEFAULT '',
  ATCWake nvarchar(1) NOT NULL DEFAULT '', ATCEqui nvarchar(50) NOT NULL DEFAULT '', ATCSSR nvarchar(20) NOT NULL DEFAULT '', ATCDep nvarchar(4) NOT NULL DEFAULT '',
  ATCTime nvarchar(4) NOT NULL DEFAULT '', ATCSpeed nvarchar(5) NOT NULL DEFAULT '', ATCFL nvarchar(5) NOT NULL DEFAULT '', ATCRoute nvarchar(max) NOT NULL DEFAULT '',
  ATCDest nvarchar(4) NOT NULL DEFAULT '', ATCEET nvarchar(4) NOT NULL DEFAULT '', ATCAlt1 nvarchar(4) NOT NULL DEFAULT '', ATCAlt2 nvarchar(4) NOT NULL DEFAULT '',
  ATCInfo nvarchar(max) NOT NULL DEFAULT '', ATCEndu nvarchar(4) NOT NULL DEFAULT '', ATCPers nvarchar(3) NOT NULL DEFAULT '', ATCRadi nvarchar(3) NOT NULL DEFAULT '',
  ATCSurv nvarchar(4) NOT NULL DEFAULT '', ATCJack nvarchar(4) NOT NULL DEFAULT '', ATCDing nvarchar(2) NOT NULL DEFAULT '', ATCCap nvarchar(3) NOT NULL DEFAULT '',
  ATCCover nvarchar(1) NOT NULL DEFAULT '', ATCColo nvarchar(50) NOT NULL DEFAULT '', ATCAcco nvarchar(50) NOT NULL DEFAULT '', ATCRem nvarchar(max) NOT NULL DEFAULT '',
  ATCPIC nvarchar(50) NOT NULL DEFAULT '', ATCPICPhone nvarchar(30) NOT NULL DEFAULT '', ATCFAAEquip nvarchar(10) NOT NULL DEFAULT '',
  EXOPSAltApts nvarchar(400) NOT NULL DEFAULT '####', PDFTemplate nvarchar(100) NOT NULL DEFAULT '', PDFTemplateFolder nvarchar(260) NOT NULL DEFAULT '');

-- Database SELNOTIX_WEB: EOBT/CTOT and filed flight-plan messages of a flight from the AMEXSY messages
CREATE TABLE AmexsyFlight (PPSName nvarchar(100) NOT NULL, FlightLogId nvarchar(20) NOT NULL, SchTimeDep nvarchar(20) NOT NULL, EOBT nvarchar(4), CTOT nvarchar(4));
CREATE TABLE AmexsyFplMsg (PPSName nvarchar(100) NOT NULL, FlightLogId nvarchar(20) NOT NULL, SchTimeDep nvarchar(20) NOT NULL, ADEP varchar(4) NOT NULL,
  DEST varchar(4) NOT NULL, Received datetime NOT NULL, text nvarchar(max) NOT NULL)
GO
-- Airport: the runways of an airport, one a row
CREATE PROCEDURE as_GetAptRWYs @ICAO varchar(4) AS
SELECT RWY FROM APTRWY WHERE ICAO = @ICAO ORDER BY RWY
GO
-- Airport.IATA2ICAO
CREATE PROCEDURE as_AptIATA2ICAO @IATA varchar(3) AS
SELECT ICAO FROM APTUPD WHERE IATA = UPPER(@IATA)
GO
-- AS_PdfDoc.LoadQCodeDescriptions: abbreviation, description
CREATE PROCEDURE as_WebCB_GetQCodeDescriptions AS
SELECT QCode, Description FROM QCodeDescription ORDER BY QCode
GO
-- AS_FltInfoPdf.GetStrSrcFromDB
CREATE PROCEDURE as_WebCB_GetPdfLogTxt @FlightIDInt int AS
SELECT LogTextPDF FROM FlightLogPdf WHERE FlightIDInt = @FlightIDInt
GO
-- AS_FltInfoPdf.GetDBImageBLOBAsStream: the company's logos, the latest last
CREATE PROCEDURE as_WebCB_GetFlightLogLogo @PPSName nvarchar(100) AS
SELECT FlightLogLogoFile FROM FlightLogLogo WHERE PPSName = @PPSName ORDER BY Uploaded
GO
-- Flight.GetAnyNumberOfFlightLogs: the flight logs of a dash-separated list of ids, with their ATC items
CREATE PROCEDURE as_WebCB_GetAnyNumberOfFlightLogsByIDList_InclATCEtc @sIDInts nvarchar(4000) AS
SELECT * FROM FlightLogs WHERE ('-' || @sIDInts || '-') LIKE ('%-' || ID || '-%') ORDER BY SchTimeDep
GO
-- Flight.GetAnyNumberOfFlightLogs_LtdFieldsOnly
CREATE PROCEDURE as_WebCB_GetAnyNumberOfFlightLogsByIDList2 @sIDInts nvarchar(4000) AS
SELECT ID, FlightLogID, PPSName, SchTimeDep, DepApt, DestApt FROM FlightLogs WHERE ('-' || @sIDInts || '-') LIKE ('%-' || ID || '-%') ORDER BY SchTimeDep
GO
-- Flight.GetAmexsyTimesInfo_SingleFlightLog / ChkForAmexsyCTOT_SingleFlightLog
CREATE PROCEDURE AS_AMEXSY_GetEOBTAndCTOTForFlightByFlightlogIdSchTimeDep @PPSName nvarchar(100), @FlightLogId nvarchar(20), @SchTimeDep nvarchar(20) AS
SELECT EOBT, CTOT FROM AmexsyFlight WHERE PPSName = @PPSName AND FlightLogId = @FlightLogId AND SchTimeDep = @SchTimeDep
GO
-- Flight.GetAnyAmexsyFplMsgs_SingleFlt: the flight's filed flight-plan messages in the order received
CREATE PROCEDURE AS_AMEXSY_GetFPLMsgsForFlightByFlightlogIdSchTimeDep @PPSName nvarchar(100), @FlightLogId nvarchar(20), @ADEP varchar(4), @DEST varchar(4), @SchTimeDep nvarchar(20) AS
SELECT text FROM AmexsyFplMsg WHERE PPSName = @PPSName AND FlightLogId = @FlightLogId AND ADEP = @ADEP AND DEST = @DEST AND SchTimeDep = @SchTimeDep ORDER BY Received
