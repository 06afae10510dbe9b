' Translates single field values between revisions of the NASSCO data standard for the exchange
' class. UpgradeValue rewrites legacy wording into the newer vocabulary, and DowngradeValuev44
' rewrites newer wording into what an older target version accepts, with the target version passed
' as a Single. Both pick a mapping by field name, then by value, and return the input unchanged
' when nothing matches. When a specific value collapses into a generic one such as "Other" or
' "MGO", some branches store the original in the class-level mstrExtraComment field, where other
' members of the partial class can read it.
Imports C1.C1Pdf

Namespace PT.NASSCO
Partial Public Class NASSCOExchange
    Implements IDisposable

#Region " Private Variables "

#End Region

#Region " Private Functions "

    ''' <summary>
    ''' Starting from sValue = valueName means any field or value not listed below passes through
    ''' untouched. Only exact string matches trigger a rewrite.
    ''' </summary>
    Private Function UpgradeValue(ByVal fieldName As String, ByVal valueName As String) As String
        Dim sValue As String = valueName

        'Modify data values to work with version 6.0 and 6.3
        Select Case fieldName
            Case "Seal_Condition"
                ' Everything except exactly "Sound" becomes "Defective", including an empty
                ' string; for example "Cracked" becomes "Defective".
                If valueName <> "Sound" Then sValue = "Defective"

            Case "Component"
                ' Long component names become short codes, e.g. "Chimney Interior" becomes "CMI";
                ' names not listed keep their original text.
                Select Case valueName
                    Case "Bench" : sValue = "B"
                    Case "Channel" : sValue = "C"
                    Case "Chimney Exterior" : sValue = "CME"
                    Case "Chimney Interior" : sValue = "CMI"
                    Case "Cone Exterior" : sValue = "COE"
                    Case "Cone Interior" : sValue = "COI"
                    Case "Wall Exterior" : sValue = "WE"
                    Case "Wall Interior" : sValue = "WI"
                End Select

            Case "Cover_Material", "Frame_Material"
                ' Listed values are kept by an empty Case. Several older pipe names merge into one
                ' newer name, so "Concrete segments (bolted)" and "Reinforced Concrete Pipe" both
                ' become "Concrete (reinforced)".
                Select Case valueName
                    'non interchangeable values that must remain the same between versions
                    Case "Cast Iron", "Polyethylene", "Plastic/Steel Composite", "Polyvinyl Chloride"
                    'interchangeable values
                    Case "Concrete Pipe (non-reinforced)", "Concrete segments (unbolted)"
                        sValue = "Concrete (non-reinforced)"
                    Case "Concrete segments (bolted)", "Reinforced Concrete Pipe"
                        sValue = "Concrete (reinforced)"
                    Case "Ductile Iron Pipe"
                        sValue = "Ductile Iron"
                    Case "Fiberglass Reinforced Pipe", "Glass Reinforced Cement"
                        sValue = "Fiberglass Reinforced"
                    Case "Steel Pipe"
                        sValue = "Steel"
                    ' Only the capital K differs here, so the exact-match compare needs its own
                    ' case.
                    Case "Not known"
                        sValue = "Not Known"
                    ' Any unlisted material, an empty string included, becomes "Other". Unlike
                    ' Cover_Shape, no extra comment keeps the original.
                    Case Else
                        'All values that are not acceptable in the target transform to Other
                        sValue = "Other"
                End Select

            Case "Cover_Shape"
                Select Case valueName
                    'non interchangeable values that must remain the same between versions
                    Case "Circular", "Oval", "Rectangular", "Square"
                    ' An unlisted shape, or an empty one, becomes "Other" and keeps its text in
                    ' mstrExtraComment. For example, "Hexagonal" gives "Other" plus "Cover Shape:
                    ' Hexagonal".
                    Case Else
                        'All values that are not acceptable in the target transform to Other
                        sValue = "Other"
                        mstrExtraComment = "Cover Shape: " & valueName
                End Select

            Case "Inspection_Status"
                Select Case valueName
                    Case "Decent Inspection" : sValue = "Descent Inspection"
                    Case "NI Traffic" : sValue = "Traffic"
                End Select

            Case "MH_Use"
                Select Case valueName
                    Case "Process" : sValue = "Processes"
                End Select

            Case "ConditionCode"
                Select Case valueName
                    ' Each of these legacy condition codes becomes "MGO" and records itself, e.g.
                    ' "TRI" gives "MGO" with "Legacy Code: TRI".
                    Case "TR", "TRI", "TRD", "LD", "FBEM", "FBES"
                        sValue = "MGO"
                        mstrExtraComment = "Legacy Code: " & valueName
                End Select

            Case "Location_Code"
                Select Case valueName
                    Case "Metallic Surface"
                        sValue = "Other"
                        mstrExtraComment = "Legacy Value: Metallic Surface"
                End Select

        End Select

        Return sValue
    End Function

    ''' <summary>
    ''' Most branches compare version against thresholds 4, 4.3, 4.4 and 6. A Single such as 4.4
    ''' widens to a Double slightly above the literal 4.4, so a target of exactly 4.4 is not treated
    ''' as below 4.4. The return type is Object so that an empty result can come back as
    ''' DBNull.Value.
    ''' </summary>
    Private Function DowngradeValuev44(ByVal fieldName As String, ByVal valueName As String, ByVal version As Single) As Object
        Dim sValue As String = valueName

        ' Any exception inside the Select is discarded. The value assigned so far still reaches
        ' the empty check below.
        Try

            'Modify data values to work with version 6.0 and 6.3
            Select Case fieldName

                Case "Sewer_Use"
                    ' This rename applies only to targets below version 4; targets of 4 or later
                    ' keep "Processes".
                    If version < 4 Then
                        Select Case valueName
                            Case "Processes" : sValue = "Process"
                        End Select
                    End If

                Case "Shape"
                    If version < 4 Then
                        Select Case valueName
                            Case "Trapezoidal" : sValue = "Trapezoid"
                        End Select
                    End If

                Case "Weather"
                    If version < 4 Then
                        Select Case valueName
                            Case "Saturated" : sValue = "Heavy Rain"
                            Case "Damp" : sValue = "Light Rain"
                            Case "Very Dry" : sValue = "Dry"
                        End Select
                    End If

                Case "Location_Code"
                    ' Targets below 6 lose four location values. Below 4, "Airport" is lost too,
                    ' so "Airport" stays for a 4.4 target but becomes "Other" for 3.0.
                    If version < 6 Then
                        Select Case valueName
                            Case "Ditch", "Building", "Creek", "Railway"
                                sValue = "Other"
                        End Select
                        If version < 4 Then
                            Select Case valueName
                                Case "Airport" : sValue = "Other"
                            End Select
                        End If
                    End If

                Case "Cone_Material", "Chimney_Material1", "Chimney_Material2", _
                    "Wall_Material", "Bench_Material", "Channel_Material", _
                    "Cover_Material", "Frame_Material"
                    ' This reverses the upgrade's material names for every target version, e.g.
                    ' "Steel" becomes "Steel Pipe". Because the upgrade merged names, "Concrete
                    ' (reinforced)" always comes back as "Reinforced Concrete Pipe", even if it
                    ' started as bolted segments.
                    Select Case valueName
                        'non interchangeable values that must remain the same between versions
                        Case "Corrugated Metal" : sValue = "Corrugated Metal Pipe"
                        Case "Concrete (non-reinforced)" : sValue = "Concrete Pipe (non-reinforced)"
                        Case "Concrete (reinforced)" : sValue = "Reinforced Concrete Pipe"
                        Case "Ductile Iron" : sValue = "Ductile Iron Pipe"
                        Case "Fiberglass Reinforced" : sValue = "Fiberglass Reinforced Pipe"
                        Case "Vitrified Clay" : sValue = "Vitrified Clay Pipe"
                        Case "Steel" : sValue = "Steel Pipe"
                    End Select

                Case "Material"
                    Select Case valueName
                        Case "Pre-stressed Concrete Cylinder Pipe"
                            ' A 4.3 target gets "Reinforced Concrete Pipe"; a 4.4 target keeps the
                            ' original value.
                            If version < 4.4 Then
                                sValue = "Reinforced Concrete Pipe"
                            End If
                        Case "Segmented Block"
                            If version < 4.4 Then
                                sValue = "Other"
                            End If
                    End Select

                    '============ Added for 6.3 to 4.4 ====================================
                Case "Seal_Condition"
                    'In a version earlier than 4 Defective was used for Cracked
                    Select Case valueName
                        ' This has no version check, so any value the upgrade turned into
                        ' "Defective" comes back as "Cracked", whatever it was originally.
                        Case "Defective" : sValue = "Cracked"
                        Case Else : sValue = valueName
                    End Select

                Case "Inspection_Status"
                    Select Case valueName
                        Case "Descent Inspection" : sValue = "Decent Inspection"
                        Case "Traffic" : sValue = "NI Traffic"
                    End Select

                Case "Adjustment_Ring_Type", "Cover_Insert_Type"
                    'in NASSCO version 4 there is no None value
                    Select Case valueName
                        ' The empty string is turned into DBNull.Value by the final check.
                        Case "None" : sValue = ""
                    End Select

                Case "Purpose"
                    Select Case valueName
                        Case "Sewer System Evaluation Survey" : sValue = "Not known"
                    End Select

                Case "MACP_Code", "PACP_Code"
                    'Only change these if we are downgrading.
                    Select Case valueName
                        ' These codes map to "MGO" for targets below 6.0. Unlike the upgrade path,
                        ' no extra comment records the original code.
                        Case "KI", "KW", "KD", _
                             "FBEML", "FBEMLU", "FBEMLD", "FBEMR", "FBEMRU", "FBEMRD", "FBEMU", "FBEMD", _
                             "FBESL", "FBESLU", "FBESLD", "FBESR", "FBESRU", "FBESRD", "FBESU", "FBESD", _
                             "FTS", "FTDS", "FRV", "FCA", "FCAF", "FCAS"
                            If version < 6.0 Then
                                sValue = "MGO"
                            End If
                        ' This group maps to "MGO" only for targets below 4.4.
                        Case "CH2", "CH3", "CH4", "FH2", "FH3", "FH4", "GRT", "GTFJ", "GTFL", _
                            "GTPJ", "GTPL", "GTUJ", "GTUL", "LFAS", "LFBU", "LFDC", "LFRS"
                            If version < 4.4 Then
                                sValue = "MGO"
                            End If
                        ' A blank code matches here and is left alone, then leaves the function as
                        ' DBNull.Value.
                        Case "" 'handle the possibility that it is blank from legacy data.
                        ' On a single-line If, both statements after Then belong to the condition,
                        ' so mstrExtraComment is set only when the target is below 4.
                        Case "IS" : If version < 4 Then sValue = "IW" : mstrExtraComment = "Infiltration - Stain"
                        Case "ISSRL" : If version < 4 Then sValue = "ISSR" : mstrExtraComment = "Intruding Seal Material - Sealing Ring:  Loose/Poorly Fitting"
                        Case "LFDL" : If version < 4 Then sValue = "LFZ" : mstrExtraComment = "Lining Failure - Delaminating"
                        Case "LFPH" : If version < 4 Then sValue = "LFZ" : mstrExtraComment = "Lining Failure - Pinhole"
                        ' These three map to "MGO" only below 4.3, so a 4.3 target keeps "TRI".
                        Case "TRI", "TRD", "TR"
                            If version < 4.3 Then
                                sValue = "MGO"
                            End If
                    End Select

                Case "Additional_Info"
                    ' This runs for every target version. An empty value becomes the notice alone.
                    ' Otherwise the notice is appended, and the version number appears through
                    ' string concatenation, e.g. "(4.4)".
                    If sValue.Length = 0 Then
                        sValue = "Data collected using v6.0 certified inspection software.  " & _
                            "Some data may be technically non-compliant in this legacy (" & version & ") version."
                    Else
                        ' A value already ending in "." or ";" gets only two spaces before the
                        ' notice. Otherwise ". " is inserted first, so "Roots at joint" becomes
                        ' "Roots at joint.  Data collected...".
                        If valueName.EndsWith(".") Or valueName.EndsWith(";") Then
                            sValue = valueName & _
                            "  Data collected using v6.0 certified inspection software.  " & _
                            "Some data may be technically non-compliant in this legacy (" & version & ") version."
                        Else
                            sValue = valueName & _
                            ".  Data collected using v6.0 certified inspection software.  " & _
                            "Some data may be technically non-compliant in this legacy (" & version & ") version."
                        End If
                    End If
                    '============ End for 6.3 to 4.4 ====================================

            End Select
        Catch ex As Exception
        End Try
        ' An empty result is returned as DBNull.Value rather than "". This covers values that
        ' arrived blank and values mapped to "", such as "None".
        If sValue.Length = 0 Then
            Return DBNull.Value
        Else
            Return sValue
        End If
    End Function

#End Region

End Class
End Namespace
