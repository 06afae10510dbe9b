// Makes a small inspection data file (an Access file, here SQLite through stubs/Jet) with the tables and
// columns that the incident and clock controls and the Prisma program (026) read: Runs, Manholes, MHRuns
// (Position, Outgoing), ConditionCategories, ConditionCodes, Details; one mainline run with one incident,
// one manhole with three pipes.
using System;
using System.IO;

namespace AxPTIncidentOCX.Example
{
    public static class InspectionFile
    {
        /// <summary>
        /// The data file's path is appended straight after this prefix to form the connection
        /// string.
        /// </summary>
        public const string OpenString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=";

        public static string Create(string path)
        {
            // Any earlier file is removed and a zero-length one written, so each Create starts
            // with no tables.
            if (File.Exists(path)) File.Delete(path);
            File.WriteAllBytes(path, new byte[0]);
            ADODB.Connection con = Open(path);
            // The tables hold only the columns these controls read, with no further header fields.
            Run(con, "CREATE TABLE Runs (RunID COUNTER PRIMARY KEY, Pipe_Segment_Reference TEXT(50), Street TEXT(64))");
            Run(con, "CREATE TABLE Manholes (MHID COUNTER PRIMARY KEY, Manhole_Number TEXT(50))");
            // Position and Outgoing describe each pipe at a manhole; the three rows inserted below
            // all belong to MHID 1.
            Run(con, "CREATE TABLE MHRuns (MHRunID COUNTER PRIMARY KEY, MHID LONG, Position LONG, Outgoing YESNO, Material TEXT(64))");
            // ConditionCategory is a text primary key, and ConditionCodes refers to it by that
            // text.
            Run(con, "CREATE TABLE ConditionCategories (ConditionCategory TEXT(50) PRIMARY KEY, Color LONG)");
            Run(con, "CREATE TABLE ConditionCodes (ConditionCode TEXT(10) PRIMARY KEY, Description TEXT(255), ConditionCategory TEXT(50), Structural YESNO)");
            // Details refers to Runs, Manholes and ConditionCodes only through matching values; no
            // foreign keys are declared.
            Run(con, "CREATE TABLE Details (DetailID COUNTER PRIMARY KEY, RunID LONG, MHID LONG, ConditionCode TEXT(10), Footage DOUBLE, Position_From LONG, Position_To LONG, " +
                     "Dimension1 DOUBLE, Dimension2 DOUBLE, Percentage LONG, Joint_Number TEXT(10), Comment TEXT(255), VideoFrameNumber LONG)");
            // As the first COUNTER row, this run gets RunID 1, which the incident in Details
            // points to.
            Run(con, "INSERT INTO Runs (Pipe_Segment_Reference, Street) VALUES (?, ?)", "P-101", "Main Street");
            Run(con, "INSERT INTO Manholes (Manhole_Number) VALUES (?)", "MH-17");
            // The three pipes share MHID 1 and differ in Position; only the first, at 6, is
            // outgoing.
            Run(con, "INSERT INTO MHRuns (MHID, Position, Outgoing, Material) VALUES (?, ?, ?, ?)", 1, 6, true, "Vitrified Clay Pipe");
            Run(con, "INSERT INTO MHRuns (MHID, Position, Outgoing, Material) VALUES (?, ?, ?, ?)", 1, 12, false, "Polyvinyl Chloride");
            Run(con, "INSERT INTO MHRuns (MHID, Position, Outgoing, Material) VALUES (?, ?, ?, ?)", 1, 3, false, "Polyvinyl Chloride");
            // Each category's Color is stored exactly as given.
            Run(con, "INSERT INTO ConditionCategories (ConditionCategory, Color) VALUES (?, ?)", "Structural", 255);
            Run(con, "INSERT INTO ConditionCategories (ConditionCategory, Color) VALUES (?, ?)", "Roots", 32768);
            // Every condition code names a category inserted above: CL belongs to Structural and
            // RFB to Roots.
            Run(con, "INSERT INTO ConditionCodes (ConditionCode, Description, ConditionCategory, Structural) VALUES (?, ?, ?, ?)", "CL", "Crack Longitudinal", "Structural", true);
            Run(con, "INSERT INTO ConditionCodes (ConditionCode, Description, ConditionCategory, Structural) VALUES (?, ?, ?, ?)", "RFB", "Roots Fine Barrel", "Roots", false);
            // The one incident belongs to run 1 and uses RFB, so it resolves to the Roots category
            // through ConditionCodes.
            Run(con, "INSERT INTO Details (RunID, ConditionCode, Footage, Position_From, Position_To, Comment) VALUES (?, ?, ?, ?, ?, ?)", 1, "RFB", 12.5, 11, 1, "At the joint");
            // The connection is closed before returning, and callers open their own connections
            // with Open.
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
        /// The values fill the ? placeholders in order, and any recordset Execute returns is
        /// ignored.
        /// </summary>
        public static void Run(ADODB.Connection con, string sql, params object[] values)
        {
            ADODB.Command cmd = new ADODB.Command();
            cmd.ActiveConnection = con;
            cmd.CommandText = sql;
            object affected;
            // Execute takes its parameters as ref object, so the array is passed through an object
            // variable.
            object parameters = values;
            cmd.Execute(out affected, ref parameters);
        }

        /// <summary>One value of a table's row, read back from the file.</summary>
        public static object Read(string path, string sql, params object[] values)
        {
            // Each call uses a connection of its own, separate from any the controls hold.
            ADODB.Connection con = Open(path);
            try
            {
                ADODB.Command cmd = new ADODB.Command();
                cmd.ActiveConnection = con;
                cmd.CommandText = sql;
                object affected;
                object parameters = values;
                ADODB.Recordset rs = cmd.Execute(out affected, ref parameters);
                // Only the first field of the first row is returned; when no row matches, the
                // result is null.
                object v = rs.EOF ? null : rs.Fields[0].Value;
                rs.Close();
                return v;
            }
            finally
            {
                // The connection is closed even when Execute throws.
                con.Close();
            }
        }
    }
}
