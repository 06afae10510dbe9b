-- PACP exchange file version 2.2 (PACPExchangev22): names with spaces, no PACP_Version table
-- (017 tells this version by [Valid Sewer Uses]).
CREATE TABLE [Valid Codes] (Code TEXT(10) PRIMARY KEY NOT NULL, Description TEXT(255));
CREATE TABLE [Valid Materials] (Value TEXT(64) PRIMARY KEY NOT NULL);
CREATE TABLE [Valid Shapes] (Value TEXT(64) PRIMARY KEY NOT NULL);
CREATE TABLE [Valid Sewer Uses] (Value TEXT(64) PRIMARY KEY NOT NULL);
CREATE TABLE [Valid Flow Controls] (Value TEXT(64) PRIMARY KEY NOT NULL);
CREATE TABLE [Valid Lining Methods] (Value TEXT(64) PRIMARY KEY NOT NULL);
CREATE TABLE [Valid Locations] (Value TEXT(64) PRIMARY KEY NOT NULL);
CREATE TABLE [Valid Pre-Cleaning] (Value TEXT(64) PRIMARY KEY NOT NULL);
CREATE TABLE [Valid Purposes] (Value TEXT(64) PRIMARY KEY NOT NULL);
CREATE TABLE [Valid Survey Directions] (Value TEXT(64) PRIMARY KEY NOT NULL);
CREATE TABLE [Valid Weather] (Value TEXT(64) PRIMARY KEY NOT NULL);
INSERT INTO [Valid Codes] SELECT Code, Description FROM _codes;
INSERT INTO [Valid Materials] SELECT DISTINCT Value FROM _lists WHERE ValidTable = 'Valid_Materials';
INSERT INTO [Valid Shapes] SELECT DISTINCT Value FROM _lists WHERE ValidTable = 'Valid_Shapes';
INSERT INTO [Valid Sewer Uses] SELECT DISTINCT Value FROM _lists WHERE ValidTable = 'Valid_Sewer_Uses';
INSERT INTO [Valid Flow Controls] SELECT DISTINCT Value FROM _lists WHERE ValidTable = 'Valid_Flow_Controls';
INSERT INTO [Valid Lining Methods] SELECT DISTINCT Value FROM _lists WHERE ValidTable = 'Valid_Lining_Methods';
INSERT INTO [Valid Locations] SELECT DISTINCT Value FROM _lists WHERE ValidTable = 'Valid_Locations';
INSERT INTO [Valid Pre-Cleaning] SELECT DISTINCT Value FROM _lists WHERE ValidTable = 'Valid_Pre-Cleaning';
INSERT INTO [Valid Purposes] SELECT DISTINCT Value FROM _lists WHERE ValidTable = 'Valid_Purposes';
INSERT INTO [Valid Survey Directions] SELECT DISTINCT Value FROM _lists WHERE ValidTable = 'Valid_Survey_Directions';
INSERT INTO [Valid Weather] SELECT DISTINCT Value FROM _lists WHERE ValidTable = 'Valid_Weather';

CREATE TABLE Inspections (
  InspectionID INTEGER PRIMARY KEY,
  [Surveyor Name] TEXT(50),
  [Certificate Number] TEXT(50),
  Owner TEXT(50),
  Customer TEXT(50),
  [Drainage Area] TEXT(50),
  [Sheet Number] INT,
  [Pipe Segment Reference] TEXT(50),
  [Date] DATETIME,
  [Time] DATETIME,
  Street TEXT(64),
  City TEXT(64),
  [Location Details] TEXT(255),
  [Upstream MH] TEXT(50),
  [Rim to Invert (U)] DOUBLE,
  [Rim to Grade (U)] DOUBLE,
  [Grade to Invert (U)] DOUBLE,
  [Downstream MH] TEXT(50),
  [Rim to Invert (D)] DOUBLE,
  [Rim to Grade (D)] DOUBLE,
  [Grade to Invert (D)] DOUBLE,
  [Sewer Use] TEXT(50) REFERENCES [Valid Sewer Uses](Value),
  [Direction of Survey] TEXT(50) REFERENCES [Valid Survey Directions](Value),
  [Flow Control] TEXT(50) REFERENCES [Valid Flow Controls](Value),
  [Height (Diameter)] DOUBLE,
  Width DOUBLE,
  Shape TEXT(50) REFERENCES [Valid Shapes](Value),
  Material TEXT(64) REFERENCES [Valid Materials](Value),
  [Lining Method] TEXT(50) REFERENCES [Valid Lining Methods](Value),
  [Pipe Joint Length] DOUBLE,
  [Total Length] DOUBLE,
  [Length Surveyed] DOUBLE,
  [Year Laid] INT,
  [Year Renewed] INT,
  [Media Label] TEXT(50),
  Purpose TEXT(64) REFERENCES [Valid Purposes](Value),
  [Pre-Cleaning] TEXT(50) REFERENCES [Valid Pre-Cleaning](Value),
  [Date Cleaned] DATETIME,
  Weather TEXT(50) REFERENCES [Valid Weather](Value),
  [Location Code] TEXT(64) REFERENCES [Valid Locations](Value),
  [Additional Info] TEXT(255),
  [Video Location] TEXT(255),
  [Structural Grade 1] INT, [Structural Grade 2] INT, [Structural Grade 3] INT,
  [Structural Grade 4] INT, [Structural Grade 5] INT,
  [Structural Rating] DOUBLE, [Structural Quick] TEXT(10), [Structural Index] DOUBLE,
  [O&M Grade 1] INT, [O&M Grade 2] INT, [O&M Grade 3] INT, [O&M Grade 4] INT, [O&M Grade 5] INT,
  [O&M Rating] DOUBLE, [O&M Quick] TEXT(10), [O&M Index] DOUBLE,
  [Overall Grade 1] INT, [Overall Grade 2] INT, [Overall Grade 3] INT, [Overall Grade 4] INT,
  [Overall Grade 5] INT,
  [Overall Rating] DOUBLE, [Overall Quick] TEXT(10), [Overall Index] DOUBLE);

CREATE TABLE Conditions (
  ConditionID INTEGER PRIMARY KEY,
  InspectionID INT REFERENCES Inspections(InspectionID),
  Distance DOUBLE,
  Counter DOUBLE,
  [VCR Time] TEXT(20),
  [PACP Code] TEXT(10) REFERENCES [Valid Codes](Code),
  Continuous TEXT(10),
  [Value 1st Dimension] DOUBLE,
  [Value 2nd Dimension] DOUBLE,
  [Value Percent] INT,
  Joint BIT DEFAULT 0,
  [Clock At/From] INT,
  [Clock To] INT,
  Remarks TEXT(255),
  [Image Reference] TEXT(255));
