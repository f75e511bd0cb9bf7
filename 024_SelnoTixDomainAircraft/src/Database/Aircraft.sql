-- The table that MAircraftDatabaseAdapter reads (connection string: setting AircraftData).
-- Legacy rows hold an AC6 aircraft (YAXLib XML) in EntityData, with its file name and folder;
-- other rows hold an aircraft entity (YAXLib XML) in entity.
CREATE TABLE Aircraft (
    ID int NOT NULL PRIMARY KEY,
    containsLegacyData bit NOT NULL,
    EntityData nvarchar(max) NULL,
    AircraftName nvarchar(260) NULL,
    directory nvarchar(260) NULL,
    entity nvarchar(max) NULL
);
