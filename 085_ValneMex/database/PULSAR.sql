-- PULSAR, the database of 085's login (its SQL names these tables without a catalog, and the release-sent
-- procedure as [PULSAR].[dbo].[ReleaseSentIn]): the tables of the release (J8) and of the unit look-ups (J10),
-- and the procedure in the form that the SQL Server stand-in (stubs/SqlServerStandIn) runs. Batches are
-- separated by GO lines.

-- Requests and their replies: an outbound release's reply is written into the row of its sequence number.
CREATE TABLE tblEventLog (SEQ int NOT NULL PRIMARY KEY, EventReply nvarchar(max), MachineName nvarchar(64));

-- Units per operator code and configuration: WeightType 1 kg, 2 lb (by airframe, engine and aircraft);
-- speed_code 1 kt, 2 m/s, 3 ft/min, 4 km/h (the speed look-up gives the origin airport as airframe).
CREATE TABLE AircraftCodes (aircraft_code nvarchar(10) NOT NULL, configuration nvarchar(50) NOT NULL, airframe nvarchar(20) NOT NULL, engine nvarchar(20), aircraft nvarchar(20), WeightType int, speed_code int);

-- Releases by serial number, with the tag flag and time of their sent-in report.
CREATE TABLE tblRelease (SerialTo bigint NOT NULL PRIMARY KEY, TagValid nvarchar(10), SentIn datetime);
GO
-- ReleaseSentIn: the release of the serial is marked sent in with its tag flag; @Op 1 ends after the update.
CREATE PROCEDURE ReleaseSentIn @TagValid nvarchar(10), @SerialTo bigint, @Op int = 1 AS
UPDATE tblRelease SET TagValid = @TagValid, SentIn = GETUTCDATE() WHERE SerialTo = @SerialTo
