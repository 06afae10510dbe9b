' Builds the example's data file by copying a template database and inserting rows through one
' parameterised Insert helper, then writes the snapshot JPEGs. Some snapshots carry a hand-built
' EXIF segment holding a caption and an observation id. MainlineGUID, LateralGUID and
' HeaderReportID tie rows across tables together and are reused by the readers and the report
' code. ObservationTable and InspectionRow open the file read-only and read back the mainline
' inspection. They return nothing useful until MakeDataFile has filled the file.
Imports System.Data.SQLite
Imports System.Drawing.Imaging

''' <summary>
''' Makes the inspections the reports print: a LorriLia data file copied from the NASSCOv6.src
''' template with one manhole inspection (pipes, observations, snapshots), one mainline inspection
''' (observations, an inline lateral, inclinometer data, snapshots with EXIF captions) and a
''' manhole report header in ReportHeaderRows/ReportHeaderFields.
''' </summary>
Public Module SampleData

    ''' <summary>
    ''' The LORRILIA_TEMPLATE environment variable, when set, overrides this path.
    ''' </summary>
    Public Const TemplatePath As String = "/usr/local/share/CommonFiles/VelviRix/NASSCOv6.src"
    ''' <summary>
    ''' The Insert calls below bind these Guid values directly as parameters, and the readers query
    ''' with the same Guid type.
    ''' </summary>
    Public ReadOnly MainlineGUID As New Guid("6f1c2a9e-3b7d-4e51-9a0c-2d4e6f8a1b3c")
    Public ReadOnly LateralGUID As New Guid("0b9d8c7e-6a5f-4e3d-8c2b-1a0f9e8d7c6b")
    Public Const HeaderReportID As Integer = 10

    ''' <summary>Copies the template to folder/Inspections.ptd and fills it; returns its path.</summary>
    Public Function MakeDataFile(ByVal folder As String, ByVal imperial As Boolean) As String
        Directory.CreateDirectory(folder)
        Dim db As String = Path.Combine(folder, "Inspections.ptd")
        ' If() with two arguments uses the environment variable unless it is Nothing. The copy
        ' overwrites, so rerunning starts from a fresh template.
        File.Copy(If(Environment.GetEnvironmentVariable("LORRILIA_TEMPLATE"), TemplatePath), db, True)
        ' All inserts share one open connection, which is closed when the Using block ends, before
        ' any snapshots are written.
        Using con As New SQLiteConnection("Data Source=" & db)
            con.Open()
            ' One manhole inspection with MHID 1, the id the example passes as InspectionID.
            ' IsImperial records the unit system chosen by the caller.
            Insert(con, "Manholes", New Dictionary(Of String, Object) From {
                {"MHID", 1}, {"Manhole_Number", "MH-101"}, {"Surveyed_By", "J. Doe"}, {"Certificate_Number", "U-123-4567"},
                {"Owner", "City of Springfield"}, {"Customer", "Public Works"}, {"Drainage_Area", "North"},
                {"WorkOrder", "WO-77"}, {"Project", "Sewer Rehab 2024"}, {"PO_Number", "PO-5521"}, {"Media_Label", "DISC-1"},
                {"Date", New DateTime(2024, 5, 14)}, {"Time", New DateTime(1899, 12, 30, 9, 45, 0)},
                {"Street", "Main Street"}, {"City", "Springfield"}, {"Location_Details", "In front of no. 42"},
                {"Location_Code", "Light highway"}, {"Purpose", "Routine Assessment"}, {"InspectionLevel", "Level 1"},
                {"Inspection_Status", "Complete"}, {"Category", "Sanitary"}, {"MH_Use", "Sanitary"}, {"Access_Type", "Manhole"},
                {"Year_Built", 1962}, {"Year_Renewed", 1999}, {"Potential_for_Runoff", "Low"},
                {"Rim_to_Invert", 8.5}, {"Rim_to_Grade", 0.5}, {"Grade_to_Invert", 8.0},
                {"Northing", "39.7817"}, {"Easting", "-89.6501"}, {"Elevation", "182.4"},
                {"Coordinate_System", "WGS84"}, {"GPS_Accuracy", "Sub-meter"},
                {"Cover_Shape", "Circular"}, {"Cover_Size", 24}, {"Cover_Material", "Cast Iron"}, {"Cover_Bearing_Surface_Dia", 26},
                {"Cover_Type_Solid", True}, {"Cover_Type_Vented", True}, {"Cover_Condition_Cracked", True}, {"Cover_Condition_Corroded", True},
                {"Insert_Condition_Sound", True}, {"Adjustment_Ring_Type", "Concrete"}, {"Adjustment_Ring_Material", "Concrete"},
                {"Adjustment_Ring_Height", 4}, {"Ring_Condition_Sound", True},
                {"Frame_Material", "Cast Iron"}, {"Frame_Bearing_Surface_Width", 2}, {"Frame_Bearing_Surface_Depth", 1},
                {"Frame_Clear_Open_Diam", 22}, {"Frame_Offset_Distance", 0}, {"Frame_Depth", 6}, {"Frame_Seal_Inflow", "None"},
                {"Frame_Condition_Cracked", True}, {"Frame_Condition_Broken", True}, {"Seal_Condition_Loose", True},
                {"Chimney_Material1", "Brick"}, {"Chimney_Material2", "Concrete"}, {"Chimney_InI", "Weeper"},
                {"Chimney_Lining_Interior", "None"}, {"Chimney_Lining_Exterior", "None"}, {"Chimney_Depth", 1.5}, {"Chimney_Clear_Opening", 24},
                {"Cone_Type", "Eccentric"}, {"Cone_Material", "Precast"}, {"Cone_Lining_Interior", "None"}, {"Cone_Lining_Exterior", "None"}, {"Cone_Depth", 2},
                {"Wall_Material", "Precast"}, {"Wall_Lining_Interior", "Epoxy"}, {"Wall_Lining_Exterior", "None"},
                {"Wall_Diam", 48}, {"Wall_Depth", 5}, {"Bench_Present", "Yes"}, {"Bench_Material", "Concrete"}, {"Bench_Lining", "None"},
                {"Channel_Installed", "True"}, {"Channel_Material", "Concrete"}, {"Channel_Type", "Full"}, {"Channel_Exposure", "Fully"},
                {"Step_Number", 8}, {"Step_Material", "Aluminum"}, {"Surface_Type_Asphalt", True}, {"Surface_Type_ConcreteCollar", True},
                {"AdditionalComponentInfo", "Drop connection at 3 o'clock"}, {"Additional_Info", "Heavy traffic; cones needed."},
                {"IsImperial", imperial}, {"Video_File", Path.Combine("MH-101", "MH-101.mpg")}})
            ' Positional rows whose columns are mapped by index below. DBNull fills Diam_2 for
            ' circular pipes and becomes NULL in the table.
            Dim pipes = New Object()() {
                New Object() {1, 6, 8.4, True, "Vitrified Clay Pipe", "Circular", 8, DBNull.Value, "Sound", "None"},
                New Object() {2, 12, 8.1, False, "Polyvinyl Chloride", "Circular", 8, DBNull.Value, "Cracked", "Drop"},
                New Object() {3, 3, 7.9, False, "Reinforced Concrete Pipe", "Oval", 12, 18, "Sound", "None"}}
            For Each p In pipes
                Insert(con, "MHRuns", New Dictionary(Of String, Object) From {{"MHID", 1}, {"Pipe_Number", p(0)}, {"Clock_Position", p(1)},
                    {"Rim_To_Invert", p(2)}, {"Outgoing", p(3)}, {"Material", p(4)}, {"Shape", p(5)}, {"Diam_1", p(6)}, {"Diam_2", p(7)},
                    {"Seal_Condition", p(8)}, {"Special_Condition", p(9)}})
            Next
            ' Columns: footage, component, condition code, percentage, clock from, clock to and
            ' comment; DBNull leaves a column NULL.
            Dim details = New Object()() {
                New Object() {0.5, "CMI", "DSV", DBNull.Value, 1, DBNull.Value, "Sound chimney"},
                New Object() {3.2, "WI", "ISSR", 12, 3, 5, "Roots at joint"},
                New Object() {7.9, "B", "DAE", DBNull.Value, 6, DBNull.Value, "Bench eroded"}}
            For Each d In details
                Insert(con, "Details", New Dictionary(Of String, Object) From {{"MHID", 1}, {"Footage", d(0)}, {"Component", d(1)},
                    {"ConditionCode", d(2)}, {"Percentage", d(3)}, {"Position_From", d(4)}, {"Position_To", d(5)}, {"Comment", d(6)}})
            Next

            ' The mainline inspection (distances in millimetres) with an inline lateral.
            Insert(con, "Inspections", New Dictionary(Of String, Object) From {{"InspectionGUID", MainlineGUID},
                {"Surveyed_By", "J. Doe"}, {"Certificate_Number", "U-123-4567"}, {"Owner", "City of Springfield"},
                {"Customer", "Public Works"}, {"Drainage_Area", "North"}, {"Pipe_Segment_Reference", "SEG-9"},
                {"Date", New DateTime(2024, 5, 14)}, {"Time", New DateTime(1899, 12, 30, 10, 30, 0)},
                {"Street", "Main Street"}, {"City", "Springfield"}, {"Upstream_MH", "MH-101"}, {"Downstream_MH", "MH-102"},
                {"Direction_of_Survey", "Downstream"}, {"Shape", "Circular"}, {"Material", "Vitrified Clay Pipe"},
                {"Total_Length", 30480}, {"Length_Surveyed", 30480}, {"Distance", 0}, {"Measured_From", "MH-101"}, {"Purpose", "Routine Assessment"},
                {"WorkOrder", "WO-77"}, {"Project", "Sewer Rehab 2024"}, {"IsImperial", imperial}, {"VideoPath", "SEG-9.mpg"}})
            ' The lateral's Distance of 12192 matches the distance of the mainline's TF
            ' observation below.
            Insert(con, "LateralInspections", New Dictionary(Of String, Object) From {{"LateralInspectionGUID", LateralGUID},
                {"InspectionGUID", MainlineGUID}, {"Lateral_Segment_Reference", "LAT-42"}, {"Date", New DateTime(2024, 5, 14)},
                {"Street", "Main Street"}, {"Upstream_MH", "LAT-42"}, {"Downstream_MH", "SEG-9"}, {"Direction_of_Survey", "Downstream"},
                {"Total_Length", 6096}, {"Length_Surveyed", 6096}, {"Distance", 12192}})
            ' Mainline rows set InspectionGUID and leave the lateral id NULL, while lateral rows
            ' do the opposite. As a result, ObservationTable for MainlineGUID returns only the
            ' first five rows.
            Dim obs = New Object()() {
                New Object() {"11111111-0000-0000-0000-000000000001", MainlineGUID, DBNull.Value, "AMH", 0, DBNull.Value, "Start manhole"},
                New Object() {"11111111-0000-0000-0000-000000000002", MainlineGUID, DBNull.Value, "CL", 4572, 12, "Longitudinal crack"},
                New Object() {"11111111-0000-0000-0000-000000000003", MainlineGUID, DBNull.Value, "TF", 12192, 2, "Lateral to no. 42"},
                New Object() {"11111111-0000-0000-0000-000000000004", MainlineGUID, DBNull.Value, "RFJ", 21336, 3, "Fine roots"},
                New Object() {"11111111-0000-0000-0000-000000000005", MainlineGUID, DBNull.Value, "AMH", 30480, DBNull.Value, "End manhole"},
                New Object() {"22222222-0000-0000-0000-000000000001", DBNull.Value, LateralGUID, "AMH", 0, DBNull.Value, "Start at mainline"},
                New Object() {"22222222-0000-0000-0000-000000000002", DBNull.Value, LateralGUID, "DAE", 3048, 6, "Deposits"}}
            For Each o In obs
                Insert(con, "Observations", New Dictionary(Of String, Object) From {{"ObservationGUID", New Guid(CStr(o(0)))},
                    {"InspectionGUID", o(1)}, {"LateralInspectionGUID", o(2)}, {"ConditionCode", o(3)}, {"Distance", o(4)},
                    {"Position_From", o(5)}, {"Measured_From_Up", True}, {"Comment", o(6)}})
            Next
            ' Eleven rows, from distance 0 to 27430 in steps of 2743, with IncData falling by 0.05
            ' from 0.8. Invariant formatting keeps a dot as the decimal separator whatever the
            ' locale.
            For i As Integer = 0 To 10
                Insert(con, "AdditionalData", New Dictionary(Of String, Object) From {{"InspectionGUID", MainlineGUID},
                    {"Distance", i * 2743}, {"IncData", (0.8 - i * 0.05).ToString(Globalization.CultureInfo.InvariantCulture)}})
            Next

            ' Report 10: two header rows for manholes, Y in inches, widths as fractions of the row.
            Insert(con, "Reports", New Dictionary(Of String, Object) From {{"ReportID", HeaderReportID}, {"ReportName", "Example header"}, {"InspectionType", 1}})
            ' HeaderRowOrder sets the drawing order of the two rows of report 10.
            Insert(con, "ReportHeaderRows", New Dictionary(Of String, Object) From {{"HeaderRow", 100}, {"ReportID", HeaderReportID}, {"HeaderRowOrder", 1}, {"Y", 1.0}, {"SpaceBefore", 0}, {"SpaceAfter", 0.1}})
            Insert(con, "ReportHeaderRows", New Dictionary(Of String, Object) From {{"HeaderRow", 101}, {"ReportID", HeaderReportID}, {"HeaderRowOrder", 2}, {"Y", 999}, {"SpaceBefore", 0.05}, {"SpaceAfter", 0.1}})
            ' Columns: row, field order, caption, caption X, caption width, data field, data
            ' position, data width and horizontal data alignment. In row 100 the widths sum to
            ' 0.12+0.2+0.1+0.2+0.25+0.13 = 1.0.
            Dim fields = New Object()() {
                New Object() {100, 1, "Manhole:", 0, 0.12, "Manhole_Number", "Right", 0.2, 0},
                New Object() {100, 2, "Date:", 0, 0.1, "Date", "Right", 0.2, 2},
                New Object() {100, 3, "Total depth of defects:", 0, 0.25, "{Total}Footage", "Right", 0.13, 1},
                New Object() {101, 1, "Street", 0, 0.3, "Street", "Below", 0.3, 0},
                New Object() {101, 2, "City", 0, 0.3, "City", "Below", 0.3, 0},
                New Object() {101, 3, "Purpose", 0, 0.3, "Purpose", "Below", 0.3, 0}}
            For Each f In fields
                Insert(con, "ReportHeaderFields", New Dictionary(Of String, Object) From {{"HeaderRow", f(0)}, {"DataFieldOrder", f(1)},
                    {"Caption", f(2)}, {"CaptionX", f(3)}, {"CaptionWidth", f(4)}, {"CaptionAlignmentH", 1}, {"CaptionAlignmentV", 0},
                    {"CaptionFont", "Arial"}, {"CaptionFontSize", 9}, {"CaptionFontBold", True}, {"CaptionFontColor", &H8B0000},
                    {"DataField", f(5)}, {"DataPosition", f(6)}, {"DataWidth", f(7)}, {"DataAlignmentH", f(8)}, {"DataAlignmentV", 0},
                    {"DataFont", "Arial"}, {"DataFontSize", 9}, {"DataFontColor", 0}})
            Next
        End Using

        ' Snapshots: the manhole's beside its video, the mainline's beside the data file (captions in
        ' EXIF, keyed by observation), the lateral's in its naming-convention folder.
        Dim mhFolder As String = Path.Combine(folder, "MH-101")
        Directory.CreateDirectory(mhFolder)
        ' Manhole snapshots carry no EXIF; their names give the footage, matching the 0.5 and 3.2
        ' details above.
        Snapshot(Path.Combine(mhFolder, "Chimney at 0.5 ft.jpg"), Color.SteelBlue, Nothing, Nothing)
        Snapshot(Path.Combine(mhFolder, "Roots at 3.2 ft.jpg"), Color.OliveDrab, Nothing, Nothing)
        ' Mainline snapshot names join a caption and an observation GUID with "@", and the same
        ' GUID goes into ImageUniqueID.
        Snapshot(Path.Combine(folder, "Crack@11111111-0000-0000-0000-000000000002.jpg"), Color.SaddleBrown, "Crack", "11111111-0000-0000-0000-000000000002")
        Snapshot(Path.Combine(folder, "Roots@11111111-0000-0000-0000-000000000004.jpg"), Color.DarkOliveGreen, "Roots", "11111111-0000-0000-0000-000000000004")
        ' The lateral's folder name starts with its segment reference, LAT-42.
        Dim latFolder As String = Path.Combine(folder, "LAT-42_20240514")
        Directory.CreateDirectory(latFolder)
        Snapshot(Path.Combine(latFolder, "Deposits@22222222-0000-0000-0000-000000000002.jpg"), Color.Sienna, "Deposits", "22222222-0000-0000-0000-000000000002")
        Return db
    End Function

    ''' <summary>The observations of an inspection as the inspection program loads them for its grid.</summary>
    Public Function ObservationTable(ByVal db As String, ByVal inspection As Guid) As DataTable
        Dim dt As New DataTable
        ' The connection is never opened explicitly: the adapter's Fill opens it and closes it
        ' again.
        Using con As New SQLiteConnection("Data Source=" & db & ";Read Only=True")
            ' Inner joins keep only observations whose condition code, and that code's category,
            ' exist in the template. Sorting by Distance then rowid keeps insertion order for
            ' equal distances.
            Dim cmd As New SQLiteCommand("SELECT *, Observations.rowid FROM (ConditionCategories INNER JOIN ConditionCodes ON " &
                "ConditionCategories.ConditionCategory = ConditionCodes.ConditionCategory) JOIN Observations ON " &
                "(ConditionCodes.ConditionCode = Observations.ConditionCode) WHERE InspectionGUID = @id ORDER BY Distance, Observations.rowid", con)
            cmd.Parameters.Add("@id", DbType.Guid).Value = inspection
            Using da As New SQLiteDataAdapter(cmd)
                da.Fill(dt)
            End Using
        End Using
        Return dt
    End Function

    ''' <summary>The Inspections row of the mainline inspection.</summary>
    Public Function InspectionRow(ByVal db As String) As DataRow
        Dim dt As New DataTable
        Using con As New SQLiteConnection("Data Source=" & db & ";Read Only=True")
            Dim cmd As New SQLiteCommand("SELECT * FROM Inspections WHERE InspectionGUID = @id", con)
            cmd.Parameters.Add("@id", DbType.Guid).Value = MainlineGUID
            Using da As New SQLiteDataAdapter(cmd)
                da.Fill(dt)
            End Using
        End Using
        ' Throws if the mainline row is missing, for example when MakeDataFile has not run on this
        ' file.
        Return dt.Rows(0)
    End Function

    Private Sub Insert(ByVal con As SQLiteConnection, ByVal table As String, ByVal values As Dictionary(Of String, Object))
        Dim cmd As New SQLiteCommand("INSERT INTO " & table & " (" & String.Join(", ", values.Keys.Select(Function(k) "[" & k & "]")) &
                                     ") VALUES (" & String.Join(", ", Enumerable.Range(0, values.Count).Select(Function(i) "@p" & i)) & ")", con)
        Dim n As Integer = 0
        For Each v In values.Values
            cmd.Parameters.AddWithValue("@p" & n, v)
            n += 1
        Next
        cmd.ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' A 360 x 240 JPEG of one colour; with a description it carries an EXIF block holding the
    ''' ImageDescription (IFD0) and ImageUniqueID (Exif IFD) tags, as the inspection camera writes.
    ''' </summary>
    Public Sub Snapshot(ByVal file As String, ByVal c As Color, ByVal description As String, ByVal uniqueID As String)
        Dim jpeg As Byte()
        ' A white disc on the solid colour, saved as a baseline JPEG in memory.
        Using bmp As New Bitmap(360, 240), g As Graphics = Graphics.FromImage(bmp), ms As New MemoryStream
            g.Clear(c)
            g.FillEllipse(Brushes.White, 140, 80, 80, 80)
            bmp.Save(ms, ImageFormat.Jpeg)
            jpeg = ms.ToArray()
        End Using
        ' Without a description the file is written as plain JPEG and uniqueID is ignored.
        If description Is Nothing Then
            IO.File.WriteAllBytes(file, jpeg)
            Return
        End If
        ' Both strings end in a NUL, as TIFF ASCII values do, and their byte counts include it.
        Dim desc = Text.Encoding.ASCII.GetBytes(description & ChrW(0))
        Dim uid = Text.Encoding.ASCII.GetBytes(uniqueID & ChrW(0))
        ' TIFF (little endian): header 8, IFD0 with 2 entries (30), Exif IFD with 1 entry (18), data.
        Dim tiff As New List(Of Byte)
        ' The offsets are relative to the TIFF header. IFD0 = 8, Exif IFD = 8+2+24+4 = 38 and data
        ' = 38+2+12+4 = 56, where each IFD is an entry count, 12-byte entries and a 4-byte
        ' next-IFD offset.
        Dim ifd0 As Integer = 8, exif As Integer = ifd0 + 2 + 2 * 12 + 4, data As Integer = exif + 2 + 12 + 4
        ' The little-endian byte-order mark and magic number, then the offset of IFD0.
        tiff.AddRange({&H49, &H49, &H2A, 0}) : tiff.AddRange(BitConverter.GetBytes(ifd0))
        tiff.AddRange(BitConverter.GetBytes(CShort(2)))
        ' ImageDescription is type 2 (ASCII); its value is stored at the data offset.
        tiff.AddRange(Entry(&H10E, 2, desc.Length, data))
        ' This type-4 (LONG) entry points to the Exif IFD at offset 38.
        tiff.AddRange(Entry(&H8769, 4, 1, exif))
        ' A zero next-IFD offset ends the chain after IFD0.
        tiff.AddRange(BitConverter.GetBytes(0))
        tiff.AddRange(BitConverter.GetBytes(CShort(1)))
        ' ImageUniqueID follows the description in the data area, at 56 plus the description's
        ' length.
        tiff.AddRange(Entry(&HA420, 2, uid.Length, data + desc.Length))
        tiff.AddRange(BitConverter.GetBytes(0))
        tiff.AddRange(desc) : tiff.AddRange(uid)
        Dim app1 As New List(Of Byte)({&HFF, &HE1})
        ' The segment length counts its own 2 bytes, the 6-byte "Exif\0\0" and the TIFF block. For
        ' "Crack" with a 36-character id: TIFF = 56+6+37 = 99, so the length is 107.
        Dim len As Integer = 2 + 6 + tiff.Count
        ' The length is big-endian. A TIFF block long enough to push it past 65535 makes CByte
        ' throw.
        app1.Add(CByte(len >> 8)) : app1.Add(CByte(len And &HFF))
        app1.AddRange(Text.Encoding.ASCII.GetBytes("Exif" & ChrW(0) & ChrW(0)))
        app1.AddRange(tiff)
        ' The APP1 segment goes right after the JPEG's first two bytes (the start-of-image
        ' marker), ahead of the encoder's own segments.
        Dim result As New List(Of Byte)(jpeg.Take(2))
        result.AddRange(app1)
        result.AddRange(jpeg.Skip(2))
        IO.File.WriteAllBytes(file, result.ToArray())
    End Sub

    ''' <summary>
    ''' Builds one 12-byte IFD entry: 2-byte tag, 2-byte type, 4-byte count and 4-byte value or
    ''' offset, in BitConverter's byte order.
    ''' </summary>
    Private Function Entry(ByVal tag As Integer, ByVal type As Short, ByVal count As Integer, ByVal value As Integer) As Byte()
        Return BitConverter.GetBytes(CUShort(tag)).Concat(BitConverter.GetBytes(type)).Concat(BitConverter.GetBytes(count)).Concat(BitConverter.GetBytes(value)).ToArray()
    End Function

End Module
