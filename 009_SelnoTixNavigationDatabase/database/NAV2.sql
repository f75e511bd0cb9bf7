-- NAV2 navigation database: the tables and columns that SqlReader reads, in their plainest form.
-- Coordinates of Point are degrees; RAD/SRS/CDR/PaxInfo positions are integers scaled by positionfactor.
-- Loaded batch by batch (batches separated by GO lines), e.g. into the SQL Server stand-in (stubs/SqlServerStandIn).
CREATE TABLE [dbo].[SystemParameters] (Id int PRIMARY KEY, positionfactor smallint NOT NULL DEFAULT 100, ValidFrom datetime NULL, ValidTo datetime NULL, ProductionToolVersion nvarchar(50) NOT NULL DEFAULT '');
CREATE TABLE [dbo].[Point] (Id int PRIMARY KEY, Latitude float NOT NULL, Longitude float NOT NULL, FIR nvarchar(10) NOT NULL DEFAULT '', UIR nvarchar(10) NOT NULL DEFAULT '',
  Identifier nvarchar(10) NOT NULL DEFAULT '', ICAO nvarchar(4) NOT NULL DEFAULT '', MagneticVariation nvarchar(10) NOT NULL DEFAULT '', Frequency nvarchar(10) NOT NULL DEFAULT '', Name nvarchar(100) NOT NULL DEFAULT '');
CREATE TABLE [dbo].[PointFRAStatus] (Id int PRIMARY KEY, Point int NOT NULL, FRAStatus int NOT NULL);
CREATE TABLE [dbo].[Airport] (Id int PRIMARY KEY, Point int NOT NULL, IFR int NOT NULL DEFAULT 1, AirportOfEntry int NOT NULL DEFAULT 0, LongestRunway nvarchar(10) NOT NULL DEFAULT '',
  AirportType int NOT NULL DEFAULT 0, AirportElevation int NOT NULL DEFAULT 0, IATA nvarchar(3) NOT NULL DEFAULT '');
CREATE TABLE [dbo].[ApprovedAirports] (Id int PRIMARY KEY, Airport int NOT NULL);
CREATE TABLE [dbo].[Runway] (Id int PRIMARY KEY, Airport int NOT NULL, Point int NOT NULL, Bearing float NOT NULL DEFAULT 0, Length float NOT NULL DEFAULT 0);
CREATE TABLE [dbo].[Waypoint] (Id int PRIMARY KEY, Point int NOT NULL, WaypointType nvarchar(10) NOT NULL DEFAULT '', UsageType int NOT NULL DEFAULT 0);
CREATE TABLE [dbo].[TerminalWaypoint] (Id int PRIMARY KEY, Point int NOT NULL, Airport int NULL, WaypointType nvarchar(10) NOT NULL DEFAULT '', UsageType int NOT NULL DEFAULT 0);
CREATE TABLE [dbo].[VHFNavaid] (Id int PRIMARY KEY, Point int NOT NULL, VHFType int NOT NULL DEFAULT 0, VHFPowerRange int NULL, AdditionalInfo nvarchar(50) NULL, Collocation nvarchar(50) NULL, IsVOR int NULL);
CREATE TABLE [dbo].[TerminalVHFNavaid] (Id int PRIMARY KEY, Point int NOT NULL, Airport int NULL, VHFType int NOT NULL DEFAULT 0, VHFPowerRange int NULL, AdditionalInfo nvarchar(50) NULL, Collocation nvarchar(50) NULL, IsVOR int NULL);
CREATE TABLE [dbo].[NDBNavaid] (Id int PRIMARY KEY, Point int NOT NULL, NavAidClass nvarchar(10) NOT NULL DEFAULT '');
CREATE TABLE [dbo].[TerminalNDBNavaid] (Id int PRIMARY KEY, Point int NOT NULL, Airport int NULL, NavAidClass nvarchar(10) NOT NULL DEFAULT '');
CREATE TABLE [dbo].[TerminalPoint] (Id int PRIMARY KEY, Point int NOT NULL, Airport int NOT NULL);
CREATE TABLE [dbo].[Airway] (Id int PRIMARY KEY, Identifier nvarchar(10) NOT NULL, AreaCode nvarchar(10) NOT NULL DEFAULT '');
CREATE TABLE [dbo].[AirwaySegment] (Id int PRIMARY KEY, Airway int NOT NULL, [From] int NOT NULL, [To] int NOT NULL, Direction int NULL, Level int NOT NULL DEFAULT 0,
  MaxFlightLevel nvarchar(10) NOT NULL DEFAULT '', MinFlightLevel nvarchar(10) NOT NULL DEFAULT '', MinFlightLevelReverse nvarchar(10) NOT NULL DEFAULT '', RouteType int NULL,
  CruiseTable nvarchar(10) NOT NULL DEFAULT '', DescriptionCode nvarchar(10) NULL, [Order] int NULL);
CREATE TABLE [dbo].[SIDSTAR] (Id int PRIMARY KEY, Airport int NOT NULL, Identifier nvarchar(10) NOT NULL, Arinc424Identifier nvarchar(10) NOT NULL DEFAULT '', Type int NOT NULL);
CREATE TABLE [dbo].[SIDSTARPart] (Id int PRIMARY KEY, Identifier nvarchar(10) NOT NULL DEFAULT '', Type int NOT NULL DEFAULT 0, TransitionType int NOT NULL DEFAULT 0, ByATC int NOT NULL DEFAULT 0, JetProp int NOT NULL DEFAULT 0);
CREATE TABLE [dbo].[SIDSTARComposite] (Id int PRIMARY KEY, SIDSTAR int NOT NULL, SIDSTARPart int NOT NULL);
CREATE TABLE [dbo].[SIDSTARPoint] (Id int PRIMARY KEY, Point int NOT NULL, AltitudeType nvarchar(5) NOT NULL DEFAULT '', Altitude nvarchar(10) NOT NULL DEFAULT '', Altitude2 nvarchar(10) NOT NULL DEFAULT '',
  DescCode nvarchar(10) NOT NULL DEFAULT '', LegType int NOT NULL DEFAULT 0);
CREATE TABLE [dbo].[SIDSTARPartPathComposite] (Id int PRIMARY KEY, SIDSTARPart int NOT NULL, SIDSTARPoint int NOT NULL, [Order] int NOT NULL);
CREATE TABLE [dbo].[SIDSTARPartRunwayComposite] (Id int PRIMARY KEY, SIDSTARPart int NOT NULL, Runway int NOT NULL);
CREATE TABLE [dbo].[DepPoints] (Id int PRIMARY KEY, Airport int NOT NULL, Point int NOT NULL);
CREATE TABLE [dbo].[ArrPoints] (Id int PRIMARY KEY, Airport int NOT NULL, Point int NOT NULL);
CREATE TABLE [dbo].[DCTSegmentCategory] (CategoryId int PRIMARY KEY, DCTSegmentsCategory nvarchar(50) NOT NULL);
CREATE TABLE [dbo].[DCTSegmentsTypes] (DCTTrackType int PRIMARY KEY, DCTTrackTypeName nvarchar(50) NOT NULL, Description nvarchar(100) NOT NULL DEFAULT '', DCTSegmentCategory int NOT NULL);
CREATE TABLE [dbo].[DCTSegmentsFIR] (Id int PRIMARY KEY, DCTSegmentTypeId int NOT NULL, DCTSegmentFIR nvarchar(10) NULL);
CREATE TABLE [dbo].[DCTSegments] (Id int PRIMARY KEY, Type int NOT NULL, [From] int NOT NULL, [To] int NOT NULL, FromAirport int NOT NULL DEFAULT 0, ToAirport int NOT NULL DEFAULT 0,
  MinFlightLevel int NOT NULL DEFAULT 0, MaxFlightLevel int NOT NULL DEFAULT 999);
CREATE TABLE [dbo].[Airspace] (Id int PRIMARY KEY, ICAOCode nvarchar(4) NOT NULL DEFAULT '', Name nvarchar(100) NOT NULL DEFAULT '', FIRUpperLimitFl int NOT NULL DEFAULT 0, UIRLowerLimitFl int NOT NULL DEFAULT 0,
  UIRUpperLimitFl int NOT NULL DEFAULT 0, AirspaceAddress nvarchar(20) NOT NULL DEFAULT '', AirspaceType int NOT NULL DEFAULT 0, SQLGeography geography NULL, SmallerSQLGeography geography NULL, BufferedSQLGeography geography NULL);
CREATE TABLE [dbo].[RestrictiveAirspace] (Id int PRIMARY KEY, Name nvarchar(100) NULL, ICAOCode nvarchar(4) NULL, AirspaceIdentifier nvarchar(20) NULL, AirspaceType int NULL, AirspaceAddress nvarchar(20) NULL,
  UpperLimitFl int NULL, LowerLimitFl int NULL, SQLGeography geography NULL, SmallerSQLGeography geography NULL, BufferedSQLGeography geography NULL);
CREATE TABLE [dbo].[GridMora] (Id int PRIMARY KEY, Coordinate nvarchar(20) NOT NULL, Height nvarchar(400) NOT NULL);
CREATE TABLE [dbo].[RAD] (Nummer int NOT NULL, Annex nvarchar(10) NOT NULL, Airway nvarchar(10) NULL, From_pkt nvarchar(10) NULL, To_pkt nvarchar(10) NULL, From_FL nvarchar(5) NULL, To_FL nvarchar(5) NULL,
  Only_from_Apt_FIR nvarchar(200) NULL, Except_Apt_FIR_only_from nvarchar(200) NULL, Only_to_Apt_FIR nvarchar(200) NULL, Except_Apt_FIR_only_to nvarchar(200) NULL,
  Not_from_Apt_FIR nvarchar(200) NULL, Except_Apt_FIR_not_from nvarchar(200) NULL, Not_to_Apt_FIR nvarchar(200) NULL, Except_Apt_FIR_not_to nvarchar(200) NULL,
  SRS_route nvarchar(200) NULL, FromLat int NULL, FromLon int NULL, FromPointId int NULL, ToLat int NULL, ToLon int NULL, ToPointId int NULL, Closed bit NULL, Weekend bit NULL);
CREATE TABLE [dbo].[RAD_SRS_RouteItems] (Id int PRIMARY KEY, PtId nvarchar(10) NULL, Number int NULL, RADAnnex nvarchar(10) NULL, RADNummer int NULL, PointId int NOT NULL);
CREATE TABLE [dbo].[RAD_FLLimits] (Id int PRIMARY KEY, Annex nvarchar(10) NULL, Dep nvarchar(200) NULL, Dest nvarchar(200) NULL, FL nvarchar(10) NULL, Text nvarchar(400) NULL);
CREATE TABLE [dbo].[SRS] (Id int PRIMARY KEY, From_pkt nvarchar(10) NULL, To_pkt nvarchar(10) NULL, From_FL nvarchar(5) NULL, To_FL nvarchar(5) NULL, SRS_route nvarchar(200) NULL, Type nvarchar(10) NULL,
  First_ptid nvarchar(10) NULL, FirstPoint_Id int NULL, First_Lat int NULL, First_Lon int NULL, Last_ptid nvarchar(10) NULL, LastPoint_Id int NULL, Last_Lat int NULL, Last_Lon int NULL,
  SID nvarchar(10) NULL, STAR nvarchar(10) NULL, Weekend bit NULL);
CREATE TABLE [dbo].[SRS_RouteItems] (Id int PRIMARY KEY, SRSId int NOT NULL, Number int NULL, PointId int NOT NULL);
CREATE TABLE [dbo].[CDR] (Id int PRIMARY KEY, Air_Route_Id nvarchar(10) NULL, From_Point_Id nvarchar(10) NULL, To_Point_Id nvarchar(10) NULL, Min int NULL, Max int NULL,
  Monday nvarchar(5) NULL, Tuesday nvarchar(5) NULL, Wednesday nvarchar(5) NULL, Thursday nvarchar(5) NULL, Friday nvarchar(5) NULL, Saturday nvarchar(5) NULL, Sunday nvarchar(5) NULL,
  CDR_Cat nvarchar(5) NULL, FromLat int NULL, FromLon int NULL, ToLat int NULL, ToLon int NULL, Route nvarchar(200) NULL, ValidFrom datetime NULL, ValidTo datetime NULL, FromId int NULL, ToId int NULL);
CREATE TABLE [dbo].[PaxInfo] (Id int PRIMARY KEY, Type nvarchar(10) NOT NULL DEFAULT '', Text1 nvarchar(200) NOT NULL DEFAULT '', Text2 nvarchar(200) NOT NULL DEFAULT '', Lat int NOT NULL, Lon int NOT NULL);
