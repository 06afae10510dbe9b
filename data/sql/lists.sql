-- Code lists shared by the scripts (read before them in one sqlite3 session): the PT template's
-- FieldValues pick lists, its ConditionCodes, and the exchange and logic files' Valid_* tables
-- are all made from these two temporary tables, so a value offered in one file is valid in the
-- others. Only the values the parts name (defaults, fall-backs, upgrade lists) and a few common
-- observation codes are listed.

-- Pick list values: field, NASSCO value, code, inspection type (bits: 1 manhole, 2 mainline,
-- 4 lateral, 16 manhole connection; 0 all), exchange validation table.
CREATE TEMP TABLE _lists (FieldName, Value, Code, InspectionType, ValidTable);
INSERT INTO _lists VALUES
 ('Material','Asbestos Cement','AC',6,'Valid_Materials'),
 ('Material','Brick','BR',6,'Valid_Materials'),
 ('Material','Cast Iron','CAS',6,'Valid_Materials'),
 ('Material','Concrete Pipe (non-reinforced)','CP',6,'Valid_Materials'),
 ('Material','Corrugated Metal Pipe','CMP',6,'Valid_Materials'),
 ('Material','Ductile Iron Pipe','DIP',6,'Valid_Materials'),
 ('Material','Polyvinyl Chloride','PVC',6,'Valid_Materials'),
 ('Material','Reinforced Concrete Pipe','RCP',6,'Valid_Materials'),
 ('Material','Vitrified Clay Pipe','VCP',6,'Valid_Materials'),
 ('Material','Not Known','XXX',6,'Valid_Materials'),
 ('Material','Other','ZZZ',6,'Valid_Materials'),
 ('Shape','Circular','C',22,'Valid_Shapes'),
 ('Shape','Egg Shaped','E',22,'Valid_Shapes'),
 ('Shape','Oval','O',22,'Valid_Shapes'),
 ('Shape','Rectangular','R',22,'Valid_Shapes'),
 ('Shape','Square','S',22,'Valid_Shapes'),
 ('Shape','Trapezoidal','T',22,'Valid_Shapes'),
 ('Shape','Other','Z',22,'Valid_Shapes'),
 ('Sewer_Use','Combined','CB',6,'Valid_Sewer_Uses'),
 ('Sewer_Use','Sanitary','SS',6,'Valid_Sewer_Uses'),
 ('Sewer_Use','Stormwater','SW',6,'Valid_Sewer_Uses'),
 ('Sewer_Use','Other','XX',6,'Valid_Sewer_Uses'),
 ('MH_Use','Combined','CB',1,'Valid_Sewer_Uses'),
 ('MH_Use','Sanitary','SS',1,'Valid_Sewer_Uses'),
 ('MH_Use','Stormwater','SW',1,'Valid_Sewer_Uses'),
 ('MH_Use','Other','XX',1,'Valid_Sewer_Uses'),
 ('Flow_Control','Bypassed','B',6,'Valid_Flow_Controls'),
 ('Flow_Control','Not Controlled','N',6,'Valid_Flow_Controls'),
 ('Flow_Control','Plugged','P',6,'Valid_Flow_Controls'),
 ('Flow_Control','Other','X',6,'Valid_Flow_Controls'),
 ('Lining_Method','Cured in Place','CIP',6,'Valid_Lining_Methods'),
 ('Lining_Method','Sliplining','SP',6,'Valid_Lining_Methods'),
 ('Lining_Method','Other','ZZ',6,'Valid_Lining_Methods'),
 ('Location_Code','Alley','A',7,'Valid_Locations'),
 ('Location_Code','Easement','E',7,'Valid_Locations'),
 ('Location_Code','Light Highway','L',7,'Valid_Locations'),
 ('Location_Code','Other','Z',7,'Valid_Locations'),
 ('Pre-Cleaning','Heavy Cleaning','H',7,'Valid_Pre-Cleaning'),
 ('Pre-Cleaning','Jetting','J',7,'Valid_Pre-Cleaning'),
 ('Pre-Cleaning','No Pre-Cleaning','N',7,'Valid_Pre-Cleaning'),
 ('Pre-Cleaning','Not Known','Z',7,'Valid_Pre-Cleaning'),
 ('Purpose','Maintenance related','A',7,'Valid_Purposes'),
 ('Purpose','Infiltration and Inflow investigation','B',7,'Valid_Purposes'),
 ('Purpose','Post rehabilitation survey','C',7,'Valid_Purposes'),
 ('Purpose','Pre rehabilitation survey','D',7,'Valid_Purposes'),
 ('Purpose','Pre acceptance - new sewers','E',7,'Valid_Purposes'),
 ('Purpose','Routine assessment','F',7,'Valid_Purposes'),
 ('Purpose','Capital Improvement Program Assessment','G',7,'Valid_Purposes'),
 ('Purpose','Resurvey for any reason','H',7,'Valid_Purposes'),
 ('Purpose','Sewer System Evaluation Survey','I',7,'Valid_Purposes'),
 ('Purpose','Not Known','Z',7,'Valid_Purposes'),
 ('Direction_of_Survey','Upstream','U',6,'Valid_Survey_Directions'),
 ('Direction_of_Survey','Downstream','D',6,'Valid_Survey_Directions'),
 ('Weather','Dry','1',7,'Valid_Weather'),
 ('Weather','Heavy Rain','2',7,'Valid_Weather'),
 ('Weather','Light Rain','3',7,'Valid_Weather'),
 ('Weather','Snow','4',7,'Valid_Weather'),
 ('Weather','Dry Weather/Wet Ground','5',7,'Valid_Weather'),
 ('Start_Manhole','Upstream','U',4,NULL),
 ('Start_Manhole','Downstream','D',4,NULL),
 ('GPS_Accuracy','Nearest centimeter','L',7,'Valid_MH_AccuracyOfGPS'),
 ('GPS_Accuracy','Nearest meter','M',7,'Valid_MH_AccuracyOfGPS'),
 ('GPS_Accuracy','Nearest 10 meters','N',7,'Valid_MH_AccuracyOfGPS'),
 ('Access_Type','Manhole','M',1,'Valid_MH_Access_Points'),
 ('Access_Type','Cleanout','CO',1,'Valid_MH_Access_Points'),
 ('Access_Type','Other','Z',1,'Valid_MH_Access_Points'),
 ('InspectionLevel','Level 1','',1,NULL),
 ('InspectionLevel','Level 2','',1,NULL),
 ('Inspection_Status','Buried or Marked','',1,'Valid_MH_Inspection_Status'),
 ('Inspection_Status','Descent Inspection','',1,'Valid_MH_Inspection_Status'),
 ('Inspection_Status','Traffic','',1,'Valid_MH_Inspection_Status'),
 ('Inspection_Status','No Access','',1,'Valid_MH_Inspection_Status'),
 ('Inspection_Status','Not Found','',1,'Valid_MH_Inspection_Status'),
 ('Inspection_Status','Not Opened','',1,'Valid_MH_Inspection_Status'),
 ('Inspection_Status','Remote Inspection','',1,'Valid_MH_Inspection_Status'),
 ('Inspection_Status','Surcharged/Debris','',1,'Valid_MH_Inspection_Status'),
 ('Inspection_Status','Surface Inspection','',1,'Valid_MH_Inspection_Status'),
 ('Evidence_Surcharge','Yes','Y',1,'Valid_CI_EOS'),
 ('Evidence_Surcharge','No','N',1,'Valid_CI_EOS'),
 ('Evidence_Surcharge','Not known','Z',1,'Valid_CI_EOS'),
 ('Channel_Installed','Yes','Y',1,'Valid_CI_EOS'),
 ('Channel_Installed','No','N',1,'Valid_CI_EOS'),
 ('Channel_Installed','Not Known','Z',1,'Valid_CI_EOS'),
 ('Bench_Present','Yes','Y',1,'Valid_MH_Bench_Present'),
 ('Bench_Present','No','N',1,'Valid_MH_Bench_Present'),
 ('Bench_Present','Not Known','Z',1,'Valid_MH_Bench_Present'),
 ('Potential_for_Runoff','Heavy','H',1,'Valid_MH_Potential_Runoff'),
 ('Potential_for_Runoff','Moderate','M',1,'Valid_MH_Potential_Runoff'),
 ('Potential_for_Runoff','Low','L',1,'Valid_MH_Potential_Runoff'),
 ('Potential_for_Runoff','None','N',1,'Valid_MH_Potential_Runoff'),
 ('Adjustment_Ring_Type','Adjustable','',1,'Valid_MH_Adjustment_Ring_Types'),
 ('Adjustment_Ring_Type','Solid','',1,'Valid_MH_Adjustment_Ring_Types'),
 ('Adjustment_Ring_Type','None','',1,'Valid_MH_Adjustment_Ring_Types'),
 ('Cover_Shape','Circular','C',1,NULL),
 ('Cover_Shape','Oval','O',1,NULL),
 ('Cover_Shape','Rectangular','R',1,NULL),
 ('Cover_Shape','Square','S',1,NULL),
 ('Cover_Shape','Other','Z',1,NULL),
 ('Cover_Frame_Fit','Oversized','',1,'Valid_MH_Cover_Frame_Fit'),
 ('Cover_Frame_Fit','Good','',1,'Valid_MH_Cover_Frame_Fit'),
 ('Cover_Frame_Fit','Undersized','',1,'Valid_MH_Cover_Frame_Fit'),
 ('Cover_Frame_Fit','Rocks/Wobbles','',1,'Valid_MH_Cover_Frame_Fit'),
 ('Cover_Insert_Type','Plastic','',1,'Valid_MH_Cover_Insert_Types'),
 ('Cover_Insert_Type','Metal','',1,'Valid_MH_Cover_Insert_Types'),
 ('Cover_Insert_Type','Other','',1,'Valid_MH_Cover_Insert_Types'),
 ('Hole_Diameter','<= 1/2 inch (13mm)','',1,'Valid_MH_Cover_Hole_Diameter'),
 ('Hole_Diameter','> 1/2 inch (13mm) <= 1 inch (25mm)','',1,'Valid_MH_Cover_Hole_Diameter'),
 ('Hole_Diameter','> 1 inch (25mm) <= 1 1/2 inch (38mm)','',1,'Valid_MH_Cover_Hole_Diameter'),
 ('Hole_Diameter','> 1 1/2 inch (38mm) <= 2 inch(50mm)','',1,'Valid_MH_Cover_Hole_Diameter'),
 ('Hole_Diameter','> 2 inch (50mm)','',1,'Valid_MH_Cover_Hole_Diameter'),
 ('Cone_Type','Flattop','',1,'Valid_MH_Cone_Types'),
 ('Cone_Type','Conical centered','',1,'Valid_MH_Cone_Types'),
 ('Cone_Type','Conical off centered','',1,'Valid_MH_Cone_Types'),
 ('Channel_Exposure','Fully Opened','',1,'Valid_MH_Channel_Exposures'),
 ('Channel_Exposure','Partially Opened','',1,'Valid_MH_Channel_Exposures'),
 ('Channel_Exposure','Closed','',1,'Valid_MH_Channel_Exposures'),
 ('Channel_Type','Pipe','',1,'Valid_MH_Channel_Types'),
 ('Channel_Type','Formed','',1,'Valid_MH_Channel_Types'),
 ('Channel_Type','Precast','',1,'Valid_MH_Channel_Types'),
 ('Channel_Type','Insert','',1,'Valid_MH_Channel_Types'),
 ('Step_Material','Brick','B',1,'Valid_MH_Step_Materials'),
 ('Step_Material','Metal','M',1,'Valid_MH_Step_Materials'),
 ('Step_Material','Other','Z',1,'Valid_MH_Step_Materials'),
 ('Step_Material','Plastic','P',1,'Valid_MH_Step_Materials'),
 ('Seal_Condition','Defective','D',16,'Valid_MH_Pipe_Seal_Conditions'),
 ('Seal_Condition','Sound','S',16,'Valid_MH_Pipe_Seal_Conditions'),
 ('Pipe_Condition','Defective','D',16,NULL),
 ('Pipe_Condition','Sound','S',16,NULL),
 ('Direction','Upstream','U',16,'Valid_MH_Pipe_Direction'),
 ('Direction','Downstream','D',16,'Valid_MH_Pipe_Direction'),
 ('Special_Condition','None','',16,'Valid_MH_Pipe_Special_Conditions'),
 ('Special_Condition','Other','Z',16,'Valid_MH_Pipe_Special_Conditions');
-- Manhole component materials (one list, several fields), and cover/frame/ring materials.
INSERT INTO _lists SELECT f.n, m.v, m.c, 1, 'Valid_CNWABECH_Materials' FROM
 (SELECT 'Bench_Material' n UNION ALL SELECT 'Channel_Material' UNION ALL SELECT 'Chimney_Material1'
  UNION ALL SELECT 'Chimney_Material2' UNION ALL SELECT 'Cone_Material' UNION ALL SELECT 'Wall_Material') f,
 (SELECT 'Asbestos Cement' v,'AC' c UNION ALL SELECT 'Brick','BR' UNION ALL SELECT 'Corrugated Metal','CM'
  UNION ALL SELECT 'Concrete (non-reinforced)','CN' UNION ALL SELECT 'Concrete (reinforced)','CR'
  UNION ALL SELECT 'Clay Tile','CT' UNION ALL SELECT 'Fiberglass Reinforced','FR' UNION ALL SELECT 'Polyethylene','PE'
  UNION ALL SELECT 'Polypropylene','PP' UNION ALL SELECT 'Plastic/Steel Composite','PSC'
  UNION ALL SELECT 'Polyvinyl Chloride','PVC' UNION ALL SELECT 'Vitrified Clay','VC'
  UNION ALL SELECT 'Not Known','XXX' UNION ALL SELECT 'Other','ZZZ') m;
INSERT INTO _lists SELECT f.n, m.v, m.c, 1, 'Valid_CVARFR_Materials' FROM
 (SELECT 'Cover_Material' n UNION ALL SELECT 'Frame_Material' UNION ALL SELECT 'Adjustment_Ring_Material') f,
 (SELECT 'Cast Iron' v,'CAS' c UNION ALL SELECT 'Concrete (non-reinforced)','CN' UNION ALL SELECT 'Concrete (reinforced)','CR'
  UNION ALL SELECT 'Ductile Iron','DI' UNION ALL SELECT 'Fiberglass Reinforced','FR' UNION ALL SELECT 'Polyethylene','PE'
  UNION ALL SELECT 'Plastic/Steel Composite','PSC' UNION ALL SELECT 'Polyvinyl Chloride','PVC' UNION ALL SELECT 'Steel','S'
  UNION ALL SELECT 'Not Known','XXX' UNION ALL SELECT 'Other','ZZZ') m;

-- Inflow/infiltration (two fields) and linings (seven fields), as the MACP header offers them.
INSERT INTO _lists SELECT f.n, m.v, '', 1, 'Valid_MH_Inflow_Infiltration' FROM
 (SELECT 'Frame_Seal_Inflow' n UNION ALL SELECT 'Chimney_InI') f,
 (SELECT 'None' v UNION ALL SELECT 'Infil Stained' UNION ALL SELECT 'Infil Weeper' UNION ALL SELECT 'Infil Dripper'
  UNION ALL SELECT 'Infil Runner' UNION ALL SELECT 'Infil Gusher') m;
INSERT INTO _lists SELECT f.n, m.v, '', 1, 'Valid_MH_Linings' FROM
 (SELECT 'Bench_Lining' n UNION ALL SELECT 'Wall_Lining_Interior' UNION ALL SELECT 'Wall_Lining_Exterior'
  UNION ALL SELECT 'Chimney_Lining_Interior' UNION ALL SELECT 'Chimney_Lining_Exterior'
  UNION ALL SELECT 'Cone_Lining_Interior' UNION ALL SELECT 'Cone_Lining_Exterior') f,
 (SELECT 'None - No Coating' v UNION ALL SELECT 'Cementitious' UNION ALL SELECT 'Epoxy' UNION ALL SELECT 'Polymer'
  UNION ALL SELECT 'Plastic' UNION ALL SELECT 'Rubber' UNION ALL SELECT 'Cured in Place' UNION ALL SELECT 'Fiberglass'
  UNION ALL SELECT 'Bitumastic' UNION ALL SELECT 'Other') m;

-- Observation codes: code, description, category, structural, manhole, connection, continuous
-- allowed, joint allowed, value 1, value 2, percent, clock at, clock to.
CREATE TEMP TABLE _codes (Code, Description, Category, Structural, Manhole, Connection,
  Cont, Jnt, V1, V2, Pct, CAt, CTo);
INSERT INTO _codes VALUES
 ('AMH','Manhole','Miscellaneous',0,0,0, 0,0,0,0,0,0,0),
 ('MGO','General Observation','Miscellaneous',0,1,1, 1,0,0,0,0,0,0),
 ('MSA','Survey Abandoned','Miscellaneous',0,0,0, 0,0,0,0,0,0,0),
 ('MWL','Water Level','Miscellaneous',0,0,0, 0,0,0,0,1,0,0),
 ('MWLS','Water Level Sag','Miscellaneous',0,0,0, 1,0,0,0,1,0,0),
 ('MCU','Camera Underwater','Miscellaneous',0,0,0, 1,0,0,0,0,0,0),
 ('CL','Crack Longitudinal','Structural',1,1,1, 1,1,0,0,0,1,0),
 ('CC','Crack Circumferential','Structural',1,1,1, 1,1,0,0,0,1,1),
 ('CM','Crack Multiple','Structural',1,1,1, 1,1,0,0,0,1,1),
 ('FL','Fracture Longitudinal','Structural',1,1,1, 1,1,0,0,0,1,0),
 ('FC','Fracture Circumferential','Structural',1,1,1, 1,1,0,0,0,1,1),
 ('FM','Fracture Multiple','Structural',1,1,1, 1,1,0,0,0,1,1),
 ('B','Broken','Structural',1,1,1, 1,1,0,0,0,1,1),
 ('H','Hole','Structural',1,1,1, 1,1,0,0,0,1,1),
 ('D','Deformed','Structural',1,0,1, 1,1,0,0,1,0,0),
 ('X','Collapse','Structural',1,1,1, 0,1,0,0,1,0,0),
 ('JOM','Joint Offset Medium','Structural',1,0,1, 0,1,0,0,0,0,0),
 ('JSM','Joint Separated Medium','Structural',1,0,1, 0,1,0,0,0,0,0),
 ('DAE','Deposits Attached Encrustation','Operation and Maintenance',0,1,1, 1,1,0,0,1,1,1),
 ('DAGS','Deposits Attached Grease','Operation and Maintenance',0,1,1, 1,1,0,0,1,1,1),
 ('DSF','Deposits Settled Fine','Operation and Maintenance',0,1,1, 1,1,0,0,1,1,1),
 ('DSGV','Deposits Settled Gravel','Operation and Maintenance',0,1,1, 1,1,0,0,1,1,1),
 ('RFJ','Roots Fine Joint','Operation and Maintenance',0,1,1, 1,1,0,0,0,1,1),
 ('RBJ','Roots Ball Joint','Operation and Maintenance',0,1,1, 1,1,0,0,1,1,1),
 ('IW','Infiltration Weeper','Operation and Maintenance',0,1,1, 1,1,0,0,0,1,0),
 ('ID','Infiltration Dripper','Operation and Maintenance',0,1,1, 1,1,0,0,0,1,0),
 ('IR','Infiltration Runner','Operation and Maintenance',0,1,1, 1,1,0,0,0,1,0),
 ('TF','Tap Factory','Construction Features',0,0,0, 0,0,1,0,0,1,0),
 ('TFA','Tap Factory Active','Construction Features',0,0,0, 0,0,1,0,0,1,0),
 ('TB','Tap Break-in','Construction Features',0,0,0, 0,0,1,0,0,1,0),
 ('TS','Tap Saddle','Construction Features',0,0,0, 0,0,1,0,0,1,0);
