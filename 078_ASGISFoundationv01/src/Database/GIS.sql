-- The GIS (border-intersection) tables that FGISDatabase reads (connection string: the application setting
-- BorderIntersectionConnectionString, from the installed border-intersection data set). Outlines are geography
-- shapes, read back as well-known text; METADATA holds one element whose attributes are the area's metadata
-- (name, admin, sovereignt, iso_a2, ...). Country types name the kind of area: Geo unit, Sovereign country,
-- Country, County, Indeterminate, Lease, Disputed, Dependency; territories take their type from the same table.
CREATE TABLE COUNTRYTYPES (
    ID int NOT NULL PRIMARY KEY,
    COUNTRYTYPE nvarchar(50) NULL
);
GO
CREATE TABLE TERRITORIES (
    ID int NOT NULL PRIMARY KEY,
    GEOUNITCODE nvarchar(10) NOT NULL,
    SOVTERRCODE nvarchar(10) NOT NULL,
    TERRITORYTYPEID int NOT NULL,
    NAME nvarchar(100) NOT NULL,
    METADATA xml NOT NULL,
    TERRITORYSURFACE geography NOT NULL
);
GO
CREATE TABLE COUNTRIES (
    ID int NOT NULL PRIMARY KEY,
    GEOUNITCODE nvarchar(10) NOT NULL,
    TERRITORYID int NOT NULL,
    COUNTRYTYPEID int NOT NULL,
    METADATA xml NOT NULL,
    COUNTRYSURFACE geography NOT NULL
);
GO
CREATE TABLE ECONOMYZONES (
    ID int NOT NULL PRIMARY KEY,
    ISOCODE nvarchar(10) NOT NULL,
    COUNTRYID int NOT NULL,
    METADATA xml NOT NULL,
    EEZSURFACE geography NOT NULL
);
GO
