// Makes a small inspection data file (an Access file, here SQLite through stubs/Jet) with the tables
// and columns that the header control and the Prisma program (026) read: Runs, Manholes, MHRuns,
// FieldValues; one mainline run and one manhole.
using System;
using System.IO;

namespace AxPTHeaderOCX.Example
{
    public static class InspectionFile
    {
        /// <summary>
        /// Open appends the file path directly after this prefix, so the whole connection string is
        /// this text plus the path.
        /// </summary>
        public const string OpenString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=";

        public static string Create(string path)
        {
            // Create always starts from a zero-length file, deleting any earlier one at the same
            // path, before it opens the connection and builds the tables.
            if (File.Exists(path)) File.Delete(path);
            File.WriteAllBytes(path, new byte[0]);
            ADODB.Connection con = Open(path);
            // Date and Time are in brackets because both are reserved words in Jet SQL.
            Run(con, "CREATE TABLE Runs (RunID COUNTER PRIMARY KEY, Surveyor_Name TEXT(50), [Date] DATETIME, [Time] DATETIME, Street TEXT(64), Material TEXT(64), Sheet_Number LONG, Total_Length DOUBLE, IsImperial YESNO, MPEGPath TEXT(255), Additional_Info MEMO)");
            Run(con, "CREATE TABLE Manholes (MHID COUNTER PRIMARY KEY, Manhole_Number TEXT(50), [Date] DATETIME, Street TEXT(64), Depth DOUBLE)");
            Run(con, "CREATE TABLE MHRuns (MHRunID COUNTER PRIMARY KEY, MHID LONG, Pipe_Number LONG, Material TEXT(64), Outgoing YESNO)");
            Run(con, "CREATE TABLE FieldValues (ID COUNTER PRIMARY KEY, FieldName TEXT(64), FieldValue MEMO, Typed_Value YESNO, InspectionType LONG)");
            // This single Material row with InspectionType 22 is the value list that the header
            // turns into a combo box; the tests expect the three long names as its items.
            Run(con, "INSERT INTO FieldValues (FieldName, FieldValue, Typed_Value, InspectionType) VALUES (?, ?, ?, ?)",
                "Material", "Vitrified Clay Pipe;|VCP|;Polyvinyl Chloride;|PVC|;Reinforced Concrete Pipe;|RCP|", false, 22);
            // The Time value uses the OLE date zero day, 1899-12-30, so only its time of day
            // matters. As the first COUNTER row, this run gets RunID 1, which the example and the
            // tests open.
            Run(con, "INSERT INTO Runs (Surveyor_Name, [Date], [Time], Street, Material, Sheet_Number, Total_Length, IsImperial, MPEGPath, Additional_Info) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?)",
                "J. Miller", new DateTime(2024, 5, 17), new DateTime(1899, 12, 30, 9, 45, 0), "Main Street", "Polyvinyl Chloride", 3, 112.5, true, "Video\\Run1.mpg", "Roots at joint 4");
            Run(con, "INSERT INTO Manholes (Manhole_Number, [Date], Street, Depth) VALUES (?, ?, ?, ?)",
                "MH-17", new DateTime(2024, 5, 18), "Oak Avenue", 2.75);
            // MHID 1 is the key of the manhole inserted just above, because it is the first
            // COUNTER value in that table.
            Run(con, "INSERT INTO MHRuns (MHID, Pipe_Number, Material, Outgoing) VALUES (?, ?, ?, ?)", 1, 1, "Vitrified Clay Pipe", true);
            // Create closes its own connection; each caller then opens a fresh one through Open.
            con.Close();
            return path;
        }

        public static ADODB.Connection Open(string path)
        {
            ADODB.Connection con = new ADODB.Connection();
            con.Open(OpenString + path);
            return con;
        }

        /// <summary>
        /// The values fill the ? placeholders in order through Execute's Parameters argument, and
        /// any recordset that comes back is dropped.
        /// </summary>
        public static void Run(ADODB.Connection con, string sql, params object[] values)
        {
            ADODB.Command cmd = new ADODB.Command();
            cmd.ActiveConnection = con;
            cmd.CommandText = sql;
            object affected;
            // Execute takes its parameters as ref object, so the array is passed in through an
            // object variable.
            object parameters = values;
            cmd.Execute(out affected, ref parameters);
        }

        /// <summary>One value of a table's row, read back from the file.</summary>
        public static object Read(string path, string sql, params object[] values)
        {
            // Each Read opens and closes its own connection, so it can check the file while the
            // control still holds a connection of its own.
            ADODB.Connection con = Open(path);
            try
            {
                ADODB.Command cmd = new ADODB.Command();
                cmd.ActiveConnection = con;
                cmd.CommandText = sql;
                object affected;
                object parameters = values;
                ADODB.Recordset rs = cmd.Execute(out affected, ref parameters);
                // Only the first column of the first row is returned, or null when no row matches;
                // for example, SELECT COUNT(*) yields the row count.
                object v = rs.EOF ? null : rs.Fields[0].Value;
                rs.Close();
                return v;
            }
            finally
            {
                // The finally block closes the connection even when Execute throws on bad SQL.
                con.Close();
            }
        }
    }
}
