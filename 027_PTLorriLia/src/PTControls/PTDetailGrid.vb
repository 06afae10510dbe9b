' Turns a table of inspection detail rows into a read-only grid, converting stored measurements to
' the chosen display units only when cells are painted. Setting DataSource runs InternalTable,
' which reshapes the caller's table in place: it derives clock, distance and sort-key text, counts
' access points, merges continuous start/finish pairs through ContinuousNormalize, and drops empty
' or internal columns. GridFormat then styles, hides and sorts the bound columns, and
' CellFormatting converts each visible value using the units set by DefineUnits and
' ValueUnitsDictionary. Selecting a row copies its identifiers, raw distance and frame into fields
' before RowSelected is raised; deleting a row raises RowDeleted and then RefreshStats recounts.
' SegmentLength and InspectionGUID are read while the table loads, so they must be set before
' DataSource.
Imports PT.LorriLia.PTObjects
Imports ElraVik


Namespace PTControls
Public Class PTDetailGrid

#Region "Private Data"
    ''' <summary>
    ''' Header text for the distance column; DefineUnits replaces it, and when every row is measured
    ''' in reverse an arrow and a non-breaking space are put in front of it.
    ''' </summary>
    Private mUnitsDistance As String = "Feet"
    ''' <summary>
    ''' Name of the column InternalTable adds for forward rows, holding the distance left to the
    ''' segment end; CellFormatting also uses it as a case label, so both places stay in step if it
    ''' is renamed.
    ''' </summary>
    Private mReverseColumnHeader As String = "(rev.)"
    ''' <summary>
    ''' Read only inside InternalTable; zero or a value shorter than a row's distance turns off the
    ''' remaining-distance column and the segment-based reverse sort key for that row.
    ''' </summary>
    Private mSegmentLength As Single
    ''' <summary>
    ''' Recomputed from scratch by InternalTable on each load and by RefreshStats after a delete:
    ''' counts rows whose category text is exactly "Access Points".
    ''' </summary>
    Private mTotalAccessPoints As Integer
    ''' <summary>
    ''' Largest distance among access-point rows, in stored units; InternalTable takes it from the
    ''' Footage or Distance column, RefreshStats from the DisplayDistance text with the arrow
    ''' removed.
    ''' </summary>
    Private mFarthestAP As Single
    Private mFarthestNonAP As Integer
    ''' <summary>
    ''' Set when any row's condition code is exactly "MSA"; reset on every load and on every
    ''' RefreshStats.
    ''' </summary>
    Private mSurveyAbandoned As Boolean
    ''' <summary>
    ''' Per condition code units for Value 1, Value 2 and the percent suffix; CellFormatting looks
    ''' entries up by the text in the row's Code cell, and codes with no entry are shown
    ''' unconverted.
    ''' </summary>
    Private mdictValueUnits As Dictionary(Of String, ValueUnits)
    ''' <summary>
    ''' True only when the loaded table has at least one reverse row and no forward row; the
    ''' per-cell arrows are then stripped and the arrow is shown once in the header instead.
    ''' </summary>
    Private mbAllReverse As Boolean
    ''' <summary>
    ''' Holds whichever condition code column the incoming table has, because the qualified and
    ''' plain names are both accepted; ContinuousNormalize reads it too, so it must be set before
    ''' that call.
    ''' </summary>
    Private mCodeColumnName As String
    ''' <summary>
    ''' Raised around the rebuild in the DataSource setter so selections the grid makes while
    ''' binding do not overwrite the Current values or raise RowSelected.
    ''' </summary>
    Private mbIgnoreSelection As Boolean

#End Region


#Region "Events"
    ''' <summary>
    ''' Raised from SelectionChanged after every Current field has been refreshed, so handlers can
    ''' read them directly.
    ''' </summary>
    Public Event RowSelected(ByVal index As Integer)
    ''' <summary>
    ''' Raised from a mouse click whose hit-tested row equals the selected row at the time the click
    ''' event arrives.
    ''' </summary>
    Public Event RowReSelected(ByVal index As Integer)
    ''' <summary>
    ''' Carries the GUID captured before the bound row is deleted, because the row's values cannot
    ''' be read once it is marked deleted.
    ''' </summary>
    Public Event RowDeleted(ByVal DetailGUID As Guid)
    ''' <summary>
    ''' Raised when a reload clears the selection, when SelectedIndex is set negative over an
    ''' existing selection, or when SelectRowByGUID finds no match.
    ''' </summary>
    Public Event SelectionCleared()

#End Region

#Region "Properties"

    ''' <summary>
    ''' Strips the reverse marker from the selected row's raw distance text and parses it; for
    ''' example "012.5↑" yields 12.5, in stored units because the raw cell value is used rather than
    ''' the converted display text.
    ''' </summary>
    Public ReadOnly Property CurrentDistance() As Single
        Get
            Return CSng(Replace(mCurrentDistance, "↑", ""))
        End Get
    End Property

    ''' <summary>
    ''' Refreshed on each selection by passing the current detail ID to FindRelatedID.
    ''' </summary>
    Public ReadOnly Property RelatedDetailID() As Long
        Get
            Return mRelatedDetailID
        End Get
    End Property

    ''' <summary>
    ''' Taken from the ObservationGUID column on selection; unchanged if the loaded table has no
    ''' such column.
    ''' </summary>
    Public ReadOnly Property CurrentDetailGUID() As Guid
        Get
            Return mCurrentDetailGUID
        End Get
    End Property

    ''' <summary>
    ''' Filled on selection from DetailID, else ObservationID, else rowid, whichever column exists
    ''' first in that order.
    ''' </summary>
    Public ReadOnly Property CurrentDetailID() As Long
        Get
            Return mCurrentDetailID
        End Get
    End Property

    ''' <summary>
    ''' Plain frame number of the selected row from the Frame column, or 0 when that cell is null or
    ''' the column is absent.
    ''' </summary>
    Public ReadOnly Property CurrentVideoFrame() As Long
        Get
            Return mCurrentVideoFrame
        End Get
    End Property

    ''' <summary>
    ''' Encrypted frame text of the selected row as stored, or Nothing when the cell is null; it is
    ''' not decrypted here.
    ''' </summary>
    Public ReadOnly Property CurrentCryptoFrame() As String
        Get
            Return mCurrentCryptoFrame
        End Get
    End Property

    Public ReadOnly Property TotalAccessPoints() As Integer
        Get
            Return mTotalAccessPoints
        End Get
    End Property

    Public ReadOnly Property FarthestAP() As Single
        Get
            Return mFarthestAP
        End Get
    End Property

    Public ReadOnly Property FarthestNonAP() As Single
        Get
            Return mFarthestNonAP
        End Get
    End Property

    Public ReadOnly Property SurveyAbandoned() As Single
        Get
            Return mSurveyAbandoned
        End Get
    End Property

    ''' <summary>
    ''' Setting the dictionary repaints the grid so CellFormatting reconverts every value column,
    ''' then resizes columns because the converted text and unit labels change widths.
    ''' </summary>
    Public Property ValueUnitsDictionary() As Dictionary(Of String, ValueUnits)
        Get
            Return mdictValueUnits
        End Get
        Set(ByVal value As Dictionary(Of String, ValueUnits))
            mdictValueUnits = value
            dgvDetails.Invalidate()
            dgvDetails.AutoResizeColumns()
        End Set
    End Property


    ''' <summary>
    ''' Its string form is the key passed to DecryptText for frames that have no plain number, so it
    ''' must be set before DataSource for those frames to decode.
    ''' </summary>
    Public Property InspectionGUID() As Guid
        Get
            Return mInspectionGUID
        End Get
        Set(ByVal value As Guid)
            mInspectionGUID = value
        End Set
    End Property

    ''' <summary>
    ''' Getter returns -1 when nothing is selected, else the index of the single selected row, which
    ''' MultiSelect being off guarantees.
    ''' </summary>
    Public Property SelectedIndex() As Integer
        Get
            If (dgvDetails.SelectedRows Is Nothing) Then Return -1
            If (dgvDetails.SelectedRows.Count = 0) Then Return -1
            Return dgvDetails.SelectedRows(0).Index
        End Get

        Set(ByVal value As Integer)

            ' SelectionCleared is raised only when a selection existed and a negative index was
            ' asked for; a negative value with nothing selected raises nothing.
            If dgvDetails.SelectedRows.Count > 0 Then
                dgvDetails.ClearSelection()
                If value < 0 Then RaiseEvent SelectionCleared()
            End If
            ' An index outside the row range throws inside the grid and is swallowed, leaving the
            ' grid with no selection and no event raised.
            Try
                If value >= 0 Then dgvDetails.Rows(value).Selected = True
            Catch ex As Exception
            End Try

        End Set
    End Property

    ''' <summary>
    ''' Chooses the volume label from the big display unit: "litres" only for meters, "gal." for
    ''' feet and millimetres alike.
    ''' </summary>
    Private Function UnitsGrout() As String
        If mDisplayUnitsBig = Units.meters Then
            Return "litres"
        Else
            Return "gal."
        End If
    End Function

    ''' <summary>
    ''' Small-unit label: "mm." when small display units are millimetres, otherwise "in.".
    ''' </summary>
    Private Function UnitsDimension() As String
        If mDisplayUnitsSmall = Units.millimeters Then
            Return "mm."
        Else
            Return "in."
        End If
    End Function

    ''' <summary>
    ''' Pressure label follows the same rule as grout: "kPa" only when the big display unit is
    ''' meters.
    ''' </summary>
    Public Function UnitsPressure() As String
        If mDisplayUnitsBig = Units.meters Then
            Return "kPa"
        Else
            Return "psi"
        End If
    End Function

    ''' <summary>
    ''' Getter hands back the bound table, which after loading is the reshaped one with renamed and
    ''' removed columns, not the original schema.
    ''' </summary>
    Public Property DataSource() As DataTable
        Get
            Return dgvDetails.DataSource
        End Get
        Set(ByVal value As DataTable)
            If Not IsNothing(value) Then
                ' Mono's grid draws no cell text in rows lower than the font height plus 4.
                dgvDetails.RowTemplate.Height = dgvDetails.Font.Height + 4
                ' The ignore flag is held from before binding until after formatting so none of
                ' the grid's intermediate selections reach SelectionChanged.
                mbIgnoreSelection = True
                ' Reset before InternalTable runs because it only ever sets this flag to true,
                ' never back to false.
                mbAllReverse = False
                mTotalAccessPoints = 0
                dgvDetails.SuspendLayout()
                ' Clearing the old columns forces auto-generation from the new table's schema,
                ' which differs between loads as empty columns are dropped.
                dgvDetails.Columns.Clear()
                ' InternalTable alters and returns the same DataTable object the caller passed, so
                ' the caller's table gains and loses columns and rows.
                dgvDetails.DataSource = InternalTable(value)
                ' Binding can leave a row selected; it is cleared so the grid starts with no
                ' selection and listeners are told so explicitly.
                dgvDetails.ClearSelection()
                RaiseEvent SelectionCleared()
                ' Must run after binding because it styles columns by the renamed names that
                ' InternalTable produced.
                GridFormat()
                dgvDetails.ResumeLayout()
                mbIgnoreSelection = False
            Else
                ' A Nothing value only unbinds and zeroes the access-point count; the abandoned
                ' flag, farthest distance and Current fields keep their last values and no event
                ' is raised.
                mTotalAccessPoints = 0
                dgvDetails.DataSource = Nothing
            End If
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Sets both display units and the stored unit system; ConvertForDisplay and CellFormatting
    ''' read these on each paint, and any display value other than the two named systems shows
    ''' everything in millimetres.
    ''' </summary>
    Public Sub DefineUnits(ByVal source As UnitSystem, ByVal display As UnitSystem)
        Select Case display
            Case UnitSystem.feet_and_inches
                mUnitsDistance = "Feet"
                mDisplayUnitsBig = Units.feet
                mDisplayUnitsSmall = Units.inches
            Case UnitSystem.meters_and_millimeters
                mUnitsDistance = "Meters"
                mDisplayUnitsBig = Units.meters
                mDisplayUnitsSmall = Units.millimeters
            Case Else
                mUnitsDistance = "(mm)"
                mDisplayUnitsBig = Units.millimeters
                mDisplayUnitsSmall = Units.millimeters
        End Select

        ' The source system tells ConvertForDisplay what the stored numbers mean; only the header
        ' is refreshed here, and cells pick up the new units when they are next painted.
        mDBUnits = source
        UpdateGridHeaders()
    End Sub

    ''' <summary>
    ''' Decrypts the stored frame text with the inspection GUID string as key and accepts only a
    ''' numeric result; anything else returns -1, which then becomes the frame part of that row's
    ''' sort key.
    ''' </summary>
    Private Function DecryptedFrame(ByVal cryptoframe As String) As Long
        Dim sDecrypted As String
        Dim sError As String = Nothing

        sDecrypted = ElraVik.StringEncrypt.DecryptText(cryptoframe, mInspectionGUID.ToString, sError, True)
        If IsNumeric(sDecrypted) Then
            Return CLng(sDecrypted)
        Else
            sError = "Frame decryption failed."
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Must be set before DataSource: InternalTable reads it while building reverse distances and
    ''' sort keys, and changing it later has no effect until the next load.
    ''' </summary>
    Public Property SegmentLength() As Single
        Get
            Return mSegmentLength
        End Get
        Set(ByVal value As Single)
            mSegmentLength = value
        End Set
    End Property

    ''' <summary>
    ''' Rewrites only the distance header; the non-breaking space keeps the arrow and unit word
    ''' together when the header wraps, and errors are swallowed so calling before any table is
    ''' bound is harmless.
    ''' </summary>
    Private Sub UpdateGridHeaders()
        Try
            If dgvDetails.Columns.Contains("DisplayDistance") Then
                If mbAllReverse Then
                    dgvDetails.Columns("DisplayDistance").HeaderText = "↑" & Chr(160) & mUnitsDistance
                Else
                    dgvDetails.Columns("DisplayDistance").HeaderText = mUnitsDistance
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Styles and hides columns by name after binding; the Resume Next handler means a missing
    ''' required column such as Code or Frame skips only the statement that names it and formatting
    ''' continues.
    ''' </summary>
    Private Sub GridFormat()
        On Error GoTo ErrorHandler

        ' Each style object is shared by every column it is assigned to, so changing one after
        ' assignment would affect all of them.
        Dim csRight As New DataGridViewCellStyle
        Dim csCenter As New DataGridViewCellStyle
        Dim csCode As New DataGridViewCellStyle
        Dim csHeader As New DataGridViewCellStyle
        Dim csReverse As New DataGridViewCellStyle

        csRight.Alignment = DataGridViewContentAlignment.MiddleRight
        csCenter.Alignment = DataGridViewContentAlignment.MiddleCenter
        csReverse.Alignment = DataGridViewContentAlignment.MiddleRight
        csReverse.ForeColor = Color.DarkRed
        csCode.Alignment = DataGridViewContentAlignment.MiddleCenter
        csCode.Font = New Font("Segoe UI Semibold", 9.0F)

        Dim iColor As Integer
        Dim sDistance As String

        With dgvDetails
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            ' Frozen so the condition code stays visible while the wider value columns scroll
            ' horizontally.
            .Columns("Code").Frozen = True
            .Columns("Code").DividerWidth = 2
            ' The distance column holds text, so right alignment is what lines up the zero-padded
            ' numbers.
            .Columns("DisplayDistance").DefaultCellStyle = csRight
            .Columns("DisplayDistance").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
            If mbAllReverse Then
                .Columns("DisplayDistance").HeaderText = "↑" & Chr(160) & mUnitsDistance
            Else
                .Columns("DisplayDistance").HeaderText = mUnitsDistance
            End If
            If .Columns.Contains("Length") Then
                .Columns("Length").DefaultCellStyle = csRight
            End If
            .Columns("Code").DefaultCellStyle = csCode
            .Columns("Clock").DefaultCellStyle = csCenter
            .Columns("Dimension1").DefaultCellStyle = csCenter
            .Columns("Frame").DefaultCellStyle = csRight
            If .Columns.Contains("Percentage") Then
                .Columns("Percentage").DefaultCellStyle = csCenter
            End If
            If .Columns.Contains("Grout") Then
                .Columns("Grout").DefaultCellStyle = csCenter
                .Columns("Grout").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End If
            If .Columns.Contains("Connection Address") Then
                .Columns("Connection Address").HeaderText = "Address"
                .Columns("Connection Address").MinimumWidth = 100
            End If
            If .Columns.Contains("Pass Fail") Then
                .Columns("Pass Fail").HeaderText = "Pressure" & vbCrLf & "Test"
                .Columns("Pass Fail").DefaultCellStyle = csCenter
                .Columns("Pass Fail").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End If
            If .Columns.Contains("Percent") Then
                .Columns("Percent").DefaultCellStyle = csCenter
                .Columns("Percent").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End If
            ' Identifier, frame, sort and colour columns stay in the bound table because
            ' selection, sorting and row colouring read them, but they are hidden from the user.
            If .Columns.Contains("DetailID") Then
                .Columns("DetailID").Visible = False
            End If
            If .Columns.Contains("ObservationID") Then
                .Columns("ObservationID").Visible = False
            End If
            If .Columns.Contains("ObservationGUID") Then
                .Columns("ObservationGUID").Visible = False
            End If
            ' Hidden yet read by SelectionChanged for CurrentVideoFrame, so it must not be removed
            ' from the table.
            .Columns("Frame").Visible = False
            If .Columns.Contains("CryptoFrame") Then
                .Columns("CryptoFrame").Visible = False
            End If
            If .Columns.Contains("rowid") Then
                .Columns("rowid").Visible = False
            End If
            ' Hidden sort key; rows are ordered by it below.
            .Columns("SortOrder").Visible = False
            If .Columns.Contains("PanoramoFrame") Then
                .Columns("PanoramoFrame").Visible = False
            End If
            If .Columns.Contains("ConditionCategories.Color") Then
                .Columns("ConditionCategories.Color").Visible = False
            End If
            If .Columns.Contains("Color") Then
                .Columns("Color").Visible = False
            End If
            If .Columns.Contains("Color1") Then
                .Columns("Color1").Visible = False
            End If
            If .Columns.Contains("DisplayOrder") Then
                .Columns("DisplayOrder").Visible = False
            End If
            If .Columns.Contains("ConditionCodes.Color") Then
                .Columns("ConditionCodes.Color").Visible = False
            End If
            ' Generic "Value 1" and "Value 2" headers are used because the meaning and units of
            ' these columns vary by condition code, resolved per cell in CellFormatting.
            .Columns("Dimension1").HeaderText = "Value" & Chr(160) & "1"
            .Columns("Dimension1").DefaultCellStyle = csCenter
            .Columns("Dimension1").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            If .Columns.Contains("Dimension2") Then
                .Columns("Dimension2").HeaderText = "Value" & Chr(160) & "2"
                .Columns("Dimension2").DefaultCellStyle = csCenter
                .Columns("Dimension2").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End If
            If .Columns.Contains("Intrusion") Then
                .Columns("Intrusion").DefaultCellStyle = csCenter
            End If
            If .Columns.Contains("JointText") Then
                .Columns("JointText").HeaderText = "at Joint"
                .Columns("JointText").DefaultCellStyle = csCenter
                .Columns("JointText").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End If
            If .Columns.Contains("StepText") Then
                .Columns("StepText").HeaderText = "Step"
                .Columns("StepText").DefaultCellStyle = csCenter
                .Columns("StepText").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            End If
            ' U is the renamed Measured_From_Up column, kept only so every load has it; the arrow
            ' text already shows direction.
            If .Columns.Contains("U") Then
                .Columns("U").Visible = False
            End If
            ' Comment takes the leftover width and is forced to the last display position
            ' regardless of where InternalTable left it.
            .Columns("Comment").MinimumWidth = 200
            .Columns("Comment").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            .Columns("Comment").DisplayIndex = .Columns.Count - 1

            UpdateGridHeaders()

            ' Header font is three points larger than the grid font, and WrapMode lets two-line
            ' headers such as the pressure test one break onto a second line.
            csHeader.Font = New Font("Segoe UI Light", dgvDetails.Font.Size + 3)
            csHeader.ForeColor = Color.WhiteSmoke
            csHeader.BackColor = Color.Black
            csHeader.WrapMode = DataGridViewTriState.True
            .ColumnHeadersDefaultCellStyle = csHeader
        End With

        ' Header clicks do not re-sort by default, so the SortOrder ordering below stays in place;
        ' the popup menu can turn sorting on.
        For Each col As DataGridViewColumn In dgvDetails.Columns
            col.SortMode = DataGridViewColumnSortMode.NotSortable
        Next

        ' SortOrder is zero-padded text, so ascending string order equals numeric order: a forward
        ' row at 12.5 with frame 340 gets "000012.5_000340", and the frame part orders rows that
        ' share a distance.
        If mbAllReverse Then
            dgvDetails.Sort(dgvDetails.Columns("SortOrder"), System.ComponentModel.ListSortDirection.Ascending)
        Else
            dgvDetails.Sort(dgvDetails.Columns("SortOrder"), System.ComponentModel.ListSortDirection.Ascending)
        End If

        ' Sorting can leave a row selected, so the selection is cleared again before rows are
        ' coloured.
        dgvDetails.ClearSelection()

        For Each row As DataGridViewRow In dgvDetails.Rows
            ' Mono draws no cell text in rows lower than the cell font's height plus 4; the Code column's is the tallest.
            row.Height = Math.Max(row.Height, csCode.Font.Height + 4)
            ' Colour columns hold packed ARGB integers; the category text takes that colour, and
            ' when both category colour columns exist the later one wins.
            If dgvDetails.Columns.Contains("ConditionCategories.Color") Then
                iColor = CInt(row.Cells("ConditionCategories.Color").Value)
                row.Cells("Category").Style.ForeColor = Color.FromArgb(iColor)
            End If
            If dgvDetails.Columns.Contains("Color1") Then
                iColor = CInt(row.Cells("Color1").Value)
                row.Cells("Category").Style.ForeColor = Color.FromArgb(iColor)
            End If

            ' A leading arrow marks a reverse row in a mixed table; when all rows are reverse the
            ' arrows were stripped, so the flag colours every distance instead.
            sDistance = row.Cells("DisplayDistance").Value.ToString
            If sDistance.StartsWith("↑") Or mbAllReverse Then
                row.Cells("DisplayDistance").Style.ForeColor = Color.DarkRed
            End If

            ' Code colour comes from the condition code colour, then from Color when present, so
            ' Color overrides; null colours leave the default text colour.
            iColor = 0
            If dgvDetails.Columns.Contains("ConditionCodes.Color") Then
                If Not IsDBNull(row.Cells("ConditionCodes.Color").Value) Then
                    iColor = CInt(row.Cells("ConditionCodes.Color").Value)
                    row.Cells("Code").Style.ForeColor = Color.FromArgb(iColor)
                End If
            End If
            If dgvDetails.Columns.Contains("Color") Then
                If Not IsDBNull(row.Cells("Color").Value) Then
                    iColor = CInt(row.Cells("Color").Value)
                    row.Cells("Code").Style.ForeColor = Color.FromArgb(iColor)
                End If
            End If
        Next

        ' Header height resizing is disabled in the constructor, so the band height is computed
        ' once here after fonts and header texts are final.
        dgvDetails.AutoResizeColumnHeadersHeight()
        ' Mono sizes the band to the header font alone, and draws no header text in a band lower than its height plus 4.
        dgvDetails.ColumnHeadersHeight = Math.Max(dgvDetails.ColumnHeadersHeight, dgvDetails.ColumnHeadersDefaultCellStyle.Font.Height + 4)
        Exit Sub

' Every error, whatever its number, resumes at the statement after the one that failed.
ErrorHandler:
        Select Case Err.Number
            Case Else
                Resume Next
        End Select
    End Sub

    Private Function ColorFromInteger(ByVal iColor As Integer) As Color
        Return Color.FromArgb(iColor)
    End Function

    ''' <summary>
    ''' Converts a stored length to display text using mDBUnits and the current display units; big
    ''' values use numberFormat, small ones are rounded to whole numbers, and a units label is added
    ''' only on request.
    ''' </summary>
    Private Function ConvertForDisplay(ByVal dbValue As Single, ByVal bDisplayBig As Boolean, ByVal numberFormat As String, Optional ByVal bDisplayUnits As Boolean = False) As String
        Dim sResult As String

        Select Case mDBUnits
            Case UnitSystem.feet_and_inches
                If bDisplayBig Then
                    ' Example: stored 12.5 feet shown in meters with "000.0" is 12.5 × 0.3048 =
                    ' 3.81, displayed "003.8".
                    If mDisplayUnitsBig = Units.meters Then
                        sResult = (dbValue * 0.3048).ToString(numberFormat)
                    ElseIf mDisplayUnitsBig = Units.millimeters Then
                        sResult = (dbValue * 304.8).ToString(numberFormat)
                    Else
                        sResult = dbValue.ToString(numberFormat)
                    End If
                Else
                    If mDisplayUnitsSmall = Units.millimeters Then
                        ' Small values are rounded half away from zero to whole millimetres: 2
                        ' inches is 50.8, shown "51"; numberFormat is not used on this path.
                        sResult = Math.Round(dbValue * 25.4, 0, MidpointRounding.AwayFromZero).ToString
                    Else
                        sResult = dbValue.ToString
                    End If
                End If

            Case UnitSystem.meters_and_millimeters
                If bDisplayBig Then
                    If mDisplayUnitsBig = Units.feet Then
                        sResult = (dbValue / 0.3048).ToString(numberFormat)
                    ElseIf mDisplayUnitsBig = Units.millimeters Then
                        sResult = (dbValue * 1000).ToString(numberFormat)
                    Else
                        sResult = dbValue.ToString(numberFormat)
                    End If
                Else
                    If mDisplayUnitsSmall = Units.inches Then
                        sResult = Math.Round(dbValue / 25.4, 0, MidpointRounding.AwayFromZero).ToString
                    Else
                        sResult = dbValue.ToString
                    End If
                End If

            Case UnitSystem.millimeters_only
                If bDisplayBig Then
                    If mDisplayUnitsBig = Units.meters Then
                        sResult = (dbValue / 1000).ToString(numberFormat)
                    ElseIf mDisplayUnitsBig = Units.millimeters Then
                        sResult = dbValue.ToString(numberFormat)
                    Else
                        ' Millimetres to feet goes through meters: 3048 / 1000 / 0.3048 = 10,
                        ' shown "010.0" with "000.0".
                        sResult = (dbValue / 1000 / 0.3048).ToString(numberFormat)
                    End If
                Else
                    If mDisplayUnitsSmall = Units.inches Then
                        sResult = Math.Round(dbValue / 25.4, 0, MidpointRounding.AwayFromZero).ToString
                    Else
                        sResult = dbValue.ToString
                    End If
                End If

            ' An unknown stored system shows the raw number and turns the label off, since the
            ' units are not known.
            Case Else
                sResult = dbValue.ToString
                bDisplayUnits = False
        End Select

        Dim sLabel As String
        If bDisplayUnits Then
            If bDisplayBig Then
                ' Val reads the leading number from the formatted text so the label can choose
                ' singular or plural from the displayed value.
                sLabel = UnitsLabel(CSng(Val(sResult)), mDisplayUnitsBig)
            Else
                sLabel = UnitsLabel(CSng(Val(sResult)), mDisplayUnitsSmall)
            End If
            If Not String.IsNullOrEmpty(sLabel) Then
                sResult = sResult & " " & sLabel
            End If
        End If

        Return sResult
    End Function

    ''' <summary>
    ''' Converts an entered display value to the base unit for its kind: lengths to millimetres,
    ''' volume to litres, pressure to kPa; every other unit returns the value unchanged. Example: 2
    ''' feet is 2 × 25.4 × 12 = 609.6 mm.
    ''' </summary>
    Public Shared Function ConvertForDB(ByVal displayValue As Decimal, ByVal displayUnits As Units) As Decimal
        Select Case displayUnits
            Case Units.millimeters
                Return displayValue
            Case Units.meters
                Return displayValue * 1000
            Case Units.inches
                Return CDec(displayValue * 25.4)
            Case Units.feet
                Return CDec(displayValue * 25.4 * 12)
            Case Units.gallons
                Return CDec(displayValue * 3.78541)
            Case Units.litres
                Return displayValue
            Case Units.psi
                ' Example: 10 psi is 10 × 6.89475729 = 68.9475729 kPa.
                Return CDec(displayValue * 6.89475729)
            Case Units.kPa
                Return displayValue
            Case Units.degrees
                Return displayValue
            Case Units.vermin
                Return displayValue
            Case Units.unspecified
                Return displayValue
            Case Else
                Return displayValue
        End Select
    End Function

    ''' <summary>
    ''' Converts between two explicit units and appends the label for the display unit; pairs not
    ''' listed, including most same-unit pairs, fall through to the plain number.
    ''' </summary>
    Public Shared Function ConvertForDisplay(ByVal dbValue As Double, ByVal dbUnits As Units, ByVal displayUnits As Units, ByVal decimals As Integer) As String
        Dim sLabel As String
        ' Default format keeps one decimal; a positive count builds "0." plus that many zeros, so
        ' 2 gives "0.00", while 0 still gives "0.0" for the format-based paths.
        Dim sFormat As String = "0.0"
        If decimals > 0 Then
            sFormat = New String("0"c, decimals)
            sFormat = "0." & sFormat
        End If

        Dim sResult As String
        Select Case dbUnits
            Case Units.millimeters
                Select Case displayUnits
                    Case Units.millimeters
                        ' Small-unit results are rounded to the requested decimals rather than
                        ' formatted, so trailing zeros are not kept: 3.90 shows as "3.9".
                        sResult = Math.Round(dbValue, decimals, MidpointRounding.AwayFromZero).ToString
                    Case Units.meters
                        sResult = (dbValue / 1000).ToString(sFormat)
                    Case Units.inches
                        ' Example: 100 mm to inches with 1 decimal is 3.937, rounded to 3.9, then
                        ' labelled "3.9 in".
                        sResult = Math.Round(dbValue / 25.4, decimals, MidpointRounding.AwayFromZero).ToString
                    Case Units.feet
                        sResult = (dbValue / 25.4 / 12).ToString(sFormat)
                    Case Else
                        sResult = dbValue.ToString
                End Select

            Case Units.meters
                Select Case displayUnits
                    Case Units.millimeters
                        sResult = Math.Round(dbValue * 1000, decimals, MidpointRounding.AwayFromZero).ToString
                    Case Units.inches
                        sResult = Math.Round(dbValue * 39.3701, decimals, MidpointRounding.AwayFromZero).ToString
                    Case Units.feet
                        sResult = (dbValue * 3.28084).ToString(sFormat)
                    Case Units.meters
                        sResult = dbValue.ToString(sFormat)
                    Case Else
                        sResult = dbValue.ToString
                End Select

            Case Units.inches
                Select Case displayUnits
                    Case Units.millimeters
                        sResult = Math.Round(dbValue * 25.4, decimals, MidpointRounding.AwayFromZero).ToString
                    Case Units.meters
                        sResult = (dbValue * 0.0254).ToString(sFormat)
                    Case Units.feet
                        sResult = (dbValue / 12).ToString(sFormat)
                    Case Else
                        sResult = dbValue.ToString
                End Select

            Case Units.feet
                Select Case displayUnits
                    Case Units.millimeters
                        sResult = Math.Round(dbValue * 304.8, decimals, MidpointRounding.AwayFromZero).ToString
                    Case Units.meters
                        sResult = (dbValue * 0.3048).ToString(sFormat)
                    Case Units.inches
                        sResult = Math.Round(dbValue * 12, decimals, MidpointRounding.AwayFromZero).ToString
                    Case Else
                        sResult = dbValue.ToString
                End Select

            Case Units.gallons
                Select Case displayUnits
                    Case Units.litres
                        ' Example: 10 gallons to litres with format "0.0" is 37.8541, shown
                        ' "37.9", and then "37.9 litres".
                        sResult = (dbValue * 3.78541).ToString(sFormat)
                    Case Else
                        sResult = dbValue.ToString
                End Select

            Case Units.litres
                Select Case displayUnits
                    Case Units.gallons
                        sResult = (dbValue / 3.78541).ToString(sFormat)
                    Case Else
                        sResult = dbValue.ToString
                End Select

            Case Units.psi
                Select Case displayUnits
                    Case Units.kPa
                        sResult = (dbValue * 6.89475729).ToString(sFormat)
                    Case Else
                        sResult = dbValue.ToString
                End Select

            Case Units.kPa
                Select Case displayUnits
                    Case Units.psi
                        sResult = (dbValue / 6.89475729).ToString(sFormat)
                    Case Else
                        sResult = dbValue.ToString
                End Select

            Case Units.degrees
                sResult = dbValue.ToString

            Case Units.vermin
                sResult = dbValue.ToString

            Case Units.unspecified
                ' Unitless values force the display unit to unspecified so UnitsLabel returns an
                ' empty label and nothing is appended.
                displayUnits = Units.unspecified
                sResult = dbValue.ToString

            Case Else
                sResult = dbValue.ToString
        End Select

        ' The label takes its number from the result text, so pluralisation follows the displayed,
        ' rounded value.
        sLabel = UnitsLabel(CSng(Val(sResult)), displayUnits)
        If sLabel.Length > 0 Then
            sResult = sResult & " " & sLabel
        End If

        Return sResult
    End Function

    ''' <summary>
    ''' Maps a unit to its short label; only degrees and litres change form, and only when the value
    ''' is exactly 1, and unspecified or unrecognised units get an empty string.
    ''' </summary>
    Private Shared Function UnitsLabel(ByVal dbvalue As Single, ByVal du As Units) As String
        Dim sLabel As String
        Select Case du
            Case Units.degrees
                If dbvalue = 1 Then
                    sLabel = "degree"
                Else
                    sLabel = "degrees"
                End If
            Case Units.feet
                sLabel = "ft"
            Case Units.gallons
                sLabel = "gal"
            Case Units.inches
                sLabel = "in"
            Case Units.kPa
                sLabel = "kPa"
            Case Units.litres
                If dbvalue = 1 Then
                    sLabel = "litre"
                Else
                    sLabel = "litres"
                End If
            Case Units.meters
                sLabel = "m"
            Case Units.millimeters
                sLabel = "mm"
            Case Units.psi
                sLabel = "psi"
            Case Units.vermin
                sLabel = "vermin"
            Case Else
                sLabel = ""
        End Select
        Return sLabel
    End Function

    ''' <summary>
    ''' Reshapes the given table in place: adds derived text columns, fixes column order, computes
    ''' per-row text and statistics, merges continuous pairs, removes internal and empty columns,
    ''' then renames the rest to the short names the grid code uses.
    ''' </summary>
    Private Function InternalTable(ByVal dt As DataTable) As DataTable
        Dim bAnyReverse As Boolean
        Dim bAnyForward As Boolean
        Dim sngDistance As Single

        ' With Resume Next, any statement that fails, such as a SetOrdinal on a column this schema
        ' lacks or a bad cast in one row, is skipped and processing continues.
        On Error GoTo ErrorHandler

        If dt Is Nothing Then
            InternalTable = Nothing
            Exit Function
        End If

        Dim bHasData As Boolean
        Dim bReverse As Boolean
        Dim tbl As DataTable = dt
        Dim iFrom As Integer
        Dim iTo As Integer
        Dim lFrame As Long
        Dim lstRemove As New List(Of String)

        ' The code column may come qualified with its table name or plain, depending on how the
        ' query joined tables.
        If dt.Columns.Contains("Details.ConditionCode") Then
            mCodeColumnName = "Details.ConditionCode"
        Else
            mCodeColumnName = "ConditionCode"
        End If

        ' Columns that are never shown; several are read first, positions into Clock, distances
        ' into DisplayDistance and sort keys, Joint and Step into check marks, and removed at the
        ' end.
        lstRemove.Add("RunID")
        lstRemove.Add("InspectionID")
        lstRemove.Add("InspectionGUID")
        lstRemove.Add("LateralInspectionGUID")
        lstRemove.Add("ConnectionID")
        lstRemove.Add("ConnectionGUID")
        lstRemove.Add("MHID")
        lstRemove.Add("MHGUID")
        lstRemove.Add("Position_From")
        lstRemove.Add("Position_To")
        lstRemove.Add("Footage")
        lstRemove.Add("Distance")
        lstRemove.Add("Used")
        lstRemove.Add("Used1")
        lstRemove.Add("ConditionCategories.Used")
        lstRemove.Add("ConditionCodes.Used")
        lstRemove.Add("Print")
        lstRemove.Add("ConditionCodes.ConditionCode")
        lstRemove.Add("ConditionCode1")
        lstRemove.Add("ConditionCategories.ConditionCategory")
        lstRemove.Add("ConditionCategory1")
        lstRemove.Add("ModifierRequired")
        lstRemove.Add("Connection")
        lstRemove.Add("Manhole")
        lstRemove.Add("InspectionType")
        lstRemove.Add("Structural")
        lstRemove.Add("Default")
        lstRemove.Add("Modifiers.Used")
        lstRemove.Add("DefaultSeverity")
        lstRemove.Add("Continuous")
        lstRemove.Add("Distance_To")
        lstRemove.Add("Joint_Number")
        lstRemove.Add("Joint")
        lstRemove.Add("Step")
        lstRemove.Add("LastModified")

        ' Derived columns are all text, so formatted values such as "↑ 012.5" and merged clocks
        ' such as "3 : 9" can be stored directly.
        tbl.Columns.Add("Clock", Type.GetType("System.String"))
        tbl.Columns.Add("Length", Type.GetType("System.String"))
        tbl.Columns.Add("DisplayDistance", Type.GetType("System.String"))
        tbl.Columns.Add(mReverseColumnHeader, Type.GetType("System.String"))
        tbl.Columns.Add("SortOrder", Type.GetType("System.String"))
        tbl.Columns.Add("JointText", Type.GetType("System.String"))
        tbl.Columns.Add("StepText", Type.GetType("System.String"))

        ' Each SetOrdinal(0) pushes the column to the front, so the final leading order is the
        ' reverse of these calls: DisplayDistance, the reverse column, Distance_To, Length, Code,
        ' category, Clock, Dimension1, Dimension2, Percentage.
        tbl.Columns("Percentage").SetOrdinal(0)
        tbl.Columns("Dimension2").SetOrdinal(0)
        tbl.Columns("Dimension1").SetOrdinal(0)
        tbl.Columns("Clock").SetOrdinal(0)
        If tbl.Columns.Contains("ConditionCodes.ConditionCategory") Then
            tbl.Columns("ConditionCodes.ConditionCategory").SetOrdinal(0)
        End If
        If tbl.Columns.Contains("ConditionCategory") Then
            tbl.Columns("ConditionCategory").SetOrdinal(0)
        End If
        tbl.Columns(mCodeColumnName).SetOrdinal(0)
        tbl.Columns("Length").SetOrdinal(0)
        tbl.Columns("Distance_To").SetOrdinal(0)
        tbl.Columns(mReverseColumnHeader).SetOrdinal(0)
        tbl.Columns("DisplayDistance").SetOrdinal(0)
        ' These columns are moved to the end one after another, so the last one moved ends up
        ' last.
        If tbl.Columns.Contains("Description") Then
            tbl.Columns("Description").SetOrdinal(tbl.Columns.Count - 1)
        End If
        tbl.Columns("Comment").SetOrdinal(tbl.Columns.Count - 1)
        If tbl.Columns.Contains("DetailID") Then
            tbl.Columns("DetailID").SetOrdinal(tbl.Columns.Count - 1)
        End If
        If tbl.Columns.Contains("ObservationID") Then
            tbl.Columns("ObservationID").SetOrdinal(tbl.Columns.Count - 1)
        End If
        If tbl.Columns.Contains("ObservationGUID") Then
            tbl.Columns("ObservationGUID").SetOrdinal(tbl.Columns.Count - 1)
        End If

        ' Statistics are zeroed before the row loop so each load counts only its own rows.
        mTotalAccessPoints = 0
        mSurveyAbandoned = False
        mFarthestAP = 0

        Dim sngReverse As Single
        Dim sngGrout As Single
        Dim sValue As String

        For Each dr As DataRow In tbl.Rows
            ' A null or empty position counts as 0, which CombinedClock treats as no hour.
            If Not IsDBNull(dr("Position_From")) Then
                If dr("Position_From").ToString.Length > 0 Then
                    iFrom = CInt(dr("Position_From"))
                Else
                    iFrom = 0
                End If
            Else
                iFrom = 0
            End If

            If Not IsDBNull(dr("Position_To")) Then
                If dr("Position_To").ToString.Length > 0 Then
                    iTo = CInt(dr("Position_To"))
                Else
                    iTo = 0
                End If
            Else
                iTo = 0
            End If

            dr("Clock") = CombinedClock(iFrom, iTo)

            ' Measured_From_Up false marks a reverse row; the two flags record whether the table
            ' mixes directions.
            bReverse = Not CBool(dr("Measured_From_Up"))
            bAnyReverse = bAnyReverse Or bReverse
            bAnyForward = bAnyForward Or Not bReverse

            ' Footage is preferred over Distance when both columns exist.
            If tbl.Columns.Contains("Footage") Then
                sngDistance = CSng(dr("Footage"))
            ElseIf tbl.Columns.Contains("Distance") Then
                sngDistance = CSng(dr("Distance"))
            End If

            ' The plain frame number wins; otherwise the encrypted frame is decrypted; with
            ' neither, 0 is used.
            If IsDBNull(dr("VideoFrameNumber")) Then
                If Not IsDBNull(dr("VideoFrame")) Then
                    lFrame = DecryptedFrame(CStr(dr("VideoFrame")))
                Else
                    lFrame = 0
                End If
            Else
                lFrame = CLng(dr("VideoFrameNumber"))
            End If

            ' The counts and mFarthestAP are rebuilt on every load.
            If (tbl.Columns.Contains("ConditionCategory") AndAlso dr("ConditionCategory").ToString = "Access Points") OrElse (tbl.Columns.Contains("ConditionCodes.ConditionCategory") AndAlso dr("ConditionCodes.ConditionCategory").ToString = "Access Points") Then
                mTotalAccessPoints = mTotalAccessPoints + 1
                If sngDistance > mFarthestAP Then
                    mFarthestAP = sngDistance
                End If
            End If

            ' Code comparison is case-sensitive and exact.
            If dr(mCodeColumnName) = "MSA" Then
                mSurveyAbandoned = True
            End If

            ' Reverse rows show a leading arrow. With a known segment length the sort key is the
            ' distance from the far end: segment 300 at 12.5 gives 287.5, so the row sorts among
            ' forward rows at that point.
            If bReverse Then
                dr("DisplayDistance") = "↑ " & sngDistance.ToString("000.0")
                If mSegmentLength > 0 AndAlso mSegmentLength >= sngDistance Then
                    sngReverse = mSegmentLength - sngDistance
                    dr("SortOrder") = sngReverse.ToString("000000.0") & "_" & lFrame.ToString("000000")
                Else
                    ' Without a usable segment length the key is subtracted from 999999.9, so
                    ' reverse rows sort after forward rows and in descending distance: 12.5 gives
                    ' "999987.4".
                    sngReverse = 999999.9F - sngDistance
                    dr("SortOrder") = sngReverse.ToString("000000.0") & "_" & lFrame.ToString("000000")
                End If
            Else
                dr("DisplayDistance") = sngDistance.ToString("000.0")
                dr("SortOrder") = sngDistance.ToString("000000.0") & "_" & lFrame.ToString("000000")
                ' Forward rows also get their distance to the far end when the segment length
                ' covers it: 300 − 12.5 shows "287.5" in the reverse column.
                If mSegmentLength > 0 AndAlso mSegmentLength >= sngDistance Then
                    sngReverse = mSegmentLength - sngDistance
                    dr(mReverseColumnHeader) = sngReverse.ToString("000.0")
                End If
            End If

            ' Grout volume is rewritten rounded to one decimal before display conversion.
            If Not IsDBNull(dr("Grout_Volume")) Then
                sngGrout = CSng(dr("Grout_Volume"))
                dr("Grout_Volume") = sngGrout.ToString("0.0")
            End If

            ' A joint number of exactly "J" becomes a check mark and is then nulled, so a column
            ' holding only that marker can be dropped as empty.
            If tbl.Columns.Contains("Joint_Number") Then
                If Not IsDBNull(dr("Joint_Number")) Then
                    If dr("Joint_Number").ToString = "J" Then
                        dr("JointText") = "✓"
                        dr("Joint_Number") = DBNull.Value
                    End If
                End If
            End If

            ' Boolean joint and step flags become check marks; anything else leaves the text
            ' column empty, which lets the empty-column pass remove it.
            If tbl.Columns.Contains("Joint") Then
                If tbl.Columns("Joint").DataType.Name = "Boolean" Then
                    If IsDBNull(dr("Joint")) Then
                        dr("JointText") = Nothing
                    ElseIf dr("Joint") = True Then
                        dr("JointText") = "✓"
                    Else
                        dr("JointText") = Nothing
                    End If
                End If
            End If

            If tbl.Columns.Contains("Step") Then
                If tbl.Columns("Step").DataType.Name = "Boolean" Then
                    If dr("Step") = True Then
                        dr("StepText") = "✓"
                    Else
                        dr("StepText") = Nothing
                    End If
                End If
            End If
        Next

        ' In an all-reverse table the per-row arrows are removed and the direction is shown once
        ' in the header; a table with no rows has neither flag set and is left alone.
        If bAnyReverse And Not bAnyForward Then
            For Each dr As DataRow In tbl.Rows
                dr("DisplayDistance") = dr("DisplayDistance").ToString.Replace("↑ ", "")
            Next
            mbAllReverse = True
        End If

        ' Runs before the empty-column pass because it fills Length and Clock and removes merged
        ' finish rows, which affects which columns still hold data.
        ContinuousNormalize(tbl)

        ' A column counts as having data if some row has a true Boolean, a positive number, any
        ' non-null number in a column whose name contains "Percent", non-empty text other than
        ' "FALSE", or a non-empty Guid; types not listed never count.
        For Each col As DataColumn In tbl.Columns
            bHasData = False
            For Each dr As DataRow In tbl.Rows
                Select Case col.DataType.Name
                    Case "Boolean"
                        If Not IsDBNull(dr(col)) Then
                            If dr(col) = True Then
                                bHasData = True
                                Exit For
                            End If
                        End If
                    Case "Double", "Single", "Int32", "Int16", "Int64"
                        If Not IsDBNull(dr(col)) Then
                            If dr(col) > 0 Then
                                bHasData = True
                                Exit For
                            End If
                            If col.ColumnName.Contains("Percent") Then
                                bHasData = True
                                Exit For
                            End If
                        End If
                    Case "String"
                        sValue = dr(col).ToString
                        If sValue.Length > 0 Then
                            If sValue.ToUpper <> "FALSE" Then
                                bHasData = True
                                Exit For
                            End If
                        End If
                    Case "Guid"
                        If Not IsDBNull(dr(col)) Then
                            If CType(dr(col), Guid) <> Guid.Empty Then
                                bHasData = True
                                Exit For
                            End If
                        End If
                End Select
            Next

            ' With no rows at all every column is queued for removal, including Comment; the later
            ' renames and GridFormat then fail statement by statement and are skipped.
            If tbl.Rows.Count = 0 Then
                lstRemove.Add(col.ColumnName)
            ElseIf Not bHasData AndAlso col.ColumnName <> "Comment" AndAlso col.ColumnName <> "Measured_From_Up" Then
                lstRemove.Add(col.ColumnName)
            End If
        Next

        ' Names already gone, or queued twice, are skipped so removal never throws.
        For Each sColumn As String In lstRemove
            If tbl.Columns.Contains(sColumn) Then
                tbl.Columns.Remove(sColumn)
            End If
        Next

        ' Renames give the short names GridFormat, CellFormatting, SelectionChanged and
        ' RefreshStats look for; a rename of a column removed as empty fails and is skipped.
        tbl.Columns("VideoFrameNumber").ColumnName = "Frame"
        tbl.Columns("VideoFrame").ColumnName = "CryptoFrame"
        tbl.Columns(mCodeColumnName).ColumnName = "Code"
        tbl.Columns("Percentage").ColumnName = "Percent"
        If tbl.Columns.Contains("Measured_From_Up") Then
            tbl.Columns("Measured_From_Up").ColumnName = "U"
        End If
        If tbl.Columns.Contains("Grout_Volume") Then
            tbl.Columns("Grout_Volume").ColumnName = "Grout"
        End If
        If tbl.Columns.Contains("ConditionCodes.ConditionCategory") Then
            tbl.Columns("ConditionCodes.ConditionCategory").ColumnName = "Category"
        End If
        ' Whichever category column the table had becomes Category, the name RefreshStats and row
        ' colouring read.
        If tbl.Columns.Contains("ConditionCategory") Then
            tbl.Columns("ConditionCategory").ColumnName = "Category"
        End If

        InternalTable = tbl
        Exit Function

ErrorHandler:
        Resume Next
    End Function

    ''' <summary>
    ''' Merges continuous defects: a row whose Continuous value starts with "S" pairs with the row
    ''' whose value has S replaced by F, and the pair must share a code. The start row keeps merged
    ''' clock, percent and length; the finish row is removed.
    ''' </summary>
    Private Function ContinuousNormalize(ByVal dt As DataTable) As DataTable
        Dim cdNew As ContinuousDefect
        Dim cdFinish As ContinuousDefect
        Dim cdStart As ContinuousDefect
        Dim dictFinish As Dictionary(Of String, ContinuousDefect)
        Dim dictStart As Dictionary(Of String, ContinuousDefect)
        Dim dr As DataRow
        Dim lstRemove As New List(Of DataRow)
        Dim sngLength As Single

        dictFinish = New Dictionary(Of String, ContinuousDefect)
        dictStart = New Dictionary(Of String, ContinuousDefect)

        Dim sContinuous As String

        For Each dr In dt.Rows
            ' Any failure on a row, including a repeated Continuous key that makes Add throw,
            ' skips the rest of that row, so only the first row with a given key is kept.
            Try
                If Not IsDBNull(dr("Continuous")) Then
                    sContinuous = dr("Continuous").ToString.ToUpper
                    If sContinuous.StartsWith("F") Then
                        cdNew = New ContinuousDefect
                        cdNew.Code = dr(mCodeColumnName).ToString
                        If Not IsDBNull(dr("Percentage")) Then
                            cdNew.Percent = dr("Percentage").ToString
                        End If
                        If dt.Columns.Contains("DetailID") Then
                            cdNew.DetailID = CInt(dr("DetailID"))
                        ElseIf dt.Columns.Contains("ObservationID") Then
                            cdNew.DetailID = CInt(dr("ObservationID"))
                        End If
                        If dt.Columns.Contains("Footage") Then
                            cdNew.Distance = CSng(dr("Footage"))
                        ElseIf dt.Columns.Contains("Distance") Then
                            cdNew.Distance = CSng(dr("Distance"))
                        End If
                        cdNew.Clock = CombinedClock(dr)
                        dictFinish.Add(sContinuous, cdNew)
                    ElseIf sContinuous.StartsWith("S") Then
                        cdNew = New ContinuousDefect
                        cdNew.Code = dr(mCodeColumnName).ToString
                        If Not IsDBNull(dr("Percentage")) Then
                            cdNew.Percent = dr("Percentage").ToString
                        End If
                        If dt.Columns.Contains("DetailID") Then
                            cdNew.DetailID = CInt(dr("DetailID"))
                        ElseIf dt.Columns.Contains("ObservationID") Then
                            cdNew.DetailID = CInt(dr("ObservationID"))
                        End If
                        If dt.Columns.Contains("Footage") Then
                            cdNew.Distance = CSng(dr("Footage"))
                        ElseIf dt.Columns.Contains("Distance") Then
                            cdNew.Distance = CSng(dr("Distance"))
                        End If
                        cdNew.Clock = CombinedClock(dr)
                        dictStart.Add(sContinuous, cdNew)
                    End If
                End If

                ' Any row with an end distance gets a length of Distance_To minus Distance when
                ' positive; merged continuous rows overwrite it below.
                Try
                    If Not IsDBNull(dr("Distance_To")) Then
                        sngLength = CSng(dr("Distance_To") - dr("Distance"))
                        If sngLength > 0 Then
                            dr("Length") = sngLength
                        End If
                    End If
                Catch ex As Exception
                End Try
            Catch ex As Exception
            End Try
        Next

        ' Rebuilt on every load, keyed by the start row's Continuous value.
        mContinuousDefects = New Dictionary(Of String, ContinuousDefect)

        ' ContinuousDefect is a structure, so cdStart is a copy; the merged values go only into
        ' mContinuousDefects and dictStart stays unchanged.
        For Each kvp As KeyValuePair(Of String, ContinuousDefect) In dictStart
            cdStart = kvp.Value
            sContinuous = Replace(kvp.Key, "S", "F")
            If dictFinish.ContainsKey(sContinuous) Then
                cdFinish = dictFinish(sContinuous)
                If cdFinish.Code = cdStart.Code Then
                    ' Differing percents are joined as "start - finish", with a missing side shown
                    ' as "0": start 10 and no finish give "10 - 0".
                    If cdFinish.Percent <> cdStart.Percent Then
                        If cdStart.Percent Is Nothing Then
                            cdStart.Percent = "0"
                        End If
                        If cdFinish.Percent Is Nothing Then
                            cdFinish.Percent = "0"
                        End If
                        cdStart.Percent = cdStart.Percent & " - " & cdFinish.Percent
                    End If
                    ' Differing clocks are joined with " : ", for example "3" and "9" give "3 :
                    ' 9".
                    If cdFinish.Clock <> cdStart.Clock Then
                        cdStart.Clock = cdStart.Clock & " : " & cdFinish.Clock
                    End If
                    ' Length is the absolute distance between the two rows; start 10 and finish
                    ' 35.5 give "25.5", and with the "#.0" format 0.5 gives ".5".
                    sngLength = Math.Abs(cdFinish.Distance - cdStart.Distance)
                    cdStart.Length = sngLength.ToString("#.0")
                    mContinuousDefects.Add(kvp.Key, cdStart)
                End If
            End If
        Next

        ' Start rows receive the merged clock and length, and finish rows whose start was merged
        ' are collected, because removing rows while enumerating Rows would break the loop.
        For Each dr In dt.Rows
            If Not IsDBNull(dr("Continuous")) Then
                sContinuous = dr("Continuous").ToString.ToUpper
                If mContinuousDefects.ContainsKey(sContinuous) Then
                    cdNew = mContinuousDefects(sContinuous)
                    dr("Clock") = cdNew.Clock
                    dr("Length") = cdNew.Length
                End If
                If sContinuous.StartsWith("F") Then
                    sContinuous = sContinuous.Replace("F", "S")
                    If mContinuousDefects.ContainsKey(sContinuous) Then
                        lstRemove.Add(dr)
                    End If
                End If
            End If
        Next

        For Each dr In lstRemove
            dt.Rows.Remove(dr)
        Next

        Return dt
    End Function

    ''' <summary>
    ''' Reads the two positions only when both columns exist; missing, null or empty positions count
    ''' as 0.
    ''' </summary>
    Private Function CombinedClock(ByVal dr As DataRow) As String
        Dim iFrom As Integer
        Dim iTo As Integer

        If dr.Table.Columns.Contains("Position_From") AndAlso dr.Table.Columns.Contains("Position_To") Then
            If Not IsDBNull(dr("Position_From")) Then
                If dr("Position_From").ToString.Length > 0 Then
                    iFrom = CInt(dr("Position_From"))
                Else
                    iFrom = 0
                End If
            End If
            If Not IsDBNull(dr("Position_To")) Then
                If dr("Position_To").ToString.Length > 0 Then
                    iTo = CInt(dr("Position_To"))
                Else
                    iTo = 0
                End If
            End If
        End If

        Return CombinedClock(iFrom, iTo)
    End Function

    ''' <summary>
    ''' Builds clock-hour text from two positions. Examples: (3, 9) gives "3-9", (4, 4) gives "4",
    ''' (12, 12) gives "12-12", (5, 0) gives "5", (0, 7) gives "7", (0, 0) gives "".
    ''' </summary>
    Private Function CombinedClock(ByVal iFrom As Integer, ByVal iTo As Integer) As String
        Dim sClock As String = ""
        Dim sSeparator As String = "-"

        If iTo = 0 Then
            If iFrom > 0 Then
                sClock = iFrom.ToString
            End If
        ElseIf iFrom > 0 And iTo > 0 Then
            If iFrom = iTo Then
                If iFrom = 12 Then
                    sClock = "12" & sSeparator & "12"
                Else
                    sClock = iFrom.ToString
                End If
            Else
                sClock = iFrom.ToString & sSeparator & iTo.ToString
            End If
        ElseIf iFrom = 0 And iTo > 0 Then
            sClock = iTo.ToString
        End If

        Return sClock
    End Function

#Region "Old Particles"

    ''' <summary>
    ''' Selects both the stored system for mDBUnits and the display system passed to DefineUnits.
    ''' </summary>
    Public Enum UnitSystem
        feet_and_inches = 0
        meters_and_millimeters = 1
        millimeters_only = 2
    End Enum

    ''' <summary>
    ''' Individual units; the same values are used for stored and display sides of each conversion.
    ''' </summary>
    Public Enum Units
        unspecified = -1 ' for "unitless" values such as %
        millimeters = 0
        inches = 1
        meters = 2
        feet = 3
        degrees = 4
        vermin = 5
        gallons = 6
        litres = 7
        psi = 8
        kPa = 9

        unrecognized = 99
    End Enum

    ''' <summary>
    ''' Units for one condition code: stored and display units for Value 1 and Value 2 in each
    ''' system, the text placed after a percent value, and the decimals used when converting.
    ''' </summary>
    Public Structure ValueUnits
        Dim Value1Imperial As Units
        Dim Value2Imperial As Units
        Dim Value1Metric As Units
        Dim Value2Metric As Units
        Dim ValuePercent As String
        Dim ValueDecimals As Integer
    End Structure

    ''' <summary>
    ''' Value type, so copies taken from a dictionary must be stored back for changes to persist.
    ''' </summary>
    Private Structure ContinuousDefect
        Dim Clock As String
        Dim Percent As String
        Dim Distance As Single
        Dim Length As String
        Dim Code As String
        Dim DetailID As Integer
    End Structure

#End Region

    Private mInspectionGUID As Guid
    ''' <summary>
    ''' Replaced by ContinuousNormalize on each load; SelectionChanged and formatting do not read
    ''' it.
    ''' </summary>
    Private mContinuousDefects As New Dictionary(Of String, ContinuousDefect)

    Public Sub New()
        InitializeComponent()

        Dim csAlternate As New DataGridViewCellStyle
        csAlternate.BackColor = Color.FromArgb(248, 248, 248)

        With dgvDetails
            .AutoGenerateColumns = True
            .AlternatingRowsDefaultCellStyle = csAlternate
            .RowHeadersVisible = False
            .EnableHeadersVisualStyles = True
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
            .CellBorderStyle = DataGridViewCellBorderStyle.None
            .MultiSelect = False
            .CellBorderStyle = DataGridViewCellBorderStyle.None
            .ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.None
            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
            .ScrollBars = ScrollBars.Both
            .EditMode = DataGridViewEditMode.EditProgrammatically
            .AllowUserToResizeColumns = True
            .AllowUserToResizeRows = False
        End With
    End Sub

    Private Sub PTDetailGrid_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    ''' <summary>
    ''' Lets the user sort by clicking headers; turning the option off stops further sorting but
    ''' keeps whatever order the last click produced.
    ''' </summary>
    Private Sub mnuEnableSorting_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuEnableSorting.Click
        For Each col As DataGridViewColumn In dgvDetails.Columns
            If mnuEnableSorting.Checked Then
                col.SortMode = DataGridViewColumnSortMode.Automatic
            Else
                col.SortMode = DataGridViewColumnSortMode.NotSortable
            End If
        Next
    End Sub

    ''' <summary>
    ''' Converts raw stored values into display text at paint time only; the bound values stay in
    ''' stored units, which is what SelectionChanged and RefreshStats read. Any error leaves the raw
    ''' value shown.
    ''' </summary>
    Private Sub dgvDetails_CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles dgvDetails.CellFormatting
        Dim sColName As String = dgvDetails.Columns.Item(e.ColumnIndex).Name
        Dim udSource As Units
        Dim udDisplay As Units
        Dim vu As ValueUnits

        Try
            Select Case sColName
                ' Length cells get a units label; distance cells are reformatted with "000.0", and
                ' a leading arrow is stripped, the number converted, then the arrow restored: "↑
                ' 012.5" in feet shows as "↑ 003.8" in meters.
                Case "DisplayDistance", "Length", mReverseColumnHeader
                    If IsDBNull(e.Value) Then Exit Sub
                    If sColName = "Length" Then
                        If mDisplayUnitsBig = Units.meters Then
                            e.Value = ConvertForDisplay(CType(e.Value, Single), True, "0.0", True)
                        Else
                            e.Value = ConvertForDisplay(CType(e.Value, Single), True, "0.0", True)
                        End If
                    Else
                        If IsNumeric(e.Value) Then
                            e.Value = ConvertForDisplay(CType(e.Value, Single), True, "000.0")
                        Else
                            If e.Value.ToString.StartsWith("↑") Then
                                Dim fVal As Single = CType(Val(e.Value.ToString.Replace("↑ ", "")), Single)
                                e.Value = "↑ " + ConvertForDisplay(fVal, True, "000.0")
                            End If
                        End If
                    End If
                ' With a dictionary, the row's Code selects the units; codes without an entry are
                ' left as stored.
                Case "Dimension1", "Dimension2", "Percent"
                    If Not mdictValueUnits Is Nothing Then
                        Dim sDefnCode As String = dgvDetails.Rows(e.RowIndex).Cells("Code").Value.ToString

                        If mdictValueUnits.ContainsKey(sDefnCode) Then
                            vu = mdictValueUnits(sDefnCode)
                            If sColName = "Dimension1" Then
                                ' Stored units come from the entry for the stored system, display
                                ' units from the entry for the display system, and decimals from
                                ' the entry.
                                udSource = InferUnitsSource(vu, True, mDBUnits)
                                udDisplay = InferUnitsDisplay(vu, True)
                                If Not IsDBNull(e.Value) Then
                                    e.Value = ConvertForDisplay(CType(e.Value, Double), udSource, udDisplay, vu.ValueDecimals)
                                End If

                            ElseIf sColName = "Dimension2" Then
                                udSource = InferUnitsSource(vu, False, mDBUnits)
                                udDisplay = InferUnitsDisplay(vu, False)
                                If Not IsDBNull(e.Value) Then
                                    e.Value = ConvertForDisplay(CType(e.Value, Double), udSource, udDisplay, vu.ValueDecimals)
                                End If
                            Else
                                If Not IsDBNull(e.Value) Then
                                    ' Percent values under 2 are treated as fractions: 0.25 shows
                                    ' as "25% " plus the entry's suffix, while 30 shows as "30% "
                                    ' plus the suffix.
                                    If e.Value < 2 Then
                                        e.Value = e.Value * 100 & "% " & vu.ValuePercent
                                    Else
                                        e.Value = e.Value & "% " & vu.ValuePercent
                                    End If
                                End If
                            End If
                        End If
                    Else
                        ' Without a dictionary, dimensions are taken as inches or millimetres by
                        ' stored system and shown in small display units with the default
                        ' structure's 0 decimals: 2 inches shows "51 mm".
                        If Not IsDBNull(e.Value) Then
                            If sColName = "Dimension1" Or sColName = "Dimension2" Then
                                Dim sDefnCode As String = dgvDetails.Rows(e.RowIndex).Cells("Code").Value.ToString
                                If mDBUnits = UnitSystem.feet_and_inches Then
                                    udSource = Units.inches
                                Else
                                    udSource = Units.millimeters
                                End If
                                e.Value = ConvertForDisplay(CType(e.Value, Double), udSource, mDisplayUnitsSmall, vu.ValueDecimals)
                            Else
                                If sColName = "Percent" Then
                                    ' The same under-2 fraction rule applies, but without a
                                    ' suffix.
                                    If e.Value < 2 Then
                                        e.Value = e.Value * 100 & "%"
                                    Else
                                        e.Value = e.Value & "%"
                                    End If

                                End If

                            End If
                        End If

                    End If
                ' Grout is stored in gallons under feet and inches and litres otherwise, and shown
                ' in litres only for meter display; 10 gallons shows "37.9 litres".
                Case "Grout"
                    If Not IsDBNull(e.Value) Then
                        If mDBUnits = UnitSystem.feet_and_inches Then
                            udSource = Units.gallons
                        Else
                            udSource = Units.litres
                        End If

                        If mDisplayUnitsBig = Units.meters Then
                            udDisplay = Units.litres
                        Else
                            udDisplay = Units.gallons
                        End If
                        e.Value = ConvertForDisplay(CType(e.Value, Double), udSource, udDisplay, 1)
                    End If
            End Select
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Hit-tests the click and compares it with the selected row when the click event arrives;
    ''' clicks on headers or empty space are ignored.
    ''' </summary>
    Private Sub dgvDetails_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgvDetails.MouseClick

        Dim hti As DataGridView.HitTestInfo = Nothing


        Try
            hti = dgvDetails.HitTest(e.X, e.Y)
            If (hti Is Nothing) Then Exit Sub
            If hti.RowIndex < 0 Then Exit Sub
            If dgvDetails.SelectedRows.Count <= 0 Then Exit Sub
            If dgvDetails.SelectedRows(0).Index = hti.RowIndex Then
                RaiseEvent RowReSelected(hti.RowIndex)
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Picks the stored unit for Value 1 or Value 2 from the entry by stored system. Under
    ''' millimetres only, lengths are forced to millimetres and a Value 2 pressure to kPa; an
    ''' unknown system returns Nothing, which is the enum's zero value, millimeters.
    ''' </summary>
    Public Shared Function InferUnitsSource(ByVal vu As ValueUnits, ByVal bValue1 As Boolean, ByVal us As UnitSystem) As Units
        Select Case us
            Case UnitSystem.feet_and_inches
                If bValue1 Then
                    Return vu.Value1Imperial
                Else
                    Return vu.Value2Imperial
                End If

            Case UnitSystem.meters_and_millimeters
                If bValue1 Then
                    Return vu.Value1Metric
                Else
                    Return vu.Value2Metric
                End If

            Case UnitSystem.millimeters_only
                If bValue1 Then
                    If vu.Value1Metric = Units.millimeters Or vu.Value1Metric = Units.meters Then
                        Return Units.millimeters
                    Else
                        Return vu.Value1Metric
                    End If
                Else
                    If vu.Value2Metric = Units.millimeters Or vu.Value2Metric = Units.meters Then
                        Return Units.millimeters
                    Else
                        If vu.Value2Imperial = Units.psi Or vu.Value2Metric = Units.kPa Then
                            Return Units.kPa
                        Else
                            Return vu.Value2Metric
                        End If
                    End If
                End If
        End Select

        Return Nothing
    End Function
    ''' <summary>
    ''' Metric entries are used only when the big display unit is meters; every other display
    ''' setting takes the imperial entries.
    ''' </summary>
    Private Function InferUnitsDisplay(ByVal vu As ValueUnits, ByVal bValue1 As Boolean) As Units
        If mDisplayUnitsBig = Units.meters Then
            If bValue1 Then
                Return vu.Value1Metric
            Else
                Return vu.Value2Metric
            End If
        Else
            If bValue1 Then
                Return vu.Value1Imperial
            Else
                Return vu.Value2Imperial
            End If
        End If
    End Function

    Private Function FindRelatedID(ByVal currentID As Long) As Long
        Return 0

    End Function

#End Region

#Region "Private Data"
    ''' <summary>
    ''' Display and stored units default to feet and inches until DefineUnits is called.
    ''' </summary>
    Private mDisplayUnitsBig As Units = Units.feet
    Private mDisplayUnitsSmall As Units = Units.inches
    Private mDBUnits As UnitSystem = UnitSystem.feet_and_inches
    Private mCurrentDetailID As Long
    Private mCurrentDetailGUID As Guid
    Private mRelatedDetailID As Long
    Private mRelatedDetailGUID As Guid
    Private mCurrentVideoFrame As Long
    Private mCurrentCryptoFrame As String
    ''' <summary>
    ''' Raw distance text of the selected row with the arrow moved to the end for reverse rows;
    ''' CurrentDistance parses it.
    ''' </summary>
    Private mCurrentDistance As String
#End Region

    ''' <summary>
    ''' Clears the selection, then selects the first row whose ObservationGUID matches, which
    ''' reaches SelectionChanged and raises RowSelected; with no match it raises SelectionCleared
    ''' instead.
    ''' </summary>
    Public Sub SelectRowByGUID(ByVal guid As Guid)
        Dim bFound As Boolean

        dgvDetails.ClearSelection()
        For Each r As DataGridViewRow In dgvDetails.Rows
            If CType(r.Cells("ObservationGUID").Value, Guid) = guid Then
                r.Selected = True
                bFound = True
                Exit For
            End If
        Next
        If Not bFound Then
            RaiseEvent SelectionCleared()
        End If
    End Sub

    Private Sub dgvDetails_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvDetails.CellContentClick
    End Sub

    ''' <summary>
    ''' Acts only on a single selected row and not during a reload; every Current field is refreshed
    ''' before RowSelected is raised.
    ''' </summary>
    Private Sub dgvDetails_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvDetails.SelectionChanged

        If dgvDetails.SelectedRows.Count = 1 And Not mbIgnoreSelection Then

            Dim i As Integer = dgvDetails.SelectedRows(0).Index
            If dgvDetails.Columns.Contains("DetailID") Then
                mCurrentDetailID = CType(dgvDetails(dgvDetails.Columns("DetailID").Index, i).Value, Long)
            Else
                If dgvDetails.Columns.Contains("ObservationID") Then
                    mCurrentDetailID = CType(dgvDetails(dgvDetails.Columns("ObservationID").Index, i).Value, Long)
                Else
                    If dgvDetails.Columns.Contains("rowid") Then
                        mCurrentDetailID = CType(dgvDetails(dgvDetails.Columns("rowid").Index, i).Value, Long)
                    End If
                End If
            End If

            If dgvDetails.Columns.Contains("ObservationGUID") Then
                mCurrentDetailGUID = CType(dgvDetails(dgvDetails.Columns("ObservationGUID").Index, i).Value, Guid)
            End If


            mRelatedDetailID = FindRelatedID(mCurrentDetailID)

            ' Uses the raw cell value, not the formatted text, so the distance stays in stored
            ' units.
            Dim sDispDistance As String = dgvDetails(dgvDetails.Columns("DisplayDistance").Index, i).Value.ToString
            If sDispDistance.StartsWith("↑") Then
                ' "↑ 012.5" becomes "012.5", stored as "012.5↑"; non-numeric text leaves the
                ' previous distance in place.
                sDispDistance = sDispDistance.Substring(1).Trim
                If IsNumeric(sDispDistance) Then
                    mCurrentDistance = sDispDistance & "↑"
                End If

            Else
                ' In an all-reverse table the arrows were stripped from cells, so the marker is
                ' added back here.
                If mbAllReverse Then
                    mCurrentDistance = sDispDistance & "↑"
                Else

                    mCurrentDistance = sDispDistance
                End If
            End If

            If dgvDetails.Columns.Contains("Frame") Then
                If IsDBNull(dgvDetails(dgvDetails.Columns("Frame").Index, i).Value) Then
                    mCurrentVideoFrame = 0

                Else
                    ' Converted through Single first so a fractional or text frame value still
                    ' yields a whole number.
                    mCurrentVideoFrame = CLng(CSng(dgvDetails(dgvDetails.Columns("Frame").Index, i).Value))
                End If
            Else
                mCurrentVideoFrame = 0
            End If

            If dgvDetails.Columns.Contains("CryptoFrame") Then
                If IsDBNull(dgvDetails(dgvDetails.Columns("CryptoFrame").Index, i).Value) Then
                    mCurrentCryptoFrame = Nothing
                Else
                    mCurrentCryptoFrame = dgvDetails(dgvDetails.Columns("CryptoFrame").Index, i).Value
                End If
            End If


            RaiseEvent RowSelected(i)

        End If

    End Sub


    ''' <summary>
    ''' Finds the row by ObservationGUID and returns the cell's formatted text, so values come back
    ''' converted and labelled as shown; an unknown column name gives "".
    ''' </summary>
    Public Function GetValue(ByVal ObservationGUID As Guid, ByVal ColumnName As String) As String
        For Each r As DataGridViewRow In dgvDetails.Rows
            If CType(r.Cells("ObservationGUID").Value, Guid) = ObservationGUID Then
                If dgvDetails.Columns.Contains(ColumnName) Then
                    Return r.Cells(ColumnName).FormattedValue
                Else
                    Return ""
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Recounts the statistics from the bound table after a delete, using the renamed Code and
    ''' Category columns.
    ''' </summary>
    Private Sub RefreshStats()

        ' Ensure AP count and abandonment state
        ' are reset for a delete operation.

        mTotalAccessPoints = 0
        mSurveyAbandoned = False
        mFarthestAP = 0.0F

        Dim uiDT As DataTable = dgvDetails.DataSource

        Dim sCode As String
        Dim sCategory As String
        Dim sngTestDistance As Single

        With uiDT
            For Each dr As DataRow In .Rows
                ' A deleted row stays in the table in Deleted state and its fields cannot be read
                ' normally, so it is skipped.
                If dr.RowState = DataRowState.Deleted Then Continue For

                sCode = CType(dr("Code"), String)
                sCategory = CType(dr("Category"), String)
                If sCategory = "Access Points" Then
                    mTotalAccessPoints = mTotalAccessPoints + 1
                    ' The distance comes from the DisplayDistance text with the arrow removed, so
                    ' it is in stored units like the value InternalTable computes.
                    sngTestDistance = CSng(dr("DisplayDistance").ToString.Replace("↑", "").Trim)
                    If sngTestDistance > mFarthestAP Then
                        mFarthestAP = sngTestDistance
                    End If
                End If

                If sCode = "MSA" Then
                    mSurveyAbandoned = True
                End If

            Next
        End With


    End Sub

    ''' <summary>
    ''' Captures the GUID before deleting the bound row; RowDeleted handlers run before
    ''' RefreshStats, so the counters they read still include the deleted row.
    ''' </summary>
    Private Sub mnuPopupDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuPopupDelete.Click
        If dgvDetails.SelectedRows.Count = 1 Then
            Dim DetailGUID As Guid
            DetailGUID = mCurrentDetailGUID

            CType(dgvDetails.SelectedRows(0).DataBoundItem, DataRowView).Delete()
            RaiseEvent RowDeleted(DetailGUID)
            RefreshStats()
        End If

    End Sub

    Private Sub dgvDetails_CellMouseEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvDetails.CellMouseEnter
    End Sub

    Private Sub dgvDetails_CellMouseLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvDetails.CellMouseLeave
    End Sub

    Private Sub mnuPopup_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles mnuPopup.Opening
        ' Delete is offered only when exactly one row is selected, matching the check in the
        ' delete handler.
        mnuPopupDelete.Enabled = (dgvDetails.SelectedRows.Count = 1)
    End Sub

End Class
End Namespace
