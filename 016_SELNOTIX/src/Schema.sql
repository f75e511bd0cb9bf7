-- Tables that 016's plain SELECTs read (FlightPlanning.Airport, AS_PdfDoc). The stored procedures it calls
-- (flight logs, Amexsy times and messages, Q-code descriptions, PPS text and image sources, PDF BLOB storage)
-- are named in the code but not described there, so they are not part of this file.

-- Database DrasaVia (DataBases.DrasaVia)
CREATE TABLE APTUPD (ICAO varchar(4) NOT NULL PRIMARY KEY, IATA varchar(3), NAME nvarchar(100), VAR float, ELEV int, RUNW int, LAT float, LON float);
CREATE TABLE METAR (ICAO varchar(4) NOT NULL, TEXT nvarchar(max));
CREATE TABLE TAF (ICAO varchar(4) NOT NULL, TEXT nvarchar(max));
CREATE TABLE LTA (ICAO varchar(4) NOT NULL, TEXT nvarchar(max));
CREATE TABLE EXTRA (ICAO varchar(4) NOT NULL PRIMARY KEY, COUNTRY nvarchar(100));

-- Database AS_DB (DataBases.AS_DB)
CREATE TABLE PPSCustomers (PPSName nvarchar(100) NOT NULL PRIMARY KEY, LogoFile varbinary(max));
