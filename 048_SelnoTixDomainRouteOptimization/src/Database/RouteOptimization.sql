-- The RouteOptimization database that OptimizedRouteDatabaseAdapter calls (connection string: the program's
-- connectionStrings entry RouteOptimization). Ids are those of the enums in ASInterfaces ...RouteOptimization:
-- StatusId OptimizedRouteStatus (1 open, 2 closed, 3 in progress, 4 error), ResultId OptimizationResultStatus,
-- TriggerValueId TriggerType, TriggerUnitId and UnitId UnitType, KPITypeId KPIType.
CREATE TABLE FlightLogOptimizedRoute (
    Id int NOT NULL PRIMARY KEY,
    FlightLogId int NOT NULL,
    FLT nvarchar(max) NOT NULL,
    ATCRoute nvarchar(max) NULL,
    ResultId int NULL,
    StatusId int NOT NULL DEFAULT 1,
    TriggerValueId int NOT NULL,
    TriggerUnitId int NOT NULL,
    TriggerValue decimal(18,2) NOT NULL
);
GO
CREATE TABLE FlightLogOptimizedRoute_KPIValue (
    OptimizedRouteId int NOT NULL,
    KPITypeId int NOT NULL,
    UnitId int NOT NULL,
    Value float NOT NULL,
    OriginalValue float NOT NULL
);
GO
-- FIRs an account's flights between two airports keep out of.
CREATE TABLE RouteOptimizationAvoidFIR (
    PPSName nvarchar(100) NOT NULL,
    DepICAO varchar(4) NOT NULL,
    DestICAO varchar(4) NOT NULL,
    AvoidFIR varchar(4) NOT NULL
);
GO
-- The open routes waiting for optimization, with their trigger.
CREATE PROCEDURE dbo.AS_RouteOptimization_GetRouteChallengeList AS
SELECT Id, FlightLogId, FLT, TriggerValueId, TriggerUnitId, TriggerValue FROM FlightLogOptimizedRoute WHERE StatusId = 1 ORDER BY Id
GO
CREATE PROCEDURE dbo.AS_UpdateFlightLogOptimizedRoute @OptimizedRouteId int, @ATCRoute nvarchar(max), @ResultId int, @StatusId int, @TriggerValueId int AS
UPDATE FlightLogOptimizedRoute SET ATCRoute = @ATCRoute, ResultId = @ResultId, StatusId = @StatusId, TriggerValueId = @TriggerValueId WHERE Id = @OptimizedRouteId
GO
CREATE PROCEDURE dbo.AS_InsertFlightLogOptimizedRoute_KPIValue @OptimizedRouteId int, @KPITypeId int, @UnitId int, @Value float, @OriginalValue float AS
INSERT INTO FlightLogOptimizedRoute_KPIValue (OptimizedRouteId, KPITypeId, UnitId, Value, OriginalValue) VALUES (@OptimizedRouteId, @KPITypeId, @UnitId, @Value, @OriginalValue)
GO
CREATE PROCEDURE dbo.AS_RouteOptimization_MarkRouteOptimizationAsClosed @OptimizedRouteId int AS
UPDATE FlightLogOptimizedRoute SET StatusId = 2 WHERE Id = @OptimizedRouteId
GO
CREATE PROCEDURE dbo.AS_RouteOptimization_MarkRouteOptimizationAsInProgress @OptimizedRouteId int AS
UPDATE FlightLogOptimizedRoute SET StatusId = 3 WHERE Id = @OptimizedRouteId
GO
CREATE PROCEDURE dbo.AS_RouteOptimization_MarkRouteOptimizationAsError @OptimizedRouteId int AS
UPDATE FlightLogOptimizedRoute SET StatusId = 4 WHERE Id = @OptimizedRouteId
GO
CREATE PROCEDURE dbo.AS_RouteOptimization_GetAvoidFIR @PPSName nvarchar(100), @DepICAO varchar(4), @DestICAO varchar(4) AS
SELECT AvoidFIR FROM RouteOptimizationAvoidFIR WHERE PPSName = @PPSName AND DepICAO = @DepICAO AND DestICAO = @DestICAO ORDER BY AvoidFIR
GO
