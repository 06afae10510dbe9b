-- The logic file (PACPLogicv603.src) part that MACPHeader reads: the Valid_MinMax rules that clamp and
-- round its measurement fields (ImperialFlag 1 imperial, 2 metric, 3 both).
CREATE TABLE Valid_MinMax (FieldName TEXT(64), TableName TEXT(64), ImperialFlag LONG, MinVal DOUBLE, MaxVal DOUBLE, NearestEighth YESNO, Decimals LONG);
INSERT INTO Valid_MinMax VALUES ('Rim_to_Invert', 'MH_Inspections', 1, 0, 100, False, 1);
INSERT INTO Valid_MinMax VALUES ('Rim_to_Invert', 'MH_Inspections', 2, 0, 30, False, 2);
INSERT INTO Valid_MinMax VALUES ('Cover_Size', 'All', 3, 12, 60, True, 3);
INSERT INTO Valid_MinMax VALUES ('Hole_Number', 'MH_Inspections', 3, 0, 20, False, 0);
