-- PACP exchange file, version 4 and later naming (PACPv420, PACPv432, PACP_LACPv442,
-- PACP_LACPv602): the empty file that 017 copies for an export and validates against. Tables and
-- columns are those 017 (NASSCOExchange, NASSCOValidate, PACPGrade) and 026 (Import) read and
-- write. The version row is added by install.sh.
CREATE TABLE PACP_Version (Version TEXT(10));

CREATE TABLE Inspections (
  InspectionID INTEGER PRIMARY KEY,
  Surveyed_By TEXT(50),
  Certificate_Number TEXT(50),
  Reviewed_By TEXT(50),
  Reviewer_Certificate_Number TEXT(50),
  Owner TEXT(50),
  Customer TEXT(50),
  Drainage_Area TEXT(50),
  Sheet_Number INT,
  Pipe_Segment_Reference TEXT(50),
  [Date] DATETIME,
  [Time] DATETIME,
  Street TEXT(64),
  City TEXT(64),
  Location_Details TEXT(255),
  Upstream_MH TEXT(50),
  Up_Rim_to_Invert DOUBLE,
  Up_Rim_to_Grade DOUBLE,
  Up_Grade_to_Invert DOUBLE,
  Downstream_MH TEXT(50),
  Down_Rim_to_Invert DOUBLE,
  Down_Rim_to_Grade DOUBLE,
  Down_Grade_to_Invert DOUBLE,
  Sewer_Use TEXT(50) REFERENCES Valid_Sewer_Uses(Value),
  Direction TEXT(50) REFERENCES Valid_Survey_Directions(Value),
  Flow_Control TEXT(50) REFERENCES Valid_Flow_Controls(Value),
  Height DOUBLE,
  Width DOUBLE,
  Shape TEXT(50) REFERENCES Valid_Shapes(Value),
  Material TEXT(64) REFERENCES Valid_Materials(Value),
  Lining_Method TEXT(50) REFERENCES Valid_Lining_Methods(Value),
  Pipe_Joint_Length DOUBLE,
  Total_Length DOUBLE,
  Length_Surveyed DOUBLE,
  Year_Laid INT,
  Year_Renewed INT,
  Media_Label TEXT(50),
  Purpose TEXT(64) REFERENCES Valid_Purposes(Value),
  Sewer_Category TEXT(50),
  [Pre-Cleaning] TEXT(50) REFERENCES [Valid_Pre-Cleaning](Value),
  Date_Cleaned DATETIME,
  Weather TEXT(50) REFERENCES Valid_Weather(Value),
  Location_Code TEXT(64) REFERENCES Valid_Locations(Value),
  Additional_Info TEXT(255),
  Reverse_Setup INT,
  IsImperial BIT DEFAULT 1,
  Northing TEXT(50),
  Easting TEXT(50),
  Elevation TEXT(50),
  Coordinate_System TEXT(50),
  GPS_Accuracy TEXT(50),
  WorkOrder TEXT(20),
  Project TEXT(64));

CREATE TABLE Conditions (
  ConditionID INTEGER PRIMARY KEY,
  InspectionID INT REFERENCES Inspections(InspectionID),
  Distance DOUBLE,
  Counter DOUBLE,
  VCR_Time TEXT(20),
  PACP_Code TEXT(10) REFERENCES Valid_Codes(Code),
  Continuous TEXT(10),
  Value_1st_Dimension DOUBLE,
  Value_2nd_Dimension DOUBLE,
  Value_Percent INT,
  Joint BIT DEFAULT 0,
  Clock_At_From INT,
  Clock_To INT,
  Remarks TEXT(255));

CREATE TABLE Media_Inspections (
  Media_ID INTEGER PRIMARY KEY,
  InspectionID INT,
  Video_Location TEXT(255),
  Video_Name TEXT(255),
  Image_Location TEXT(255),
  Image_Name TEXT(255));

CREATE TABLE Media_Conditions (
  Media_ID INTEGER PRIMARY KEY,
  ConditionID INT,
  InspectionID INT,
  Image_Reference TEXT(255),
  Image_Path TEXT(255),
  Video_File TEXT(255),
  Video_File_Path TEXT(255),
  Video_Location TEXT(255),
  Video_Name TEXT(255));

CREATE TABLE Custom_Fields (
  InspectionID INTEGER PRIMARY KEY,
  Custom_Field_One TEXT(255), Custom_Field_Two TEXT(255), Custom_Field_Three TEXT(255),
  Custom_Field_Four TEXT(255), Custom_Field_Five TEXT(255), Custom_Field_Six TEXT(255),
  Custom_Field_Seven TEXT(255), Custom_Field_Eight TEXT(255), Custom_Field_Nine TEXT(255),
  Custom_Field_Ten TEXT(255));

CREATE TABLE Custom_Labels (Field_Name TEXT(64) PRIMARY KEY NOT NULL, Label TEXT(64));
INSERT INTO Custom_Labels (Field_Name) VALUES ('Custom_Field_One'), ('Custom_Field_Two'),
 ('Custom_Field_Three'), ('Custom_Field_Four'), ('Custom_Field_Five'), ('Custom_Field_Six'),
 ('Custom_Field_Seven'), ('Custom_Field_Eight'), ('Custom_Field_Nine'), ('Custom_Field_Ten');
