' Checks numeric and GPS fields of inspection records against rules and reports each problem
' through LogDataProblem, tagged with the class's current inspection name and type.
' NASSCOMinMaxValidate looks up one Valid_MinMax rule in the logic database for a field, an
' inspection type and a unit system. It then checks the value's range, its decimal places and its
' rounding to an eighth. It builds its messages with the three phrase helpers and DecimalPortion.
' InspectionDataExists and GPSCoordinatesValidate read source data, either from mconSource or from
' a recordset the caller passes in, and MACPConnectionName builds a label for a connection from
' two ADO fields.
Namespace PT.NASSCO
Partial Public Class NASSCOValidate

#Region " ========== Validation Variables - Utilities: ========== "
    'ADO Objects...

    'Flag to know if we are validating a LorriLia formatted file...

    'Placeholders for Table/Field Info...

    'Source Data Placeholder...

#End Region

#Region " ========== Dirt Cheap Validation functions: ========== "

    ''' <summary>
    ''' Returns True as soon as either the conditions table or the connections table has a row for
    ''' the inspection. Otherwise only two fields of the inspection row decide the result. The table
    ''' names depend on mbValidateLorriLia.
    ''' </summary>
    Private Function InspectionDataExists(ByVal InspectionID As Long) As Boolean

        Dim blnExists As Boolean
        ' A single Recordset object is reused for all three queries, so each query must be closed
        ' before the next Open on the same object.
        Dim rs As ADOR.Recordset
        Dim strSql As String

        'First check the DETAILS table (LorriLia)...
        rs = New ADOR.Recordset
        ' The same inspection key is called MHID in the one table layout and InspectionID in the
        ' other, so both the table name and the key column switch on mbValidateLorriLia.
        If mbValidateLorriLia Then
            strSql = "SELECT * FROM Details " & _
                "WHERE MHID = " & InspectionID
        Else
            strSql = "SELECT * FROM MH_Conditions " & _
                "WHERE InspectionID = " & InspectionID
        End If

        ' A static cursor is opened so that RecordCount holds the real row count; the test below
        ' depends on that number.
        rs.Open(strSql, mconSource, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)

        ' Any row is enough, so the method returns at once and never runs the later queries.
        If rs.RecordCount > 0 Then
            'Data Exists in the CONDITIONS table...
            InspectionDataExists = True
            rs.Close()
            Exit Function
        End If
        rs.Close()

        'Next, check the CONNECTIONS table...
        If mbValidateLorriLia Then
            strSql = "SELECT * FROM MHRuns " & _
                    "WHERE MHID = " & InspectionID
        Else
            strSql = "SELECT * FROM MH_Connections " & _
                "WHERE InspectionID = " & InspectionID
        End If

        rs.Open(strSql, mconSource, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)

        If rs.RecordCount > 0 Then
            'Data Exists in the CONNECTIONS table...
            InspectionDataExists = True
            rs.Close()
            Exit Function
        End If
        rs.Close()

        'Finally, check the INSPECTIONS table (Will never return a record if all fields are Null)...
        If mbValidateLorriLia Then
            strSql = "SELECT * FROM Manholes " & _
                    "WHERE MHID = " & InspectionID
        Else
            strSql = "SELECT * FROM MH_Inspections " & _
                "WHERE InspectionID = " & InspectionID
        End If

        rs.Open(strSql, mconSource, ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)

        ' ToString on a DBNull value gives an empty string, so a null field counts as having no
        ' data, just like a zero-length text value.
        blnExists = rs.Fields("Frame_Seal_Inflow").Value.ToString.Length > 0
        blnExists = blnExists Or rs.Fields("Chimney_InI").Value.ToString.Length > 0
        rs.Close()

        Return blnExists

    End Function

    ''' <summary>
    ''' Finds the one Valid_MinMax rule that matches this field, inspection type and unit system,
    ''' and checks dbValue against it for its minimum, its maximum, its decimal count and its
    ''' rounding to an eighth. Every problem goes to LogDataProblem with ErrorPrefix in front of the
    ''' message. Any exception inside the outer Try is caught, and the method returns without
    ''' logging it.
    ''' </summary>
    Private Sub NASSCOMinMaxValidate(ByVal dbValue As String, _
        ByVal inspType As InspectionTypes, ByVal FieldName As String, _
        ByVal Imperial As Boolean, ByVal ErrorPrefix As String, ByVal InspectionID As Long)
        '---------------------------------------------------------------------------------
        ' Created: 01/18/2006
        ' Revisions:
        ' 02/09/2006 - Extended Datalength on the ErrorPrefix to send from the field
        ' 01/31/2008 - Added handling for Rim_to_Grade and Rim_to_Invert when converting
        '                       from imperial to Metric
        ' 07/21/2011 - Added functionality to convert imperial height measurement to metric
        ' 11/20/2013 - Changed error message on metric value detect
        ' 02/19/2016 - Added Grade_to_Invert to the same metric to imperial
        '                       conversion list in the code above.
        '---------------------------------------------------------------------------------
        Dim sngDBTest As Double
        Dim strTestFieldName As String
        Dim strHitOrMiss As String
        Dim rs As ADOR.Recordset
        Dim sngInvalid As Single
        Dim strWhere As String
        Dim strSql As String
        Dim strDecimals As String
        Dim blnSmallScale As Boolean
        Dim strPhrase As String
        Dim valid As Boolean
        Dim strOther As String
        Dim blnFieldExists As Boolean

        'Open a connection to the recordset...
        rs = New ADOR.Recordset

        'Initialize
        strOther = ""

        Try
            ' This flag is True only when a prefix was supplied and the inspection is not a
            ' manhole connection. Each LogDataProblem call below receives its negation.
            blnFieldExists = (ErrorPrefix.Length > 0) And (inspType <> InspectionTypes.itMHConnection)

            'Get the field name in a format we can use to check in the logic file...
            strTestFieldName = FieldName

            ' Field names that contain one of these three phrases are reduced to a base name, so
            ' every variant shares one rule row. For example, "Rim_to_Invert_(U)" is looked up as
            ' "Rim_to_Invert". The tests run in order, so the last one that matches decides the
            ' name.
            If FieldName.ToLower.Contains("rim_to_grade") Then
                strTestFieldName = "Rim_to_Grade"
            End If

            If FieldName.ToLower.Contains("rim_to_invert") Then
                strTestFieldName = "Rim_to_Invert"
            End If

            If FieldName.ToLower.Contains("grade_to_invert") Then
                strTestFieldName = "Grade_to_Invert"
            End If

            'Place the proper SQL-where clause...
            Select Case inspType
                Case InspectionTypes.itManhole, InspectionTypes.itMainline, InspectionTypes.itLateral, InspectionTypes.itMHConnection
                    ' The InspectionTypes column is read as a bit set. For example, with an enum
                    ' value of 4 and a column value of 6: 6 \ 4 = 1, and 1 mod 2 = 1, so the rule
                    ' applies. Any other inspection type only needs a column value above zero.
                    strWhere = "((InspectionTypes \ " & CInt(inspType) & ") mod 2) = 1"
                Case Else
                    strWhere = "InspectionTypes > 0"
            End Select

            'Determine if we should be checking Imperial values or Metric Values...
            If Imperial Then
                ' ImperialFlag 1 marks a rule for imperial values only, 2 a rule for metric only,
                ' and 3 a rule for both systems.
                strHitOrMiss = "(ImperialFlag = 1 OR ImperialFlag = 3)"
            Else
                strHitOrMiss = "(ImperialFlag = 2 OR ImperialFlag = 3)"
            End If

            ' Single quotes in the field name are doubled so that the name stays inside the SQL
            ' string literal.
            strSql = "SELECT * FROM Valid_MinMax WHERE FieldName ='" & _
                    strTestFieldName.Replace("'", "''") & "' AND " & _
                    strWhere & " AND " & strHitOrMiss

            ' The logic database is connected only the first time it is needed.
            If IsNothing(mconLogic) Then LogicFileConnect(msngValidationMajorVersion)

            rs.Open(strSql, mconLogic, _
                     ADOR.CursorTypeEnum.adOpenStatic, ADOR.LockTypeEnum.adLockReadOnly)

            ' Checks run only when exactly one rule matches. With no rule, or with more than one,
            ' nothing is logged.
            If rs.RecordCount = 1 Then
                'Convert the TEST Value to a numeric...
                Try
                    ' If the conversion fails, sngDBTest keeps its last value, and the value is
                    ' judged with that value instead.
                    sngDBTest = CDbl(dbValue)
                Catch objException As Exception
                    'It's invalid - the checks below will report it...
                End Try

                ' Small scale means that the rule's metric unit text contains "milli" or that its
                ' imperial unit text contains "in". It picks millimeters or inches over meters or
                ' feet in the messages.
                blnSmallScale = (rs.Fields("MetricUnits").Value.ToString.ToLower.Contains("milli") Or rs.Fields("ImperialUnits").Value.ToString.ToLower.Contains("in"))


                '****************** MIN *********************

                If sngDBTest < CSng(rs.Fields("MinVal").Value) Then
                    ' A value below the minimum is logged unless both custom settings are on and
                    ' the field is one of the two Rim_to_Invert variants. Because the maximum
                    ' checks sit in an ElseIf, a value below the minimum is never tested against
                    ' them.
                    valid = True
                    If My.Settings.BrilelioCustom Then
                        If My.Settings.BrilelioRimToInvertNegativeIgnore Then
                            If FieldName = "Rim_to_Invert_(U)" OrElse FieldName = "Rim_to_Invert_(D)" Then
                                valid = False
                            End If
                        End If
                    End If

                    If valid Then
                        LogDataProblem(mCurrentInspectionNameProc, _
                        ErrorPrefix & "The [" & _
                        FieldName & "] value " & dbValue & _
                        " is less than the valid minimum value of " & _
                        rs.Fields("MinVal").Value.ToString & ".", _
                        DataProblem.dpProcedural, Not blnFieldExists, mCurrentInspectionTypeProc, InspectionID)
                    End If


                    '****************** MAX *********************

                ElseIf sngDBTest > CSng(rs.Fields("MaxValConvertable").Value) Then
                    ' There are two upper limits. A value above MaxVal is out of range. A value
                    ' above MaxValConvertable but not above MaxVal is still allowed, but gets the
                    ' conversion message below.
                    If sngDBTest > CSng(rs.Fields("MaxVal").Value) Then
                        ' When the rule has no unit text at all, the value is reported as unclear
                        ' with the bare limit, because there are no units to put into a phrase.
                        If Not HasData(rs.Fields("MetricUnits").Value) And Not HasData(rs.Fields("ImperialUnits").Value) Then
                            LogDataProblem(mCurrentInspectionNameProc, _
                                ErrorPrefix & "The [" & _
                                FieldName & "] value " & dbValue & _
                                " exceeds a reasonable threshhold for valid data (" & _
                                rs.Fields("MaxVal").Value.ToString & ").", _
                                DataProblem.dpUnclear, Not blnFieldExists, mCurrentInspectionTypeProc, InspectionID)
                        Else
                            ' MeasurementExceededPhrase gets Not Imperial as its metric flag, so
                            ' the units shown match the system that the rule was chosen for.
                            LogDataProblem(mCurrentInspectionNameProc, _
                            ErrorPrefix & "The [" & FieldName & "] measurement " & _
                            MeasurementExceededPhrase(dbValue, _
                                CSng(rs.Fields("MaxVal").Value), _
                                Not Imperial, blnSmallScale), _
                                DataProblem.dpProcedural, Not blnFieldExists, mCurrentInspectionTypeProc, InspectionID)
                        End If
                    Else

                        ' As at the minimum check, the same two Rim_to_Invert variants can be
                        ' excluded from this message by a second custom setting.
                        valid = True
                        If My.Settings.BrilelioCustom Then
                            If My.Settings.BrilelioRimToInvertLargeIgnore Then
                                If FieldName = "Rim_to_Invert_(U)" OrElse FieldName = "Rim_to_Invert_(D)" Then
                                    valid = False
                                End If
                            End If
                        End If

                        If valid Then
                            ' dbValue is converted again here, now to Single, to fill the phrase
                            ' with the number and its converted value.
                            strPhrase = MeasurementPhrase(CSng(dbValue), _
                                CSng(rs.Fields("MaxValConvertable").Value), _
                                Not Imperial, blnSmallScale)

                            ' Only the imperial branches of MeasurementPhrase produce the text
                            ' "valid in both", so imperial values are logged as unclear and metric
                            ' values as procedural.
                            If strPhrase.Contains("valid in both") Then
                                LogDataProblem(mCurrentInspectionNameProc, _
                                 ErrorPrefix & "The [" & FieldName & "] measurement is " & strPhrase, _
                                 DataProblem.dpUnclear, Not blnFieldExists, mCurrentInspectionTypeProc, InspectionID)
                            Else
                                LogDataProblem(mCurrentInspectionNameProc, _
                                 ErrorPrefix & "The [" & FieldName & "] measurement is " & strPhrase, _
                                 DataProblem.dpProcedural, Not blnFieldExists, mCurrentInspectionTypeProc, InspectionID)
                            End If
                        End If
                    End If

                End If

                ' A value that cannot be converted throws here, and the outer Catch skips the
                ' decimal checks for it.
                strDecimals = DecimalPortion(CDbl(dbValue))

                If HasData(rs.Fields("Decimals").Value) Then
                    ' The rule's Decimals column is the largest allowed number of digits after the
                    ' point. For example, with Decimals = 1, the value 2.25 gives "25", and its
                    ' length of 2 is more than 1, so the value is logged.
                    If strDecimals.Length > CInt(rs.Fields("Decimals").Value) Then
                        LogDataProblem(mCurrentInspectionNameProc, _
                            ErrorPrefix & MeasurementAccuracyPhrase(FieldName, _
                            dbValue.ToString, CInt(rs.Fields("Decimals").Value), _
                            Not Imperial, blnSmallScale), _
                            DataProblem.dpProceduralFoolish, _
                            Not blnFieldExists, mCurrentInspectionTypeProc, InspectionID)
                    End If
                End If

                'Check for values that must be rounded to the nearest 1/8 inch...
                If CBool(rs.Fields("NearestEighth").Value) Then
                    ' This check needs the digits after the point; a whole number such as 3 gives
                    ' an empty string and always passes.
                    If strDecimals.Length > 0 Then
                        'The value has decimals...
                        sngInvalid = CSng(Val("0." & strDecimals) / 0.125)
                        ' Dividing the fraction by 0.125 gives a whole number only for multiples
                        ' of an eighth. For example, 2.375 gives 0.375 / 0.125 = 3, which passes,
                        ' while 2.3 gives 0.3 / 0.125 = 2.4, which is logged.
                        If sngInvalid <> Int(sngInvalid) Then
                            LogDataProblem(mCurrentInspectionNameProc, _
                                ErrorPrefix & "The [" & FieldName & "] value " & dbValue & _
                                " is considered 'too accurate'.  The measurement must be " & _
                                "rounded to the nearest 1/8 inch for compliance.", _
                                DataProblem.dpProceduralFoolish, _
                                Not blnFieldExists, mCurrentInspectionTypeProc, InspectionID)
                        End If
                    End If
                End If
            ElseIf rs.RecordCount > 1 Then
                'Unsupported situation - more than one matching rule...
            End If

            'Clean Up
            rs.Close()
        Catch ex As Exception
            'Disregard this partial record!
            Try
                ' The close is wrapped in its own Try because the recordset may never have been
                ' opened if the error came before Open.
                rs.Close()
            Catch exClose As Exception
            End Try
        End Try

        ' Clears the reference to the COM recordset once it is no longer needed.
        rs = Nothing
    End Sub

    ''' <summary>
    ''' Builds the end of the out-of-range message: the value as given, with a unit mark (mm, m, ″
    ''' or ′), then the limit in words. For example, "40″ exceeds the maximum valid measurement of
    ''' 36 inches."
    ''' </summary>
    Private Function MeasurementExceededPhrase(ByVal value As String, ByVal sngMax As Single, ByVal metric As Boolean, ByVal smallscale As Boolean) As String
        Dim strReturn As String

        If metric Then
            If smallscale Then
                strReturn = value & "mm exceeds the maximum valid measurement of " & CStr(sngMax) & " millimeters."
            Else
                strReturn = value & "m exceeds the maximum valid measurement of " & CStr(sngMax) & " meters."
            End If
        Else
            If smallscale Then
                strReturn = value & "″ exceeds the maximum valid measurement of " & CStr(sngMax) & " inches."
            Else
                strReturn = value & "′ exceeds the maximum valid measurement of " & CStr(sngMax) & " feet."
            End If
        End If

        Return strReturn
    End Function

    ''' <summary>
    ''' Gives the value together with its converted value in the other system, then the limit of
    ''' MaxValConvertable. Only the two imperial branches state that the limit is valid in both
    ''' systems, and NASSCOMinMaxValidate checks for that text.
    ''' </summary>
    Private Function MeasurementPhrase(ByVal value As Single, ByVal sngMax As Single, ByVal metric As Boolean, ByVal smallscale As Boolean) As String
        Dim strReturn As String

        If metric Then
            If smallscale Then
                ' 25.4 mm make one inch and 0.3048 m one foot. For example, 2 m / 0.3048 is about
                ' 6.56, which "#.0" shows as "6.6".
                strReturn = CStr(value) & "mm (" & Format(value / 25.4, "#.0") & "″).  The maximum valid measurement is " & CStr(sngMax) & " mm. "
            Else
                strReturn = CStr(value) & "m (" & Format(value / 0.3048, "#.0") & "′). The maximum valid measurement is " & CStr(sngMax) & " meters."
            End If
        Else
            If smallscale Then
                ' The millimeter values are rounded to whole numbers with CInt. For example, 30″
                ' gives 762 mm.
                strReturn = CStr(value) & "″ (" & CInt(value * 25.4) & " mm). The maximum value that is valid in both supported systems of measurement is " & CStr(sngMax) & " inches (" & CInt(sngMax * 25.4) & " mm)."
            Else
                ' ChrW(&H200C) is the Unicode zero-width non-joiner, placed between the number and
                ' the ASCII apostrophe used as the feet mark. For example, 10 feet gives "3.048
                ' m".
                strReturn = CStr(value) & ChrW(&H200C) & "' (" & Format(value * 0.3048, "#.000") & " m). The maximum value that is valid in both supported systems of measurement is " & CStr(sngMax) & " feet (" & Format(sngMax * 0.3048, "#.000") & " m)."
            End If
        End If

        Return strReturn
    End Function

    ''' <summary>
    ''' Builds the message for a value with too many decimals: a fixed opening, then text that
    ''' depends on the field name.
    ''' </summary>
    Private Function MeasurementAccuracyPhrase(ByVal fieldName As String, ByVal value As String, ByVal decimals As Integer, ByVal metric As Boolean, ByVal smallscale As Boolean) As String
        Dim strReturn As String
        Dim strDescriptor As String
        Dim strMeasurement As String

        If metric Then
            If smallscale Then
                strDescriptor = " in millimeters "
                strMeasurement = value & "mm"
            Else
                strDescriptor = " in meters "
                strMeasurement = value & "m"
            End If
        Else
            If smallscale Then
                strDescriptor = " in inches "
                strMeasurement = value & "″"
            Else
                strDescriptor = " in feet "
                strMeasurement = value & "′"
            End If
        End If

        'Decimals
        strReturn = "The [" & fieldName & "] measurement " & strMeasurement & _
            " exceeds the accuracy limits established by the NASSCO Data Dictionary.  "

        ' The two dimension fields hold mixed kinds of units, so they get a fixed text that lists
        ' their allowed units and precisions. Every other field states the number of decimals from
        ' the rule in the unit chosen above.
        Select Case fieldName

            Case "Value_1st_Dimension", "Dimension1"
                If metric Then
                    strReturn = strReturn & "  The [" & fieldName & "] column " & _
                    "may contain measurements in millimeters, meters, degrees, an " & _
                    "unspecified metric volume, or a unitless quantity.  " & _
                    "Measurements may be to the nearest integer, the nearest tenth " & _
                    "(one decimal place) or the nearest thousandth (3 decimal places)."
                Else
                    strReturn = strReturn & "  The [" & fieldName & "] column " & _
                        "may contain measurements in inches, feet, degrees, gallons, " & _
                        "or a unitless quantity.  Measurements may be to the nearest " & _
                        "integer, the nearest tenth (one decimal place) or the nearest " & _
                        "thousandth (3 decimal places)."
                End If

            Case "Value_2nd_Dimension", "Dimension2"
                If metric Then
                    strReturn = strReturn & "  The [" & fieldName & "] column " & _
                    "may contain measurements in millimeters, meters, or an " & _
                    "unspecified metric pressure.  Measurements may be to the " & _
                    "nearest integer, the nearest tenth (one decimal place) or the " & _
                    "nearest thousandth (3 decimal places)."
                Else
                    strReturn = strReturn & "  The [" & fieldName & "] column " & _
                        "may contain measurements in inches, feet, or psi.  Measurements " & _
                        "may be to the nearest integer, the nearest tenth (one decimal place) " & _
                        "or the nearest thousandth (3 decimal places)."
                End If

            Case Else
                ' The count changes the wording: 0 gives "the nearest integer", 1 gives "(1)
                ' decimal place", and for example 3 gives "(3) decimal places".
                If decimals = 0 Then
                    strReturn = strReturn & fieldName & " is measured" & strDescriptor & "to the nearest integer."
                ElseIf decimals = 1 Then
                    strReturn = strReturn & fieldName & " is measured" & strDescriptor & "to (1) decimal place."
                Else
                    strReturn = strReturn & fieldName & " is measured" & strDescriptor & "to (" & decimals & ") decimal places."
                End If

        End Select

        Return strReturn
    End Function

    ''' <summary>
    ''' Returns the digits after the decimal point in the number's default ToString form, or an
    ''' empty string when there are none. For example, 12.5 gives "5" and 3.0 gives "" because it
    ''' formats as "3".
    ''' </summary>
    Private Function DecimalPortion(ByVal Number As Double) As String
        Dim intStart As Integer
        Dim strDecimals As String

        ' vbBinaryCompare makes the search for the point an exact character match.
        intStart = InStr(1, Number.ToString(), ".", vbBinaryCompare)

        If intStart > 0 Then
            'Take everything past the decimal point...
            strDecimals = Mid(Number.ToString(), intStart + 1)

            ' Digits that are all zeros count as no decimals, so later checks treat the value as a
            ' whole number.
            If Val(strDecimals) = 0 Then
                strDecimals = ""
            End If
        Else
            strDecimals = ""
        End If

        Return strDecimals
    End Function

    ''' <summary>
    ''' The label depends on the direction field's name. A field named Outgoing is read as a
    ''' Boolean, while any other field is shown as its text when it has a value. For example, pipe
    ''' "3" with a direction field holding "A" gives "Connection Pipe #3 (A)".
    ''' </summary>
    Private Function MACPConnectionName(ByVal objPipeNumber As ADOR.Field, ByVal objDirection As ADOR.Field) As String
        '----------------------------------------------------------------------
        ' Returns a string which identifies a connection by its 'Pipe #'
        ' ([Null] if Empty) and its Direction, if that Direction is specified.
        '----------------------------------------------------------------------
        Dim strPipe As String
        Dim strDirection As String

        'MACP/LACP fix
        If IsDBNull(objPipeNumber.Value) OrElse objPipeNumber.Value.ToString.Length = 0 Then
            ' The spaces around [Null] are part of the label, so with a direction the result holds
            ' two spaces before the parenthesis.
            strPipe = " [Null] "
        Else
            strPipe = objPipeNumber.Value.ToString
        End If

        ' CBool on a null Outgoing value throws, so this branch expects the field to hold a value.
        If objDirection.Name = "Outgoing" Then
            If CBool(objDirection.Value) Then
                strDirection = " (Outgoing)"
            Else
                strDirection = " (Incoming)"
            End If
        ElseIf IsDBNull(objDirection.Value) OrElse objDirection.Value.ToString.Length = 0 Then
            strDirection = ""
        Else
            strDirection = " (" & objDirection.Value.ToString & ")"
        End If

        ' The pipe text and the direction text are joined with no separator of their own.
        Return ("Connection Pipe #" & strPipe & strDirection)
    End Function

    ''' <summary>
    ''' Reads four optional GPS fields from the current row, notes which ones hold values, then logs
    ''' missing partner fields and coordinates out of range. Each field block ends at a label so
    ''' that the code always goes on to the next field.
    ''' </summary>
    Private Sub GPSCoordinatesValidate(ByVal rsSource As ADOR.Recordset, ByVal InspectionID As Long)
        Dim sngNorthing As Double
        Dim sngEasting As Double
        Dim strSystem As String
        Dim sngElevation As Single
        Dim blnNorthing As Boolean = True
        Dim blnEasting As Boolean = True
        Dim blnSystem As Boolean = True
        Dim blnElevation As Boolean = True
        Dim blnGoodType As Boolean = True

        'Northing
        If FieldExists(rsSource, "Northing") Then
            ' The Try catches errors from reading or converting the field. For Northing and
            ' Easting, such an error clears blnGoodType, which later turns off the range checks.
            Try
                If IsDBNull(rsSource.Fields("Northing").Value) Then
                    blnNorthing = False
                    ' A null field jumps to the label that follows this block, which is the same
                    ' point that the other branches reach.
                    GoTo skip
                Else
                    If rsSource.Fields("Northing").Value.ToString.Length = 0 Then
                        blnNorthing = False
                    Else
                        'XML's Datatype conversion failure
                        sngNorthing = Val(rsSource.Fields("Northing").Value)
                    End If
                End If
            Catch ex As Exception
                ' A failed read keeps blnNorthing True, so the pairing checks still see a
                ' Northing, while the numeric checks are turned off by blnGoodType.
                blnGoodType = False
            End Try
        Else
            ' A missing column also clears blnGoodType, so a row without Northing or Easting never
            ' gets the range checks.
            blnGoodType = False
            blnNorthing = False
        End If

skip:

        'Easting
        If FieldExists(rsSource, "Easting") Then
            Try
                If IsDBNull(rsSource.Fields("Easting").Value) Then
                    blnEasting = False
                    GoTo skip2
                Else
                    If rsSource.Fields("Easting").Value.ToString.Length = 0 Then
                        blnEasting = False
                    Else
                        'XML's Datatype conversion failure
                        sngEasting = Val(rsSource.Fields("Easting").Value)
                    End If
                End If
            Catch ex As Exception
                blnGoodType = False
            End Try
        Else
            blnGoodType = False
            blnEasting = False
        End If
skip2:

        'Coordinate_System
        If FieldExists(rsSource, "Coordinate_System") Then
            Try
                If IsDBNull(rsSource.Fields("Coordinate_System").Value) Then
                    blnSystem = False
                    GoTo skip3
                Else
                    If rsSource.Fields("Coordinate_System").Value.ToString.Length = 0 Then
                        blnSystem = False
                    Else
                        strSystem = rsSource.Fields("Coordinate_System").Value.ToString
                    End If
                End If
            Catch ex As Exception
                blnSystem = False
            End Try
        Else
            blnSystem = False
        End If
skip3:

        'Elevation
        If FieldExists(rsSource, "Elevation") Then
            Try
                If IsDBNull(rsSource.Fields("Elevation").Value) Then
                    blnElevation = False
                    GoTo skip4
                Else
                    If rsSource.Fields("Elevation").Value.ToString.Length = 0 Then
                        blnElevation = False
                    Else
                        ' Elevation uses CSng, so text that is not numeric throws here and is
                        ' treated as if no elevation were present.
                        sngElevation = CSng(rsSource.Fields("Elevation").Value)
                    End If
                End If
            Catch ex As Exception
                blnElevation = False
            End Try
        Else
            blnElevation = False
        End If

skip4:

        ' Each coordinate needs its partner and the coordinate system. Northing without Easting
        ' and without a system logs two separate problems.
        If blnNorthing Then
            If Not blnEasting Then
                LogDataProblem(mCurrentInspectionNameProc, _
                    "When a GPS Northing coordinate is recorded, a corresponding " & _
                    "GPS Easting coordinate is required.", _
                    DataProblem.dpProcedural, True, mCurrentInspectionTypeProc, InspectionID)
            End If
            If Not blnSystem Then
                LogDataProblem(mCurrentInspectionNameProc, _
                    "When a GPS Northing coordinate is recorded, the coordinate system is required.", _
                    DataProblem.dpProcedural, True, mCurrentInspectionTypeProc, InspectionID)
            End If
        End If

        If blnEasting Then
            If Not blnNorthing Then
                LogDataProblem(mCurrentInspectionNameProc, _
                    "When a GPS Easting coordinate is recorded, a corresponding " & _
                    "GPS Northing coordinate is required.", _
                    DataProblem.dpProcedural, True, mCurrentInspectionTypeProc, InspectionID)
            End If
            If Not blnSystem Then
                LogDataProblem(mCurrentInspectionNameProc, _
                    "When a GPS Easting coordinate is recorded, " & _
                    "the coordinate system is required.", _
                    DataProblem.dpProcedural, True, mCurrentInspectionTypeProc, InspectionID)
            End If
        End If

        If blnElevation Then
            If Not blnSystem Then
                LogDataProblem(mCurrentInspectionNameProc, _
                    "When GPS Elevation coordinate is recorded, " & _
                    "the coordinate system is required.", _
                    DataProblem.dpProcedural, True, mCurrentInspectionTypeProc, InspectionID)
            End If
        End If


        ' A system given with either coordinate missing logs one problem, no matter which
        ' coordinate is missing.
        If blnSystem Then
            If Not blnEasting Or Not blnNorthing Then
                LogDataProblem(mCurrentInspectionNameProc, _
                    "When a GPS coordinate system is specified, GPS coordinates (Northing and " & _
                    "Easting) are required.", _
                    DataProblem.dpProcedural, True, mCurrentInspectionTypeProc, InspectionID)
            End If
        End If

        ' Range checks run only when both coordinates are present and were read without error.
        If blnNorthing And blnEasting And blnGoodType Then
            ' The point (0, 0) is logged as unclear, not as invalid, and appears as "0.00000°N
            ' 0.00000°E".
            If sngNorthing = 0 And sngEasting = 0 Then
                Dim strNorthing As String = Format(sngNorthing, "0.00000°N")
                Dim strEasting As String = Format(sngEasting, "0.00000°E")

                LogDataProblem(mCurrentInspectionNameProc, _
                    "The GPS coordinates " & strNorthing & " " & _
                    strEasting & " are several hundred miles from the " & _
                    "nearest land mass.", DataProblem.dpUnclear, True, mCurrentInspectionTypeProc, InspectionID)

            End If

            ' The limits are compared as plain degrees. For example, a Northing of 95 or an
            ' Easting of -181 is logged, while exactly 90 or -180 passes.
            If sngNorthing > 90 Or sngNorthing < -90 Then
                LogDataProblem(mCurrentInspectionNameProc, _
                    "The GPS Northing coordinate must be between " & _
                    "-90 (the South Pole) and 90 (the North Pole).  " & _
                    "The value " & CStr(sngNorthing) & " is invalid.", _
                    DataProblem.dpProcedural, True, mCurrentInspectionTypeProc, InspectionID)
            End If

            If sngEasting > 180 Or sngEasting < -180 Then
                LogDataProblem(mCurrentInspectionNameProc, _
                    "The GPS Easting coordinate must be between " & _
                    "-180 (maximum West) and 180 (maximum East).  The " & _
                    "value " & CStr(sngEasting) & " is not valid.", _
                    DataProblem.dpProcedural, True, mCurrentInspectionTypeProc, InspectionID)
            End If
        End If
    End Sub
#End Region

End Class
End Namespace
