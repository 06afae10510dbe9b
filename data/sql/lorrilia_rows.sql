-- Rows of the LorriLia template (after lists.sql and lorrilia.sql in the same session).
INSERT INTO Variables (VariableName, VariableValue) VALUES
 ('PACP','True'), ('MACP','True'), ('LACP','True'), ('WSA','False'),
 ('PACPMajorVersion','6'), ('MACPMajorVersion','6'), ('LACPMajorVersion','6'),
 ('PTStandardVersion','6'),
 ('DateField','Date'), ('TimeField','Time'), ('DateFormat','mm/dd/yyyy'), ('TimeFormat','hh:mm'),
 ('DateFormatNC','yyyymmdd'), ('TimeFormatNC','hhmm'),
 ('ManholeDateField','Date'), ('ManholeTimeField','Time'),
 ('ManholeDateFormat','mm/dd/yyyy'), ('ManholeTimeFormat','hh:mm'),
 ('LateralDateField','Date'), ('LateralTimeField','Time'),
 ('LateralDateFormat','mm/dd/yyyy'), ('LateralTimeFormat','hh:mm'),
 ('USPointField','Upstream_MH'), ('DSPointField','Downstream_MH'),
 ('EntryPointField','Upstream_MH'), ('ExitPointField','Downstream_MH'),
 ('CameraDirectionField','Direction_of_Survey'),
 ('MHRuns_Position','Clock_Position'), ('MHRuns_Outgoing','Outgoing'),
 ('MPEG Filter','{Upstream_MH}_{Downstream_MH}_{Date}'),
 ('Attachment Filter','{Upstream_MH}_{Downstream_MH}_{Date}'),
 ('PDF Filter','{Upstream_MH}_{Downstream_MH}_{Date}'),
 ('MH MPEG Filter','{Manhole_Number}_{Date}'),
 ('MH Attachment Filter','{Manhole_Number}_{Date}'),
 ('MH PDF Filter','{Manhole_Number}_{Date}'),
 ('Lateral MPEG Filter','{Lateral_Segment_Reference}_{Date}'),
 ('Lateral Attachment Filter','{Lateral_Segment_Reference}_{Date}'),
 ('Lateral PDF Filter','{Lateral_Segment_Reference}_{Date}'),
 ('DuplicateKeyMainFields','Upstream_MH;Downstream_MH;Date'),
 ('DuplicateKeyMHField','Manhole_Number;Date'),
 ('DuplicateKeyLateralFields','Lateral_Segment_Reference;Date');

-- One row per field and inspection type: "Display;|CODE|;…" in list order.
INSERT INTO FieldValues (FieldName, FieldValue, Typed_Value, InspectionType)
SELECT FieldName, group_concat(Value || ';|' || Code || '|', ';'), 0, InspectionType
FROM (SELECT * FROM _lists ORDER BY rowid) GROUP BY FieldName, InspectionType ORDER BY min(rowid);

INSERT INTO ConditionCategories (ConditionCategory, Used, Color, Print) VALUES
 ('Structural',1,255,1), ('Operation and Maintenance',1,65535,1),
 ('Construction Features',1,32768,1), ('Miscellaneous',1,8421504,1);

INSERT INTO ConditionCodes (ConditionCode, Description, ConditionCategory, Structural, ModifierRequired,
  Color, Manhole, Connection, Print, InspectionType)
SELECT Code, Description, Category, Structural, 0, 0, Manhole, Connection, 1, 0 FROM _codes ORDER BY rowid;

-- The manhole report's header (ReportPrinter6.HeaderDraw(1)).
INSERT INTO Reports (ReportID, ReportName, InspectionType, EntryPointField, ExitPointField) VALUES
 (1,'Manhole',1,NULL,NULL), (2,'Mainline',2,'Upstream_MH','Downstream_MH'), (3,'Lateral',4,NULL,NULL);
INSERT INTO ReportHeaderRows (HeaderRow, ReportID, HeaderRowOrder, Y, SpaceBefore, SpaceAfter) VALUES
 (1,1,1,0,0,2), (2,1,2,999,0,2);
INSERT INTO ReportHeaderFields (HeaderRow, DataFieldOrder, Caption, CaptionX, CaptionWidth, CaptionFont,
  CaptionFontSize, CaptionFontBold, DataField, DataPosition, DataWidth, DataFont, DataFontSize) VALUES
 (1,1,'Manhole',0,60,'Arial',8,1,'Manhole_Number',0,120,'Arial',8),
 (1,2,'Date',200,40,'Arial',8,1,'Date',0,100,'Arial',8),
 (2,1,'Street',0,60,'Arial',8,1,'Street',0,120,'Arial',8),
 (2,2,'City',200,40,'Arial',8,1,'City',0,100,'Arial',8);
