-- The customer's inspection data file (Access/Jet) that FieldMapping offers as link destinations:
-- the three header tables it lists.
CREATE TABLE Runs (RunID COUNTER PRIMARY KEY, PipeID TEXT(50), UpstreamMH TEXT(50), DownstreamMH TEXT(50), Diameter LONG, Material TEXT(50));
CREATE TABLE Manholes (MHRecordID COUNTER PRIMARY KEY, ManholeID TEXT(50), Depth DOUBLE);
CREATE TABLE Connections (ConnectionRecordID COUNTER PRIMARY KEY, ConnectionID TEXT(50), PipeID TEXT(50));
