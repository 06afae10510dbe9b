-- PACP logic file (PACPLogicv420, PACPLogicv442, PACPLogicv603): the rules 017 (NASSCOValidate,
-- BRAREZAValidate) and 024 (PTADO.ValidateMinMax) check entries against, and the value units 026
-- reads. The version row is added by install.sh.
CREATE TABLE PACP_Version (Version TEXT(10));

-- Rules per observation code.
CREATE TABLE Valid_Codes (
  Code TEXT(10) PRIMARY KEY NOT NULL,
  Description TEXT(255),
  BookPage TEXT(10),
  Obsolete BIT DEFAULT 0,
  ContinuousEnabled BIT DEFAULT 0,
  JointEnabled BIT DEFAULT 0,
  Value1Enabled BIT DEFAULT 0,
  Value1Required BIT DEFAULT 0,
  Value2Enabled BIT DEFAULT 0,
  Value2Required BIT DEFAULT 0,
  ValuePercentRequired BIT DEFAULT 0,
  PercentMin INT,
  PercentMax INT,
  CircAtRequired BIT DEFAULT 0,
  CircToEnabled BIT DEFAULT 0,
  CircToRequired BIT DEFAULT 0,
  RemarksRequired BIT DEFAULT 0,
  MaterialConstraint TEXT(255),
  Value1UnitsImperial TEXT(20),
  Value1UnitsMetric TEXT(20),
  Value2UnitsImperial TEXT(20),
  Value2UnitsMetric TEXT(20),
  PercentageType TEXT(20));
INSERT INTO Valid_Codes (Code, Description, BookPage, ContinuousEnabled, JointEnabled, Value1Enabled,
  Value1Required, ValuePercentRequired, PercentMin, PercentMax, CircAtRequired, CircToEnabled,
  RemarksRequired, Value1UnitsImperial, Value1UnitsMetric, PercentageType)
SELECT Code, Description, NULL, Cont, Jnt, V1, V1, Pct, CASE WHEN Pct = 1 THEN 0 END,
  CASE WHEN Pct = 1 THEN 100 END, CAt, CTo, CASE WHEN Code IN ('MGO','MSA') THEN 1 ELSE 0 END,
  CASE WHEN V1 = 1 THEN 'inches' END, CASE WHEN V1 = 1 THEN 'millimeters' END,
  CASE WHEN Pct = 1 THEN 'percent' END
FROM _codes ORDER BY rowid;

-- Numeric limits per field: InspectionTypes is a bit mask (1 manhole, 2 mainline, 4 lateral,
-- 8 manhole connection); ImperialFlag 1 imperial, 2 metric, 3 both; TableName or 'All'.
CREATE TABLE Valid_MinMax (
  ID INTEGER PRIMARY KEY,
  FieldName TEXT(64),
  TableName TEXT(64),
  InspectionTypes INT,
  ImperialFlag INT,
  MinVal DOUBLE,
  MaxVal DOUBLE,
  MaxValConvertable DOUBLE,
  Decimals INT,
  NearestEighth BIT DEFAULT 0,
  ImperialUnits TEXT(20),
  MetricUnits TEXT(20));
CREATE TEMP TABLE _minmax (FieldName, Kind);
INSERT INTO _minmax VALUES
 ('Rim_to_Invert','depth'), ('Rim_to_Grade','depth'), ('Grade_to_Invert','depth'),
 ('Chimney_Depth','depth'), ('Cone_Depth','depth'), ('Wall_Depth','depth'), ('Frame_Depth','size'),
 ('Cover_Size','size'), ('Cover_Size_Width','size'), ('Cover_Bearing_Surface_Dia','size'),
 ('Cover_Bearing_Surface_Dia_Width','size'), ('Frame_Bearing_Surface_Width','size'),
 ('Frame_Bearing_Surface_Depth','size'), ('Frame_Clear_Open_Diam','size'),
 ('Frame_Offset_Distance','size'), ('Chimney_Clear_Opening','size'), ('Wall_Diam','size'),
 ('Wall_BySize','size'), ('Adjustment_Ring_Height','size'),
 ('Height','size'), ('Width','size'), ('Pipe_Joint_Length','length'), ('Total_Length','length'),
 ('Length_Surveyed','length');
INSERT INTO Valid_MinMax (FieldName, TableName, InspectionTypes, ImperialFlag, MinVal, MaxVal,
  MaxValConvertable, Decimals, NearestEighth, ImperialUnits, MetricUnits)
SELECT FieldName, 'All', 15, 1, 0,
  CASE Kind WHEN 'depth' THEN 100 WHEN 'size' THEN 240 ELSE 5000 END,
  CASE Kind WHEN 'depth' THEN 100 WHEN 'size' THEN 240 ELSE 5000 END,
  CASE Kind WHEN 'size' THEN 0 ELSE 1 END, 0,
  CASE Kind WHEN 'size' THEN 'inches' ELSE 'feet' END, CASE Kind WHEN 'size' THEN 'millimeters' ELSE 'meters' END
FROM _minmax ORDER BY rowid;
INSERT INTO Valid_MinMax (FieldName, TableName, InspectionTypes, ImperialFlag, MinVal, MaxVal,
  MaxValConvertable, Decimals, NearestEighth, ImperialUnits, MetricUnits)
SELECT FieldName, 'All', 15, 2, 0,
  CASE Kind WHEN 'depth' THEN 30 WHEN 'size' THEN 6000 ELSE 1500 END,
  CASE Kind WHEN 'depth' THEN 30 WHEN 'size' THEN 6000 ELSE 1500 END,
  CASE Kind WHEN 'size' THEN 0 ELSE 2 END, 0,
  CASE Kind WHEN 'size' THEN 'inches' ELSE 'feet' END, CASE Kind WHEN 'size' THEN 'millimeters' ELSE 'meters' END
FROM _minmax ORDER BY rowid;

-- Units of the length fields, by inspection type (NASSCOValidate.UnitChanges).
CREATE TABLE LinearMeasurements (
  ID INTEGER PRIMARY KEY,
  FieldName TEXT(64),
  InspectionType INT,
  ImperialUnits TEXT(20),
  MetricUnits TEXT(20));
INSERT INTO LinearMeasurements (FieldName, InspectionType, ImperialUnits, MetricUnits)
SELECT FieldName, CASE WHEN FieldName IN ('Height','Width','Pipe_Joint_Length','Total_Length','Length_Surveyed') THEN 2 ELSE 1 END,
  CASE Kind WHEN 'size' THEN 'inches' ELSE 'feet' END, CASE Kind WHEN 'size' THEN 'millimeters' ELSE 'meters' END
FROM _minmax ORDER BY rowid;
