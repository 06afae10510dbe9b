-- MACP exchange file (MACPv425, MACPv432, MACPv440, MACPv605): the empty file that 017 copies
-- for a manhole export and validates against. MH_Inspections carries the manhole header under
-- the names of the LorriLia Manholes table (024's fields). The version row is added by
-- install.sh.
CREATE TABLE MACP_Version (Version TEXT(10));
CREATE TABLE MH_Inspections (
  InspectionID INTEGER PRIMARY KEY,
  Sheet_Number INT,
  Manhole_Number TEXT(50),
  Surveyed_By TEXT(50),
  Certificate_Number TEXT(50),
  Owner TEXT(50),
  Customer TEXT(50),
  Drainage_Area TEXT(50),
  WorkOrder TEXT(20),
  Project TEXT(64),
  PO_Number TEXT(50),
  Media_Label TEXT(50),
  [Date] DATETIME,
  [Time] DATETIME,
  Street TEXT(64),
  City TEXT(64),
  Location_Details TEXT(255),
  Location_Code TEXT(64),
  Purpose TEXT(64) REFERENCES Valid_MH_Purposes(Value),
  InspectionLevel TEXT(10),
  Inspection_Status TEXT(50) REFERENCES Valid_MH_Inspection_Status(Value),
  Category TEXT(50),
  [Pre-Cleaning] TEXT(50),
  Date_Cleaned DATETIME,
  Weather TEXT(50),
  MH_Use TEXT(50) REFERENCES Valid_Sewer_Uses(Value),
  Access_Type TEXT(50) REFERENCES Valid_MH_Access_Points(Value),
  Year_Built INT,
  Year_Renewed INT,
  Evidence_Surcharge TEXT(50),
  Potential_for_Runoff TEXT(50) REFERENCES Valid_MH_Potential_Runoff(Value),
  Rim_to_Invert DOUBLE,
  Rim_to_Grade DOUBLE,
  Grade_to_Invert DOUBLE,
  Northing TEXT(50),
  Easting TEXT(50),
  Elevation TEXT(50),
  Coordinate_System TEXT(50),
  GPS_Accuracy TEXT(50) REFERENCES Valid_MH_AccuracyOfGPS(Value),
  Cover_Shape TEXT(50),
  Cover_Size DOUBLE,
  Cover_Size_Width DOUBLE,
  Cover_Material TEXT(50),
  Cover_Frame_Fit TEXT(50),
  Cover_Insert_Type TEXT(50),
  Cover_Bearing_Surface_Dia DOUBLE,
  Cover_Bearing_Surface_Dia_Width DOUBLE,
  Cover_Type_Solid BIT DEFAULT 0,
  Cover_Type_Vented BIT DEFAULT 0,
  Cover_Type_Bolted BIT DEFAULT 0,
  Cover_Type_Gasketed BIT DEFAULT 0,
  Cover_Type_Locking BIT DEFAULT 0,
  Cover_Type_Inner_Cover BIT DEFAULT 0,
  Cover_Type_Lamphole BIT DEFAULT 0,
  Cover_Type_Hatch_Single BIT DEFAULT 0,
  Cover_Type_Hatch_Double BIT DEFAULT 0,
  Cover_Condition_Sound BIT DEFAULT 0,
  Cover_Condition_Broken BIT DEFAULT 0,
  Cover_Condition_Cracked BIT DEFAULT 0,
  Cover_Condition_Corroded BIT DEFAULT 0,
  Cover_Condition_Missing BIT DEFAULT 0,
  Cover_Condition_BoltsMissing BIT DEFAULT 0,
  Cover_Condition_Restraint_Missing BIT DEFAULT 0,
  Cover_Condition_Restraint_Defective BIT DEFAULT 0,
  Insert_Condition_Sound BIT DEFAULT 0,
  Insert_Condition_Cracked BIT DEFAULT 0,
  Insert_Condition_Corroded BIT DEFAULT 0,
  Insert_Condition_Leaking BIT DEFAULT 0,
  Insert_Condition_PoorlyFitting BIT DEFAULT 0,
  Insert_Condition_InsertFell BIT DEFAULT 0,
  Hole_Diameter TEXT(50),
  Hole_Number INT,
  Adjustment_Ring_Type TEXT(50) REFERENCES Valid_MH_Adjustment_Ring_Types(Value),
  Adjustment_Ring_Material TEXT(50),
  Adjustment_Ring_Height DOUBLE,
  Ring_Condition_Sound BIT DEFAULT 0,
  Ring_Condition_Broken BIT DEFAULT 0,
  Ring_Condition_Cracked BIT DEFAULT 0,
  Ring_Condition_Corroded BIT DEFAULT 0,
  Ring_Condition_Leaking BIT DEFAULT 0,
  Ring_Condition_PoorInstall BIT DEFAULT 0,
  Frame_Material TEXT(50),
  Frame_Bearing_Surface_Width DOUBLE,
  Frame_Bearing_Surface_Depth DOUBLE,
  Frame_Clear_Open_Diam DOUBLE,
  Frame_Offset_Distance DOUBLE,
  Frame_Depth DOUBLE,
  Frame_Seal_Inflow TEXT(50),
  Frame_Condition_Sound BIT DEFAULT 0,
  Frame_Condition_Broken BIT DEFAULT 0,
  Frame_Condition_Cracked BIT DEFAULT 0,
  Frame_Condition_Corroded BIT DEFAULT 0,
  Frame_Condition_Missing BIT DEFAULT 0,
  Frame_Condition_Coated BIT DEFAULT 0,
  Seal_Condition_Sound BIT DEFAULT 0,
  Seal_Condition_Cracked BIT DEFAULT 0,
  Seal_Condition_Loose BIT DEFAULT 0,
  Seal_Condition_Missing BIT DEFAULT 0,
  Seal_Condition_Offset BIT DEFAULT 0,
  Chimney_Material1 TEXT(50),
  Chimney_Material2 TEXT(50),
  Chimney_InI TEXT(50),
  Chimney_Lining_Interior TEXT(50),
  Chimney_Lining_Exterior TEXT(50),
  Chimney_Depth DOUBLE,
  Chimney_Clear_Opening DOUBLE,
  Cone_Type TEXT(50),
  Cone_Material TEXT(50),
  Cone_Lining_Interior TEXT(50),
  Cone_Lining_Exterior TEXT(50),
  Cone_Depth DOUBLE,
  Wall_Material TEXT(50),
  Wall_Lining_Interior TEXT(50),
  Wall_Lining_Exterior TEXT(50),
  Wall_Diam DOUBLE,
  Wall_BySize DOUBLE,
  Wall_Depth DOUBLE,
  Bench_Present TEXT(50) REFERENCES Valid_MH_Bench_Present(Value),
  Bench_Material TEXT(50),
  Bench_Lining TEXT(50),
  Channel_Installed TEXT(255),
  Channel_Material TEXT(50),
  Channel_Type TEXT(50),
  Channel_Exposure TEXT(50),
  Step_Number INT,
  Step_Material TEXT(50) REFERENCES Valid_MH_Step_Materials(Value),
  Surface_Type_Asphalt BIT DEFAULT 0,
  Surface_Type_ConcreteCollar BIT DEFAULT 0,
  Surface_Type_ConcretePavement BIT DEFAULT 0,
  Surface_Type_GrassDirt BIT DEFAULT 0,
  Surface_Type_Gravel BIT DEFAULT 0,
  Surface_Type_Other BIT DEFAULT 0,
  AdditionalComponentInfo TEXT(255),
  Additional_Info TEXT,
  IsImperial BIT DEFAULT 1);

CREATE TABLE MH_Conditions (
  ConditionID INTEGER PRIMARY KEY,
  InspectionID INT REFERENCES MH_Inspections(InspectionID),
  Distance DOUBLE,
  Counter DOUBLE,
  VCR_Time TEXT(20),
  MACP_Code TEXT(10) REFERENCES Valid_MH_Codes(Code),
  MH_Component_ID TEXT(10) REFERENCES Valid_MH_Components(Code),
  Continuous TEXT(10),
  Value_1st_Dimension DOUBLE,
  Value_2nd_Dimension DOUBLE,
  Value_Percent INT,
  Joint BIT DEFAULT 0,
  Step BIT DEFAULT 0,
  Clock_At_From INT,
  Clock_To INT,
  Remarks TEXT(255));

CREATE TABLE MH_Connections (
  ConnectionID INTEGER PRIMARY KEY,
  InspectionID INT REFERENCES MH_Inspections(InspectionID),
  Pipe_Number INT,
  Clock_Position INT,
  Rim_to_Invert DOUBLE,
  Direction TEXT(50) REFERENCES Valid_MH_Pipe_Direction(Value),
  Material TEXT(64) REFERENCES Valid_Materials(Value),
  Shape TEXT(50) REFERENCES Valid_Shapes(Value),
  Height DOUBLE,
  Width DOUBLE,
  Pipe_Segment_Reference TEXT(50),
  Pipe_Condition TEXT(50),
  Seal_Condition TEXT(50),
  Special_Condition TEXT(50) REFERENCES Valid_MH_Pipe_Special_Conditions(Value),
  Additional_Info TEXT(255));

CREATE TABLE MH_Inspections_Media (
  Media_ID INTEGER PRIMARY KEY,
  InspectionID INT,
  Video_Location TEXT(255),
  Video_Name TEXT(255),
  Image_Location TEXT(255),
  Image_Name TEXT(255));

CREATE TABLE MH_Conditions_Media (
  Media_ID INTEGER PRIMARY KEY,
  ConditionID INT,
  Image_Reference TEXT(255),
  Image_Path TEXT(255),
  Video_File TEXT(255),
  Video_File_Path TEXT(255));

CREATE TABLE MH_Connections_Media (
  Media_ID INTEGER PRIMARY KEY,
  ConnectionID INT,
  Image_Reference TEXT(255),
  Image_Path TEXT(255),
  Video_File TEXT(255),
  Video_File_Path TEXT(255));

CREATE TABLE MH_Custom_Fields (
  InspectionID INTEGER PRIMARY KEY,
  Custom_Field_One TEXT(255), Custom_Field_Two TEXT(255), Custom_Field_Three TEXT(255),
  Custom_Field_Four TEXT(255), Custom_Field_Five TEXT(255), Custom_Field_Six TEXT(255),
  Custom_Field_Seven TEXT(255), Custom_Field_Eight TEXT(255), Custom_Field_Nine TEXT(255),
  Custom_Field_Ten TEXT(255));

CREATE TABLE MH_Custom_Labels (Field_Name TEXT(64) PRIMARY KEY NOT NULL, Label TEXT(64));
INSERT INTO MH_Custom_Labels (Field_Name) VALUES ('Custom_Field_One'), ('Custom_Field_Two'),
 ('Custom_Field_Three'), ('Custom_Field_Four'), ('Custom_Field_Five'), ('Custom_Field_Six'),
 ('Custom_Field_Seven'), ('Custom_Field_Eight'), ('Custom_Field_Nine'), ('Custom_Field_Ten');

-- Manhole code lists (Valid_MH_Codes and Valid_MH_Components match on Code, the rest on Value).
CREATE TABLE Valid_MH_Codes (Code TEXT(10) PRIMARY KEY NOT NULL, Description TEXT(255));
INSERT INTO Valid_MH_Codes SELECT Code, Description FROM _codes WHERE Manhole = 1;
CREATE TABLE Valid_MH_Components (Code TEXT(10) PRIMARY KEY NOT NULL, Description TEXT(64));
INSERT INTO Valid_MH_Components VALUES ('A','Cover'), ('B','Adjustment Ring'), ('C','Frame'),
 ('D','Chimney'), ('E','Cone'), ('F','Wall'), ('G','Bench'), ('H','Channel'), ('I','Pipe'), ('J','Steps');
CREATE TABLE Valid_Materials (Value TEXT(64) PRIMARY KEY NOT NULL, Code TEXT(10));
CREATE TABLE Valid_Shapes (Value TEXT(64) PRIMARY KEY NOT NULL, Code TEXT(10));
CREATE TABLE Valid_Sewer_Uses (Value TEXT(64) PRIMARY KEY NOT NULL, Code TEXT(10));
CREATE TABLE Valid_CNWABECH_Materials (Value TEXT(64) PRIMARY KEY NOT NULL, Code TEXT(10));
CREATE TABLE Valid_CVARFR_Materials (Value TEXT(64) PRIMARY KEY NOT NULL, Code TEXT(10));
CREATE TABLE Valid_MH_Purposes (Value TEXT(64) PRIMARY KEY NOT NULL, Code TEXT(10));
CREATE TABLE Valid_MH_Access_Points (Value TEXT(64) PRIMARY KEY NOT NULL, Code TEXT(10));
CREATE TABLE Valid_MH_AccuracyOfGPS (Value TEXT(64) PRIMARY KEY NOT NULL, Code TEXT(10));
CREATE TABLE Valid_MH_Inspection_Status (Value TEXT(64) PRIMARY KEY NOT NULL, Code TEXT(10));
CREATE TABLE Valid_MH_Potential_Runoff (Value TEXT(64) PRIMARY KEY NOT NULL, Code TEXT(10));
CREATE TABLE Valid_MH_Bench_Present (Value TEXT(64) PRIMARY KEY NOT NULL, Code TEXT(10));
CREATE TABLE Valid_MH_Adjustment_Ring_Types (Value TEXT(64) PRIMARY KEY NOT NULL, Code TEXT(10));
CREATE TABLE Valid_MH_Step_Materials (Value TEXT(64) PRIMARY KEY NOT NULL, Code TEXT(10));
CREATE TABLE Valid_MH_Pipe_Seal_Conditions (Value TEXT(64) PRIMARY KEY NOT NULL, Code TEXT(10));
CREATE TABLE Valid_MH_Pipe_Direction (Value TEXT(64) PRIMARY KEY NOT NULL, Code TEXT(10));
CREATE TABLE Valid_MH_Pipe_Special_Conditions (Value TEXT(64) PRIMARY KEY NOT NULL, Code TEXT(10));
CREATE TABLE Valid_CI_EOS (Value TEXT(64) PRIMARY KEY NOT NULL, Code TEXT(10));
CREATE TABLE Valid_MH_Cover_Frame_Fit (Value TEXT(64) PRIMARY KEY NOT NULL, Code TEXT(10));
CREATE TABLE Valid_MH_Cover_Insert_Types (Value TEXT(64) PRIMARY KEY NOT NULL, Code TEXT(10));
CREATE TABLE Valid_MH_Cover_Hole_Diameter (Value TEXT(64) PRIMARY KEY NOT NULL, Code TEXT(10));
CREATE TABLE Valid_MH_Cone_Types (Value TEXT(64) PRIMARY KEY NOT NULL, Code TEXT(10));
CREATE TABLE Valid_MH_Channel_Exposures (Value TEXT(64) PRIMARY KEY NOT NULL, Code TEXT(10));
CREATE TABLE Valid_MH_Channel_Types (Value TEXT(64) PRIMARY KEY NOT NULL, Code TEXT(10));
CREATE TABLE Valid_MH_Inflow_Infiltration (Value TEXT(64) PRIMARY KEY NOT NULL, Code TEXT(10));
CREATE TABLE Valid_MH_Linings (Value TEXT(64) PRIMARY KEY NOT NULL, Code TEXT(10));
CREATE TABLE Valid_Locations (Value TEXT(64) PRIMARY KEY NOT NULL, Code TEXT(10));
CREATE TABLE [Valid_Pre-Cleaning] (Value TEXT(64) PRIMARY KEY NOT NULL, Code TEXT(10));
CREATE TABLE Valid_Weather (Value TEXT(64) PRIMARY KEY NOT NULL, Code TEXT(10));
INSERT INTO Valid_Materials SELECT DISTINCT Value, Code FROM _lists WHERE ValidTable = 'Valid_Materials';
INSERT INTO Valid_Shapes SELECT DISTINCT Value, Code FROM _lists WHERE ValidTable = 'Valid_Shapes';
INSERT INTO Valid_Sewer_Uses SELECT DISTINCT Value, Code FROM _lists WHERE ValidTable = 'Valid_Sewer_Uses';
INSERT INTO Valid_MH_Purposes SELECT DISTINCT Value, Code FROM _lists WHERE ValidTable = 'Valid_Purposes';
INSERT INTO Valid_CNWABECH_Materials SELECT DISTINCT Value, Code FROM _lists WHERE ValidTable = 'Valid_CNWABECH_Materials';
INSERT INTO Valid_CVARFR_Materials SELECT DISTINCT Value, Code FROM _lists WHERE ValidTable = 'Valid_CVARFR_Materials';
INSERT INTO Valid_MH_Access_Points SELECT DISTINCT Value, Code FROM _lists WHERE ValidTable = 'Valid_MH_Access_Points';
INSERT INTO Valid_MH_AccuracyOfGPS SELECT DISTINCT Value, Code FROM _lists WHERE ValidTable = 'Valid_MH_AccuracyOfGPS';
INSERT INTO Valid_MH_Inspection_Status SELECT DISTINCT Value, Code FROM _lists WHERE ValidTable = 'Valid_MH_Inspection_Status';
INSERT INTO Valid_MH_Potential_Runoff SELECT DISTINCT Value, Code FROM _lists WHERE ValidTable = 'Valid_MH_Potential_Runoff';
INSERT INTO Valid_MH_Bench_Present SELECT DISTINCT Value, Code FROM _lists WHERE ValidTable = 'Valid_MH_Bench_Present';
INSERT INTO Valid_MH_Adjustment_Ring_Types SELECT DISTINCT Value, Code FROM _lists WHERE ValidTable = 'Valid_MH_Adjustment_Ring_Types';
INSERT INTO Valid_MH_Step_Materials SELECT DISTINCT Value, Code FROM _lists WHERE ValidTable = 'Valid_MH_Step_Materials';
INSERT INTO Valid_MH_Pipe_Seal_Conditions SELECT DISTINCT Value, Code FROM _lists WHERE ValidTable = 'Valid_MH_Pipe_Seal_Conditions';
INSERT INTO Valid_MH_Pipe_Direction SELECT DISTINCT Value, Code FROM _lists WHERE ValidTable = 'Valid_MH_Pipe_Direction';
INSERT INTO Valid_MH_Pipe_Special_Conditions SELECT DISTINCT Value, Code FROM _lists WHERE ValidTable = 'Valid_MH_Pipe_Special_Conditions';
INSERT INTO Valid_CI_EOS SELECT DISTINCT Value, Code FROM _lists WHERE ValidTable = 'Valid_CI_EOS';
INSERT INTO Valid_MH_Cover_Frame_Fit SELECT DISTINCT Value, Code FROM _lists WHERE ValidTable = 'Valid_MH_Cover_Frame_Fit';
INSERT INTO Valid_MH_Cover_Insert_Types SELECT DISTINCT Value, Code FROM _lists WHERE ValidTable = 'Valid_MH_Cover_Insert_Types';
INSERT INTO Valid_MH_Cover_Hole_Diameter SELECT DISTINCT Value, Code FROM _lists WHERE ValidTable = 'Valid_MH_Cover_Hole_Diameter';
INSERT INTO Valid_MH_Cone_Types SELECT DISTINCT Value, Code FROM _lists WHERE ValidTable = 'Valid_MH_Cone_Types';
INSERT INTO Valid_MH_Channel_Exposures SELECT DISTINCT Value, Code FROM _lists WHERE ValidTable = 'Valid_MH_Channel_Exposures';
INSERT INTO Valid_MH_Channel_Types SELECT DISTINCT Value, Code FROM _lists WHERE ValidTable = 'Valid_MH_Channel_Types';
INSERT INTO Valid_MH_Inflow_Infiltration SELECT DISTINCT Value, Code FROM _lists WHERE ValidTable = 'Valid_MH_Inflow_Infiltration';
INSERT INTO Valid_MH_Linings SELECT DISTINCT Value, Code FROM _lists WHERE ValidTable = 'Valid_MH_Linings';
INSERT INTO Valid_Locations SELECT DISTINCT Value, Code FROM _lists WHERE ValidTable = 'Valid_Locations';
INSERT INTO [Valid_Pre-Cleaning] SELECT DISTINCT Value, Code FROM _lists WHERE ValidTable = 'Valid_Pre-Cleaning';
INSERT INTO Valid_Weather SELECT DISTINCT Value, Code FROM _lists WHERE ValidTable = 'Valid_Weather';
