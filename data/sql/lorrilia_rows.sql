-- Rows of the LorriLia template (after lists.sql and lorrilia.sql in the same session).
INSERT INTO Variables (VariableName, VariableValue) VALUES
 ('PACP','True'), ('MACP','True'), ('LACP','True'), ('WSA','False'),
 ('PACPMajorVersion','6'), ('MACPMajorVersion','6'), ('LACPMajorVersion','6'),
 ('DateField','Date'), ('TimeField','Time'), ('DateFormat','mm/dd/yyyy'), ('TimeFormat','hh:mm'),
 ('DateFormatNC','yyyyMMdd'), ('TimeFormatNC','HHmm'),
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

-- One row per field, as the programs read one a field: "Display;|CODE|;…" in list order, under the
-- widest inspection type of its values (a field's manhole-only values join its list for all).
INSERT INTO FieldValues (FieldName, FieldValue, Typed_Value, InspectionType)
SELECT FieldName, group_concat(Value || ';|' || Code || '|', ';'), 0, max(InspectionType)
FROM (SELECT * FROM _lists ORDER BY rowid) GROUP BY FieldName ORDER BY min(rowid);

INSERT INTO ConditionCategories (ConditionCategory, Used, Color, Print) VALUES
 ('Structural',1,-65536,1), ('Operation and Maintenance',1,-256,1),
 ('Construction Features',1,-16744448,1), ('Miscellaneous',1,-8355712,1);

INSERT INTO ConditionCodes (ConditionCode, Description, ConditionCategory, Structural, ModifierRequired,
  Color, Manhole, Connection, Print, InspectionType)
SELECT Code, Description, Category, Structural, 0, -16777216, Manhole, Connection, 1, 0 FROM _codes ORDER BY rowid;

-- The manhole report's header (ReportPrinter6.HeaderDraw(1)).
INSERT INTO Reports (ReportID, ReportName, InspectionType, EntryPointField, ExitPointField) VALUES
 (1,'Manhole',1,NULL,NULL), (2,'Mainline',2,'Upstream_MH','Downstream_MH'), (3,'Lateral',4,NULL,NULL);
INSERT INTO ReportHeaderRows (HeaderRow, ReportID, HeaderRowOrder, Y, SpaceBefore, SpaceAfter) VALUES
 (1,1,1,1,0,0.1), (2,1,2,999,0.05,0.1);
-- Y, CaptionX and spaces in inches (999: after the row above); widths are fractions of the row.
INSERT INTO ReportHeaderFields (HeaderRow, DataFieldOrder, Caption, CaptionX, CaptionWidth, CaptionFont,
  CaptionFontSize, CaptionFontBold, DataField, DataPosition, DataWidth, DataFont, DataFontSize) VALUES
 (1,1,'Manhole',0,0.15,'Arial',8,1,'Manhole_Number','Right',0.35,'Arial',8),
 (1,2,'Date',0,0.15,'Arial',8,1,'Date','Right',0.35,'Arial',8),
 (2,1,'Street',0,0.15,'Arial',8,1,'Street','Right',0.35,'Arial',8),
 (2,2,'City',0,0.15,'Arial',8,1,'City','Right',0.35,'Arial',8);
