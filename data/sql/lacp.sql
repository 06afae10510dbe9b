-- LACP tables of the PACP+LACP exchange files (v4.4 and v6).
CREATE TABLE LACP_Inspections (
  InspectionID INTEGER PRIMARY KEY,
  PACPInspectionID INT,
  Lateral_Segment_Reference TEXT(50),
  Surveyed_By TEXT(50),
  Certificate_Number TEXT(50),
  Owner TEXT(50),
  Customer TEXT(50),
  Drainage_Area TEXT(50),
  Sheet_Number INT,
  [Date] DATETIME,
  [Time] DATETIME,
  Street TEXT(64),
  City TEXT(64),
  Location_Details TEXT(255),
  Location_Code TEXT(64) REFERENCES Valid_LACP_Locations(Value),
  Tap_Location TEXT(50),
  Upstream_MH TEXT(50),
  Downstream_MH TEXT(50),
  Direction TEXT(50),
  Start_Manhole TEXT(50),
  Distance DOUBLE,
  Clock_Position INT,
  Sewer_Use TEXT(50) REFERENCES Valid_Sewer_Uses(Value),
  Flow_Control TEXT(50),
  Height DOUBLE,
  Width DOUBLE,
  Shape TEXT(50) REFERENCES Valid_Shapes(Value),
  Material TEXT(64) REFERENCES Valid_Materials(Value),
  Lining_Method TEXT(50),
  Pipe_Joint_Length DOUBLE,
  Total_Length DOUBLE,
  Length_Surveyed DOUBLE,
  Year_Laid INT,
  Year_Renewed INT,
  Media_Label TEXT(50),
  Purpose TEXT(64),
  [Pre-Cleaning] TEXT(50),
  Date_Cleaned DATETIME,
  Weather TEXT(50),
  Additional_Info TEXT(255),
  IsImperial BIT DEFAULT 1,
  WorkOrder TEXT(20),
  Project TEXT(64));

CREATE TABLE LACP_Conditions (
  ConditionID INTEGER PRIMARY KEY,
  InspectionID INT REFERENCES LACP_Inspections(InspectionID),
  Distance DOUBLE,
  Counter DOUBLE,
  VCR_Time TEXT(20),
  LACP_Code TEXT(10) REFERENCES Valid_LACP_Codes(Code),
  Continuous TEXT(10),
  Value_1st_Dimension DOUBLE,
  Value_2nd_Dimension DOUBLE,
  Value_Percent INT,
  Joint BIT DEFAULT 0,
  Clock_At_From INT,
  Clock_To INT,
  Remarks TEXT(255));

CREATE TABLE LACP_Media_Inspections (
  Media_ID INTEGER PRIMARY KEY,
  InspectionID INT,
  Video_Location TEXT(255),
  Video_Name TEXT(255),
  Image_Location TEXT(255),
  Image_Name TEXT(255));

CREATE TABLE LACP_Media_Conditions (
  Media_ID INTEGER PRIMARY KEY,
  ConditionID INT,
  InspectionID INT,
  Image_Reference TEXT(255),
  Image_Path TEXT(255),
  Video_File TEXT(255),
  Video_File_Path TEXT(255),
  Video_Location TEXT(255),
  Video_Name TEXT(255));

CREATE TABLE LACP_Custom_Fields (
  InspectionID INTEGER PRIMARY KEY,
  Custom_Field_One TEXT(255), Custom_Field_Two TEXT(255), Custom_Field_Three TEXT(255),
  Custom_Field_Four TEXT(255), Custom_Field_Five TEXT(255), Custom_Field_Six TEXT(255),
  Custom_Field_Seven TEXT(255), Custom_Field_Eight TEXT(255), Custom_Field_Nine TEXT(255),
  Custom_Field_Ten TEXT(255));

CREATE TABLE LACP_Custom_Labels (Field_Name TEXT(64) PRIMARY KEY NOT NULL, Label TEXT(64));
INSERT INTO LACP_Custom_Labels (Field_Name) SELECT Field_Name FROM Custom_Labels;

CREATE TABLE Valid_LACP_Codes (Code TEXT(10) PRIMARY KEY NOT NULL, Description TEXT(255));
INSERT INTO Valid_LACP_Codes SELECT Code, Description FROM _codes WHERE Connection = 1 OR Category <> 'Structural';
CREATE TABLE Valid_LACP_Locations (Value TEXT(64) PRIMARY KEY NOT NULL, Code TEXT(10));
INSERT INTO Valid_LACP_Locations SELECT Value, Code FROM _lists WHERE ValidTable = 'Valid_Locations';
