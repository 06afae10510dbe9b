Imports PT.PACPTableHandler
Imports PT.MACPTableHandler

Namespace PT.NASSCO
Partial Public Class NASSCOValidate
    Implements IDisposable

#Region "Value Substitution"

    Private Function PlaceholderValue(ByVal field As ADOR.Field) As Object
        'Sets values for formatting purposes - NOT for saving to database
        Select Case field.Name
            Case "Surveyed_By", "Certificate_Number", "Street", "City", "Manhole_Number"
                ' The text "NULL" is an ordinary string, not a database null.
                Return "NULL"
            Case "Date"
                ' Today's date with the time part set to midnight.
                Return Now.Date
            Case "MH_Use", "Location_Code", "Surface_Type", "Cover_Shape", "Cover_Material", "Cone_Material", "Wall_Material"
                Return "Other"
            Case "Purpose"
                Return "Not known"
            Case "Access_Type"
                Return "Manhole"
            Case "Inspection_Status"
                Return "Surface Inspection"
            Case "Inspection_Level"
                Return "Level 1"
            Case "Bench_Present"
                Return "Yes"
            Case "Direction"
                Return "In"
            Case "Special_Condition"
                Return "Force Main"
            Case Else
                ' Catches material fields not named above, such as "Bench_Material" or
                ' "Chimney_Material1".
                If field.Name.Contains("Material") = True Then
                    Return "Other"
                ElseIf FieldIsNumeric(field) = True Then
                    ' When FieldIsNumeric reports the field as numeric, -1 stands in. Any other
                    ' field returns Nothing.
                    Return -1
                End If
        End Select

    End Function

    ''' <summary>
    ''' The result starts as the input, so only the cases below that assign a new value change it.
    ''' The fractional version matters: 4.3 and 4.4 select different rules in the lower branch.
    ''' </summary>
    Private Function SubstituteValue(ByVal fieldName As String, ByVal valueName As String, _
            ByVal sngTargetVersion As Single) As String
        'Substitutes one value for another in the database save

        SubstituteValue = valueName

        ' A target of 6 or above, such as 6.0 or 6.5, takes this branch; 4.4 or 5 goes to the
        ' lower branch.
        If sngTargetVersion >= 6 Then
            'Substitute version 6 values
            Select Case fieldName
                Case "Seal_Condition"
                    ' Every value except "Sound", including an empty string, is saved as
                    ' "Defective".
                    If valueName <> "Sound" Then SubstituteValue = "Defective"

                Case "Component"
                    ' Full component names become short codes, e.g. "Cone Interior" → "COI". A
                    ' value that is already a code, or is unknown, passes through.
                    Select Case valueName
                        Case "Bench"
                            SubstituteValue = "B"
                        Case "Channel"
                            SubstituteValue = "C"
                        Case "Chimney Exterior"
                            SubstituteValue = "CME"
                        Case "Chimney Interior"
                            SubstituteValue = "CMI"
                        Case "Cone Exterior"
                            SubstituteValue = "COE"
                        Case "Cone Interior"
                            SubstituteValue = "COI"
                        Case "Wall Exterior"
                            SubstituteValue = "WE"
                        Case "Wall Interior"
                            SubstituteValue = "WI"
                    End Select

                ' These material lists keep the named values and merge concrete variants. Anything
                ' else becomes "Not Known". For example, "Ductile Iron Pipe" here gives "Not
                ' Known", while under Cover_Material it gives "Ductile Iron".
                Case "Chimney_Material1", "Chimney_Material2", "Cone_Material", "Wall_Material", "Bench_Material", "Channel_Material"
                    Select Case valueName
                        Case "Asbestos Cement", "Brick", "Corrugated Metal", "Clay Tile", "Polyethylene", _
                                "Polypopylene", "Plastic/Steel Composite", "Polyvinyl Chloride", "Vitrified Clay"
                            'Unchanged - put here to avoid falling through to all the other cases
                        Case "Concrete Pipe (non-reinforced)", "Concrete segments (unbolted)"
                            SubstituteValue = "Concrete (non-reinforced)"
                        Case "Concrete segments (bolted)", "Reinforced Concrete Pipe"
                            SubstituteValue = "Concrete (reinforced)"

                        Case "Fiberglass Reinforced Pipe", "Glass Reinforced Cement"
                            SubstituteValue = "Fiberglass Reinforced"

                        ' Lower-case "Not known" is normalised to "Not Known". The Case Else below
                        ' gives the same result for any other unlisted value, including an empty
                        ' string.
                        Case "Not known"
                            SubstituteValue = "Not Known"
                        Case Else
                            SubstituteValue = "Not Known"
                    End Select

                ' Cover and frame materials accept a wider set of metals than the other material
                ' fields. Unlisted values still become "Not Known".
                Case "Cover_Material", "Frame_Material"
                    Select Case valueName
                        Case "Cast Iron"
                            'Unchanged - put here to avoid falling through to all the other cases
                        Case "Polyethylene", "Plastic/Steel Composite", "Polyvinyl Chloride"
                            'Unchanged - put here to avoid falling through to all the other cases

                        Case "Concrete Pipe (non-reinforced)", "Concrete segments (unbolted)"
                            SubstituteValue = "Concrete (non-reinforced)"
                        Case "Concrete segments (bolted)", "Reinforced Concrete Pipe"
                            SubstituteValue = "Concrete (reinforced)"

                        Case "Ductile Iron Pipe"
                            SubstituteValue = "Ductile Iron"

                        Case "Fiberglass Reinforced Pipe", "Glass Reinforced Cement"
                            SubstituteValue = "Fiberglass Reinforced"

                        Case "Steel Pipe"
                            SubstituteValue = "Steel"

                        Case "Not known"
                            SubstituteValue = "Not Known"
                        Case Else
                            SubstituteValue = "Not Known"
                    End Select

                ' Only the four listed shapes survive; any other value, including an empty string,
                ' becomes "Other".
                Case "Cover_Shape"
                    'Substitute version 6 values
                    Select Case valueName
                        Case "Circular"
                            'Unchanged - put here to avoid falling through to all the other cases
                        Case "Oval", "Rectangular", "Square"
                            'Unchanged - put here to avoid falling through to all the other cases

                        Case Else
                            SubstituteValue = "Other"
                    End Select

                ' Maps the older spellings to the version 6 ones; the lower branch below maps them
                ' back.
                Case "Inspection_Status"
                    Select Case valueName
                        Case "Decent Inspection"
                            SubstituteValue = "Descent Inspection"
                        Case "NI Traffic"
                            SubstituteValue = "Traffic"
                    End Select

                Case "MH_Use"
                    Select Case valueName
                        Case "Process"
                            SubstituteValue = "Processes"
                    End Select

                ' Listed condition codes are merged into "MGO" for version 6 targets.
                Case "ConditionCode"
                    Select Case valueName
                        Case "TR", "TRI", "TRD", "LD", "FBEM", "FBES"
                            SubstituteValue = "MGO"
                    End Select
                Case "Location_Code"
                    Select Case valueName
                        Case "Metallic Surface"
                            SubstituteValue = "Other"
                    End Select
                ' Naming this field here makes it return its value unchanged.
                Case "Pipe_Seal_Condition"
                    'Unchanged

                Case "Step_Number"
                    'Only allow numeric values against Step_Number; if it is something else, force it to "-1".
                    If IsNumeric(valueName) Then
                        SubstituteValue = valueName
                    Else
                        SubstituteValue = "-1"
                    End If
            End Select

        Else
            'sngTargetVersion < 6; Substitute version 4 values -------------------------------------------
            Select Case fieldName
                ' The inner test means a 4.x target keeps "Processes"; only targets below 4 get
                ' "Process".
                Case "Sewer_Use"
                    If sngTargetVersion < 4 Then
                        Select Case valueName
                            Case "Processes"
                                SubstituteValue = "Process"
                        End Select
                    End If

                Case "Shape"
                    If sngTargetVersion < 4 Then
                        Select Case valueName
                            Case "Trapezoidal"
                                SubstituteValue = "Trapezoid"
                        End Select
                    End If

                Case "Weather"
                    If sngTargetVersion < 4 Then
                        Select Case valueName
                            Case "Saturated"
                                SubstituteValue = "Heavy Rain"
                            Case "Damp"
                                SubstituteValue = "Light Rain"
                            Case "Very Dry"
                                SubstituteValue = "Dry"
                        End Select
                    End If

                Case "Location_Code"
                    ' This test is always true inside the lower branch. So "Ditch", "Building",
                    ' "Creek" and "Railway" become "Other" for any target below 6, while "Airport"
                    ' is changed only below 4. For example, at 4.4 "Railway" → "Other" but
                    ' "Airport" is kept.
                    If sngTargetVersion < 6 Then
                        '>= 4 but < 6
                        Select Case valueName
                            Case "Ditch", "Building", "Creek", "Railway"
                                SubstituteValue = "Other"
                        End Select
                        If sngTargetVersion < 4 Then
                            Select Case valueName
                                Case "Airport"
                                    SubstituteValue = "Other"
                            End Select
                        End If
                    End If

                ' Reverses the version 6 material names into the longer "Pipe" forms, e.g. "Steel"
                ' → "Steel Pipe". Values not listed, such as "Brick", pass through.
                Case "Cone_Material", "Chimney_Material1", "Chimney_Material2", "Wall_Material", _
                        "Bench_Material", "Channel_Material", "Cover_Material", "Frame_Material"
                    'Substitute version 4 values
                    Select Case valueName
                        Case "Corrugated Metal"
                            SubstituteValue = "Corrugated Metal Pipe"
                        Case "Concrete (non-reinforced)"
                            SubstituteValue = "Concrete Pipe (non-reinforced)"
                        Case "Concrete (reinforced)"
                            SubstituteValue = "Reinforced Concrete Pipe"
                        Case "Ductile Iron"
                            SubstituteValue = "Ductile Iron Pipe"
                        Case "Fiberglass Reinforced"
                            SubstituteValue = "Fiberglass Reinforced Pipe"
                        Case "Vitrified Clay"
                            SubstituteValue = "Vitrified Clay Pipe"
                        Case "Steel"
                            SubstituteValue = "Steel Pipe"
                    End Select

                Case "Material"
                    Select Case valueName
                        'This is necessary because the Cover_Material and Frame_Material checklists, while different in version 4
                        'vs version 4.4, are combined into a "Material" check list in the validation screen for version 4.
                        Case "Pre-stressed Concrete Cylinder Pipe"
                            ' A target of 4.0 saves "Reinforced Concrete Pipe"; a target of 4.4
                            ' keeps the original value.
                            If sngTargetVersion < 4.4 Then SubstituteValue = "Reinforced Concrete Pipe"
                        Case "Segmented Block"
                            If sngTargetVersion < 4.4 Then SubstituteValue = "Other"
                    End Select

                Case "Seal_Condition"
                    Select Case valueName
                        ' "Defective" from the version 6 list becomes "Cracked"; the Case Else
                        ' branch returns the value as given.
                        Case "Defective"
                            SubstituteValue = "Cracked"
                        Case Else
                            SubstituteValue = valueName
                    End Select

                Case "Inspection_Status"
                    Select Case valueName
                        Case "Descent Inspection"
                            SubstituteValue = "Decent Inspection"
                        Case "Traffic"
                            SubstituteValue = "NI Traffic"
                    End Select

                Case "Adjustment_Ring_Type", "Cover_Insert_Type"
                    'In version 4, "None" list entries are "(blank)" in later versions
                    Select Case valueName
                        Case "None"
                            ' "None" is saved as an empty string for these fields.
                            SubstituteValue = ""
                    End Select
                Case "Purpose"
                    Select Case valueName
                        Case "Sewer System Evaluation Survey"
                            ' This purpose is saved as an empty string for lower targets.
                            SubstituteValue = ""
                    End Select
                Case "Evidence_Surcharge"
                    'Values changed from Yes on version 4 to YesSR on version 6.
                    Select Case valueName
                        ' No branch assigns a new value here, so every Evidence_Surcharge value
                        ' comes back unchanged.
                        Case ""
                    End Select
                Case "Channel_Installed"
                    'Version 4: Bench_Installed, Version 6: Channel_Installed
                    Select Case valueName
                        ' As above, every Channel_Installed value comes back unchanged.
                        Case ""
                    End Select
                Case "Adjustment_Ring_Type"
                    Select Case valueName
                        Case "None"
                            SubstituteValue = ""
                    End Select

                ' Codes used for MACP and PACP fields are mapped down for targets below 6. Some
                ' codes go to "MGO" at every lower version, others only below a threshold.
                Case "MACP_Code", "PACP_Code"
                    'Round out the list of conversions added into version 6. These are to be translated back to MGO
                    Select Case valueName
                        Case "KI", "KW", "KD", "FBEML", "FBEMLU", "FBEMLD", "FBEMR", "FBEMRU", "FBEMRD", _
                            "FBEMU", "FBEMD", "FBESL", "FBESLU", "FBESLD", "FBESR", "FBESRU", "FBESRD", _
                            "FBESU", "FBESD", "FTS", "FTDS", "FRV", "FCA", "FCAF", "FCAS"

                            ' Each code in this list becomes "MGO" for any target below 6.
                            SubstituteValue = "MGO"

                        Case "CH2", "CH3", "CH4", "FH2", "FH3", "FH4", "GRT", "GTFJ", "GTFL", "GTPJ", _
                            "GTPL", "GTUJ", "GTUL", "LFAS", "LFBU", "LFDC", "LFRS"

                            ' Kept from 4.4 upward. A target of 4.3 or 4.0 turns these codes into
                            ' "MGO".
                            If sngTargetVersion >= 4.4 Then
                                'Unchanged
                            Else
                                SubstituteValue = "MGO"
                            End If

                        ' An empty code is matched here so it returns unchanged.
                        Case ""

                        Case "IS"
                            ' Only targets below 4 rename "IS"; 4.x keeps it.
                            If sngTargetVersion < 4 Then SubstituteValue = "IW"

                        Case "ISSRL"
                            If sngTargetVersion < 4 Then SubstituteValue = "ISSR"

                        Case "LFDL"
                            ' "LFDL" and "LFPH" both map to "LFZ" below 4.
                            If sngTargetVersion < 4 Then SubstituteValue = "LFZ"

                        Case "LFPH"
                            If sngTargetVersion < 4 Then SubstituteValue = "LFZ"

                        Case "TRI", "TRD", "TR"
                            ' The "TR" family is kept from 4.3 up to just below 6 and becomes
                            ' "MGO" below 4.3. For example, 4.0 gives "MGO" and 4.4 keeps "TRI".
                            If sngTargetVersion < 4.3 Then SubstituteValue = "MGO"
                    End Select


            End Select

        End If

    End Function

#End Region

End Class
End Namespace
