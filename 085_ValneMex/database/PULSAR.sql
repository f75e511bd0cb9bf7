-- PULSAR, the database of ValneMex's login (its SQL names these tables without a catalog, and the release-sent
-- procedure as [PULSAR].[dbo].[ReleaseSentIn]): the tables of the release, of the unit look-ups, of the
-- customer settings and of the results that requests leave, and the procedure in the form that
-- the SQL Server stand-in (stubs/SqlServerStandIn) runs. Batches are separated by GO lines.

-- Requests and their replies: an outbound release's reply is written into the row of its sequence number.
CREATE TABLE tblEventLog (SEQ int NOT NULL PRIMARY KEY, EventReply nvarchar(max), MachineName nvarchar(64));

-- Units per operator code and configuration: WeightType 1 kg, 2 lb (by airframe, engine and aircraft);
-- speed_code 1 kt, 2 m/s, 3 ft/min, 4 km/h (the speed look-up gives the origin airport as airframe).
CREATE TABLE AircraftCodes (aircraft_code nvarchar(10) NOT NULL, configuration nvarchar(50) NOT NULL, airframe nvarchar(20) NOT NULL, engine nvarchar(20), aircraft nvarchar(20), WeightType int, speed_code int);

-- Releases by serial number, with the tag flag and time of their sent-in report.
CREATE TABLE tblRelease (SerialTo bigint NOT NULL PRIMARY KEY, TagValid nvarchar(10), SentIn datetime);

-- Settings per operator code (GetCustSettings): the functions of the limits screen, each on for "Y" (takeoff,
-- landing, en-route: OptT, OptL, OptR for the COM interface's request, UseMrtw, UseMrlw, UseEnroute for the TCP one).
CREATE TABLE custsettings (Operator nvarchar(10) NOT NULL PRIMARY KEY, OptT nvarchar(1), OptL nvarchar(1), OptR nvarchar(1), UseMrtw nvarchar(1), UseMrlw nvarchar(1), UseEnroute nvarchar(1));

-- Results that a combined calculation for a runway list or an RSFC request leaves under its sequence number.
CREATE TABLE PgmState (msg nvarchar(64), content nvarchar(max), host nvarchar(64), SEQ int);

-- Database owners and their operator code, and the report requests whose result (unattended or print) is written
-- into the row of their sequence number.
CREATE TABLE dbowners_active (dbOwnerId int NOT NULL PRIMARY KEY, icao nvarchar(10), active int);
CREATE TABLE oew_queue (SEQ int NOT NULL PRIMARY KEY, result nvarchar(max), ResultComputerHost nvarchar(64));

-- Replies of en-route calculations for a briefing package on disk.
CREATE TABLE xUcsResponse (Response nvarchar(max), [Machine Name] nvarchar(64), ServiceSequence int);
GO
-- ReleaseSentIn: the release of the serial is marked sent in with its tag flag; @Op 1 ends after the update.
CREATE PROCEDURE ReleaseSentIn @TagValid nvarchar(10), @SerialTo bigint, @Op int = 1 AS
UPDATE tblRelease SET TagValid = @TagValid, SentIn = GETUTCDATE() WHERE SerialTo = @SerialTo
