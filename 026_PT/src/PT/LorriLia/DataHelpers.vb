' Reads unit settings for each code from a Jet or ACE database file and converts measurement
' values between those units. It also supplies provider-neutral helpers for ADO.NET objects.
' BuildUnitDictionary opens a connection through CreateConnection, fills a table through
' CreateAdapter, and turns each Valid_Codes row into a ValueUnits entry. The Units members of that
' entry can then be passed to RenderMeasurement as source and display units. The factory functions
' check the runtime type of a connection, adapter or command and build the matching OleDb object,
' and in some cases the SqlClient one, returning Nothing for other providers. Connections from
' CreateConnection are already open and belong to the caller, who must dispose them.
Imports System.Data.Common
Imports OleDb

Namespace PT.LorriLia
Module DataHelpers
    ''' <summary>
    ''' Code-keyed unit table with the same shape BuildUnitDictionary returns; nothing in this
    ''' module assigns it.
    ''' </summary>
    Friend mdictValueUnits As Dictionary(Of String, ValueUnits)
    ''' <summary>
    ''' Units for one code's two values in each measuring system, plus the percentage label. A
    ''' default instance has every Units member at 0 (millimeters) and ValuePercent at Nothing, so
    ''' BuildUnitDictionary sets each unit member explicitly.
    ''' </summary>
    Friend Structure ValueUnits
        Public Value1Imperial As Units
        Public Value2Imperial As Units
        Public Value1Metric As Units
        Public Value2Metric As Units
        Public ValuePercent As String
    End Structure
    ''' <summary>
    ''' unspecified (-1) marks empty or unmatched source text, and unrecognized (99) is set only for
    ''' unmatched Value1UnitsImperial text. Members without explicit values count on from
    ''' millimeters = 0, so inches is 1 and so on up to kPa at 9.
    ''' </summary>
    Friend Enum Units
        unspecified = -1
        millimeters = 0
        inches
        meters
        feet
        degrees
        vermin
        gallons
        litres
        psi
        kPa
        unrecognized = 99
    End Enum
    ''' <summary>
    ''' Returns an empty dictionary when the file is missing and Nothing when anything throws. That
    ''' covers a failed open (CreateConnection yields Nothing, so CreateAdapter yields Nothing and
    ''' Fill throws), a missing column, or a repeated Code, since Dictionary.Add rejects duplicates.
    ''' Callers must handle all three outcomes.
    ''' </summary>
    Friend Function BuildUnitDictionary(logicFilePath As String) As Dictionary(Of String, ValueUnits)
        Dim dictReturn As Dictionary(Of String, ValueUnits) = New Dictionary(Of String, ValueUnits)()
        Dim sSQL As String = ""
        Dim drDisplayCode As DataRow
        Dim valueUnitsCurrent As ValueUnits
        'Generate dictionary
        Try
            ' A missing file is not treated as an error, so the caller gets a usable but empty
            ' table.
            If IO.File.Exists(logicFilePath) = False Then
                Return dictReturn
            End If
            ' Column names read below must match this list exactly; a DataRow lookup by an absent
            ' name throws, which ends in the Nothing result.
            sSQL = "SELECT [Code], Value1UnitsImperial, Value1UnitsMetric, Value2UnitsImperial, Value2UnitsMetric, PercentageType FROM Valid_Codes"
            ' The Using blocks close the connection, adapter and table on every path, including an
            ' exit through the Catch.
            Using connMain As DbConnection = DataHelpers.CreateConnection(logicFilePath, False)
                Using adptMain As DbDataAdapter = DataHelpers.CreateAdapter(sSQL, connMain)
                    Using tblMain As DataTable = New DataTable
                        adptMain.Fill(tblMain)
                        ' Fill adds rows to the table passed in, so a query with no rows simply
                        ' gives an empty dictionary.
                        If tblMain IsNot Nothing Then
                            For Each drDisplayCode In tblMain.Rows
                                ' A fresh instance per row keeps units from the previous row from
                                ' carrying over.
                                valueUnitsCurrent = New ValueUnits()
                                ' Null cells arrive as DBNull, whose ToString is empty, so they
                                ' land in the "" case. Matching is on lowercased text, so "Feet"
                                ' and "FEET" both give feet.
                                Select Case drDisplayCode("Value1UnitsImperial").ToString.ToLower
                                    Case "feet" : valueUnitsCurrent.Value1Imperial = Units.feet
                                    Case "inches" : valueUnitsCurrent.Value1Imperial = Units.inches
                                    Case "gallons" : valueUnitsCurrent.Value1Imperial = Units.gallons
                                    Case "degrees" : valueUnitsCurrent.Value1Imperial = Units.degrees
                                    Case "vermin" : valueUnitsCurrent.Value1Imperial = Units.vermin
                                    Case "" : valueUnitsCurrent.Value1Imperial = Units.unspecified
                                    ' Only this column separates unmatched text (unrecognized)
                                    ' from empty text; the other three columns map both to
                                    ' unspecified.
                                    Case Else
                                        valueUnitsCurrent.Value1Imperial = Units.unrecognized
                                End Select
                                ' "?" and any text not listed here give unspecified, the same as
                                ' an empty cell.
                                Select Case drDisplayCode("Value1UnitsMetric").ToString.ToLower
                                    Case "meters" : valueUnitsCurrent.Value1Metric = Units.meters
                                    Case "millimeters" : valueUnitsCurrent.Value1Metric = Units.millimeters
                                    ' Both spellings are accepted; for example, "Liters"
                                    ' lowercases to "liters" and gives litres.
                                    Case "litres", "liters" : valueUnitsCurrent.Value1Metric = Units.litres
                                    Case "degrees" : valueUnitsCurrent.Value1Metric = Units.degrees
                                    Case "vermin" : valueUnitsCurrent.Value1Metric = Units.vermin
                                    Case "", "?" : valueUnitsCurrent.Value1Metric = Units.unspecified
                                    Case Else
                                        valueUnitsCurrent.Value1Metric = Units.unspecified
                                End Select
                                Select Case drDisplayCode("Value2UnitsImperial").ToString.ToLower
                                    Case "feet" : valueUnitsCurrent.Value2Imperial = Units.feet
                                    Case "inches" : valueUnitsCurrent.Value2Imperial = Units.inches
                                    Case "gallons" : valueUnitsCurrent.Value2Imperial = Units.gallons
                                    Case "psi"
                                        valueUnitsCurrent.Value2Imperial = Units.psi
                                    Case "", "?" : valueUnitsCurrent.Value2Imperial = Units.unspecified
                                    Case Else
                                        valueUnitsCurrent.Value2Imperial = Units.unspecified
                                End Select
                                Select Case drDisplayCode("Value2UnitsMetric").ToString.ToLower
                                    Case "meters" : valueUnitsCurrent.Value2Metric = Units.meters
                                    Case "millimeters" : valueUnitsCurrent.Value2Metric = Units.millimeters
                                    ' "(as specified)" is treated the same as an empty entry.
                                    Case "(as specified)" : valueUnitsCurrent.Value2Metric = Units.unspecified 'kPa
                                    Case "kpa" : valueUnitsCurrent.Value2Metric = Units.kPa
                                    Case "", "?" : valueUnitsCurrent.Value2Metric = Units.unspecified
                                    Case Else
                                        valueUnitsCurrent.Value2Metric = Units.unspecified
                                End Select
                                ' For example, a PercentageType of "Slope" gives "(slope)", while
                                ' an empty or null cell leaves ValuePercent as Nothing.
                                If drDisplayCode("PercentageType").ToString.Length > 0 Then
                                    valueUnitsCurrent.ValuePercent = "(" & drDisplayCode("PercentageType").ToString.ToLower & ")"
                                End If
                                ' The key is the Code text exactly as stored, and the default
                                ' comparer makes later lookups case-sensitive.
                                dictReturn.Add(drDisplayCode("Code").ToString, valueUnitsCurrent)
                            Next
                        End If
                    End Using
                End Using
            End Using
            Return dictReturn
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Converts a value from sourceUnits to displayUnits. Length sources return the input unchanged
    ''' for any other display unit, and volume and pressure sources return Nothing for a display
    ''' unit outside their pair. Degrees, vermin and any unlisted source return Nothing, so callers
    ''' must check HasValue.
    ''' </summary>
    Friend Function RenderMeasurement(sngValue As Single, sourceUnits As Units, displayUnits As Units) As Single?
        ' This Nothing is what the caller gets whenever no Case below assigns a value.
        RenderMeasurement = Nothing
        Select Case sourceUnits
            Case Units.millimeters
                Select Case displayUnits
                    ' Plain division with no rounding: 100 mm gives about 3.937 inches.
                    Case Units.inches : RenderMeasurement = sngValue / 25.4
                    ' Results written through ToString("0.0") are rounded to one decimal as text
                    ' and converted back to Single; for example, 1234 mm to meters gives 1.2.
                    Case Units.meters : RenderMeasurement = (sngValue / 1000).ToString("0.0")
                    Case Units.feet : RenderMeasurement = (sngValue / 25.4 / 12).ToString("0.0")
                    Case Else
                        RenderMeasurement = sngValue
                End Select
            Case Units.inches
                Select Case displayUnits
                    ' Math.Floor drops the fraction: 10 inches gives 254 mm, and 1.5 inches gives
                    ' Floor(38.1) = 38.
                    Case Units.millimeters : RenderMeasurement = Math.Floor(sngValue * 25.4)
                    Case Units.meters : RenderMeasurement = ((sngValue * 25.4) / 1000).ToString("0.0")
                    Case Units.feet : RenderMeasurement = (sngValue / 12).ToString("0.0")
                    Case Else
                        RenderMeasurement = sngValue
                End Select
            Case Units.meters
                Select Case displayUnits
                    Case Units.millimeters : RenderMeasurement = Math.Floor(sngValue * 1000)
                    ' 1 meter is 1000 / 25.4 = 39.37 inches, floored to 39.
                    Case Units.inches : RenderMeasurement = Math.Floor((sngValue * 1000) / 25.4)
                    Case Units.feet : RenderMeasurement = (((sngValue * 1000) / 25.4) / 12).ToString("0.0")
                    Case Else
                        RenderMeasurement = sngValue
                End Select
            Case Units.feet
                Select Case displayUnits
                    ' 2 feet is 24 inches, or 609.6 mm, floored to 609.
                    Case Units.millimeters : RenderMeasurement = Math.Floor((sngValue * 12) * 25.4)
                    Case Units.inches : RenderMeasurement = sngValue * 12
                    Case Units.meters : RenderMeasurement = ((sngValue * 12) * 25.4 / 1000).ToString("0.0")
                    Case Else
                        RenderMeasurement = sngValue
                End Select
            ' Degrees and vermin have no body, so they return Nothing even when the display unit
            ' matches.
            Case Units.degrees

            Case Units.vermin
            Case Units.gallons
                Select Case displayUnits
                    Case Units.gallons : RenderMeasurement = sngValue
                    ' 3.78541 is litres per US gallon, so 10 gallons gives 37.8541 litres.
                    Case Units.litres : RenderMeasurement = sngValue * 3.78541
                End Select
            Case Units.litres
                Select Case displayUnits
                    Case Units.gallons : RenderMeasurement = sngValue / 3.78541
                    Case Units.litres : RenderMeasurement = sngValue
                End Select
            Case Units.psi
                Select Case displayUnits
                    Case Units.psi : RenderMeasurement = sngValue
                    ' 0.145037738 is psi per kPa, so dividing converts psi to kPa: 100 psi gives
                    ' 689.4757, rounded as text to 689.476.
                    Case Units.kPa : RenderMeasurement = (sngValue / 0.145037738).ToString("0.000")
                End Select
            Case Units.kPa
                Select Case displayUnits
                    ' Multiplying reverses the step: 689.476 kPa gives about 100.000 psi.
                    Case Units.psi : RenderMeasurement = (sngValue * 0.145037738).ToString("0.000")
                    Case Units.kPa : RenderMeasurement = sngValue
                End Select
        End Select
    End Function
    ''' <summary>
    ''' Pulls the Data Source value out of a connection string; for example, "Provider=X;Data
    ''' Source=""C:\db.mdb""" yields C:\db.mdb. Returns an empty string for a null connection, an
    ''' empty connection string, no matching part, or any exception.
    ''' </summary>
    Friend Function GetDBPathFromConnection(conn As System.Data.Common.DbConnection) As String
        Try
            If conn Is Nothing Then
                Return ""
            End If
            If String.IsNullOrEmpty(conn.ConnectionString) Then
                Return ""
            End If
            Dim sPart As String
            For Each sPart In conn.ConnectionString.Split(";"c)
                ' The match is on the uppercased part containing DATA SOURCE anywhere, and the
                ' first matching part wins.
                If sPart.ToUpper().IndexOf("DATA SOURCE") >= 0 Then
                    If sPart.Split("="c).Length >= 2 Then
                        ' Only the text between the first and second equals signs is returned,
                        ' with double quotes removed and outer spaces trimmed.
                        Return sPart.Split("="c)(1).Replace("""", "").Trim
                    End If
                End If
            Next
            Return ""
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Returns DBNull.Value for an empty GUID or a frame of zero or less. Otherwise it returns the
    ''' string from EncryptText, called with the frame's text and the GUID's text. The Object return
    ''' type lets either result go straight into a parameter value.
    ''' </summary>
    Friend Function EncryptedFrame(CurrentFrame As Long, InspectionGuid As Guid) As Object
        Dim sFrame As String = Nothing
        If InspectionGuid = Guid.Empty Then
            Return DBNull.Value
        End If
        If CurrentFrame > 0 Then
            sFrame = ElraVik.StringEncrypt.EncryptText(CurrentFrame.ToString, InspectionGuid.ToString, True)
        Else
            Return DBNull.Value
        End If
        Return sFrame
    End Function
    ''' <summary>
    ''' Calls DecryptText with the GUID's text, as EncryptedFrame does with EncryptText. Returns -1
    ''' when the result is not numeric or when anything throws, so callers test for -1 instead of
    ''' catching.
    ''' </summary>
    Friend Function DecryptedFrame(cryptoframe As String, InspectionGUID As Guid) As Long
        Dim sFrame As String
        Dim sMsg As String = Nothing
        Try
            sFrame = ElraVik.StringEncrypt.DecryptText(cryptoframe, InspectionGUID.ToString, sMsg, True)
            If IsNumeric(sFrame) Then
                ' CLng rounds any fractional text that IsNumeric accepts; for example, "12.6"
                ' becomes 13.
                Return CLng(sFrame)
            Else
                sMsg = "Frame decryption failed."
                Return -1
            End If
        Catch ex As Exception
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Copies only OleDb and SqlClient commands. Any other command, and the input after an
    ''' exception, comes back as the same instance, so editing the result then also edits the
    ''' original.
    ''' </summary>
    Friend Function CloneCommonCommand(cmd As DbCommand) As DbCommand
        Try
            If cmd Is Nothing Then
                Return Nothing
            End If
            ' Select Case True runs the first Case whose TypeOf test is true.
            Select Case True
                Case TypeOf cmd Is OleDbCommand : Return DirectCast(cmd, OleDbCommand).Clone()
                Case TypeOf cmd Is SqlClient.SqlCommand : Return DirectCast(cmd, SqlClient.SqlCommand).Clone()
                Case Else
                    Return cmd
            End Select
        Catch ex As Exception
            Return cmd
        End Try
    End Function
    ''' <summary>
    ''' Returns a copy of cmd whose text wraps the table name and each column name in square
    ''' brackets, which Access SQL reads as identifiers. A null cmd gives Nothing, and a null table
    ''' gives an unaltered copy.
    ''' </summary>
    Friend Function AlterCommand(table As DataTable, cmd As DbCommand) As DbCommand
        Dim cmdChanges As DbCommand = Nothing
        Try
            If cmd Is Nothing Then
                Return Nothing
            End If
            cmdChanges = CloneCommonCommand(cmd)
            If table Is Nothing Then
                Return cmdChanges
            End If
            ' A name is bracketed only where spaces, parentheses or commas surround it. For
            ' example, "SELECT Code, Name FROM Codes WHERE Code = 1", with table Codes and columns
            ' Code and Name, becomes "SELECT [Code], [Name] FROM [Codes] WHERE [Code] = 1". A name
            ' at the very start or end of the text, or next to other punctuation, stays unchanged,
            ' and Replace matches case-sensitively.
            If String.IsNullOrEmpty(table.TableName) = False Then
                cmdChanges.CommandText = cmdChanges.CommandText.Replace(" " & table.TableName & " ", " [" & table.TableName & "] ")
                cmdChanges.CommandText = cmdChanges.CommandText.Replace(" (" & table.TableName & " ", " ([" & table.TableName & "] ")
            End If
            For Each c As DataColumn In table.Columns
                cmdChanges.CommandText = cmdChanges.CommandText.Replace(" " & c.ColumnName & " ", " [" & c.ColumnName & "] ")
                cmdChanges.CommandText = cmdChanges.CommandText.Replace(" " & c.ColumnName & ", ", " [" & c.ColumnName & "], ")
                cmdChanges.CommandText = cmdChanges.CommandText.Replace(" " & c.ColumnName & ") ", " [" & c.ColumnName & "]) ")
                cmdChanges.CommandText = cmdChanges.CommandText.Replace(" (" & c.ColumnName & " ", " ([" & c.ColumnName & "] ")
                cmdChanges.CommandText = cmdChanges.CommandText.Replace(" (" & c.ColumnName & ", ", " ([" & c.ColumnName & "], ")
            Next
            Return cmdChanges
        Catch ex As Exception
            ' After a failure partway through, the partly bracketed copy is returned; if the clone
            ' itself was never made, cloning is tried once more.
            If cmdChanges Is Nothing Then
                Return CloneCommonCommand(cmd)
            Else
                Return cmdChanges
            End If
        End Try
    End Function
    ''' <summary>
    ''' Returns the provider's Indexes schema collection, or Nothing when the connection is null,
    ''' not open, or the call throws.
    ''' </summary>
    Friend Function GetIndexSchema(conn As DbConnection) As DataTable
        Try
            If conn Is Nothing Then
                Return Nothing
            End If
            ' GetSchema needs an open connection, so a closed one is rejected here.
            If conn.State <> ConnectionState.Open Then
                Return Nothing
            End If
            Return conn.GetSchema("Indexes")
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Only OleDb connections get a command, with empty text for the caller to fill in and joined
    ''' to Trans when one is given. Every other connection type gives Nothing.
    ''' </summary>
    Friend Function CreateCommand(Conn As DbConnection, Optional Trans As DbTransaction = Nothing) As DbCommand
        If Conn Is Nothing Then
            Return Nothing
        End If
        Select Case True
            Case TypeOf Conn Is OleDbConnection
                If Trans Is Nothing Then
                    Return New OleDbCommand("", Conn)
                Else
                    Return New OleDbCommand("", Conn, Trans)
                End If
        End Select
        Return Nothing
    End Function
    ''' <summary>
    ''' The OleDbCommandBuilder attaches to the adapter so it can generate insert, update and delete
    ''' commands from the adapter's select command. Non-OleDb adapters give Nothing.
    ''' </summary>
    Friend Function CreateCommandBuilder(Adapt As DbDataAdapter) As DbCommandBuilder
        Try
            If Adapt Is Nothing Then
                Return Nothing
            End If
            Select Case True
                Case TypeOf Adapt Is OleDbDataAdapter : Return New OleDbCommandBuilder(Adapt)
                Case Else
                    Return Nothing
            End Select
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Builds a parameter of the provider type matching the connection, not yet attached to any
    ''' command. The caller must still add it to a command's Parameters.
    ''' </summary>
    Friend Function CreateParameter(Conn As DbConnection, Name As String, Type As DbType, Size As Integer, SourceColumn As String) As DbParameter
        Try
            If Conn Is Nothing Then
                Return Nothing
            End If
            Select Case True
                Case TypeOf Conn Is OleDbConnection
                    ' Binary is the fallback for any DbType not listed below.
                    Dim Param_Type As OleDbType = OleDbType.Binary
                    Select Case Type
                        Case DbType.AnsiString : Param_Type = OleDbType.VarChar
                        Case DbType.AnsiStringFixedLength : Param_Type = OleDbType.Char
                        Case DbType.Boolean : Param_Type = OleDbType.Boolean
                        Case DbType.Binary : Param_Type = OleDbType.Binary
                        Case DbType.Byte : Param_Type = OleDbType.UnsignedTinyInt
                        Case DbType.Currency : Param_Type = OleDbType.Currency
                        Case DbType.Date : Param_Type = OleDbType.DBDate
                        Case DbType.DateTime : Param_Type = OleDbType.DBTimeStamp
                        Case DbType.DateTime2 : Param_Type = OleDbType.DBTimeStamp
                        Case DbType.DateTimeOffset : Param_Type = OleDbType.Variant
                        Case DbType.Decimal : Param_Type = OleDbType.Decimal
                        Case DbType.Double : Param_Type = OleDbType.Double
                        Case DbType.Guid : Param_Type = OleDbType.Guid
                        Case DbType.Int16 : Param_Type = OleDbType.SmallInt
                        Case DbType.Int32 : Param_Type = OleDbType.Integer
                        Case DbType.Int64 : Param_Type = OleDbType.BigInt
                        Case DbType.Object : Param_Type = OleDbType.Variant
                        Case DbType.SByte : Param_Type = OleDbType.TinyInt
                        Case DbType.Single : Param_Type = OleDbType.Single
                        Case DbType.String : Param_Type = OleDbType.VarWChar
                        Case DbType.StringFixedLength : Param_Type = OleDbType.WChar
                        Case DbType.Time : Param_Type = OleDbType.DBTime
                        Case DbType.UInt16 : Param_Type = OleDbType.UnsignedSmallInt
                        Case DbType.UInt32 : Param_Type = OleDbType.UnsignedInt
                        Case DbType.UInt64 : Param_Type = OleDbType.UnsignedBigInt
                        Case DbType.VarNumeric : Param_Type = OleDbType.VarNumeric
                        Case DbType.Xml : Param_Type = OleDbType.Variant
                    End Select
                    Return New OleDbParameter(Name, Param_Type, Size, SourceColumn)
                Case TypeOf Conn Is SqlClient.SqlConnection
                    ' Variant is the fallback here. Unsigned DbTypes map to the signed SQL Server
                    ' type of the same width, since SQL Server has no unsigned 16-, 32- or 64-bit
                    ' types.
                    Dim Param_Type As SqlDbType = SqlDbType.Variant
                    Select Case Type
                        Case DbType.AnsiString : Param_Type = SqlDbType.VarChar
                        Case DbType.AnsiStringFixedLength : Param_Type = SqlDbType.Char
                        Case DbType.Boolean : Param_Type = SqlDbType.Bit
                        Case DbType.Binary : Param_Type = SqlDbType.VarBinary
                        Case DbType.Byte : Param_Type = SqlDbType.TinyInt
                        Case DbType.Currency : Param_Type = SqlDbType.Money
                        Case DbType.Date : Param_Type = SqlDbType.Date
                        Case DbType.DateTime : Param_Type = SqlDbType.DateTime
                        Case DbType.DateTime2 : Param_Type = SqlDbType.DateTime2
                        Case DbType.DateTimeOffset : Param_Type = SqlDbType.DateTimeOffset
                        Case DbType.Decimal : Param_Type = SqlDbType.Decimal
                        Case DbType.Double : Param_Type = SqlDbType.Float
                        Case DbType.Guid : Param_Type = SqlDbType.UniqueIdentifier
                        Case DbType.Int16 : Param_Type = SqlDbType.SmallInt
                        Case DbType.Int32 : Param_Type = SqlDbType.Int
                        Case DbType.Int64 : Param_Type = SqlDbType.BigInt
                        Case DbType.Object : Param_Type = SqlDbType.Variant
                        Case DbType.SByte : Param_Type = SqlDbType.TinyInt
                        Case DbType.Single : Param_Type = SqlDbType.Real
                        Case DbType.String : Param_Type = SqlDbType.NVarChar
                        Case DbType.StringFixedLength : Param_Type = SqlDbType.NChar
                        Case DbType.Time : Param_Type = SqlDbType.Time
                        Case DbType.UInt16 : Param_Type = SqlDbType.SmallInt
                        Case DbType.UInt32 : Param_Type = SqlDbType.Int
                        Case DbType.UInt64 : Param_Type = SqlDbType.BigInt
                        Case DbType.VarNumeric : Param_Type = SqlDbType.Variant
                        Case DbType.Xml : Param_Type = SqlDbType.Xml
                    End Select
                    Return New SqlClient.SqlParameter(Name, Param_Type, Size, SourceColumn)
            End Select
            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Uses the same mappings as the connection overload, but creates the parameter through the
    ''' command's Parameters.Add, so it is already attached to Cmd. A null command or another
    ''' command type gives Nothing.
    ''' </summary>
    Friend Function CreateParameter(Cmd As DbCommand, Name As String, Type As DbType, Size As Integer, SourceColumn As String) As DbParameter
        Try
            If Cmd Is Nothing Then
                Return Nothing
            End If
            Select Case True
                Case TypeOf Cmd Is OleDbCommand
                    Dim Param_Type As OleDbType = OleDbType.Binary
                    Select Case Type
                        Case DbType.AnsiString : Param_Type = OleDbType.VarChar
                        Case DbType.AnsiStringFixedLength : Param_Type = OleDbType.Char
                        Case DbType.Boolean : Param_Type = OleDbType.Boolean
                        Case DbType.Binary : Param_Type = OleDbType.Binary
                        Case DbType.Byte : Param_Type = OleDbType.UnsignedTinyInt
                        Case DbType.Currency : Param_Type = OleDbType.Currency
                        Case DbType.Date : Param_Type = OleDbType.DBDate
                        Case DbType.DateTime : Param_Type = OleDbType.DBTimeStamp
                        Case DbType.DateTime2 : Param_Type = OleDbType.DBTimeStamp
                        Case DbType.DateTimeOffset : Param_Type = OleDbType.Variant
                        Case DbType.Decimal : Param_Type = OleDbType.Decimal
                        Case DbType.Double : Param_Type = OleDbType.Double
                        Case DbType.Guid : Param_Type = OleDbType.Guid
                        Case DbType.Int16 : Param_Type = OleDbType.SmallInt
                        Case DbType.Int32 : Param_Type = OleDbType.Integer
                        Case DbType.Int64 : Param_Type = OleDbType.BigInt
                        Case DbType.Object : Param_Type = OleDbType.Variant
                        Case DbType.SByte : Param_Type = OleDbType.TinyInt
                        Case DbType.Single : Param_Type = OleDbType.Single
                        Case DbType.String : Param_Type = OleDbType.VarWChar
                        Case DbType.StringFixedLength : Param_Type = OleDbType.WChar
                        Case DbType.Time : Param_Type = OleDbType.DBTime
                        Case DbType.UInt16 : Param_Type = OleDbType.UnsignedSmallInt
                        Case DbType.UInt32 : Param_Type = OleDbType.UnsignedInt
                        Case DbType.UInt64 : Param_Type = OleDbType.UnsignedBigInt
                        Case DbType.VarNumeric : Param_Type = OleDbType.VarNumeric
                        Case DbType.Xml : Param_Type = OleDbType.Variant
                    End Select
                    Return DirectCast(Cmd, OleDbCommand).Parameters.Add(Name, Param_Type, Size, SourceColumn)
                Case TypeOf Cmd Is SqlClient.SqlCommand
                    Dim Param_Type As SqlDbType = SqlDbType.Variant
                    Select Case Type
                        Case DbType.AnsiString : Param_Type = SqlDbType.VarChar
                        Case DbType.AnsiStringFixedLength : Param_Type = SqlDbType.Char
                        Case DbType.Boolean : Param_Type = SqlDbType.Bit
                        Case DbType.Binary : Param_Type = SqlDbType.VarBinary
                        Case DbType.Byte : Param_Type = SqlDbType.TinyInt
                        Case DbType.Currency : Param_Type = SqlDbType.Money
                        Case DbType.Date : Param_Type = SqlDbType.Date
                        Case DbType.DateTime : Param_Type = SqlDbType.DateTime
                        Case DbType.DateTime2 : Param_Type = SqlDbType.DateTime2
                        Case DbType.DateTimeOffset : Param_Type = SqlDbType.DateTimeOffset
                        Case DbType.Decimal : Param_Type = SqlDbType.Decimal
                        Case DbType.Double : Param_Type = SqlDbType.Float
                        Case DbType.Guid : Param_Type = SqlDbType.UniqueIdentifier
                        Case DbType.Int16 : Param_Type = SqlDbType.SmallInt
                        Case DbType.Int32 : Param_Type = SqlDbType.Int
                        Case DbType.Int64 : Param_Type = SqlDbType.BigInt
                        Case DbType.Object : Param_Type = SqlDbType.Variant
                        Case DbType.SByte : Param_Type = SqlDbType.TinyInt
                        Case DbType.Single : Param_Type = SqlDbType.Real
                        Case DbType.String : Param_Type = SqlDbType.NVarChar
                        Case DbType.StringFixedLength : Param_Type = SqlDbType.NChar
                        Case DbType.Time : Param_Type = SqlDbType.Time
                        Case DbType.UInt16 : Param_Type = SqlDbType.SmallInt
                        Case DbType.UInt32 : Param_Type = SqlDbType.Int
                        Case DbType.UInt64 : Param_Type = SqlDbType.BigInt
                        Case DbType.VarNumeric : Param_Type = SqlDbType.Variant
                        Case DbType.Xml : Param_Type = SqlDbType.Xml
                    End Select
                    Return DirectCast(Cmd, SqlClient.SqlCommand).Parameters.Add(Name, Param_Type, Size, SourceColumn)
            End Select
            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Decides by TypeCode, so an enum counts as numeric through its underlying integer type.
    ''' Nothing gives TypeCode.Empty and returns False, and Nullable(Of Integer) reports Object and
    ''' also returns False.
    ''' </summary>
    Friend Function IsTypeNumeric(ByVal type As Type) As Boolean
        Select Case System.Type.GetTypeCode(type)
            Case TypeCode.Empty, TypeCode.Object, TypeCode.DBNull, TypeCode.Boolean, _
                         TypeCode.Char, TypeCode.DateTime, TypeCode.String
                Return False
            Case TypeCode.SByte, TypeCode.Byte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, _
                     TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64, TypeCode.Single, _
                     TypeCode.Double, TypeCode.Decimal
                Return True
            Case Else
                Return False
        End Select
    End Function
    ''' <summary>
    ''' Only OleDb connections get an adapter. SQL becomes its select command, and Conn is neither
    ''' opened nor closed here.
    ''' </summary>
    Friend Function CreateAdapter(SQL As String, Conn As DbConnection) As DbDataAdapter
        Try
            If Conn Is Nothing Then
                Return Nothing
            End If
            Select Case True
                Case TypeOf Conn Is OleDbConnection : Return New OleDbDataAdapter(SQL, Conn)
                Case Else
                    Return Nothing
            End Select
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Opens a Jet 4.0 connection to DBPath and, if that throws, tries an ACE 12.0 one. A non-empty
    ''' Pwd is added as the database password, and ReadOnly adds Mode=1 for read-only access.
    ''' Returns an open connection the caller must dispose, or Nothing when both attempts fail.
    ''' </summary>
    Friend Function CreateConnection(DBPath As String, [ReadOnly] As Boolean, Optional Pwd As String = "") As DbConnection
        Dim conn As DbConnection = Nothing
        Try
            ' DBPath is concatenated as is, so a path containing a semicolon would split the
            ' connection string.
            conn = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & DBPath)
            If String.IsNullOrEmpty(Pwd) = False Then
                conn.ConnectionString = conn.ConnectionString & ";Jet OLEDB:Database Password=" & Pwd
            End If
            If [ReadOnly] Then
                conn.ConnectionString = conn.ConnectionString & ";Mode=1"
            End If
            conn.Open()
            Return conn
        Catch ex As Exception
            ' The failed Jet connection is disposed before the ACE attempt so it holds no
            ' resources.
            Try
                If conn IsNot Nothing Then
                    conn.Dispose()
                    conn = Nothing
                End If
                conn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & DBPath)
                If String.IsNullOrEmpty(Pwd) = False Then
                    conn.ConnectionString = conn.ConnectionString & ";Jet OLEDB:Database Password=" & Pwd
                End If
                If [ReadOnly] Then
                    conn.ConnectionString = conn.ConnectionString & ";Mode=1"
                End If
                conn.Open()
                Return conn
            Catch ex2 As Exception
                ' Any partly built ACE connection is disposed here, and conn is then Nothing, so
                ' the result is Nothing.
                Try
                    If conn IsNot Nothing Then
                        conn.Dispose()
                        conn = Nothing
                    End If
                    Return conn
                Catch ex3 As Exception
                    If conn IsNot Nothing Then
                        conn.Dispose()
                        conn = Nothing
                    End If
                    Return Nothing
                End Try
            End Try
        End Try
    End Function
End Module
End Namespace
