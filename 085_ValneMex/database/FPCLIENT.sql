-- FPCLIENT: the log where ValneMex keeps the release-sent replies for both machines: the reply, the machine
-- name (written into date) and the request's sequence number (into version). For the SQL Server stand-in
-- (stubs/SqlServerStandIn) as for SQL Server.
CREATE TABLE syslog (log nvarchar(max), date nvarchar(64), version int);
